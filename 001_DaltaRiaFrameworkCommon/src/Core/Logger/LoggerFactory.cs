using DaltaRia.Framework.Common.Logging;

namespace DaltaRia.Framework.Core.Logger
{
	public enum LoggerImpType
	{
		FILE_LOGGER
	}

	/// <summary>
	/// Hands out the logger for an implementation type; FILE_LOGGER is the event log writer.
	/// </summary>
	public class LoggerFactory
	{
		public static ILogger getLogger(LoggerImpType impType)
		{
			return new FileLogger();
		}
	}
}
