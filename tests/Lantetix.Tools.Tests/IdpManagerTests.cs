/*
 * Drives the IDP manager process over its local TCP socket. ManagerFixture, created once for all
 * tests of the class, writes the login and port settings, kills any running manager and builds a
 * SocketClient, which starts a new one; disposal kills it again. Tests either call SocketClient
 * methods and wait for the callback with Await, or write raw JSON with Exchange and parse the
 * replies. They cover instrument search, requests packed into one write or split over two,
 * contribution throttling and history, and the pause and play server modes.
 */
using System;
using System.Diagnostics;
using System.Linq;
using System.Net.Sockets;
using System.Text;
using System.Threading;
using Lantetix;
using Lantetix.Excel.Common.Business;
using Lantetix.Excel.Common.Utils;
using Newtonsoft.Json.Linq;
using Xunit;

namespace Lantetix.Tools.Tests
{
	// The IDP manager (001) as the add-in reaches it: SocketClient starts it from the programs' folder
	// and talks to it on 127.0.0.1 at the port of the settings; it logs in to the IDS stand-in.
	public sealed class ManagerFixture : IDisposable
	{
		public readonly SocketClient Client;

		public ManagerFixture()
		{
			// The stored password is encrypted under this key, which stays set for the rest of the
			// tests.
			Crypto.KeyEncrypt = "YOUR_ENCRYPTION_KEY";
			RegEfFull.SetLantetixValue("lantetixLogin", "demo");
			RegEfFull.SetLantetixValue("lantetixPwd", Crypto.Encrypt("demo123"));
			RegEfFull.SetLantetixValue("lantetix_ip", "127.0.0.1");
			// Port 50611 is used instead of the default 50505, and EfDisableRTDPanel NO keeps
			// DisableIDPManager false.
			RegEfFull.SetSettingValue("IDPSocketPort", "50611");
			RegEfFull.SetSettingValue("EfDisableRTDPanel", "NO");
			// Killing any running manager first makes the SocketClient below start a fresh one
			// with these settings.
			SocketClient.killIDPManager();
			// a manager it has just started is waited for: connected on return
			Client = new SocketClient();
		}

		public void Dispose()
		{
			SocketClient.killIDPManager();
		}
	}

	public class IdpManagerTests : IClassFixture<ManagerFixture>
	{
		private readonly ManagerFixture manager;

		public IdpManagerTests(ManagerFixture manager)
		{
			this.manager = manager;
		}

		/// <summary>
		/// Blocks up to 20 seconds for the reply callback; a timeout fails the test.
		/// </summary>
		private static JObject Await(Action<Action<JObject>> send)
		{
			JObject reply = null;
			var done = new ManualResetEvent(false);
			send(r => { reply = r; done.Set(); });
			Assert.True(done.WaitOne(20000), "no reply");
			return reply;
		}

		// Sends raw text as one write and reads until the given number of JSON objects came back.
		private static JObject[] Exchange(string text, int replies, string rest = null)
		{
			// Reads the port with false, so the stored setting is not rewritten; this is the port
			// the manager listens on.
			using (var socket = new TcpClient("127.0.0.1", RegEfFull.GetIDPSocketPort(false)))
			{
				NetworkStream stream = socket.GetStream();
				byte[] bytes = Encoding.UTF8.GetBytes(text);
				stream.Write(bytes, 0, bytes.Length);
				if (rest != null)
				{
					// The pause lets the first part arrive on its own, so the request reaches the
					// manager split over two reads.
					Thread.Sleep(300);
					bytes = Encoding.UTF8.GetBytes(rest);
					stream.Write(bytes, 0, bytes.Length);
				}
				var read = new StringBuilder();
				var buffer = new byte[65536];
				var found = new System.Collections.Generic.List<JObject>();
				stream.ReadTimeout = 20000;
				while (found.Count < replies)
				{
					// Replies can arrive in pieces, so all text read so far is parsed again after
					// each read; an incomplete last object throws, is dropped, and is parsed again
					// once more bytes arrive.
					read.Append(Encoding.UTF8.GetString(buffer, 0, stream.Read(buffer, 0, buffer.Length)));
					using (var reader = new Newtonsoft.Json.JsonTextReader(new System.IO.StringReader(read.ToString())) { SupportMultipleContent = true })
					{
						found.Clear();
						try { while (reader.Read()) found.Add(JObject.Load(reader)); } catch (Newtonsoft.Json.JsonReaderException) { }
					}
				}
				return found.ToArray();
			}
		}

