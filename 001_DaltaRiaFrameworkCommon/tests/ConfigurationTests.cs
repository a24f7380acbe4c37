/*
 * Checks that AppSettings reads configuration/appSettings/add entries from the web.config in
 * AlternateDirectory, which the test writes into a new temporary folder.
 */
using System.IO;
using DaltaRia.Framework.Common.Configuration;
using Xunit;

namespace DaltaRia.Framework.Common.Tests
{
	public class ConfigurationTests
	{
		[Fact]
		public void AppSettingsReadsAKeyFromTheWebConfigInTheAlternateDirectory()
		{
			string folder = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())).FullName;
			File.WriteAllText(Path.Combine(folder, "web.config"),
				"<configuration><appSettings><add key=\"Theme\" value=\"blue.css\"/></appSettings></configuration>");

			ConfigurationSettings.AlternateDirectory = folder;

			Assert.Equal("blue.css", ConfigurationSettings.AppSettings["Theme"]);
			// A key the file lacks gives null, as the NameValueCollection indexer does for any
			// absent name.
			Assert.Null(ConfigurationSettings.AppSettings["Missing"]);
		}
	}
}
