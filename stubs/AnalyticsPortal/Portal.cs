// Stand-in for the pages of the Lantetix Analytics portal that FenraLin calls (see Program.cs), each
// answer computed from the request, the session's user and the data set:
//   xlconnection.jsp   sign-in with username and password, or with the terminal's usr, tkn and a
//                      nonce; opens a session and answers the user's profile, as isconnected.jsp
//   isconnected.jsp    the session's profile (keyword | value: USER, PREMIUM, ANALYST, FY0, ...)
//   sembis?cmd=sid     a new request set (sid); set: its fields (f) and companies (c, a user list pg,
//                      an index or sector idx, or the peers of c: dpg1 international, dpg3 regional,
//                      dpg4 domestic); export: its data (see Export); getlist: the peers of dpgN;
//                      timeseries: the series of a company, an index or a currency (see TimeSeries)
//   magic?id=...       the user's lists and their companies, index and sector constituents
//   api_internal       the same lists as JSON (mcstotal, mcsdataresults), for FenraLin's connection mode 4
//   xlsearch.jsp       companies matching a text, best first
//   logXLactivities.jsp an activity report
using System;
using System.Collections.Generic;
using System.Collections.Specialized;
using System.Globalization;
using System.Linq;
using System.Net;
using System.Text;
using System.Threading;
using LantetixWebApi;
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;

namespace AnalyticsPortal
{
	internal class Portal
	{
		private readonly PortalData data;
		private readonly HashSet<string> nonces = new HashSet<string>();
		private int lastSid;

		public Portal(PortalData data)
		{
			this.data = data;
		}

		public Reply Serve(string page, NameValueCollection q, Session session)
		{
			switch (page)
			{
				case "xlconnection.jsp":
					return SignIn(q);
				case "logXLactivities.jsp":
					Console.WriteLine("activity of " + q["p0"] + ": " + q["p1"] + " | " + q["p2"] + " | " + q["p3"]);
					return Table(Row(0, "logged"));
			}
			if (session == null)
				return Table(Row(-1, "Not connected"));
			switch (page)
			{
				case "isconnected.jsp":
					return Table(Profile(session.User));
				case "sembis":
					return Sembis(q, session);
				case "magic":
					return Magic(q, session.User);
				case "api_internal":
					return ApiInternal(JObject.Parse(q["parameters"] ?? "{}"), session.User);
				case "xlsearch.jsp":
					return Search(q);
				default:
					return new Reply(404, "text/html", "<html><body>No page " + WebUtility.HtmlEncode(page) + "</body></html>");
			}
		}

		private Reply SignIn(NameValueCollection q)
		{
			User user;
			if (q["usr"] != null)
			{
				string nonce = q["usr"] + "\n" + q["nonce"];
				lock (nonces)
				{
					user = data.Web.Users.FirstOrDefault(u => u.Name == q["usr"] && u.TerminalToken != null && u.TerminalToken == q["tkn"]);
					if (string.IsNullOrEmpty(q["nonce"]) || !nonces.Add(nonce))
						user = null;
				}
			}
			else
			{
				user = data.Web.Users.FirstOrDefault(u => DataSet.Same(u.Name, q["username"]) && u.Password == q["password"]);
			}
			if (user == null)
				return Table(Row(-1, "Not connected"));
			return new Reply(200, "text/html", Html(Profile(user))) { Session = new Session(user) };
		}

		/// <summary>What FenraLin's ClsUserProfile.AssignKeywordLogin reads of the user's licence.</summary>
		private IEnumerable<object[]> Profile(User user)
		{
			yield return Row("USER", user.Name);
			foreach (var entry in data.Users[user.Name].Profile)
				yield return Row(entry.Key, entry.Value);
			yield return Row("FY0", DateTime.Today.Year);
			yield return Row("TIMESTAMP", PortalData.ServerDate(DateTime.Now) + DateTime.Now.ToString(" HH:mm:ss", CultureInfo.InvariantCulture));
		}

