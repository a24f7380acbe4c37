/*
 * Checks the event-log writing: the logger that LoggerFactory gives for FILE_LOGGER,
 * FileLogger.WriteLog for each log type, and the helpers that cut a caret-separated source string
 * and name a log source. Each message carries a new Guid. EventLogEntries.Find scans back from the
 * newest entry, so it matches this run's entry and not one left by an earlier run.
 */
using System;
using System.Diagnostics;
using DaltaRia.Framework.Common.Constants;
using DaltaRia.Framework.Common.Logging;
using DaltaRia.Framework.Core.Logger;
using Xunit;

namespace DaltaRia.Framework.Common.Tests
{
	public class LoggingTests
	{
		[Fact]
		public void CoreLoggerWritesAnErrorEntryThroughFileLogger()
		{
			string message = "core logger " + Guid.NewGuid();
			Exception err = new InvalidOperationException(message);

			LoggerFactory.getLogger(LoggerImpType.FILE_LOGGER).log(LogType.LOG_ERROR, "CoreLoggerTest", message, ref err);

			EventLogEntry entry = EventLogEntries.Find(message);
			Assert.NotNull(entry);
			Assert.Equal("CoreLoggerTest", entry.Source);
			Assert.Equal(EventLogEntryType.Error, entry.EntryType);
		}
	
		/// <summary>
		/// The last case expects a log type outside the named constants to be written as an error.
		/// </summary>
		[Theory]
		[InlineData(LoggingConstants.ERROR_LOG, EventLogEntryType.Error)]
		[InlineData(LoggingConstants.WARNING_EMAIL, EventLogEntryType.Warning)]
		[InlineData(LoggingConstants.INFO_LOG, EventLogEntryType.Information)]
		[InlineData(99, EventLogEntryType.Error)]
		public void WriteLogRegistersTheSourceUnderTheLogWithTheTypeOfItsLogType(int logType, EventLogEntryType expected)
		{
			// Each case makes its own source name from the first caret segment, which includes the
			// log type. The test then expects WriteLog to have registered that source under
			// LOGFILE_NAME.
			string source = FileLogger.ParseLogValues("WriteLogTest" + logType + "^client^misc", LoggingConstants.EXTERNAL_LOGSOURCE);
			string message = "entry " + Guid.NewGuid();

			FileLogger.WriteLog(message, source, logType);

			Assert.Equal(LoggingConstants.LOGFILE_NAME, EventLog.LogNameFromSourceName(source, "."));
			EventLogEntry entry = EventLogEntries.Find(message);
			Assert.Equal(source, entry.Source);
			Assert.Equal(expected, entry.EntryType);
		}

		[Fact]
		public void ParseLogValuesGivesEachSegmentAndEmptyForAMissingOne()
		{
			Assert.Equal("VIEWER_CRIMES", FileLogger.ParseLogValues("VIEWER_CRIMES^client^misc", LoggingConstants.EXTERNAL_LOGSOURCE));
			Assert.Equal("client", FileLogger.ParseLogValues("VIEWER_CRIMES^client^misc", LoggingConstants.EXTERNAL_CLIENT));
			Assert.Equal("misc", FileLogger.ParseLogValues("VIEWER_CRIMES^client^misc", LoggingConstants.EXTERNAL_MISCELLANEOUS));
			Assert.Equal("", FileLogger.ParseLogValues("VIEWER_CRIMES", LoggingConstants.EXTERNAL_CLIENT));
			// Index 7 lies past the three segments and gives empty, like a segment that is absent.
			Assert.Equal("", FileLogger.ParseLogValues("VIEWER_CRIMES^client^misc", 7));
		}

		[Fact]
		public void LogSourceValuesNameTheSourceAndFallBackToUntagged()
		{
			Assert.Equal("VIEWER_ENTERPRISE", LoggingConstants.getLogSource_Values(LoggingConstants.eLogSource.VIEWER_ENTERPRISE));
			Assert.Equal("APP_DOCIMPORT", LoggingConstants.getLogSource_Values(LoggingConstants.eLogSource.APP_DOCIMPORT));
			Assert.Equal("VIEWER_UNTAGGED", LoggingConstants.getLogSource_Values((LoggingConstants.eLogSource)99));
		}
	}
}
