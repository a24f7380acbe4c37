/*
 * Runs the data, cache and HTML helpers against the SQL server that test.sh starts, reached
 * through System.Data.SqlClient. Each table gets a Guid in its name, so runs don't share rows.
 * Some tests point at PoolOfOne, whose single pooled connection shows that a connection is given
 * back: an open that has to wait for it fails after two seconds.
 */
using System;
using System.Collections;
using System.Data;
using System.Data.SqlClient;
using System.IO;
using System.Text;
using System.Web;
using System.Web.Caching;
using DaltaRia.Framework.Common.Data;
using DaltaRia.Framework.Common.UserInterface;
using Xunit;

namespace DaltaRia.Framework.Common.Tests
{
	/// <summary>
	/// Against the SQL Server stand-in that test.sh starts (port in SQLSERVER_STANDIN_PORT).
	/// </summary>
	public class SqlTests
	{
		/// <summary>
		/// 14330 is also the port the stub server takes when the variable is unset.
		/// </summary>
		static readonly string ConnectionString = "Data Source=127.0.0.1," +
			(Environment.GetEnvironmentVariable("SQLSERVER_STANDIN_PORT") ?? "14330") + ";User ID=sa;Password=standin";

		// A pool of one connection: a connection that is not given back makes the next open time out.
		static readonly string PoolOfOne = ConnectionString + ";Max Pool Size=1;Connect Timeout=2";

		/// <summary>
		/// Column and row text is pasted into the SQL as given, so each row is a comma-separated
		/// list of SQL literals.
		/// </summary>
		static string NewTable(string columns, params string[] rows)
		{
			string table = "t" + Guid.NewGuid().ToString("N");
			using (SqlConnection connection = new SqlConnection(ConnectionString))
			{
				connection.Open();
				new SqlCommand("CREATE TABLE " + table + " (" + columns + ")", connection).ExecuteNonQuery();
				foreach (string row in rows)
					new SqlCommand("INSERT INTO " + table + " VALUES (" + row + ")", connection).ExecuteNonQuery();
			}
			return table;
		}

		[Fact]
		public void GetDataSetRowsReadThroughColumnDataReaderTypedAndWithDefaultsForNull()
		{
			// The second row is all NULL, so the reader's default for each type can be checked.
			string table = NewTable("id int, beat smallint, score float, closed bit, reported datetime, address nvarchar(50)",
				"1, 12, 2.5, 1, '2026-03-04 05:06:07', '100 Main St'", "2, NULL, NULL, NULL, NULL, NULL");
			DataFunctions.ConnectionString = ConnectionString;

			ColumnDataReader reader = new ColumnDataReader(DataFunctions.GetDataSet("SELECT * FROM " + table + " ORDER BY id"));

			Assert.True(reader.Read());
			Assert.Equal(1, reader.GetInt32("id"));
			Assert.Equal((short)12, reader.GetInt16("beat"));
			Assert.Equal(2.5f, reader.GetFloat("score"));
			Assert.True(reader.GetBoolean("closed"));
			Assert.Equal(new DateTime(2026, 3, 4, 5, 6, 7), reader.GetDateTime("reported"));
			Assert.Equal("100 Main St", reader.GetString("address"));
			Assert.True(reader.Read());
			Assert.Equal((short)0, reader.GetInt16("beat"));
			Assert.Equal(0f, reader.GetFloat("score"));
			Assert.False(reader.GetBoolean("closed"));
			Assert.Equal(DateTime.MinValue, reader.GetDateTime("reported"));
			Assert.Null(reader.GetString("address"));
			Assert.Throws<IndexOutOfRangeException>(() => reader.GetString("officer"));
			Assert.False(reader.Read());

			// Closing the reader gives its connection back.
			DataFunctions.ConnectionString = PoolOfOne;
			// Two GetDataSet calls on a pool of one: the second can only open if Close on the
			// first gave its connection back.
			for (int i = 0; i < 2; i++)
				DataFunctions.GetDataSet("SELECT id FROM " + table).Close();
		}

