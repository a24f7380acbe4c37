/*
 * Serves one request to the example site and writes the answer out:
 *     mono example/site/bin/Host.exe PAGE [QUERY]
 * The site is hosted in-process by Mono's System.Web (ApplicationHost and SimpleWorkerRequest);
 * this program is built into the site's bin folder, beside the parts the site uses.
 */
using System;
using System.IO;
using System.Web;
using System.Web.Hosting;

public class Host : MarshalByRefObject
{
	public string Process(string page, string query)
	{
		StringWriter answer = new StringWriter();
		HttpRuntime.ProcessRequest(new SimpleWorkerRequest(page, query, answer));
		return answer.ToString();
	}

	static void Main(string[] args)
	{
		string site = Path.GetDirectoryName(AppDomain.CurrentDomain.BaseDirectory.TrimEnd(Path.DirectorySeparatorChar));
		Host host = (Host)ApplicationHost.CreateApplicationHost(typeof(Host), "/", site);
		Console.Write(host.Process(args[0], args.Length > 1 ? args[1] : ""));
	}
}