		private Reply Sembis(NameValueCollection q, Session session)
		{
			string cmd = q["cmd"];
			if (cmd == "sid")
			{
				string sid = "S" + Interlocked.Increment(ref lastSid).ToString("000000");
				session.Sets[sid] = new RequestSet();
				return Table(Row(sid, session.User.Name));
			}
			if (cmd == "getlist")
				return Peers(q);
			if (cmd == "timeseries")
				return TimeSeries(q);
			if (!session.Sets.TryGetValue(q["sid"] ?? "", out RequestSet set))
				return Table(Row(-1, "Not connected"));
			if (cmd == "set")
				return Set(set, q, session.User);
			if (cmd == "export")
				return Table(Export(set, q, session.User));
			return Table(Row(-1, "Unknown command [" + cmd + "]"));
		}

		/// <summary>
		/// cmd=set: clean empties the set; f adds fields (ids joined by "_"); c adds companies, or with
		/// dpg1, dpg3 or dpg4 the peers of c; pg adds a list of the user, idx an index or a sector.
		/// </summary>
		private Reply Set(RequestSet set, NameValueCollection q, User user)
		{
			lock (set)
			{
				if (q["clean"] == "true")
				{
					set.Fields.Clear();
					set.Companies.Clear();
					set.Cursor = 0;
				}
				set.Fields.AddRange(Split(q["f"]).Where(f => !set.Fields.Contains(f)));
				string[] scopes = { "dpg1", "dpg3", "dpg4" };
				string scope = scopes.FirstOrDefault(s => q[s] != null);
				if (scope != null)
				{
					Company company = data.Web.FindCompany(q[scope]);
					if (company == null)
						return Table(Row(-1, "Unknown company [" + q[scope] + "]"));
					set.Companies.AddRange(data.Web.Peers(company, Scope(scope)).Select(c => c.Code));
				}
				else if (q["pg"] != null)
				{
					WatchList list = data.FindList(user, q["pg"]);
					if (list == null)
						return Table(Row(-1, "Unknown list [" + q["pg"] + "]"));
					set.Companies.AddRange(list.Companies);
				}
				else if (q["idx"] != null)
				{
					IndexDef index = data.FindIndex(q["idx"]);
					if (index == null)
						return Table(Row(-1, "Unknown index [" + q["idx"] + "]"));
					set.Companies.AddRange(index.Members);
				}
				else
				{
					set.Companies.AddRange(Split(q["c"]));
				}
				return Table(Row(0, set.Fields.Count + " fields, " + set.Companies.Count + " companies"));
			}
		}

