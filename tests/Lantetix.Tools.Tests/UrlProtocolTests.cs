/*
 * Launches the URL-protocol executable under mono with inline=, localfile= and remotefile= links,
 * then reads back the one job file it leaves in the folder AppFolder gives for json_IfEngine.
 * xUnit builds a new instance for each test, so each test gets its own FenraLin process from the
 * constructor, and Dispose kills it. Run clears earlier job files first, so finding exactly one
 * file proves this run wrote it.
 */
using System;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Threading.Tasks;
using Lantetix.Excel.Common.Business;
using Xunit;

namespace Lantetix.Tools.Tests
{
	// Runs Lantetix.Excel.URL.Protocol.exe as the browser does, with a process named FenraLin running.
	public class UrlProtocolTests : IDisposable
	{
		private readonly Process engine;
		private readonly string inDir = AppFolder.getFolder(AppFolder.folderTags.json_IfEngine);

		public UrlProtocolTests()
		{
			string fake = Path.Combine(Path.GetTempPath(), "fake-engine-" + Guid.NewGuid().ToString("N"), "FenraLin");
			Directory.CreateDirectory(Path.GetDirectoryName(fake));
			// A copy of sleep under that name gives a running process with the required name that
			// does nothing for 60 s.
			File.Copy("/bin/sleep", fake, true);
			engine = Process.Start(fake, "60");
		}

		public void Dispose()
		{
			engine.Kill();
			engine.WaitForExit();
		}

		private string Run(string link)
		{
			// Without this cleanup a file left by an earlier test would make Single throw.
			foreach (string old in Directory.GetFiles(inDir, "*_EfList.json")) File.Delete(old);
			string exe = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Lantetix.Excel.URL.Protocol.exe");
			var start = new ProcessStartInfo("mono", $"\"{exe}\" \"{link}\"") { UseShellExecute = false };
			// MONO_IOMAP=all lets mono map Windows-style paths and letter case onto the file
			// system.
			start.EnvironmentVariables["MONO_IOMAP"] = "all";
			using (Process p = Process.Start(start))
				Assert.True(p.WaitForExit(30000));
			string job = Directory.GetFiles(inDir, "*_EfList.json").Single();
			// The job name must be four digits followed by _EfList.json.
			Assert.Matches(@"^\d{4}_EfList\.json$", Path.GetFileName(job));
			return File.ReadAllText(job);
		}

		[Fact]
		public void InlineJsonIsDecodedIntoAJobFile()
		{
			// The payload is percent-encoded, with + for a space, so the expected file holds
			// {"a":1,"b":"x y"}.
			Assert.Equal("{\"a\":1,\"b\":\"x y\"}", Run("lantetixXL://inline=%7B%22a%22%3A1%2C%22b%22%3A%22x+y%22%7D/"));
		}

		[Fact]
		public void LocalFileIsCopiedIntoTheWatchedFolder()
		{
			string file = Path.Combine(Path.GetTempPath(), "local-job.json");
			File.WriteAllText(file, "{\"local\":true}");
			Assert.Equal("{\"local\":true}", Run("lantetixXL://localfile=" + file + "/"));
			// The local file is copied, not moved: the original must still exist.
			Assert.True(File.Exists(file));
		}

		[Fact]
		public void RemoteFileIsDownloadedIntoTheWatchedFolder()
		{
			// Binding port 0 lets the OS choose a free port, which is read and released for the
			// HttpListener to take.
			var probe = new TcpListener(IPAddress.Loopback, 0);
			probe.Start();
			int port = ((IPEndPoint)probe.LocalEndpoint).Port;
			probe.Stop();
			var server = new HttpListener();
			server.Prefixes.Add($"http://127.0.0.1:{port}/");
			server.Start();
			Task.Run(() =>
			{
				HttpListenerContext ctx = server.GetContext();
				// The server echoes the request path, so the answer proves the decoded URL reached
				// it intact.
				byte[] body = Encoding.UTF8.GetBytes("{\"remote\":\"" + ctx.Request.Url.AbsolutePath + "\"}");
				ctx.Response.OutputStream.Write(body, 0, body.Length);
				ctx.Response.Close();
			});
			try
			{
				// The whole URL is encoded so its colon and slashes survive inside the link.
				string url = WebUtility.UrlEncode($"http://127.0.0.1:{port}/jobs/j1.json");
				Assert.Equal("{\"remote\":\"/jobs/j1.json\"}", Run("lantetixXL://remotefile=" + url));
			}
			finally
			{
				server.Stop();
			}
		}
	}
}
