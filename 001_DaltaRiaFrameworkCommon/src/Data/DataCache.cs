/*
 * Loads the result of a SQL query into the ASP.NET application cache as a DataView, only when no
 * entry exists yet under the given name. The method returns nothing; callers read the view back
 * from the cache under the same name. The loading step sets DataFunctions' process-wide connection
 * string as a side effect.
 */
using System;                           //
using System.Web.Caching;               //
using System.Data;                      // DataSet, DataTable, DataRow, DataView
using System.Data.SqlClient;            // SqlConnection, SqlDataAdapter

namespace DaltaRia.Framework.Common.Data
{
    /// <summary>
    /// Caches lookup query results in the application cache.
    /// </summary>
    public class DataCache
    {
        public static void LookupCache(ref Cache AppCache, string CacheName, string SQLQuery, string ConnString)
        {
            //verify cache requirement
            DataView myDataView = (DataView)AppCache.Get(CacheName);

            //check to see if a value exists in the cache
            if (myDataView == null)
            {
                //lock the app caching resources
                lock(AppCache)
                {
                    // Get a DataView from the data source. 
                    DataFunctions.ConnectionString = ConnString;
                    DataFunctions.GetDataSet(SQLQuery).Close();

                    SqlConnection myConnection = new SqlConnection(DataFunctions.ConnectionString);
                    SqlDataAdapter myAdapter = new SqlDataAdapter(SQLQuery, myConnection);
                    DataSet myDataSet = new DataSet();

                    // Fill opens and closes the adapter's connection itself, and the results are
                    // stored in a table named GPCacheTable.
                    myAdapter.Fill(myDataSet, "GPCacheTable"); // Fill the DataSet with the query results.

                    //create a sorted & selectable view of any datasource
	                myDataView = new DataView(myDataSet.Tables["GPCacheTable"]);

                    // Add the DataView to the Cache. 
                    AppCache.Insert(CacheName, myDataView, null, DateTime.MaxValue, new TimeSpan(1, 0, 0, 0));
                }
            }
        }
    }//end DataCache class
}
