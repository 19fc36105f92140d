// Stand-in for the data behind the Lantetix Analytics portal (see Program.cs): the classes that
// portal-data.json, shipped beside LantetixAnalyticsPortal.exe, is read into, and what is computed
// from them alone: a field's value for a company and a year, the weekday prices of a company or an
// index, currency rates, peers and the text search of companies.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using Newtonsoft.Json;

namespace AnalyticsPortal
{
	internal class PortalData
	{
		private static readonly string[] Months = { "JAN", "FEB", "MAR", "APR", "MAY", "JUN", "JUL", "AUG", "SEP", "OCT", "NOV", "DEC" };

		public List<FieldDef> Fields { get; set; }
		public List<User> Users { get; set; }
		public Dictionary<string, double> Currencies { get; set; }
		public Dictionary<string, string> Zones { get; set; }
		public List<Company> Companies { get; set; }
		public List<IndexDef> Indexes { get; set; }
		public List<IndexDef> Sectors { get; set; }
		public List<UserList> UserLists { get; set; }
		public List<Portfolio> Portfolios { get; set; }

		public static PortalData Load(string path)
		{
			return JsonConvert.DeserializeObject<PortalData>(File.ReadAllText(path));
		}

		public Company FindCompany(string code)
		{
			return Companies.FirstOrDefault(c => Same(c.Code, code));
		}

		public FieldDef FindField(string id)
		{
			return Fields.FirstOrDefault(f => f.Id == id);
		}

		/// <summary>An index, or a sector (its constituents make a list too).</summary>
		public IndexDef FindIndex(string name)
		{
			return Indexes.Concat(Sectors).FirstOrDefault(i => Same(i.Name, name));
		}

		public UserList FindList(User user, string name)
		{
			return UserLists.FirstOrDefault(l => l.Owner == user.Name && Same(l.Name, name));
		}

		/// <summary>The factor that turns an amount in one currency into the other (rates are per EUR).</summary>
		public double Rate(string from, string to)
		{
			return Currencies[to] / Currencies[from];
		}

		/// <summary>
		/// The active companies of the company's template but itself: in its country (domestic), its
		/// zone (regional) or anywhere (international).
		/// </summary>
		public IEnumerable<Company> Peers(Company company, string scope)
		{
			Func<Company, bool> near = scope == "domestic" ? c => c.Country == company.Country
				: scope == "regional" ? c => ZoneOf(c) == ZoneOf(company)
				: (Func<Company, bool>)(c => true);
			return Companies.Where(c => c != company && c.Active && c.Template == company.Template && near(c));
		}

		private string ZoneOf(Company company)
		{
			return Zones.TryGetValue(company.Country, out string zone) ? zone : company.Country;
		}

		/// <summary>
		/// A field's value for the company, in the year for a yearly field; null when the data has none.
		/// Amounts come in units of the field's scale, dates as dd-MMM-yy.
		/// </summary>
		public object Value(FieldDef field, Company company, int year, int backDays)
		{
			bool hasYear = field.Estimates ? company.Estimates.ContainsKey(year) : company.Years.ContainsKey(year);
			double? amount = null;
			switch (field.Kind)
			{
				case "info":
					return company.Info.TryGetValue(field.Id, out string info) ? info : null;
				case "close":
					amount = company.Quotes.OnOrBefore(DateTime.Today, backDays)?.Close;
					break;
				case "marketcap":
					amount = company.Quotes.OnOrBefore(DateTime.Today, backDays)?.Close * company.Shares;
					break;
				case "currency":
					return hasYear ? company.Currency : null;
				case "fye":
					return hasYear ? ServerDate(company.FiscalYearEnd(year)) : null;
				case "year":
					if (hasYear && company.Years[year].TryGetValue(field.Id, out double reported))
						amount = reported;
					break;
				case "estimate":
					if (hasYear && company.Estimates[year].TryGetValue(field.Id, out List<double> estimates) && estimates.Count > 0)
						amount = estimates.Average();
					break;
				case "margin":
					if (hasYear && company.Years[year].TryGetValue("10001", out double sales) && company.Years[year].TryGetValue("10003", out double income) && sales != 0)
						amount = Math.Round(100 * income / sales, 2);
					break;
				case "closefye":
				case "closefyedate":
					Price price = hasYear && company.FiscalYearEnd(year) <= DateTime.Today ? company.Quotes.OnOrBefore(company.FiscalYearEnd(year), backDays) : null;
					if (field.Kind == "closefyedate")
						return price == null ? null : ServerDate(price.Date);
					amount = price?.Close;
					break;
			}
			return amount == null ? null : (object)(amount.Value / (field.Scale == 0 ? 1 : field.Scale));
		}

