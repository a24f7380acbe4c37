/*
 * Sends requests to the example site and checks the page text that comes back. Each request runs
 * example/request.sh under bash, with DaltaRia_Client set for the child process.
 */
using System;
using System.Diagnostics;
using System.IO;
using Xunit;

namespace DaltaRia.Framework.Common.Tests
{
	/// <summary>
	/// Through the example site, served by its host program as example/request.sh does.
	/// </summary>
	public class StartPageTests
	{
		static string Request(string client, string page, string query)
		{
			string root = AppDomain.CurrentDomain.BaseDirectory;
			// Walks up from the test binaries to the folder that holds DaltaRia.slnx, since the
			// script path is relative to it.
			while (!File.Exists(Path.Combine(root, "DaltaRia.slnx")))
				root = Path.GetDirectoryName(root.TrimEnd(Path.DirectorySeparatorChar));
			ProcessStartInfo start = new ProcessStartInfo("bash", "example/request.sh " + page + " '" + query + "'")
			{
				WorkingDirectory = root, UseShellExecute = false, RedirectStandardOutput = true
			};
			start.EnvironmentVariables["DaltaRia_Client"] = client;
			using (Process host = Process.Start(start))
			{
				string answer = host.StandardOutput.ReadToEnd();
				host.WaitForExit();
				return answer;
			}
		}

		[Fact]
		public void TheStartPageForwardsItsQueryStringToPvInit()
		{
			string answer = Request("Sample County", "Default.aspx", "a=1&b=two");

			Assert.Contains("<h1>pv_init</h1>", answer);
			Assert.Contains("<li>a = 1</li>", answer);
			Assert.Contains("<li>b = two</li>", answer);
		}

		[Fact]
		public void ForZalteTroWithoutGTheStartPageRedirectsToTheGisApps()
		{
			// For ZalteTro the test expects a redirect unless g is 1, so a missing g and g=2 both
			// redirect.
			Assert.Contains("http://gis.county.example/GisApps.htm?abs=1", Request("ZalteTro", "Default.aspx", "a=1"));
			Assert.Contains("http://gis.county.example/GisApps.htm?abs=1", Request("ZalteTro", "Default.aspx", "g=2"));
			Assert.Contains("<li>g = 1</li>", Request("ZalteTro", "Default.aspx", "g=1&a=1"));
		}
	}
}
