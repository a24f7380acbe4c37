/*
 * Loads three machine-level environment variables into one static Hashtable and hands back either
 * the whole table or a single value looked up by key. Both overloads fill the same shared table,
 * so values loaded by one call stay there for every later call and for both overloads; each call
 * sets them again. When a variable can't be read, the exception is formatted into a
 * CLIENT/MESSAGE/SOURCE/STACK_TRACE text and written through FileLogger as an error entry.
 */
using System;
using System.Collections;
using System.Configuration;
using DaltaRia.Framework.Common.Constants;
using DaltaRia.Framework.Common.Logging;

namespace DaltaRia.Framework.Common.Configuration
{
	/// <summary>
	/// Provides collection settings (based on the establishment and verification of machine level environment variables) 
	/// for local configuration.
	/// </summary>
	public class EnvironmentSettings 
	{
		// internal error message & log location object declarations
        private static string g_ErrMsg     = "";
        private static string g_LogSource  = "";
        private static string g_Client     = "";
        private static string g_CRLF       = "";
        private static string g_LogVals    = "";

		// local environment declarations
		private static Hashtable hshEnvironment = new Hashtable();

		/// <summary>
		/// Returns the shared static table itself, not a copy, so a caller that changes it changes
		/// what every later caller sees.
		/// </summary>
		public static Hashtable DaltaRiaSettings(string LogVals)
		{
			try
			{
				// GetEnvironmentVariable returns null for an unset variable, and the ToString call
				// then throws; the variables added before the missing one stay in the table.
				hshEnvironment["DaltaRia_ConfigDir"] = Environment.GetEnvironmentVariable("DaltaRia_ConfigDir").ToString();
				hshEnvironment["DaltaRia_AuthKey"]	  = Environment.GetEnvironmentVariable("DaltaRia_AuthKey").ToString();
				hshEnvironment["DaltaRia_Client"]	  = Environment.GetEnvironmentVariable("DaltaRia_Client").ToString();
			}
			catch (Exception err)
			{   //error log formatting
                // The log text puts each field on its own line with CRLF.
                g_CRLF      = TextConstants.CRLF;
                g_LogSource = FileLogger.ParseLogValues(LogVals, LoggingConstants.EXTERNAL_LOGSOURCE);
                g_Client    = FileLogger.ParseLogValues(LogVals, LoggingConstants.EXTERNAL_CLIENT);

                g_ErrMsg = "CLIENT: " + g_Client + g_CRLF +
                           "MESSAGE: " + err.Message + g_CRLF +
                           "SOURCE: " + err.Source + g_CRLF +
                           "STACK_TRACE: " + err.StackTrace;

                //write to event log
                FileLogger.WriteLog(g_ErrMsg, g_LogSource, LoggingConstants.ERROR_LOG);
			}

			return hshEnvironment;
		}

		/// <summary>
		/// Loads the table in the same way, then looks up a single key in it.
		/// </summary>
		public static string DaltaRiaSettings(string Key, string LogVals)
		{
			try
			{
				hshEnvironment["DaltaRia_ConfigDir"] = Environment.GetEnvironmentVariable("DaltaRia_ConfigDir").ToString();
				hshEnvironment["DaltaRia_AuthKey"]	  = Environment.GetEnvironmentVariable("DaltaRia_AuthKey").ToString();
				hshEnvironment["DaltaRia_Client"]	  = Environment.GetEnvironmentVariable("DaltaRia_Client").ToString();
				
                hshEnvironment.ContainsKey(Key.ToString());
			}
			catch (Exception err)
			{   //error log formatting
                g_CRLF      = TextConstants.CRLF;
                // LogVals is expected as "source^client": segment 0 becomes the event log source
                // and segment 1 the CLIENT line.
                g_LogSource = FileLogger.ParseLogValues(LogVals, LoggingConstants.EXTERNAL_LOGSOURCE);
                g_Client    = FileLogger.ParseLogValues(LogVals, LoggingConstants.EXTERNAL_CLIENT);

                g_ErrMsg = "CLIENT: " + g_Client + g_CRLF +
                           "MESSAGE: " + err.Message + g_CRLF +
                           "SOURCE: " + err.Source + g_CRLF +
                           "STACK_TRACE: " + err.StackTrace;

                //write to event log
                FileLogger.WriteLog(g_ErrMsg, g_LogSource, LoggingConstants.ERROR_LOG);
			}

			// An unknown key gives null rather than an exception, so callers must check for null.
			if (hshEnvironment.ContainsKey(Key.ToString()))
                return hshEnvironment[Key].ToString();
			else
				return null;
		}
	}
}