		/// <summary>A day as the portal writes it: 31-DEC-24.</summary>
		public static string ServerDate(DateTime day)
		{
			return day.ToString("dd", CultureInfo.InvariantCulture) + "-" + Months[day.Month - 1] + "-" + day.ToString("yy", CultureInfo.InvariantCulture);
		}

		/// <summary>
		/// The weekday levels of an index: base times its members' closes in the index currency,
		/// over the same sum on the base date, while every member has a close.
		/// </summary>
		public List<Price> IndexLevels(IndexDef index, DateTime from, DateTime to)
		{
			List<Company> members = index.Members.Select(FindCompany).ToList();
			Func<DateTime, double?> sum = day =>
			{
				double total = 0;
				foreach (Company c in members)
				{
					Price p = c.Quotes.On(day);
					if (p == null)
						return null;
					total += p.Close * Rate(c.QuoteCurrency, index.Currency);
				}
				return total;
			};
			double? baseSum = sum(index.BaseDate);
			var levels = new List<Price>();
			for (DateTime day = from; day <= to && baseSum != null; day = day.AddDays(1))
			{
				double? total = sum(day);
				if (total != null)
					levels.Add(new Price { Date = day, Close = Math.Round(total.Value * index.Base / baseSum.Value, 2) });
			}
			return levels;
		}

		/// <summary>
		/// How well a company answers a search, from 0 to 1: 1 when the text is its code, ISIN,
		/// ticker, RIC, SEDOL or name; else the part of the text's words that begin a word of its name,
		/// weighed by the part of its name that they cover.
		/// </summary>
		public static double Match(Company company, string text)
		{
			text = text.Trim();
			if (new[] { company.Code, company.Isin, company.Ticker, company.Ric, company.Sedol, company.Name }.Any(code => Same(code, text)))
				return 1;
			string[] words = Words(text), name = Words(company.Name);
			if (words.Length == 0)
				return 0;
			int found = words.Count(w => name.Any(n => n.StartsWith(w, StringComparison.OrdinalIgnoreCase)));
			return Math.Round((double)found / words.Length * (0.5 + 0.5 * Math.Min(found, name.Length) / name.Length), 4);
		}

		private static string[] Words(string text)
		{
			return text.Split(new[] { ' ', '-', ',', '.', '&' }, StringSplitOptions.RemoveEmptyEntries);
		}

		public static bool Same(string a, string b)
		{
			return string.Equals(a?.Trim(), b?.Trim(), StringComparison.OrdinalIgnoreCase);
		}
	}

	internal class FieldDef
	{
		public string Id { get; set; }
		public string Kind { get; set; }
		public double Scale { get; set; }
		public string Provider { get; set; } = "IN";
		public bool Estimates { get; set; }

		/// <summary>Whether the value depends on the year (the 11603 rows of an export).</summary>
		public bool Yearly => Kind != "info" && Kind != "close" && Kind != "marketcap";
	}

	internal class User
	{
		public string Name { get; set; }
		public string Password { get; set; }
		public string TerminalToken { get; set; }
		public List<string> Sources { get; set; }
		public Dictionary<string, string> Profile { get; set; }

		public bool MayUse(FieldDef field)
		{
			return Sources.Contains(field.Provider);
		}
	}

