/*
 * Looks up CSS values for an application and page through the theme stored procedure. It returns
 * only the entries whose item name appears in a caret-separated list. Before the query it points
 * configuration at configPath and resets the shared connection string, and that change affects
 * later DataFunctions callers.
 */
using System;
using System.Collections;

using DaltaRia.Framework.Common.Data;
using DaltaRia.Framework.Common.Configuration;
using System.Data.SqlClient;

namespace DaltaRia.Framework.Common.UserInterface
{
	/// <summary>
	/// Summary description for ThemeManager.
	/// </summary>
	public class ThemeManager
	{
		public ThemeManager()
		{
		}


		public static Hashtable SetupCSS(string CSSItemList, string CSSPage, string CSSApp, string configPath)
		{
			
			Int32 i = 0;
			Hashtable hashCSS = new Hashtable();
			string[] CSSItems;
			string sSproc = "";
			
			
			ConfigurationSettings.AlternateDirectory = configPath;
			DataFunctions.ConnectionString = ConfigurationSettings.AppSettings["DaltaRia_Common.Data.ConnectionString"];
			

			CSSItems = CSSItemList.Split('^');
			
			sSproc = "sproc_Theme_Get_CSS_Items  @AppName='" + (CSSApp ?? "").Replace("'", "''") + "', @PageName='" + (CSSPage ?? "").Replace("'", "''") + "'";
			SqlDataReader SQLRdr = DataFunctions.GetDataSet(sSproc);

			while (SQLRdr.Read())
			{
				for (i = 0; i < CSSItems.Length; i++)
				{
					// Names match case-sensitively. If the procedure returns the same listed name
					// twice, Hashtable.Add throws and the reader stays open.
					if (CSSItems[i] == SQLRdr.GetValue(0).ToString())
					{
						hashCSS.Add(CSSItems[i], SQLRdr.GetValue(1).ToString());
						
					}
				}
				
			}
			SQLRdr.Close();
			
			return hashCSS;

			
		}
		
	}
}
