using System.Diagnostics;
using System.Linq;
using DaltaRia.Framework.Common.Constants;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace DaltaRia.Framework.Common.Tests
{
	/// <summary>
	/// Reads back what the code wrote to the event log (kept in files under MONO_EVENTLOG_TYPE).
	/// </summary>
	static class EventLogEntries
	{
		public static EventLogEntry Find(string text)
		{
			return new EventLog(LoggingConstants.LOGFILE_NAME).Entries.Cast<EventLogEntry>()
				.LastOrDefault(e => e.Message.Contains(text));
		}
	}
}
