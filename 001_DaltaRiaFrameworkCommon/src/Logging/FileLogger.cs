/*
 * Splits "^"-separated log descriptors and writes messages to the Windows event log. Error
 * handlers elsewhere pass a descriptor such as "source^client" to ParseLogValues to get the event
 * source and client name, then pass the finished message to WriteLog. WriteLog registers the
 * source if needed, picks the entry type from the LoggingConstants log type, and swallows any
 * failure of its own.
 */
using System;
using System.Diagnostics;
using DaltaRia.Framework.Common.Constants;
using DaltaRia.Framework.Core.Logger;

namespace DaltaRia.Framework.Common.Logging
{
	/// <summary>
	/// Event Logger provides a class to write errors & warnings to the 
	/// machines Event Log.
	/// </summary>
	public class FileLogger : ILogger
	{
        //********************************************************************
        // Objective:  ILogger entry, written as an error under the given source
        public void log(LogType type, string source, string message, ref Exception err)
        {
            WriteLog(message, source, LoggingConstants.ERROR_LOG);
        }

        //********************************************************************
        //Token Parsing
        //***********
        public static string ParseLogValues(string LogValues, int Type)
        {
            // Split always returns at least one element, so index 0 is safe;
            // "VIEWER_CRIMES^client" gives segment 0 "VIEWER_CRIMES", segment 1 "client" and
            // segment 2 "". A null LogValues throws here, and nothing in this method catches it.
            string[] sLogValues     = LogValues.Split('^');
            string sResult          = "";

            switch (Type)
            {
                //******
                //[0] = EXTERNAL_LOGSOURCE, [1] = EXTERNAL_CLIENT, [2] = EXTERNAL_MISCELLANEOUS
                case LoggingConstants.EXTERNAL_LOGSOURCE:
                    sResult = sLogValues[0];
                    break;

                case LoggingConstants.EXTERNAL_CLIENT:
                    // Segments that are absent give an empty string rather than an exception.
                    if (sLogValues.Length > 1)
                        sResult = sLogValues[1];
                    break;

                case LoggingConstants.EXTERNAL_MISCELLANEOUS:
                    if (sLogValues.Length > 2)
                        sResult = sLogValues[2];
                    break;

                default:
                    sResult = "";
                    break;
            }//end switch
            return sResult;
        }
        //********************************************************************
        // Objective:  Prep link & write to log depending on log type
        public static void WriteLog(string ErrMsg, string LogSource, int LogType)
        {
            //****************
            try
            {
                //write entry containing the value of the ErrMsg argument to the application event log
                // Verify that it exists, if not then create it.
                if (!EventLog.SourceExists(LogSource))
                    EventLog.CreateEventSource(LogSource, LoggingConstants.LOGFILE_NAME);

                // A source not yet registered is registered under LOGFILE_NAME. Creating a source
                // needs administrative rights, and any failure there jumps straight to the catch.
                EventLog myEvtLog       = new EventLog();
                myEvtLog.Source         = LogSource;

                // The email types are written to the event log in the same way as the log types;
                // only the entry type changes, and an unknown code is written as an error.
                switch (LogType)
                {
                    case LoggingConstants.ERROR_LOG:
                        myEvtLog.WriteEntry(ErrMsg, EventLogEntryType.Error);
                        break;

                    case LoggingConstants.ERROR_EMAIL:
                        myEvtLog.WriteEntry(ErrMsg, EventLogEntryType.Error);
                        break;

                    case LoggingConstants.WARNING_LOG:
                        myEvtLog.WriteEntry(ErrMsg, EventLogEntryType.Warning);
                        break;

                    case LoggingConstants.WARNING_EMAIL:
                        myEvtLog.WriteEntry(ErrMsg, EventLogEntryType.Warning);
                        break;

                    case LoggingConstants.INFO_LOG:
                        myEvtLog.WriteEntry(ErrMsg, EventLogEntryType.Information);
                        break;

                    case LoggingConstants.INFO_EMAIL:
                        myEvtLog.WriteEntry(ErrMsg, EventLogEntryType.Information);
                        break;

                    default: //assume an Error to be written
                        myEvtLog.WriteEntry(ErrMsg, EventLogEntryType.Error);
                        break;
                }//end switch
                myEvtLog.Close();
            }//end try
            catch (Exception e)
            {
                // Every failure in the try ends here and goes no further, so WriteLog never throws
                // back into the callers' catch blocks.
                string msgErr = e.Message;
            }
        }
	}
}
