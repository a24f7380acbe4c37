/*
 * Application switches that the host sets at its start.
 */
namespace DaltaRia.Framework.Common.Constants
{
	public class AppConstants
	{
		// When on, the XML tag loader writes each key and value it loads to the event log.
		public static bool SPEnableDebugging = false;
	}
}
