/*
 * Checks two readers. EnvironmentSettings reads the DaltaRia_ variables into a table and logs one
 * that is unset. RegEditor's protected members are opened to the test by a nested subclass and run
 * against a registry key made for each run.
 */
using System;
using System.Collections;
using DaltaRia.Framework.Common.Configuration;
using DaltaRia.Framework.Common.Constants;
using Microsoft.Win32;
using Xunit;

namespace DaltaRia.Framework.Common.Tests
{
	public class SettingsTests
	{
		[Fact]
		public void EnvironmentSettingsReadTheVariablesAndLogAMissingOne()
		{
			Environment.SetEnvironmentVariable("DaltaRia_ConfigDir", "/etc/daltaria");
			Environment.SetEnvironmentVariable("DaltaRia_AuthKey", "key-123");
			// Removing DaltaRia_Client makes it the missing variable. The entry expected next has
			// the part before the caret as its source and the part after it in its message.
			Environment.SetEnvironmentVariable("DaltaRia_Client", null);

			Hashtable settings = EnvironmentSettings.DaltaRiaSettings("SettingsTests^Client One");

			Assert.Equal("/etc/daltaria", settings["DaltaRia_ConfigDir"]);
			Assert.Equal("key-123", settings["DaltaRia_AuthKey"]);
			Assert.False(settings.ContainsKey("DaltaRia_Client"));
			Assert.Equal("SettingsTests", EventLogEntries.Find("CLIENT: Client One").Source);

			// What was read stays for the single-key overload too.
			Assert.Equal("key-123", EnvironmentSettings.DaltaRiaSettings("DaltaRia_AuthKey", "SettingsTests^Client One"));
			Assert.Null(EnvironmentSettings.DaltaRiaSettings("DaltaRia_Client", "SettingsTests^Client One"));

			// A later call reads the variables again, with no error for the keys already held.
			Environment.SetEnvironmentVariable("DaltaRia_Client", "Client Two");
			// Any entry found for this new client name could only come from this call. The null
			// check therefore shows that the fresh read logs nothing.
			string client = "client " + Guid.NewGuid();
			Assert.Equal("Client Two", EnvironmentSettings.DaltaRiaSettings("DaltaRia_Client", "SettingsTests^" + client));
			Assert.Null(EventLogEntries.Find("CLIENT: " + client));
		}

		class RegistrySettings : RegEditor
		{
			public string Read(string path) { return ReadRegKey(path); }
			public static bool Edit(string path) { return EditKey(path); }
		}

		[Fact]
		public void RegEditorReadsTwoValuesAndSetsTheDomain()
		{
			// Each run gets a key named by a Guid. The finally block deletes the whole
			// SOFTWARE\DaltaRiaTests tree, so keys left by earlier runs go too.
			string path = @"SOFTWARE\DaltaRiaTests\" + Guid.NewGuid().ToString("N");
			using (RegistryKey key = Registry.LocalMachine.CreateSubKey(path))
			{
				key.SetValue("User", "alpha");
				key.SetValue("Pin", "beta");
			}
			try
			{
				Assert.Equal("alpha-beta", new RegistrySettings().Read(path));
				Assert.True(RegistrySettings.Edit(path));
				using (RegistryKey key = Registry.LocalMachine.OpenSubKey(path))
					Assert.Equal("Workgroup", key.GetValue("Domain"));

				// A missing key is logged, and the values read last come back.
				Assert.Equal("alpha-beta", new RegistrySettings().Read(path + "Missing"));
				// The failed read is expected to be logged under LOGSOURCE_VIEWER_CRIMES, with
				// ReadRegKey in its message.
				Assert.Equal(LoggingConstants.LOGSOURCE_VIEWER_CRIMES, EventLogEntries.Find("ReadRegKey").Source);
				Assert.False(RegistrySettings.Edit(path + "Missing"));
			}
			finally
			{
				Registry.LocalMachine.DeleteSubKeyTree(@"SOFTWARE\DaltaRiaTests");
			}
		}
	}
}
