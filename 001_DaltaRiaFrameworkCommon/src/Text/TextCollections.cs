//****************
//Error Log Implementation
using System;
using System.Collections;
using DaltaRia.Framework.Common.Constants;
using DaltaRia.Framework.Common.Logging;

//****************

namespace DaltaRia.Framework.Common.Text
{
    /// <summary>
    /// Collection helpers used to parse delimited text into keys and values
    /// </summary>
    public class TextCollections
    {
        // error message & log location object declarations
        protected static string         g_ErrMsg        = "";
        /// <summary>
        /// Filled only when an exception is logged.
        /// </summary>
        protected static string         g_LogSource     = "";
        protected static string         g_Client        = "";
        protected static string         g_CRLF          = "";

        public TextCollections()
        {

        }
        //******************************************************
        /// <summary>
        /// Splits the delimited text into a hash table of key/value pairs.
        /// </summary>
        public static Hashtable PairedValues(char[] DelimPar, char[] DelimChd, string PairedVals, string LogVals)
        {
            // Each call fills a table of its own, so a table handed back earlier stays as it was.
            Hashtable hsPairedVals = new Hashtable();

            //variable error handling
            try
            {
                //pair(s) to be parsed into key & value:
                string[] sRunParse = PairedVals.Split(DelimPar);
                string[] sKeyValPair;
                string sKeyID       = "";
                string sVal         = "";

                //loop to setup hash results
                for (int i = 0; i < sRunParse.Length; i++)
                {
                    // With DelimPar '|' and DelimChd '=', "a=1|b=2|c" gives a to 1, b to 2 and c
                    // to "". Text after a second '=' is dropped, and an empty input or a trailing
                    // '|' adds the key "".
                    sKeyValPair = sRunParse[i].Split(DelimChd);
                    sKeyID = sKeyValPair[0];
                    if (sKeyValPair.Length > 1)
                        sVal = sKeyValPair[1];
                    else
                        sVal = "";

                    // Hashtable.Add throws on a repeated key, so the catch logs the error and the
                    // table keeps only the pairs added before the repeat. A null input fails at
                    // Split, so the table comes back empty.
                    hsPairedVals.Add(sKeyID, sVal);
                }
            }//end try
            catch (Exception err)
            {
                //error log formatting
                g_CRLF          = TextConstants.CRLF;
                // LogVals is read as "source^client" to pick the event source and the CLIENT line.
                g_LogSource     = FileLogger.ParseLogValues(LogVals, LoggingConstants.EXTERNAL_LOGSOURCE);
                g_Client        = FileLogger.ParseLogValues(LogVals, LoggingConstants.EXTERNAL_CLIENT);

                g_ErrMsg = "CLIENT: " + g_Client + g_CRLF +
                           "MESSAGE: " + err.Message + g_CRLF +
                           "SOURCE: " + err.Source + g_CRLF +
                           "STACK_TRACE: " + err.StackTrace;

                //write to event log
                FileLogger.WriteLog(g_ErrMsg, g_LogSource, LoggingConstants.ERROR_LOG);
            }//end catch
            return hsPairedVals; 
        }//end PairedValues()

        //******************************************************
        /// <summary>
        /// Splits the delimited text into key/value pairs and returns the sorted values.
        /// </summary>
        public static ArrayList ListValues(char[] DelimPar, char[] DelimChd, string ListVals, string LogVals)
        {
            Hashtable hsPairedVals = new Hashtable();
            ArrayList alJSVals = new ArrayList();

            //variable error handling
            try
            {
                //list(s) to be parsed to become value objects for page control(s):
                string[] sValParse  = ListVals.Split(DelimPar);
                string[] sKeyValPair;
                string sKeyID       = "";
                string sVal         = "";

                //load the entire list into hash table to sort unique list items off (if required)
                for (int i = 0; i < sValParse.Length; i++)
                {
                    // Each item is split the same way as in PairedValues, and repeated keys throw
                    // in the same way.
                    sKeyValPair = sValParse[i].Split(DelimChd);
                    sKeyID = sKeyValPair[0];
                    if (sKeyValPair.Length > 1)
                        sVal = sKeyValPair[1];
                    else
                        sVal = "";

                    hsPairedVals.Add(sKeyID, sVal);
                }

                //remove duplicates & setup array
                alJSVals = new ArrayList(hsPairedVals.Values);
                // Strings are sorted with the default comparer, so "k1=b|k2=a" gives ["a","b"].
                alJSVals.Sort();
            }//end try
            catch (Exception err)
            {
                //error log formatting
                g_CRLF          = TextConstants.CRLF;
                g_LogSource     = FileLogger.ParseLogValues(LogVals, LoggingConstants.EXTERNAL_LOGSOURCE);
                g_Client        = FileLogger.ParseLogValues(LogVals, LoggingConstants.EXTERNAL_CLIENT);

                g_ErrMsg = "CLIENT: " + g_Client + g_CRLF +
                           "MESSAGE: " + err.Message + g_CRLF +
                           "SOURCE: " + err.Source + g_CRLF +
                           "STACK_TRACE: " + err.StackTrace;

                //write to event log
                FileLogger.WriteLog(g_ErrMsg, g_LogSource, LoggingConstants.ERROR_LOG);
            }//end catch
            // After an exception the list is not built, so the caller gets an empty list.
            return alJSVals;
        }//end ListValues()

        //******************************************************
        /// <summary>
        /// Returns a sorted list of Key values based upon the reference Hash Table.
        /// </summary>
        public static ArrayList  SortHash(Hashtable sHashVals, string LogVals)
        {
            ArrayList alKeys = new ArrayList();

            //variable error handling
            try
            {
                // A null table makes the ArrayList constructor throw, which lands in the catch.
                alKeys = new ArrayList(sHashVals.Keys);
                // Keys must all be comparable with one another; for example, mixing int and string
                // keys makes Sort throw.
                alKeys.Sort();
            }//end try
            catch (Exception err)
            {
                //error log formatting
                g_CRLF          = TextConstants.CRLF;
                g_LogSource     = FileLogger.ParseLogValues(LogVals, LoggingConstants.EXTERNAL_LOGSOURCE);
                g_Client        = FileLogger.ParseLogValues(LogVals, LoggingConstants.EXTERNAL_CLIENT);

                g_ErrMsg = "CLIENT: " + g_Client + g_CRLF +
                           "MESSAGE: " + err.Message + g_CRLF +
                           "SOURCE: " + err.Source + g_CRLF +
                           "STACK_TRACE: " + err.StackTrace;

                //write to event log
                FileLogger.WriteLog(g_ErrMsg, g_LogSource, LoggingConstants.ERROR_LOG);
            }//end catch
            // A null table gives an empty list, and keys that can't be compared come back unsorted.
            return alKeys;
        }
    }//end TextCollections class
}