		/// <summary>
		/// cmd=export: two columns, code | value. The first block begins with -8 | field for each
		/// field the user may not see and, when curtable is asked, -11 | currency, day and its value in
		/// USD for each currency at each fiscal year end and today, and -7 | code for each unknown
		/// company. Then, for up to range companies: 20000 | company, 12203 | its currency, its fields
		/// that do not depend on the year, then for each year (reported from "from", estimated from
		/// "efrom", up to "to") 11603 | year and its yearly fields. A last row -10 tells that more
		/// companies follow: the same export gives the next block.
		/// </summary>
		private IEnumerable<object[]> Export(RequestSet set, NameValueCollection q, User user)
		{
			int from = Number(q["from"], int.MinValue), efrom = Number(q["efrom"], int.MinValue), to = Number(q["to"], int.MaxValue);
			int range = Math.Max(1, Number(q["range"], 100)), backDays = Number(q["backdays"], 0);
			var rows = new List<object[]>();
			lock (set)
			{
				List<FieldDef> fields = set.Fields.Select(data.FindField).Where(f => f != null).ToList();
				List<Company> companies = set.Companies.Select(data.Web.FindCompany).Where(c => c != null).Distinct().ToList();
				if (set.Companies.Count == 0)
					return new[] { Row(0, "NO DATA") };
				if (set.Cursor >= companies.Count)
					set.Cursor = 0;
				Func<Company, IEnumerable<int>> years = c => c.Years.Keys.Where(y => y >= from).Union(c.Estimates.Keys.Where(y => y >= efrom)).Where(y => y <= to).OrderBy(y => y);
				if (set.Cursor == 0)
				{
					rows.AddRange(fields.Where(f => !data.MayUse(user, f)).Select(f => Row(-8, f.Id)));
					rows.AddRange(set.Companies.Where(code => data.Web.FindCompany(code) == null).Select(code => Row(-7, code)));
					if (q["curtable"] != null)
					{
						var days = companies.SelectMany(c => years(c).Select(c.FiscalYearEnd)).Append(DateTime.Today).Distinct().OrderBy(d => d);
						rows.AddRange(days.SelectMany(day => data.Web.Currencies.Select(cur =>
							Row(-11, cur.Code + day.ToString("yyyyMMdd") + " " + Format(data.Web.Rate(cur.Code, "USD"))))));
					}
				}
				fields = fields.Where(f => data.MayUse(user, f)).ToList();
				foreach (Company company in companies.Skip(set.Cursor).Take(range))
				{
					rows.Add(Row(20000, company.Code));
					rows.Add(Row(12203, company.Currency));
					rows.AddRange(Values(fields.Where(f => !f.Yearly), company, 0, backDays));
					foreach (int year in years(company))
					{
						rows.Add(Row(11603, year));
						rows.AddRange(Values(fields.Where(f => f.Yearly), company, year, backDays));
					}
				}
				set.Cursor = Math.Min(companies.Count, set.Cursor + range);
				if (set.Cursor < companies.Count)
					rows.Add(Row(-10, (companies.Count - set.Cursor) + " companies to follow"));
			}
			return rows;
		}

		private IEnumerable<object[]> Values(IEnumerable<FieldDef> fields, Company company, int year, int backDays)
		{
			foreach (FieldDef field in fields)
			{
				object value = data.Value(field, company, year, backDays);
				if (value != null)
					yield return Row(field.Id, value);
			}
		}

		/// <summary>cmd=getlist&amp;dpgN=company: its peers, code | name.</summary>
		private Reply Peers(NameValueCollection q)
		{
			string scope = new[] { "dpg1", "dpg3", "dpg4" }.FirstOrDefault(s => q[s] != null);
			Company company = scope == null ? null : data.Web.FindCompany(q[scope]);
			if (company == null)
				return Table(Row(-1, "Unknown company [" + q[scope ?? "dpg1"] + "]"));
			return Table(CodesAndNames(data.Web.Peers(company, Scope(scope)).Select(c => c.Code)));
		}

