/*
 * Logging codes and names shared by the logging and error-handling code. The log types 1 to 6 are
 * the LogType values FileLogger.WriteLog switches on, the EXTERNAL values 0 to 2 are the segment
 * positions FileLogger.ParseLogValues reads from a "^"-separated string, and LOGFILE_NAME is the
 * event log that sources are registered under. getLogSource_Values turns an eLogSource member into
 * its event-source string.
 */
namespace DaltaRia.Framework.Common.Constants
{
	/// <summary>
	/// Specifics all of the Logging Constants used.
	/// </summary>
	public class LoggingConstants
	{
        //log types
        public const int ERROR_LOG     = 1;
        public const int ERROR_EMAIL   = 2;
        public const int WARNING_LOG   = 3;
        public const int WARNING_EMAIL = 4;
        public const int INFO_LOG      = 5;
        public const int INFO_EMAIL    = 6;

        //external log info
        public const int EXTERNAL_LOGSOURCE    = 0;
        public const int EXTERNAL_CLIENT       = 1;
        public const int EXTERNAL_MISCELLANEOUS= 2;

        /// <summary>
        /// WriteLog checks for and registers sources against this event log name.
        /// </summary>
        public static readonly string LOGFILE_NAME              = "DaltaRia.Net Event Monitoring";

        //viewer log values
        public static readonly string LOGSOURCE_VIEWER_UNTAGGED = "VIEWER_UNTAGGED";
        public static readonly string LOGSOURCE_VIEWER_CRIMES   = "VIEWER_CRIMES";
        public static readonly string LOGSOURCE_VIEWER_ECONDEV  = "VIEWER_ECONDEV";
        public static readonly string LOGSOURCE_VIEWER_PROFESSIONAL = "VIEWER_PROFESSIONAL";
        public static readonly string LOGSOURCE_VIEWER_ENTERPRISE   = "VIEWER_ENTERPRISE";
        public static readonly string LOGSOURCE_VIEWER_PORTAL       = "VIEWER_PORTAL";
        public static readonly string LOGSOURCE_APP_DOCIMPORT       = "APP_DOCIMPORT";

        /// <summary>
        /// Maps the enum to the matching LOGSOURCE string; each enum member has the same name as
        /// the string it maps to.
        /// </summary>
        public static string getLogSource_Values(eLogSource eLogSrc)
        {
            switch (eLogSrc)
            {
                case eLogSource.APP_DOCIMPORT:
                    return LOGSOURCE_APP_DOCIMPORT;
                case eLogSource.VIEWER_CRIMES:
                    return LOGSOURCE_VIEWER_CRIMES;
                case eLogSource.VIEWER_ECONDEV:
                    return LOGSOURCE_VIEWER_ECONDEV;
                case eLogSource.VIEWER_ENTERPRISE:
                    return LOGSOURCE_VIEWER_ENTERPRISE;
                case eLogSource.VIEWER_PROFESSIONAL:
                    return LOGSOURCE_VIEWER_PROFESSIONAL;
                case eLogSource.VIEWER_PORTAL:
                    return LOGSOURCE_VIEWER_PORTAL;
                // Any value without its own case, including an integer cast to eLogSource that is
                // outside 0 to 6, gives VIEWER_UNTAGGED.
                default: //NONE
                    return LOGSOURCE_VIEWER_UNTAGGED;
            }
        }
        /// <summary>
        /// The numbers run 0 to 6 in the same order as the LOGSOURCE strings above.
        /// </summary>
        public enum eLogSource
        {
            VIEWER_UNTAGGED = 0,
            VIEWER_CRIMES = 1,
            VIEWER_ECONDEV = 2,
            VIEWER_PROFESSIONAL = 3,
            VIEWER_ENTERPRISE = 4,
            VIEWER_PORTAL = 5,
            APP_DOCIMPORT = 6
        };

		public LoggingConstants()
		{
		}
	}
}
