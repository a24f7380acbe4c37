/*
 * Checks the text helpers: splitting delimited key/value text into tables and sorted lists, Left,
 * Right and Mid, the full timestamp, and reading a whole stream.
 */
using System;
using System.Collections;
using System.IO;
using DaltaRia.Framework.Common.Text;
using Xunit;

namespace DaltaRia.Framework.Common.Tests
{
	public class TextTests
	{
		static readonly char[] Pipe = { '|' };
		static readonly char[] Equal = { '=' };

		[Fact]
		public void PairedValuesSplitsPairsAndKeepsThoseBeforeARepeatedKey()
		{
			Hashtable pairs = TextCollections.PairedValues(Pipe, Equal, "a=1|b=2|c", "TextTests^client");
			Assert.Equal(3, pairs.Count);
			Assert.Equal("1", pairs["a"]);
			Assert.Equal("", pairs["c"]);

			// x repeats at the third pair. Only x=1 and y=2, read before it, are expected to stay,
			// and the repeat is logged.
			pairs = TextCollections.PairedValues(Pipe, Equal, "x=1|y=2|x=3|z=4", "TextTests^repeat " + Guid.NewGuid());
			Assert.Equal(2, pairs.Count);
			Assert.Equal("2", pairs["y"]);
			Assert.Equal("TextTests", EventLogEntries.Find("CLIENT: repeat").Source);

			// A table handed back earlier is not changed by a later call.
			Hashtable first = TextCollections.PairedValues(Pipe, Equal, "a=1", "TextTests^client");
			// The later call's result is dropped; the test only checks that first still holds its
			// one value.
			TextCollections.PairedValues(Pipe, Equal, "b=2", "TextTests^client");
			Assert.Equal("1", Assert.Single(first.Values));
		}

		[Fact]
		public void ListValuesAndSortHashGiveSortedValuesAndKeys()
		{
			Assert.Equal(new ArrayList { "a", "b", "c" }, TextCollections.ListValues(Pipe, Equal, "k1=c|k2=a|k3=b", "TextTests^client"));
			// A list that fails gives none of an earlier call's values.
			Assert.Empty(TextCollections.ListValues(Pipe, Equal, "k1=c|k1=a", "TextTests^client"));

			Hashtable table = new Hashtable { { "pear", 1 }, { "apple", 2 }, { "fig", 3 } };
			Assert.Equal(new ArrayList { "apple", "fig", "pear" }, TextCollections.SortHash(table, "TextTests^client"));
		}

		[Fact]
		public void SubstringsTakeFromTheLeftTheRightAndAZeroBasedIndex()
		{
			Assert.Equal("Dal", TextFunctions.Left("DaltaRia", 3));
			Assert.Equal("Ria", TextFunctions.Right("DaltaRia", 3));
			// Mid's start is zero-based. Index 3 of DaltaRia is the t, so two characters give
			// "ta".
			Assert.Equal("ta", TextFunctions.Mid("DaltaRia", 3, 2));
			Assert.Equal("aRia", TextFunctions.Mid("DaltaRia", 4));
			Assert.Throws<ArgumentOutOfRangeException>(() => TextFunctions.Right("007", 4));
		}

		[Fact]
		public void FullTimestampPadsEachPartToItsWidth()
		{
			// Worked example: 2024, 03, 05, 07, 08, 09 and 045 milliseconds, each zero-padded to
			// its width, join to 202403050708009045.
			Assert.Equal("202403050708009045", TimeFunctions.ConvertDateTimeToFullTimestamp(new DateTime(2024, 3, 5, 7, 8, 9, 45)));
		}

		[Fact]
		public void ReadAllReadsAStreamLongerThanTheFirstBuffer()
		{
			byte[] data = new byte[1000];
			new Random(5).NextBytes(data);

			// A 64-byte buffer makes the read span many buffers, and 1000 fits the data exactly.
			// An empty stream with a zero buffer gives an empty array.
			Assert.Equal(data, StreamingHelper.ReadAll(new MemoryStream(data), 64));
			Assert.Equal(data, StreamingHelper.ReadAll(new MemoryStream(data), 1000));
			Assert.Empty(StreamingHelper.ReadAll(new MemoryStream(), 0));
		}
	}
}