		/// <summary>
		/// cmd=timeseries: the series of a company (type C, or S by its ISIN, ticker or RIC), of an index
		/// (type I) or of a currency (type R, view FXH: its value in USD) from beg to end, the last of
		/// each week, month or year for freq W, M or Y, in the currency cur. The quotes (views Q...) and
		/// the currency come as JSON, a company's other views as a table (see Rows) that begins, with
		/// mcache=yes, with the row 20000 | code | name | currency.
		/// </summary>
		private Reply TimeSeries(NameValueCollection q)
		{
			string code = q["code"] ?? "", view = (q["view"] ?? "QSA").ToUpperInvariant();
			DateTime begin = Day(q["beg"]) ?? DateTime.MinValue, end = Day(q["end"]) ?? DateTime.Today;
			Series series;
			Company company = null;
			string name, currency;
			if (q["type"] == "R")
			{
				CurrencyRate fx = view == "FXH" ? data.Web.FindCurrency(code) : null;
				if (fx == null)
					return Table(Row(-1, "Unknown currency [" + code + "]"));
				series = new Series(data.Web.Companies.Min(c => c.Quotes.From), DateTime.Today, day => data.Web.Rate(fx.Code, "USD"));
				name = fx.Code;
				currency = "USD";
			}
			else if (q["type"] == "I")
			{
				IndexDef index = data.Web.FindIndex(code);
				if (index == null)
					return Table(Row(-1, "Unknown index [" + code + "]"));
				series = data.Web.IndexSeries(index);
				name = index.Description;
				currency = index.Currency;
			}
			else
			{
				company = data.Web.Companies.FirstOrDefault(c => new[] { c.Code, c.Isin, c.Ticker, data.Companies[c.Code].Ric }.Any(k => DataSet.Same(k, code)));
				if (company == null)
					return Table(Row(-1, "Unknown company [" + code + "]"));
				series = data.Web.CompanySeries(company, view == "MSNA");
				name = company.Name;
				// Dividends and estimates are in the reporting currency, prices in the quote currency.
				currency = view[0] == 'D' || view.EndsWith("ESA") || view.EndsWith("EFA") ? company.Currency : company.QuoteCurrency;
			}
			if (view[0] != 'Q' && view != "FXH" && company == null)
				return Table(Row(-1, "Unknown view [" + view + "]"));
			string wanted = q["cur"] ?? currency;
			if (data.Web.FindCurrency(wanted) == null)
				return Table(Row(-1, "Unknown currency [" + wanted + "]"));
			double rate = data.Web.Rate(currency, wanted);
			string freq = (q["freq"] ?? "D").ToUpperInvariant();
			string frequency = freq == "W" ? "Weekly" : freq == "M" ? "Monthly" : freq == "Y" ? "Yearly" : "Daily";
			if (view[0] == 'Q' || view == "FXH")
			{
				var prices = series.Between(begin, end, frequency).Select(p => Price(company, series, p, rate)).ToList();
				string json = JsonConvert.SerializeObject(new { companyCode = code, name, currencyOriginal = currency, currencyRequired = q["cur"], prices });
				return new Reply(200, "application/json", json);
			}
			// DSNA gives the rate to the asked currency in a column of its own, which FenraLin applies.
			bool rateColumn = view == "DSNA" && q["cur"] != null;
			List<object[]> rows = Rows(company, view, series, begin, end, frequency, rate, rateColumn);
			if (rows == null)
				return Table(Row(-1, "Unknown view [" + view + "]"));
			string shown = rateColumn ? currency : wanted;
			if (view != "ETB")
				rows = rows.Select(r => r.Append(shown).ToArray()).ToList();
			// The marker row comes only before rows at least as wide, so that the table keeps the width of its data rows.
			if (q["mcache"] == "yes" && (rows.Count == 0 || rows[0].Length >= 4))
				rows.Insert(0, Row(20000, company.Code, name, shown));
			return Table(rows);
		}