		[Fact]
		public void SocketClientStartsTheManagerAndFindsInstruments()
		{
			Assert.Equal(SocketClient.IDPSocketserverStatus.RUNNING, SocketClient.Status);
			// Exactly one manager process runs after the fixture starts it.
			Assert.Single(ProcessInfo.GetProcessesList("Lantetix.Excel.Manager.IDP.exe"));
			JObject reply = Await(cb => manager.Client.SearchInstrument("aurore", cb, 5));
			Assert.Equal(new[] { "AUR", "AURG" }, ((JArray)reply["results"]).Select(r => (string)r["symbol"]).OrderBy(s => s));
			Assert.Equal("FR0000AUR059", (string)reply["results"][0]["isin"]);
		}

		[Fact]
		public void RequestsInOneWriteOrSplitOverTwoAreEachAnswered()
		{
			// Two requests in one write each get a reply, matched by query_id rather than by
			// order.
			JObject[] replies = Exchange("{\"query_type\":\"ping\",\"query_id\":901}{\"query_type\":\"code_search\",\"input\":\"lantetix\",\"max_results\":5,\"query_id\":902}", 2);
			JObject pong = replies.Single(r => (int)r["query_id"] == 901);
			Assert.NotNull(pong["pong_date"]);
			JObject search = replies.Single(r => (int)r["query_id"] == 902);
			Assert.Equal("LTX", (string)search["results"].Single()["symbol"]);

			JObject split = Exchange("{\"query_type\":\"ping\",", 1, "\"query_id\":904}").Single();
			Assert.Equal(904, (int)split["query_id"]);
		}

		[Fact]
		public void ContributionsAreThrottledPerInstrumentAndListedWithTheirStaticFields()
		{
			var watch = Stopwatch.StartNew();
			// An empty results means success; the 2000 ms throttle on the first update delays the
			// next one for the same instrument, which is checked to arrive at least 1500 ms after
			// the first reply.
			JObject first = Await(cb => manager.Client.SendContribution("950:MYFUND", "{\"LAST\":101.25,\"FULLNAME\":\"My fund\"}", "{\"throttling\":2000}", cb));
			Assert.Equal("", (string)first["results"]);
			long firstAt = watch.ElapsedMilliseconds;
			JObject second = Await(cb => manager.Client.SendContribution("950:MYFUND", "{\"LAST\":101.5}", "", cb));
			Assert.True(watch.ElapsedMilliseconds - firstAt >= 1500, "the second update waited for the throttle");
			Assert.Equal("", (string)second["results"]);
			// Feed 100 refuses contributions, so results holds an error text.
			JObject refused = Await(cb => manager.Client.SendContribution("100:LTX", "{\"LAST\":1}", "", cb));
			Assert.NotEqual("", (string)refused["results"]);

			// The history reply names a file whose ContributionList records each publication with
			// its feed in brackets and fields keyed by number: LAST as 9 and FULLNAME as 29.
			string file = (string)Exchange("{\"query_type\":\"contribution_history\",\"query_id\":903}", 1)[0]["contrib_history_file"];
			var list = (JArray)JObject.Parse(System.IO.File.ReadAllText(file))["ContributionList"];
			Assert.Contains(list, e => (string)e["feed"] == "[950:MYFUND]" && (double?)e["data"]["9"] == 101.25);
			Assert.Contains(list, e => (string)e["feed"] == "[950:MYFUND]" && (string)e["data"]["29"] == "My fund");
		}

		[Fact]
		public void ServerModeOnPauseHoldsContributionsUntilOnPlay()
		{
			JObject paused = Exchange("{\"query_type\":\"server_indicators\",\"server_mode\":\"ONPAUSE\",\"query_id\":904}", 1)[0];
			Assert.Equal(2, (int)paused["IDPLogin"]);   // IDP_CONNECTED
			JObject reply = null;
			var done = new ManualResetEvent(false);
			// Both contributions are sent while paused, and the first must get no reply within 1.5
			// seconds.
			manager.Client.SendContribution("950:HELD", "{\"LAST\":5}", "", r => { reply = r; done.Set(); });
			var unknown = new ManualResetEvent(false);
			manager.Client.SendContribution("950:LOST", "{\"NOSUCHFIELD\":1}", "", r => unknown.Set());
			Assert.False(done.WaitOne(1500), "held while paused");
			// Switching to ONPLAY releases the held contributions, and each is answered within 20
			// seconds.
			Exchange("{\"query_type\":\"server_indicators\",\"server_mode\":\"ONPLAY\",\"query_id\":905}", 1);
			Assert.True(done.WaitOne(20000) && unknown.WaitOne(20000));
			Assert.Equal("", (string)reply["results"]);
			// one publication and one unknown field: each counted once
			JObject counted = Exchange("{\"query_type\":\"server_indicators\",\"query_id\":906}", 1)[0];
			// The counters read at the pause are the baseline, so each must have grown by exactly
			// one.
			Assert.Equal((long)paused["NumberOfInstrumentContribution"] + 1, (long)counted["NumberOfInstrumentContribution"]);
			Assert.Equal((long)paused["NumberOfFailedContribution"] + 1, (long)counted["NumberOfFailedContribution"]);
		}
	}
}
