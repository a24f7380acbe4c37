/*
 * Runs when the page loads. For one client name it redirects to an external page. Otherwise it
 * server-transfers to pv_init.aspx and carries over the current query string with each value
 * URL-encoded. The client name comes from Application state, so it has to be set before any
 * request reaches this page. Errors are logged and end the response, which keeps the transfer from
 * running.
 */
using System;
using System.Web;
using System.Web.UI.WebControls;
using System.Web.UI.HtmlControls;
 
using DaltaRia.Framework.Common.Logging;
using DaltaRia.Framework.Common.Constants;

namespace DaltaRia.Framework.Common.UserInterface
{
	/// <summary>
	/// Summary description for Initialization.
	/// </summary>
	public class Initialization : System.Web.UI.Page
	{

		protected string g_ErrMsg = "";
		protected string g_LogSource = "";
		protected string g_Client = "";
		protected string g_CRLF = "";
		
		protected string g_LogValues = "";
		public Initialization()
		{
		}

		private void Page_Load(object sender, System.EventArgs e) {
			string ClName = "";
			// The read sits outside the try block. If "ClientName" is missing from Application
			// state, the exception is not logged here.
			ClName = Application["ClientName"].ToString();
			
			
			
			string sNewUrl = "";
			string sURLParams = "";
			
			int i = 0;
			try
			{
				// Passing false to Redirect leaves the request running, so the return is what
				// skips Server.Transfer. A "g=1" parameter bypasses the redirect.
				if (ClName.Trim() == "ZalteTro" && (Request["g"] ?? "").Trim() != "1")
				{
					Response.Redirect("http://gis.county.example/GisApps.htm?abs=1", false);
					return;
				}
				
				sNewUrl = "pv_init.aspx?";
			
			
				// Builds "key=value" pairs joined by "&" and skips empty keys. For example,
				// "?a=1&b=x y" becomes "a=1&b=x+y". A key that appears twice gets its values
				// comma-joined by Request[], so "a=1&a=2" becomes "a=1%2c2".
				for (i = 0; i < Request.QueryString.Count; i++)
				{
					if (Request.QueryString.Keys[i].ToString() != "")
					{
						if (sURLParams.Trim() != "")
						{
							sURLParams +=  "&";
						}
						sURLParams += Request.QueryString.AllKeys[i].ToString() + "=" + HttpUtility.UrlEncode(Request[Request.QueryString.Keys[i].Trim()]);
					}
					
				}

			}
			catch (Exception exe)
			{

				g_CRLF = TextConstants.CRLF;
				g_ErrMsg = "CLIENT: " + g_Client + g_CRLF + "MESSAGE: " + exe.Message + g_CRLF + "SOURCE: " + exe.Source + g_CRLF + "STACK_TRACE: " + exe.StackTrace;
				FileLogger.WriteLog(g_ErrMsg, LoggingConstants.LOGSOURCE_VIEWER_CRIMES, LoggingConstants.ERROR_LOG);
				// Response.End aborts the request thread, so the Server.Transfer below is never
				// reached after an error.
				Response.End();
			}
			// The transfer runs pv_init.aspx inside the same request, so the browser's URL does
			// not change.
			Server.Transfer(sNewUrl + sURLParams);
			
		}

		#region Web Form Designer generated code
		override protected void OnInit(EventArgs e)
		{
			//
			// CODEGEN: This call is required by the ASP.NET Web Form Designer.
			//
			InitializeComponent();
			base.OnInit(e);
		}
		
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			this.Load += new System.EventHandler(this.Page_Load);
		}

		#endregion
	}
}