		/// <summary>
		/// The rows of a company's view: one a day of the grid (the weekdays of its quotes; for views
		/// D... the ex-dates of its dividends), the last of each period, each the day (yyyyMMdd) then the
		/// columns of FenraLin's ClsTimeSeries layout for the view, empty where the data sets hold
		/// nothing for them; amounts times rate, but for DSNA with a rate column. Null for another view.
		///   MSNA       close times shares
		///   DSA, DFA   the dividend per share (10021) of a fiscal year, ex on the first weekday three
		///              months after its end; DSNA: the dividend, the adjustment factor 1, the rate
		///   ESA, RESA  the analysts' estimates of EPS for the first fiscal year with estimates that
		///              ends after the day: mean, median, high, low, count, standard deviation
		///   EFA, REFA  the same six for EPS, sales and net income
		///   TSA, TFA   the mean of the analysts' target prices for the first fiscal year with targets
		///              that ends after the day; TFA: then the same six
		///   ETB        the E, S and G scores of the day's year
		/// </summary>
		private List<object[]> Rows(Company company, string view, Series series, DateTime begin, DateTime end, string frequency, double rate, bool rateColumn)
		{
			Func<DateTime, double, object[]> cells;
			switch (view)
			{
				case "MSNA":
					cells = (day, cap) => Row(Convert(cap, rate), null, null);
					break;
				case "DSA":
				case "DFA":
				case "DSNA":
					FieldDef dps = data.FindField("10021");
					series = new Series(series.First, series.Last, day => company.Years.Keys.Where(y => ExDate(company, y) == day).Select(y => data.Figure(company, y, dps)).FirstOrDefault());
					cells = (day, dividend) => view == "DSA" ? Row(Convert(dividend, rate)) : view == "DFA" ? Row(Convert(dividend, rate), null, null, null, null, null)
						: rateColumn ? Row(dividend, 1, rate) : Row(dividend, 1);
					break;
				case "ESA":
				case "RESA":
				case "EFA":
				case "REFA":
					string[] figures = view.EndsWith("ESA") ? new[] { "EPS" } : new[] { "EPS", "SALES", "NETINCOME" };
					cells = (day, close) =>
					{
						Dictionary<string, List<double>> estimates = Ahead(company.Estimates, company, day);
						return estimates == null ? null : figures.SelectMany(f => Statistics(estimates.TryGetValue(f, out var list) ? list : null, rate))
							.Concat(new object[figures.Length == 1 ? 0 : 8]).ToArray();
					};
					break;
				case "TSA":
				case "TFA":
					cells = (day, close) =>
					{
						List<double> targets = Ahead(data.Companies[company.Code].Targets, company, day);
						return targets == null ? null : new object[] { Convert(targets.Average(), rate) }.Concat(view == "TFA" ? Statistics(targets, rate) : new object[0]).ToArray();
					};
					break;
				case "ETB":
					cells = (day, close) => company.Esg.TryGetValue(day.Year, out var scores) ? Row(scores["E"], scores["S"], scores["G"], null, null, null, null) : null;
					break;
				default:
					return null;
			}
			return series.Between(begin, end, frequency).Select(p => cells(p.Key, p.Value)?.Prepend(p.Key.ToString("yyyyMMdd")).ToArray()).Where(r => r != null).ToList();
		}

		/// <summary>The first weekday three months after the end of the fiscal year.</summary>
		private static DateTime ExDate(Company company, int year)
		{
			DateTime day = company.FiscalYearEnd(year).AddMonths(3);
			while (!Quotes.IsWeekday(day))
				day = day.AddDays(1);
			return day;
		}

		/// <summary>The figures of the first fiscal year that ends after the day; null if none.</summary>
		private static T Ahead<T>(Dictionary<int, T> byYear, Company company, DateTime day) where T : class
		{
			return byYear?.Where(y => company.FiscalYearEnd(y.Key) > day).OrderBy(y => y.Key).Select(y => y.Value).FirstOrDefault();
		}

		/// <summary>Mean, median, high, low, count and standard deviation, amounts times rate; empty cells without values.</summary>
		private static object[] Statistics(List<double> values, double rate)
		{
			if (values == null || values.Count == 0)
				return new object[6];
			Dictionary<string, double> s = Company.Statistics(values);
			return Row(Convert(s["MEAN"], rate), Convert(s["MEDIAN"], rate), Convert(s["HIGH"], rate), Convert(s["LOW"], rate), values.Count, Convert(s["STDDEV"], rate));
		}

		/// <summary>
		/// A day's price: its close and, for a company's quotes, the open (the previous close), high
		/// and low half a swing beyond them, the volume (see portal-data.json) and the rate applied.
		/// </summary>
		private object Price(Company company, Series series, KeyValuePair<DateTime, double> close, double rate)
		{
			string date = close.Key.ToString("yyyy-MM-dd") + "T00:00:00";
			if (company == null)
				return new { date, close = Convert(close.Value, rate) };
			Quotes quotes = company.Quotes;
			double open = series.OnOrBefore(close.Key.AddDays(-1))?.Value ?? quotes.Start;
			int n = Quotes.Weekdays(quotes.From, close.Key);
			return new
			{
				date, open = Convert(open, rate), high = Convert(Math.Round(Math.Max(open, close.Value) + quotes.Swing / 2, 2), rate),
				low = Convert(Math.Round(Math.Min(open, close.Value) - quotes.Swing / 2, 2), rate), close = Convert(close.Value, rate),
				volume = (long)(data.Companies[company.Code].Volume * (1 + (5 * n % 9) / 10.0)), currencyRate = rate
			};
		}