		[Fact]
		public void LookupCacheKeepsTheViewUnderItsNameAndLeavesItInPlace()
		{
			string table = NewTable("code int, name nvarchar(20)", "1, 'Assault'", "2, 'Theft'");
			string name = "lookup " + table;
			Cache cache = HttpRuntime.Cache;

			// The first load uses PoolOfOne. The second uses the plain string and comes after a
			// third row is added, yet the test expects the same two-row view. An entry already
			// held under the name is therefore kept, not reloaded.
			DataCache.LookupCache(ref cache, name, "SELECT code, name FROM " + table, PoolOfOne);
			DataView view = (DataView)cache.Get(name);
			NewTableRow(table, "3, 'Arson'");
			DataCache.LookupCache(ref cache, name, "SELECT code, name FROM " + table, ConnectionString);

			Assert.Same(view, cache.Get(name));
			Assert.Equal(2, view.Count);
			Assert.Equal("Theft", view[1]["name"]);
		}

		static void NewTableRow(string table, string row)
		{
			using (SqlConnection connection = new SqlConnection(ConnectionString))
			{
				connection.Open();
				new SqlCommand("INSERT INTO " + table + " VALUES (" + row + ")", connection).ExecuteNonQuery();
			}
		}

		[Fact]
		public void CheckboxListMakesACellARowWithTheSelectedOneCheckedAndLogsABadFieldList()
		{
			string table = NewTable("CRIME_TYPE nvarchar(20)", "'Assault'", "'Theft'", "'<b>&Co'");
			DataFunctions.ConnectionString = ConnectionString;
			StringBuilder html = new StringBuilder();

			// The expected HTML has one cell per row. THEFT checks Theft whatever the case, and
			// the cell text is HTML-encoded.
			HTMLControlGenerator.CheckboxList(html, "types", "THEFT", "chk", DataFunctions.GetDataSet("SELECT CRIME_TYPE FROM " + table), "CRIME_TYPE^CRIME_TYPE", "CheckboxTests^client");

			Assert.Equal(
				"<TD><input type=\"checkbox\" class=\"chk\" id=\"id_types\"  name=\"types\">Assault</TD>" +
				"<TD><input checked type=\"checkbox\" class=\"chk\" id=\"id_types\"  name=\"types\">Theft</TD>" +
				"<TD><input type=\"checkbox\" class=\"chk\" id=\"id_types\"  name=\"types\">&lt;b&gt;&amp;Co</TD>", html.ToString());

			string client = "client " + Guid.NewGuid();
			// A field list with no caret is expected to be logged under the part of the source
			// before the caret.
			HTMLControlGenerator.CheckboxList(new StringBuilder(), "types", "", "chk", DataFunctions.GetDataSet("SELECT CRIME_TYPE FROM " + table), "CRIME_TYPE", "CheckboxTests^" + client);
			Assert.Equal("CheckboxTests", EventLogEntries.Find("CLIENT: " + client).Source);
		}

		[Fact]
		public void SetupCSSGivesTheCssFileOfEachItemAskedForFromTheThemeTable()
		{
			// Theme_CSS_Items is not made here and keeps its rows between runs. A Guid in the
			// application name keeps this run's rows apart.
			string app = "Viewer" + Guid.NewGuid().ToString("N");
			using (SqlConnection connection = new SqlConnection(ConnectionString))
			{
				connection.Open();
				foreach (string row in new[] { "'home', 'header', 'css/header.css'", "'home', 'menu', 'css/menu.css'", "'home', 'footer', 'css/footer.css'", "'map', 'header', 'css/map.css'" })
					new SqlCommand("INSERT INTO Theme_CSS_Items VALUES ('" + app + "', " + row + ")", connection).ExecuteNonQuery();
			}
			string folder = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())).FullName;
			// SetupCSS is expected to take its connection string from this web.config, under
			// DaltaRia_Common.Data.ConnectionString.
			File.WriteAllText(Path.Combine(folder, "web.config"), "<configuration><appSettings><add key=\"DaltaRia_Common.Data.ConnectionString\" value=\"" + PoolOfOne + "\"/></appSettings></configuration>");

			Hashtable css = ThemeManager.SetupCSS("header^menu^sidebar", "home", app, folder);

			// Of header, menu and sidebar, only the two with rows for home come back. Sidebar has
			// no row, and footer and the map rows are not asked for.
			Assert.Equal(2, css.Count);
			Assert.Equal("css/header.css", css["header"]);
			Assert.Equal("css/menu.css", css["menu"]);
			// A second call on the pool of one gives the same table, so the first call did not
			// keep its connection.
			Assert.Equal(css, ThemeManager.SetupCSS("header^menu^sidebar", "home", app, folder));
		}
	}
}