	internal class Company
	{
		public string Code { get; set; }
		public string Isin { get; set; }
		public string Ticker { get; set; }
		public string Ric { get; set; }
		public string Sedol { get; set; }
		public bool Active { get; set; }
		public string Template { get; set; }
		public string Sector { get; set; }
		public string SubSector { get; set; }
		public string Web { get; set; }
		public string Summary { get; set; }
		public string Fye { get; set; }
		public long Shares { get; set; }
		public Quotes Quotes { get; set; }
		public Dictionary<string, string> Info { get; set; }
		public Dictionary<int, Dictionary<string, double>> Years { get; set; }
		public Dictionary<int, Dictionary<string, List<double>>> Estimates { get; set; }

		public string Name => Info["20002"];
		public string Country => Info["11610"];
		public string Currency => Info["12203"];
		public string QuoteCurrency => Info["11821"];

		public DateTime FiscalYearEnd(int year)
		{
			return DateTime.ParseExact(year.ToString("0000") + "-" + Fye, "yyyy-MM-dd", CultureInfo.InvariantCulture);
		}
	}

	internal class Price
	{
		public DateTime Date { get; set; }
		public double? Open { get; set; }
		public double? High { get; set; }
		public double? Low { get; set; }
		public double Close { get; set; }
		public long? Volume { get; set; }
	}

	/// <summary>
	/// Weekday prices from From (to To, or today): for the n-th weekday, close = start + step*n +
	/// swing*((3n mod 7) - 3)/3, open = the previous close (start on the first day), high and low
	/// half a swing beyond them, volume = volume*(1 + (5n mod 9)/10).
	/// </summary>
	internal class Quotes
	{
		public DateTime From { get; set; }
		public DateTime? To { get; set; }
		public double Start { get; set; }
		public double Step { get; set; }
		public double Swing { get; set; }
		public long Volume { get; set; }

		public Price On(DateTime day)
		{
			if (day < From || day > (To ?? DateTime.Today) || day > DateTime.Today || day.DayOfWeek == DayOfWeek.Saturday || day.DayOfWeek == DayOfWeek.Sunday)
				return null;
			int n = Weekdays(From, day);
			double close = Close(n), open = n == 0 ? Start : Close(n - 1);
			return new Price
			{
				Date = day, Open = open, Close = close, High = Math.Round(Math.Max(open, close) + Swing / 2, 2),
				Low = Math.Round(Math.Min(open, close) - Swing / 2, 2), Volume = (long)(Volume * (1 + (5 * n % 9) / 10.0))
			};
		}

		/// <summary>The price of the day, or of the last weekday before it (at most backDays before when backDays is set).</summary>
		public Price OnOrBefore(DateTime day, int backDays)
		{
			for (DateTime d = day.Date; d >= From && (backDays <= 0 || (day - d).Days <= backDays); d = d.AddDays(-1))
			{
				Price p = On(d);
				if (p != null)
					return p;
			}
			return null;
		}

		private double Close(int n)
		{
			return Math.Round(Start + Step * n + Swing * ((3 * n % 7) - 3) / 3.0, 2);
		}

		private static int Weekdays(DateTime from, DateTime to)
		{
			int weeks = (to - from).Days / 7, n = weeks * 5;
			for (DateTime day = from.AddDays(weeks * 7); day < to; day = day.AddDays(1))
			{
				if (day.DayOfWeek != DayOfWeek.Saturday && day.DayOfWeek != DayOfWeek.Sunday)
					n++;
			}
			return n;
		}
	}

	internal class IndexDef
	{
		public string Name { get; set; }
		public string Description { get; set; }
		public string Country { get; set; }
		public string Currency { get; set; }
		public double Base { get; set; }
		public DateTime BaseDate { get; set; }
		public List<string> Members { get; set; }
	}

	internal class UserList
	{
		public string Name { get; set; }
		public string Owner { get; set; }
		public DateTime Changed { get; set; }
		public List<string> Companies { get; set; }
	}

	internal class Portfolio
	{
		public string Owner { get; set; }
		public string List { get; set; }
		public string Description { get; set; }
		public string Currency { get; set; }
		public Newtonsoft.Json.Linq.JArray Positions { get; set; }
		public Newtonsoft.Json.Linq.JArray Cash { get; set; }
		public Newtonsoft.Json.Linq.JArray Other { get; set; }
	}
}