		private Reply Magic(NameValueCollection q, User user)
		{
			switch (q["id"])
			{
				case "peergroupwvb2":
				{
					WatchList list = DataSet.Same(user.Name, q["p0"]) ? data.FindList(user, q["p1"]) : null;
					return list == null ? Table(Row(-1, "Unknown list [" + q["p1"] + "]")) : Table(CodesAndNames(list.Companies));
				}
				case "peergroupuser2":
				{
					if (!DataSet.Same(user.Name, q["p0"]))
						return Table(Row(-1, "Unknown user [" + q["p0"] + "]", ""));
					var lists = data.Web.UserLists.Where(l => l.Owner == user.Name).Select(l => Row(l.Companies.Count, l.Name, l.Changed.ToString("yyyyMMdd")));
					return Table(new[] { Row(-3, " ", DateTime.Today.AddDays(1).ToString("yyyyMMdd")) }.Concat(lists));
				}
				case "getindexconstituant":
				{
					IndexDef index = data.FindIndex(q["p0"]);
					return index == null ? Table(Row(-1, "Unknown index [" + q["p0"] + "]")) : Table(CodesAndNames(index.Members));
				}
				case "getallidxwithcomp":
					return Table(data.Web.Indexes.Select(i => Row(i.Name, i.CountryCode)));
				case "getallsectors":
					return Table(data.Sectors.Select(s => Row(s.Name, s.Members.Count)));
				default:
					return Table(Row(-1, "Unknown query [" + q["id"] + "]"));
			}
		}

		/// <summary>
		/// api_internal: component 30 exports the companies of the indexes of mcsuniverse.mcsindex
		/// (inactive ones unless mcsinactivecompanies is false), component 32 the peers of a company
		/// (pgaction getpredef, pgname EST_CTRY, EST_ZONE or EST_INTL) or a list of the user (getlist).
		/// The answer is mcstotal and mcsdataresults: a header, then code, active, ticker, country,
		/// name and ISIN of each company.
		/// </summary>
		private Reply ApiInternal(JObject parameters, User user)
		{
			JToken component = parameters["component"];
			IEnumerable<Company> companies;
			switch ((int?)component?["id"])
			{
				case 30:
					JToken universe = component["mcsuniverse"];
					bool inactive = (bool?)universe?["mcsinactivecompanies"] ?? true;
					companies = (universe?["mcsindex"]?["include"] ?? new JArray()).Select(n => data.FindIndex((string)n)).Where(i => i != null)
						.SelectMany(i => i.Members).Distinct().Select(data.Web.FindCompany).Where(c => c != null && (inactive || c.Active));
					break;
				case 32 when (string)component["pgaction"] == "getpredef":
					Company company = data.Web.FindCompany((string)component["company"]);
					string scope = (string)component["pgname"] == "EST_CTRY" ? "ByCountry" : (string)component["pgname"] == "EST_ZONE" ? "ByZone" : "Generic";
					companies = company == null ? Enumerable.Empty<Company>() : data.Web.Peers(company, scope);
					break;
				case 32 when (string)component["pgaction"] == "getlist":
					WatchList list = data.FindList(user, (string)component["pgname"]);
					companies = list == null ? Enumerable.Empty<Company>() : list.Companies.Select(data.Web.FindCompany).Where(c => c != null);
					break;
				default:
					return new Reply(200, "application/json", JsonConvert.SerializeObject(new { error = "Unknown component" }));
			}
			var results = new List<object[]> { new object[] { "code", "active", "ticker", "country", "name", "isin" } };
			results.AddRange(companies.Select(c => new object[] { c.Code, c.Active ? "1" : "0", c.Ticker, c.Country, c.Name, c.Isin }));
			return new Reply(200, "application/json", JsonConvert.SerializeObject(new { mcstotal = results.Count - 1, mcsdataresults = results }));
		}

