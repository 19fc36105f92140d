// An example of the libraries 002 and 003: logs in to the IDS through LantetixIDP.login, with the
// settings that the programs use, and runs one job given on the command line.
using System;
using System.Collections.Generic;
using System.Linq;
using System.Threading;
using Lantetix;
using Lantetix.Excel.Common.Business;
using Lantetix.Excel.Common.IDP;
using Lantetix.IDP.Wrapper;

/// <summary>
/// Either stores the IDS login settings or runs one command-line job against the IDS connection
/// that LantetixIDP provides. Every job except contribute sends an asynchronous request whose
/// callback prints the results and sets the shared done event. Main waits on that event, so each
/// branch of Run must set it once, whether in its callback or directly.
/// </summary>
class Program
{
	const string Usage = @"IdsExample login <user> <password> [host] [port]   store the IDS credentials as the settings do
IdsExample search <text> [limit]
IdsExample galsato <key>
IdsExample chains [chain name]
IdsExample history <feed code>:<ticker> [from yyyymmdd] [to yyyymmdd] [split] [dividend]
IdsExample intraday <feed code>:<ticker> [minutes] [back days]
IdsExample contribute <feed code>:<ticker> <field id>=<value> ...";

	/// <summary>
	/// Starts unset; set at most once per run, by a callback or by Run itself, and waited on by
	/// Main for up to 30 seconds.
	/// </summary>
	static readonly ManualResetEvent done = new ManualResetEvent(false);

	static int Main(string[] args)
	{
		// Without a command, the usage text is printed and the exit code is 1.
		if (args.Length < 1) { Console.WriteLine(Usage); return 1; }
		if (args[0] == "login")
		{
			Crypto.KeyEncrypt = "YOUR_ENCRYPTION_KEY";   // the key LantetixIDP decrypts with
			RegEfFull.SetLantetixValue("lantetixLogin", args[1]);
			RegEfFull.SetLantetixValue("lantetixPwd", Crypto.Encrypt(args[2]));
			RegEfFull.SetLantetixValue("lantetix_ip", args.Length > 3 ? args[3] : "127.0.0.1");
			RegEfFull.SetLantetixValue("lantetix_port", args.Length > 4 ? args[4] : "80");
			return 0;
		}
		// Prints the connection status, then exits with code 2 when there is no connection or the
		// login was not accepted.
		LantetixComms comms = LantetixIDP.Comms;
		Console.WriteLine("login: " + LantetixIDP.IDPConnectionStatus);
		if (comms == null || !comms.loginOk) { Environment.Exit(2); }
		Run(comms, args);
		// If no callback answers within 30000 ms, "no answer" is printed, but the exit code is
		// still 0.
		if (!done.WaitOne(30000)) Console.WriteLine("no answer");
		Environment.Exit(0);   // the native library's threads end with the process
		return 0;
	}

	static void Run(LantetixComms comms, string[] args)
	{
		// args[1] is read as "feed code:ticker" for history, intraday and contribute; other
		// commands ignore it.
		var instrument = args.Length > 1 ? new LantetixInstrument(args[1]) : null;
		// Returns an optional argument or its default; "search abc" gives a limit of "10".
		string Arg(int i, string fallback) => args.Length > i ? args[i] : fallback;
		switch (args[0])
		{
			case "search":
				new SymbolSearch(comms).GetSymbols(new SymbolSearch.QueryParams { query = args[1], resultLimit = int.Parse(Arg(2, "10")) }, (items, user) =>
				{
					foreach (var s in items.symbols)
						Console.WriteLine($"{s.feed_code}:{s.symbol}\t{s.fullname}\t{s.isin}\t{s.currency}\tGalsato {s.galsato_key}");
					done.Set();
				}, TimeSpan.FromSeconds(10), 1);
				break;
			case "galsato":
				new GalsatoSymbolLookup(comms).GalsatoLookUp(args[1], (items, user) =>
				{
					foreach (var s in items.symbols) Console.WriteLine($"{LantetixInstrument.GetFeedCode(s.feed)}:{s.symbol}\t{s.galsato_key}");
					done.Set();
				}, TimeSpan.FromSeconds(10), 1);
				break;
			case "chains":
				var chains = new ChainsData(comms);
				// Chains are always read from the first feed listed in comms.chainsFeed.
				int chainsFeed = comms.chainsFeed.Keys.Cast<int>().First();
				ChainsData.ChainsDataCallback print = (items, user) =>
				{
					foreach (var c in items.symbols)
						Console.WriteLine(args.Length > 1 ? $"{LantetixInstrument.GetFeedCode(c.chain_symbol_feed)}:{c.chain_symbol_ticker}\t{c.fullname}" : $"{c.chain_name}\t{c.chain_descr}");
					done.Set();
				};
				// A chain name prints the chain's members; without one, the callback prints each
				// chain's name and description.
				if (args.Length > 1) chains.getChainsDetails(chainsFeed, args[1], print, 1);
				else chains.getChainsList(chainsFeed, "", print, 1);
				break;
			case "history":
				// From and to default to 0; split and dividend are matched anywhere in args.
				new HistoricalData(comms).GetDaily(instrument.feedID, instrument.Ticker, (feed, ticker, items, user) =>
				{
					foreach (var p in items.prices) Console.WriteLine($"{p.date}\t{p.open:0.####}\t{p.high:0.####}\t{p.low:0.####}\t{p.last:0.####}\t{p.volume:0}");
					foreach (var d in items.dividends) Console.WriteLine($"dividend {d.exDate} {d.dividend} {d.currency}");
					foreach (var a in items.adjustments) Console.WriteLine($"adjustment {a.date} x{a.adjustment}");
					done.Set();
				}, 1, int.Parse(Arg(2, "0")), int.Parse(Arg(3, "0")), args.Contains("dividend"), args.Contains("split"));
				break;
			case "intraday":
				// Minutes defaults to 1 and back days to 0.
				new IntradayData(comms).GetIntraday(instrument.feedID, instrument.Ticker, (feed, ticker, items, user) =>
				{
					foreach (var p in items.prices) Console.WriteLine($"{p.dt:yyyy-MM-dd HH:mm}\t{p.open}\t{p.high}\t{p.low}\t{p.last}\t{p.volume}");
					done.Set();
				}, 1, int.Parse(Arg(2, "1")), int.Parse(Arg(3, "0")));
				break;
			case "contribute":
				// "5=1.5 6=abc" gives {5: 1.5, 6: "abc"}: a value that parses as a double stays
				// numeric, otherwise it stays text.
				var data = args.Skip(2).Select(a => a.Split('=')).ToDictionary(kv => int.Parse(kv[0]), kv => (object)(double.TryParse(kv[1], out double d) ? d : (object)kv[1]));
				// Publish returns its result directly, so done is set right after printing.
				bool ok = Contribution.Publish(instrument.feedID, instrument.Ticker, data, out string error, out string message);
				Console.WriteLine(ok ? "published: " + message : "refused: " + error);
				done.Set();
				break;
			// done is set here too, so an unknown command does not wait the full 30 seconds.
			default:
				Console.WriteLine(Usage);
				done.Set();
				break;
		}
	}
}
