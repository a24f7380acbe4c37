/*
 * Renders the rows of a SQL data reader as checkbox table cells. Each row's cell is appended to a
 * StringBuilder that the caller owns. Failures are written to the file error log instead of being
 * thrown. The log source and client name are taken from LogVals. The error text is built in static
 * fields that every call overwrites.
 */
using System;
using System.Data;
using System.Data.SqlClient;
using System.Data.Common;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.HtmlControls;
using System.Text;
using System.Web;
using DaltaRia.Framework.Common.Constants;
using DaltaRia.Framework.Common.Data;
using DaltaRia.Framework.Common.Logging;

namespace DaltaRia.Framework.Common.UserInterface
{
	/// <summary>
	/// Summary description for HTMLControlGenerator.
	/// </summary>
	public class HTMLControlGenerator : Control
	{
		protected static string g_ErrMsg = "";
		protected static string g_LogSource = "";
		protected static string g_Client = "";
		protected static string g_CRLF = "";


		
		public HTMLControlGenerator()
		{
			
		}
		
		/// <summary>
		/// Reads the reader to its end and emits one "&lt;TD&gt;" per row. The label is
		/// HTML-encoded and the attributes are attribute-encoded. On an exception, any cells
		/// already appended stay in sbHTML.
		/// </summary>
		public static void CheckboxList(StringBuilder sbHTML, string Name, string Selected, string CSSClass,
			SqlDataReader SQLRdr, string FieldList, string LogVals)
		{
			ColumnDataReader CDR = new ColumnDataReader(SQLRdr);
		
			try
			{
				
				// FieldList holds caret-separated column names, for example "Code^Desc". A list
				// without a second part throws here, and that exception goes to the catch below.
				string[] FieldArray = FieldList.Split('^');
				string sDataField = FieldArray[0];
				string sDataField2 = FieldArray[1];
				string sData = "";
				
				
				while (CDR.Read())
				{
					sData =CDR.GetString(sDataField);
					
					// The comparison ignores case, so a row value "yes" with Selected "YES"
					// renders the box checked. A null Selected throws, and the exception is
					// logged.
					if (sData.ToUpper() == Selected.ToUpper())
					{
						
						sbHTML.Append("<TD><input checked type=\"checkbox\" class=\"" + HttpUtility.HtmlAttributeEncode(CSSClass.ToString()) + "\" id=\"id_" + HttpUtility.HtmlAttributeEncode(Name.ToString()) + "\"  name=\"" + HttpUtility.HtmlAttributeEncode(Name) + "\">" + HttpUtility.HtmlEncode(sData.ToString()) + "</TD>");
					}
					else
					{
						sbHTML.Append("<TD><input type=\"checkbox\" class=\"" + HttpUtility.HtmlAttributeEncode(CSSClass.ToString()) + "\" id=\"id_" + HttpUtility.HtmlAttributeEncode(Name.ToString()) + "\"  name=\"" + HttpUtility.HtmlAttributeEncode(Name) + "\">" + HttpUtility.HtmlEncode(sData.ToString()) + "</TD>");
					}
					
				}
		
				
			}
			catch (Exception e)
			{
				
				// LogVals is parsed only when an error occurs, so a badly formed value matters
				// only on the failure path.
				g_CRLF = TextConstants.CRLF;
				g_LogSource = FileLogger.ParseLogValues(LogVals, LoggingConstants.EXTERNAL_LOGSOURCE);
				g_Client = FileLogger.ParseLogValues(LogVals, LoggingConstants.EXTERNAL_CLIENT);
				
				
				g_ErrMsg = "CLIENT: " + g_Client + g_CRLF + "MESSAGE: " + e.Message + g_CRLF + "SOURCE: " + e.Source + g_CRLF + "STACK_TRACE: " + e.StackTrace;
				FileLogger.WriteLog(g_ErrMsg, g_LogSource, LoggingConstants.ERROR_LOG);
			}
		}
	}
}
