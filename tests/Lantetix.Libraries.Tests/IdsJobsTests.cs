/*
 * Runs the add-in's session jobs against an IDS server at 127.0.0.1. Session writes the login, the
 * encrypted password and the server address into the registry settings, then takes
 * LantetixIDP.Comms. Each test starts an asynchronous request, and Wait turns its callback into a
 * blocking result. The tests cover login failure and recovery, reading instrument codes with the
 * session's feeds, symbol and Galsato lookup, chains, daily and intraday history, and
 * contribution. They share the IDS session collection because they all change the one session and
 * the static Crypto key.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.CompilerServices;
using System.Threading;
using Lantetix;
using Lantetix.Excel.Common.Business;
using Lantetix.Excel.Common.IDP;
using Lantetix.Excel.Common.Utils;
using Lantetix.IDP.Wrapper;
using Xunit;

namespace Lantetix.Libraries.Tests
{
	// The jobs of 002 run on the session that LantetixIDP.login opens from the registry settings, as the
	// programs do, against the IDS stand-in (stubs/LantetixDS, users and data in LantetixDS.data).
	[Collection("IDS session")]
	public class IdsJobsTests
	{
		/// <summary>
		/// The password is encrypted under the fixed key the session reads it with; the caller's
		/// key is swapped in only for the Encrypt call and restored at once, so other code keeps
		/// its own key.
		/// </summary>
		private static LantetixComms Session(string password = "demo123")
		{
			string key = Crypto.KeyEncrypt;
			Crypto.KeyEncrypt = "YOUR_ENCRYPTION_KEY";
			RegEfFull.SetLantetixValue("lantetixPwd", Crypto.Encrypt(password));
			Crypto.KeyEncrypt = key;
			RegEfFull.SetLantetixValue("lantetixLogin", "demo");
			RegEfFull.SetLantetixValue("lantetix_ip", "127.0.0.1");
			return LantetixIDP.Comms;
		}

		/// <summary>
		/// Blocks until the callback fires or 15 seconds pass, then returns what the callback
		/// received; on timeout the assertion fails rather than returning the default.
		/// </summary>
		private static T Wait<T>(Action<Action<T>> request)
		{
			T result = default(T);
			var done = new ManualResetEvent(false);
			request(r => { result = r; done.Set(); });
			Assert.True(done.WaitOne(15000), "no answer");
			return result;
		}

		/// <summary>
		/// Kept out of line so that the sessions it creates are not referenced from the test's own
		/// frame when GC.Collect runs, which lets their finalizers run.
		/// </summary>
		[MethodImpl(MethodImplOptions.NoInlining)]
		private static void LoseTheSessionAndFailToLogIn()
		{
			LantetixComms lost = Session();   // then lost, as when the servers drop the session
			// Marking the session as lost makes the next access log in again; here that login uses
			// a wrong password, so it must fail and leave the status at ERR_LOGIN.
			lost.loginOk = false;
			lost.errorLogin = true;
			LantetixComms failed = Session("wrong");
			Assert.True(failed.errorLogin);
			Assert.False(failed.loginOk);
			Assert.Equal(SocketClient.IDPSocketserverStatus.ERR_LOGIN, LantetixIDP.IDPConnectionStatus);
		}

		[Fact]
		public void LoginFailsOnAWrongPasswordAndTheNextAccessLogsInAgain()
		{
			LoseTheSessionAndFailToLogIn();
			LantetixComms comms = Session();
			Assert.True(comms.loginOk);
			Assert.Equal(SocketClient.IDPSocketserverStatus.IDP_CONNECTED, LantetixIDP.IDPConnectionStatus);
			// Feed id 100 resolves to LSE once the session has loaded its feeds.
			Assert.Equal("LSE", LantetixIDP.MapIdFeed[100].feedcode);
			// the replaced sessions' finalizers leave the live one working
			GC.Collect();
			GC.WaitForPendingFinalizers();
			var found = Wait<SymbolSearch.SymbolItems>(cb => new SymbolSearch(comms).GetSymbols(new SymbolSearch.QueryParams { query = "lantetix" }, (items, user) => cb(items), TimeSpan.FromSeconds(10), 1));
			Assert.Equal("LTX", found.symbols.Single().symbol);
		}

		[Fact]
		public void InstrumentCodesAreReadWithTheSessionsFeeds()
		{
			Session();
			var byCode = new LantetixInstrument("LSE:LTX");
			Assert.True(byCode.isValid());
			// A feed code, matched without regard to case, is swapped for its id from the
			// session's feeds; an unknown feed gives status 2, and ConvertInstrument returns empty
			// text.
			Assert.Equal("100:LTX", byCode.GetIdTicker());
			Assert.Equal("LSE:LTX", new LantetixInstrument("100:LTX").GetCodeTicker());
			Assert.Equal("LSE:LTX", new LantetixInstrument("lse:LTX").GetCodeTicker());
			Assert.Equal(2, new LantetixInstrument("NOPE:LTX").status);
			Assert.Equal("100:LTX", LantetixInstrument.ConvertInstrument("LSE:LTX"));
			Assert.Equal("", LantetixInstrument.ConvertInstrument("NOPE:LTX"));
			Assert.Equal("PAR", LantetixInstrument.GetFeedCode(101));
		}

		[Fact]
		public void SymbolSearchMergesTheFeedsAndKeepsTheLimit()
		{
			var search = new SymbolSearch(Session());
			var aurore = Wait<SymbolSearch.SymbolItems>(cb => search.GetSymbols(new SymbolSearch.QueryParams { query = "aurore" }, (items, user) => cb(items), TimeSpan.FromSeconds(10), 1));
			// Results from both feeds come back merged; they are compared sorted so that order
			// does not matter, and all belong to company 20001.
			Assert.Equal(new[] { "PAR:AUR", "ETR:AURG" }.OrderBy(s => s), aurore.symbols.Select(s => s.feed_code + ":" + s.symbol).OrderBy(s => s));
			Assert.All(aurore.symbols, s => Assert.Equal("20001", s.company_id));

			var limited = Wait<SymbolSearch.SymbolItems>(cb => search.GetSymbols(new SymbolSearch.QueryParams { query = "ag", resultLimit = 3 }, (items, user) => cb(items), TimeSpan.FromSeconds(10), 1));
			// resultLimit caps the merged total, not each feed's share, at 3.
			Assert.Equal(3, limited.symbols.Count);
		}

		[Fact]
		public void GalsatoKeysAndChainsAreLookedUp()
		{
			LantetixComms comms = Session();
			var lookup = new GalsatoSymbolLookup(comms);
			Assert.True(lookup.IsGalsatoPermissioned());
			var aur = Wait<GalsatoSymbolLookup.GalsatoSymbolLookupItems>(cb => lookup.GalsatoLookUp("20001.1", (items, user) => cb(items), TimeSpan.FromSeconds(10), 2));
			Assert.Equal("AUR", aur.symbols.Single().symbol);

			var chains = new ChainsData(comms);
			// The session must know exactly one chains feed, or Single fails.
			int chainsFeed = comms.chainsFeed.Keys.Cast<int>().Single();
			var list = Wait<ChainsData.ChainsDataItems>(cb => chains.getChainsList(chainsFeed, "", (items, user) => cb(items), 3));
			Assert.Contains("LTXUK4", list.symbols.Select(c => c.chain_name));
			// FormChainList compares the type of a chain, its node's tag, with 64 (feed data type of chains).
			Assert.All(list.symbols, c => Assert.Equal("64", c.chain_type));
			var members = Wait<ChainsData.ChainsDataItems>(cb => chains.getChainsDetails(chainsFeed, "LTXUK4", (items, user) => cb(items), 4));
			Assert.Equal(4, members.symbols.Count);
		}

		/// <summary>
		/// Each call takes the session afresh and waits for the single reply; the callback's feed
		/// and ticker arguments are ignored.
		/// </summary>
		private static HistoricalData.HistoryItems Daily(string ticker, int feed, int from, int to, bool dividend, bool split)
		{
			var history = new HistoricalData(Session());
			return Wait<HistoricalData.HistoryItems>(cb => history.GetDaily(feed, ticker, (f, t, items, user) => cb(items), 5, from, to, dividend, split));
		}

		[Fact]
		public void DailyHistoryIsAdjustedForSplitsAndDividendsBeforeTheirDates()
		{
			var raw = Daily("AUR", 101, 20240410, 20240418, false, false).prices.ToList();
			var split = Daily("AUR", 101, 20240410, 20240418, false, true).prices.ToList();
			Assert.Equal(7, raw.Count);
			Assert.All(raw.Zip(split, (r, s) => (r, s)), p =>
			{
				// Dates before the split on 20240415 get half the price and twice the volume, so a
				// raw close of 10 with volume 100 becomes 5 with volume 200; later dates are
				// unchanged.
				double factor = p.r.date < 20240415 ? 0.5 : 1;
				Assert.Equal(p.r.last.Value * factor, p.s.last.Value, 6);
				Assert.Equal(p.r.volume.Value / factor, p.s.volume.Value, 6);
			});

			var plain = Daily("LTX", 100, 20240311, 20240318, false, false);
			var adjusted = Daily("LTX", 100, 20240311, 20240318, true, false).prices.ToList();
			var dividend = plain.dividends.Single();
			Assert.Equal(20240314, dividend.exDate);
			double closeBefore = plain.prices.Last(p => p.date < dividend.exDate).last.Value;
			// The factor is 1 minus the dividend over the last close before the ex-date: a
			// dividend of 1.0 on a close of 50 gives 0.98, applied only to closes before 20240314.
			double ratio = 1 - dividend.dividend.Value / closeBefore;
			Assert.All(plain.prices.Zip(adjusted, (r, a) => (r, a)), p =>
				Assert.Equal(p.r.last.Value * (p.r.date < dividend.exDate ? ratio : 1), p.a.last.Value, 6));
		}

		[Fact]
		public void IntradayBarsCarryTheExchangeTimeConvertedToLocalTime()
		{
			var intraday = new IntradayData(Session());
			var bars = Wait<IntradayData.HistoryItems>(cb => intraday.GetIntraday(101, "AUR", (f, t, items, user) => cb(items), 6, 30, 0)).prices.ToList();
			Assert.NotEmpty(bars);
			// Paris opens at 09:00, one hour ahead of UTC in the data (feed offset +01:00)
			DateTime first = bars.First().dt;
			// The expected time is 08:00 UTC passed through ToLocalTime, so the check holds in any
			// machine time zone.
			Assert.Equal(TimeZone.CurrentTimeZone.ToLocalTime(first.Date.AddHours(8)), first);
			// Consecutive bars are 30 minutes apart.
			Assert.All(bars.Zip(bars.Skip(1), (a, b) => b.dt - a.dt), step => Assert.Equal(TimeSpan.FromMinutes(30), step));
		}

		[Fact]
		public void ContributionIsPublishedOnlyOnAContributionFeedAndLogged()
		{
			Session();
			Assert.True(Contribution.IsConnected);
			int logged = Contribution.ContributionDetails.Count;
			// Feed 950 accepts fields 9 and 29, and the contribution log grows by exactly one
			// entry.
			Assert.True(Contribution.Publish(950, "MYFUND", new Dictionary<int, object> { { 9, 101.25 }, { 29, "My fund NAV" } }, out string error, out string message));
			Assert.Equal(logged + 1, Contribution.ContributionDetails.Count);
			// Feed 100 is not a contribution feed, so publishing there fails and fills error.
			Assert.False(Contribution.Publish(100, "LTX", new Dictionary<int, object> { { 9, 1.0 } }, out error, out message));
			Assert.NotEmpty(error);
		}
	}
}
