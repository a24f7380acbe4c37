/*
 * Reads the appSettings section of the web.config file that lies in AlternateDirectory, so a
 * library can take its settings from a site folder other than the running application's.
 */
using System.Collections.Specialized;
using System.IO;
using System.Xml;

namespace DaltaRia.Framework.Common.Configuration
{
	public class ConfigurationSettings
	{
		public static string AlternateDirectory = "";

		/// <summary>
		/// The key/value pairs of configuration/appSettings/add in AlternateDirectory's web.config.
		/// </summary>
		public static NameValueCollection AppSettings
		{
			get
			{
				NameValueCollection settings = new NameValueCollection();
				XmlDocument config = new XmlDocument();
				config.Load(Path.Combine(AlternateDirectory, "web.config"));

				foreach (XmlElement add in config.SelectNodes("/configuration/appSettings/add"))
					settings[add.GetAttribute("key")] = add.GetAttribute("value");

				return settings;
			}
		}
	}
}
