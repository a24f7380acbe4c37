/*
 * The logging contract that the XML parser writes its failures through. LoggerFactory hands out
 * the implementation named by a LoggerImpType.
 */
using System;

namespace DaltaRia.Framework.Core.Logger
{
	public enum LogType
	{
		LOG_ERROR
	}

	/// <summary>
	/// Writes one entry from a source and a message, with the exception that caused it.
	/// </summary>
	public interface ILogger
	{
		void log(LogType type, string source, string message, ref Exception err);
	}
}
