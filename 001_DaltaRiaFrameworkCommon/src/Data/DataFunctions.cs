/*
 * Holds one process-wide connection string used to run SQL text and hand back an open
 * SqlDataReader, plus ColumnDataReader, which wraps such a reader and reads columns by name.
 * ConnectionString must be set before GetDataSet is called. Because it is static, setting it, as
 * DataCache.LookupCache does, changes it for every caller.
 */
using System;
using System.Data;
using System.Data.SqlClient;

namespace DaltaRia.Framework.Common.Data
{
	/// <summary>
	/// Summary description for DataFunctions.
	/// </summary>
	/// 
	public class DataFunctions 
	{
		//******************************
		//Internal Variables
		static private string m_ConnectionString = "";

		//*******************************************************************
		//Objective:	Connectionstring property
		public static string ConnectionString
		{
			get{ return m_ConnectionString; }
			set{  m_ConnectionString = value; }
		}

		//*******************************************************************
		//Objective:	Opens a connection and returns a reader over the
		//				results of the given SQL text.
		public static SqlDataReader GetDataSet(string SQLText)
		{
			//Variables
			SqlConnection objConn = new SqlConnection(m_ConnectionString);
			SqlCommand objCmd	  = new SqlCommand(SQLText, objConn);

			//RecordSet
			objConn.Open();
			// The connection stays open while the reader is in use, and the reader is the only
			// object returned to the caller: closing it closes the connection.
			SqlDataReader reader  = objCmd.ExecuteReader(CommandBehavior.CloseConnection);
			
			return reader;
		}
	}

	/// <summary>
	/// Provides method to extract column data from datarows
	/// </summary>
	public sealed class ColumnDataReader 
	{ 
		DateTime     defaultDate; 
		SqlDataReader   reader;

		public ColumnDataReader(SqlDataReader reader) 
		{ 
			// The date that GetDateTime returns for a database null.
			defaultDate     = DateTime.MinValue;
			this.reader     = reader;
		}

		public int GetInt32(string column) 
		{ 
			// Every getter finds the column by name, so an unknown name throws, and it returns a
			// fixed default for a database null: 0, false, null or DateTime.MinValue.
			int val = (reader.IsDBNull(reader.GetOrdinal(column))) ? 0 : (int)reader[column];
			return val;
		}

		public Int16 GetInt16(string column) 
		{ 
			// The cast unboxes the value, so the column must hold exactly that .NET type; a 32-bit
			// int column throws here.
			Int16 val = (reader.IsDBNull(reader.GetOrdinal(column))) ? (Int16)0 : (Int16)reader[column];
			return val;
		}

		public float GetFloat(string column) 
		{ 
			// The value goes through its text form, so any numeric column type works: a decimal
			// 2.5 becomes "2.5" and then 2.5f, parsed with the current culture.
			float val = (reader.IsDBNull(reader.GetOrdinal(column))) ? 0 : float.Parse(reader[column].ToString());
			return val;
		}

		public bool GetBoolean(string column) 
		{ 
			bool val = (reader.IsDBNull(reader.GetOrdinal(column))) ? false : (bool)reader[column];
			return val;
		}

		public string GetString(string column) 
		{ 
			string val = (reader.IsDBNull(reader.GetOrdinal(column))) ? null : reader[column].ToString();
			return val;
		}

		public System.DateTime GetDateTime(string column) 
		{ 
			System.DateTime val = (reader.IsDBNull(reader.GetOrdinal(column))) ? defaultDate : (System.DateTime)reader[column];
			return val;
		}

		public bool Read()
		{
			// Must be called once before the first row's columns can be read.
			return reader.Read();
		}									 
	}
}
