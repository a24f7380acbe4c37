/*
 * Reads the first two values under a local-machine registry key and returns them joined by a
 * hyphen, and separately opens a key for writing and sets a value named Domain on it. Both methods
 * share static fields, so the key handle and the two read values are common to all instances and
 * all calls; the handle is closed before each method returns. Failures are formatted, written
 * through FileLogger under the crimes viewer source, and echoed to the console.
 */
using System;
using Microsoft.Win32;
using DaltaRia.Framework.Common.Constants;
using DaltaRia.Framework.Common.Logging;

namespace DaltaRia.Framework.Common.Configuration
{
    public class RegEditor
    {
        protected static string g_ErrMsg = "";
        protected static string g_LogSource = "";
        protected static string g_Client = "";
        protected static string g_CRLF = "";
        protected static string g_LogValues = "";
        /// <summary>
        /// val0 and val1 keep the last values read; because they are static, a failed read returns
        /// whatever an earlier call or these initial values left behind.
        /// </summary>
        private static string val0 = "Guest";
        private static string val1 = "123456";
        private static RegistryKey regkey;
        
        public RegEditor()
        {
            
        }
        protected string ReadRegKey(string KeyPath)
        {
            try
            {
                regkey = Registry.LocalMachine.OpenSubKey(KeyPath);
                // Only the first two names from GetValueNames are read; a missing key (OpenSubKey
                // gives null) or a key with fewer than two values throws here and goes to the
                // catch, possibly after val0 has already been replaced.
                string[] keyNames = regkey.GetValueNames();
                // The string casts throw if a value is stored as a non-string type such as a
                // DWORD.
                val0 = (string)regkey.GetValue(keyNames[0]);
                val1 = (string)regkey.GetValue(keyNames[1]);
            }
            catch (Exception err)
            {
                //error log formatting
                g_CRLF = TextConstants.CRLF;
                g_ErrMsg = "CLIENT: " + g_Client + g_CRLF +
                           "MESSAGE: " + err.Message + g_CRLF +
                           "SOURCE: " + err.Source + g_CRLF +
                           "STACK_TRACE: " + err.StackTrace;

                //write to event log
                FileLogger.WriteLog(g_ErrMsg, LoggingConstants.LOGSOURCE_VIEWER_CRIMES, LoggingConstants.ERROR_LOG);
                System.Console.WriteLine(err.Message);
            }

            //release key & exit
            if (regkey != null) regkey.Close();
            regkey = null;
            // The char is appended as text, so values "alpha" and "beta" give "alpha-beta".
            return val0 + '-' + val1;
        }
        protected static bool EditKey(string KeyPath)
        {
            Boolean WriteAccess = true;
            Boolean Edited = false;

            try
            {
                //write operational data at subkey path
                regkey = Registry.LocalMachine.OpenSubKey(KeyPath, WriteAccess);
                string[] keyNames = regkey.GetValueNames();
                val0 = (string)regkey.GetValue(keyNames[0]);
                val1 = (string)regkey.GetValue(keyNames[1]);

                regkey.SetValue("Domain", "Workgroup");
                // Flush pushes the change to the registry store before the handle is dropped.
                Registry.LocalMachine.Flush();
                Edited = true;
            }
            catch (Exception err)
            {
                //error log formatting
                g_CRLF = TextConstants.CRLF;
                g_ErrMsg = "CLIENT: " + g_Client + g_CRLF +
                           "MESSAGE: " + err.Message + g_CRLF +
                           "SOURCE: " + err.Source + g_CRLF +
                           "STACK_TRACE: " + err.StackTrace;

                //write to event log
                FileLogger.WriteLog(g_ErrMsg, LoggingConstants.LOGSOURCE_VIEWER_CRIMES, LoggingConstants.ERROR_LOG);
                System.Console.WriteLine(err.Message);
            }

            //release key & exit
            if (regkey != null) regkey.Close();
            regkey = null;
            // False when the edit failed and was logged.
            return Edited;
        }
    }
}
