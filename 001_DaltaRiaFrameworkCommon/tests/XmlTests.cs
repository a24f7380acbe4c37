/*
 * Checks GPXMLParser against small XML files written to the temp folder. It covers searching for
 * the value under a key, loading every key and value of one tag, and logging a file that can't be
 * read. Elements carry their key and value in the XMLKey and XMLValue attributes.
 */
using System;
using System.Collections;
using System.IO;
using DaltaRia.Framework.Common.Constants;
using DaltaRia.Framework.Common.XML;
using Xunit;

namespace DaltaRia.Framework.Common.Tests
{
	public class XmlTests
	{
		// Self-closing and open elements alike, under a root, then an element of another tag.
		const string Settings =
			"<settings>" +
			"<item XMLKey=\"Theme\" XMLValue=\"blue\"/>" +
			"<item XMLKey=\"Size\" XMLValue=\"10\"></item>" +
			"<entry XMLKey=\"logo\" XMLValue=\"file\" file=\"logo.png\"/>" +
			"</settings>";

		static string WriteXml(string xml)
		{
			string file = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName() + ".xml");
			File.WriteAllText(file, xml);
			return file;
		}

		[Fact]
		public void SearchGivesTheValueOfTheFirstElementOfTheTagWhoseKeyMatches()
		{
			string file = WriteXml(Settings);

			// Both the tag and the key are matched without regard to case. logo sits on an entry
			// element, so it is not found under item.
			Assert.Equal("blue", GPXMLParser.XMLParserSearch(file, "item", "theme"));
			Assert.Equal("10", GPXMLParser.XMLParserSearch(file, "ITEM", "Size"));
			Assert.Equal("", GPXMLParser.XMLParserSearch(file, "item", "logo"));
		}

		[Fact]
		public void LoadGivesEachKeyAndValueOfTheRunOfElements()
		{
			Hashtable loaded = new Hashtable();

			GPXMLParser.XMLParserLoad(WriteXml(Settings), "item", ref loaded);

			Assert.Equal(2, loaded.Count);
			Assert.Equal("blue", loaded["Theme"]);
			Assert.Equal("10", loaded["Size"]);
		}

		[Fact]
		public void SearchWithNoTagFindsTheAttributeByNameAndTakesTheOneThatXMLValueNames()
		{
			string file = WriteXml(Settings);

			// With no tag, FILE is expected to give logo.png, the file attribute's value, whatever
			// the case. logo, which appears only as a key, gives empty.
			Assert.Equal("logo.png", GPXMLParser.XMLParserSearch(file, "", "FILE"));
			Assert.Equal("", GPXMLParser.XMLParserSearch(file, "", "logo"));
		}

		[Fact]
		public void AFileThatCannotBeReadGivesNothingAndIsLogged()
		{
			string missing = Path.Combine(Path.GetTempPath(), Guid.NewGuid() + ".xml");
			Hashtable loaded = new Hashtable();

			Assert.Equal("", GPXMLParser.XMLParserSearch(missing, "item", "Theme"));
			Assert.Equal("", GPXMLParser.XMLParserLoad(missing, "item", ref loaded));
			Assert.Empty(loaded);
			// The error entry is found by the file's name, so the logged message has to include
			// it.
			Assert.Equal(System.Diagnostics.EventLogEntryType.Error, EventLogEntries.Find(Path.GetFileName(missing)).EntryType);
		}

		[Fact]
		public void WithDebuggingOnEachLoadedPairIsWritten()
		{
			Hashtable loaded = new Hashtable();
			// The switch is static, so it is put back in finally for the tests that follow.
			AppConstants.SPEnableDebugging = true;
			try
			{
				GPXMLParser.XMLParserLoad(WriteXml("<a><b XMLKey=\"k\" XMLValue=\"v\"/></a>"), "b", ref loaded);
			}
			finally
			{
				AppConstants.SPEnableDebugging = false;
			}

			// The pair goes into the source name, which is registered under the log as it is written.
			Assert.Equal(LoggingConstants.LOGFILE_NAME, System.Diagnostics.EventLog.LogNameFromSourceName("End of File...End of File...\nk-->v", "."));
		}
	}
}
