using System;
using System.Diagnostics;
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
	}
}