		/// <summary>
		/// xlsearch.jsp: the companies that match searchco (in the country optionalfield, if given) at
		/// least as well as match asks (any match for match=0), best first: rank, code, ISIN, name, web
		/// site, country, sector, sub-sector, status, ticker, RIC, SEDOL, match level, match type.
		/// </summary>
		private Reply Search(NameValueCollection q)
		{
			string text = q["searchco"] ?? "";
			double level = double.TryParse(q["match"], NumberStyles.Float, CultureInfo.InvariantCulture, out double m) ? m : 0;
			string country = q["optionalfield"];
			var found = data.Web.Companies.Select(c => new { c, l = data.Companies[c.Code], score = data.Match(c, text) })
				.Where(x => x.score > 0 && x.score >= level && (string.IsNullOrEmpty(country) || DataSet.Same(x.c.Country, country)))
				.OrderByDescending(x => x.score).ThenBy(x => x.c.Name).ToList();
			if (found.Count == 0)
				return Table(Row(-1, "No answers found"));
			return Table(found.Select((x, i) => Row(i, x.c.Code, x.c.Isin, x.c.Name, x.l.Web, x.c.Country, x.l.Sector, x.l.SubSector,
				x.c.Active ? "ACTIVE" : "INACTIVE", x.c.Ticker, x.l.Ric, x.l.Sedol, x.score.ToString("0.0000", CultureInfo.InvariantCulture), x.score == 1 ? "EXACT" : "NAME")));
		}

		private IEnumerable<object[]> CodesAndNames(IEnumerable<string> codes)
		{
			return codes.Select(code => Row(code, data.Web.FindCompany(code)?.Name ?? ""));
		}

		private static string Scope(string dpg)
		{
			return dpg == "dpg4" ? "ByCountry" : dpg == "dpg3" ? "ByZone" : "Generic";
		}

		private static IEnumerable<string> Split(string list)
		{
			return (list ?? "").Split(new[] { '_' }, StringSplitOptions.RemoveEmptyEntries).Select(s => s.Trim());
		}

		private static int Number(string text, int otherwise)
		{
			return int.TryParse(text, out int n) ? n : otherwise;
		}

		private static DateTime? Day(string text)
		{
			return DateTime.TryParseExact(text ?? "", "yyyyMMdd", CultureInfo.InvariantCulture, DateTimeStyles.None, out DateTime d) ? d : (DateTime?)null;
		}

		private static double? Convert(double? value, double rate)
		{
			return value == null ? null : (double?)Math.Round(value.Value * rate, 4);
		}

		private static object[] Row(params object[] cells)
		{
			return cells;
		}

		private static string Format(object value)
		{
			return value is double d ? d.ToString("0.##########", CultureInfo.InvariantCulture) : System.Convert.ToString(value, CultureInfo.InvariantCulture);
		}

		private static Reply Table(params object[][] rows)
		{
			return Table((IEnumerable<object[]>)rows);
		}

		private static Reply Table(IEnumerable<object[]> rows)
		{
			return new Reply(200, "text/html", Html(rows));
		}

		/// <summary>The rows as the portal's pages give them: one HTML table, a cell a value.</summary>
		private static string Html(IEnumerable<object[]> rows)
		{
			var html = new StringBuilder("<html><body><table>");
			foreach (object[] row in rows)
				html.Append("<tr>").Append(string.Concat(row.Select(cell => "<td>" + WebUtility.HtmlEncode(Format(cell)) + "</td>"))).Append("</tr>");
			return html.Append("</table></body></html>").ToString();
		}
	}

	/// <summary>The fields and companies of a sid, and how many companies an export has given.</summary>
	internal class RequestSet
	{
		public List<string> Fields { get; } = new List<string>();
		public List<string> Companies { get; } = new List<string>();
		public int Cursor { get; set; }
	}
}
