using System;
using System.Diagnostics;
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
			EventLogEntryCollection entries = new EventLog(LoggingConstants.LOGFILE_NAME).Entries;
			for (int i = entries.Count - 1; i >= 0; i--)
			{
				try
				{
					if (entries[i].Message.Contains(text))
						return entries[i];
				}
				catch (ArgumentOutOfRangeException)
				{
					// Mono can't read back an entry whose source holds a line break.
				}
			}
			return null;
		}
	}
}
