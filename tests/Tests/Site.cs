/*
 * Runs a sample site for the tests. The constructor can start the trial in a private Mono
 * registry, picks a free loopback port, launches the repository's serve script with the site
 * folder and port, and polls the home page until it answers. Get and Post talk to the site over
 * HTTP, Saved reads a stored file, and Dispose stops the server.
 */
using System;
using System.Diagnostics;
using System.IO;
using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Threading;

namespace Tests
{
	/// <summary>Starts a site with the README's command, with the trial started in a registry of its own.</summary>
	public class Site : IDisposable
	{
		public static readonly string Root = FindRoot();
		/// <summary>
		/// Each instance gets a fresh registry folder, which keeps one site's trial state apart
		/// from another's.
		/// </summary>
		public readonly string Folder, Url, Registry = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"));
		private readonly Process serve;

		public Site(string folder, bool trial)
		{
			Folder = Path.Combine(Root, folder);
			if (trial) WriteRegistry(Registry);
			// Binding to port 0 lets the OS pick a free port. The listener is stopped straight
			// away so that serve can bind the same port.
			TcpListener listener = new TcpListener(IPAddress.Loopback, 0);
			listener.Start();
			int port = ((IPEndPoint)listener.LocalEndpoint).Port;
			listener.Stop();
			Url = "http://127.0.0.1:" + port + "/";
			serve = Start(Path.Combine(Root, "serve"), Folder + " " + port, Registry);
			// The loop polls once a second. WebException covers both a refused connection and an
			// error status, and the 122nd failure is rethrown.
			for (int i = 0; ; i++)
			{
				try { Get(""); return; }
				catch (WebException) { if (i > 120) throw; Thread.Sleep(1000); }
			}
		}

		public static Process Start(string file, string args, string registry)
		{
			ProcessStartInfo info = new ProcessStartInfo(file, args) { UseShellExecute = false };
			// Mono reads its registry location from this variable, so the child uses the registry
			// passed in.
			info.EnvironmentVariables["MONO_REGISTRY_PATH"] = registry;
			return Process.Start(info);
		}

		public static void Run(string file, string args, string registry)
		{
			Process p = Start(file, args, registry);
			p.WaitForExit();
			if (p.ExitCode != 0) throw new Exception(file + " " + args + " exited with " + p.ExitCode);
		}

		/// <summary>Starts the trial in that registry, as the setup does.</summary>
		public static void WriteRegistry(string registry)
		{
			Run("mono", Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "PowUploadLicense.exe") + " writeregistry", registry);
		}

		public string Get(string page)
		{
			return new WebClient().DownloadString(Url + page);
		}

		/// <summary>Posts fields as a browser does: {name, value} or {name, file name, content}.</summary>
		public string Post(string page, params string[][] fields)
		{
			StringBuilder body = new StringBuilder();
			foreach (string[] f in fields)
			{
				// Every part starts with the boundary line. A three-element field adds a filename
				// and a text/plain type, which makes the server treat it as a file.
				body.Append("--BOUNDARY\r\nContent-Disposition: form-data; name=\"" + f[0] + "\"");
				if (f.Length == 3) body.Append("; filename=\"" + f[1] + "\"\r\nContent-Type: text/plain");
				// The last element is the field's value, or the file's content.
				body.Append("\r\n\r\n" + f[f.Length - 1] + "\r\n");
			}
			body.Append("--BOUNDARY--\r\n");
			WebClient client = new WebClient();
			client.Headers["Content-Type"] = "multipart/form-data; boundary=BOUNDARY";
			try
			{
				return Encoding.UTF8.GetString(client.UploadData(Url + page, Encoding.UTF8.GetBytes(body.ToString())));
			}
			catch (WebException e)
			{
				// WebClient throws on error statuses. When a response exists, its body is returned
				// instead, so tests can check the error page's text.
				if (e.Response == null) throw;
				return new StreamReader(e.Response.GetResponseStream()).ReadToEnd();
			}
		}

		/// <summary>A form field: {name, value} or {name, file name, content}.</summary>
		public static string[] F(params string[] field)
		{
			return field;
		}

		public string Saved(string name)
		{
			return File.ReadAllText(Path.Combine(Folder, "UploadedFiles", name));
		}

		public void Dispose()
		{
			// kill sends SIGTERM to the serve process, and the code then waits for serve itself to
			// exit.
			Process.Start("kill", serve.Id.ToString()).WaitForExit();
			serve.WaitForExit();
		}

		private static string FindRoot()
		{
			// Walks up from the test binaries' folder until it finds one holding the serve script.
			// TrimEnd drops the trailing slash so that GetDirectoryName moves up a level instead
			// of only removing the slash.
			string dir = AppDomain.CurrentDomain.BaseDirectory;
			while (!File.Exists(Path.Combine(dir, "serve"))) dir = Path.GetDirectoryName(dir.TrimEnd('/'));
			return dir;
		}
	}
}
