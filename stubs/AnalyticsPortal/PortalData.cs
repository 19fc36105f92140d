// Stand-in for the data behind the Lantetix Analytics portal (see Program.cs): the web API
// stand-in's data set (stubs/WebApi/DataSet.cs, built in here, read from webapi-data.json: users,
// currencies, companies with their quotes, figures and estimates, indexes, user lists, zones) and
// what is the portal's own, read from portal-data.json (both shipped beside
// LantetixAnalyticsPortal.exe): FenraLin's dictionary fields and how each is computed, the users'
// licences, sectors, the companies' other codes, figures and target prices, the portfolio
// service's feeds and portfolios. From them alone it computes a field's value for a company and a
// year and the text search of companies.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using LantetixWebApi;
using Newtonsoft.Json;

namespace AnalyticsPortal
{
	internal class PortalData
	{
		private static readonly string[] Months = { "JAN", "FEB", "MAR", "APR", "MAY", "JUN", "JUL", "AUG", "SEP", "OCT", "NOV", "DEC" };

		public DataSet Web { get; private set; }
		public List<FieldDef> Fields { get; set; }
		public Dictionary<string, Licence> Users { get; set; }
		public List<IndexDef> Sectors { get; set; }
		public Dictionary<string, Listing> Companies { get; set; }
		public Dictionary<int, string> Feeds { get; set; }
		public List<Portfolio> Portfolios { get; set; }

		/// <summary>The data files webapi-data.json and portal-data.json of the folder.</summary>
		public static PortalData Load(string folder)
		{
			PortalData data = JsonConvert.DeserializeObject<PortalData>(File.ReadAllText(Path.Combine(folder, "portal-data.json")));
			data.Web = DataSet.Load(Path.Combine(folder, "webapi-data.json"));
			return data;
		}

		public FieldDef FindField(string id)
		{
			return Fields.FirstOrDefault(f => f.Id == id);
		}

		/// <summary>An index, or a sector (its constituents make a list too).</summary>
		public IndexDef FindIndex(string name)
		{
			return Web.Indexes.Concat(Sectors).FirstOrDefault(i => DataSet.Same(i.Name, name));
		}

		public WatchList FindList(User user, string name)
		{
			return Web.UserLists.FirstOrDefault(l => l.Owner == user.Name && DataSet.Same(l.Name, name));
		}

		public bool MayUse(User user, FieldDef field)
		{
			return Users[user.Name].Sources.Contains(field.Provider);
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
					return typeof(Company).GetProperty(field.Source).GetValue(company);
				case "close":
					amount = Close(company, DateTime.Today, backDays)?.Value;
					break;
				case "marketcap":
					amount = Close(company, DateTime.Today, backDays)?.Value * company.Shares;
					break;
				case "currency":
					return hasYear ? company.Currency : null;
				case "fye":
					return hasYear ? ServerDate(company.FiscalYearEnd(year)) : null;
				case "year":
					amount = hasYear ? Figure(company, year, field) : null;
					break;
				case "estimate":
					if (hasYear && company.Estimates[year].TryGetValue(field.Source, out List<double> estimates) && estimates.Count > 0)
						amount = estimates.Average();
					break;
				case "margin":
					double? sales = hasYear ? Figure(company, year, FindField("10001")) : null, income = hasYear ? Figure(company, year, FindField("10003")) : null;
					if (sales != null && income != null && sales != 0)
						amount = Math.Round(100 * income.Value / sales.Value, 2);
					break;
				case "closefye":
				case "closefyedate":
					KeyValuePair<DateTime, double>? price = hasYear && company.FiscalYearEnd(year) <= DateTime.Today ? Close(company, company.FiscalYearEnd(year), backDays) : null;
					if (field.Kind == "closefyedate")
						return price == null ? null : ServerDate(price.Value.Key);
					amount = price?.Value;
					break;
			}
			return amount == null ? null : (object)(amount.Value / (field.Scale == 0 ? 1 : field.Scale));
		}

		/// <summary>A reported figure of the year: the web API's (the field's source) or the portal's own.</summary>
		public double? Figure(Company company, int year, FieldDef field)
		{
			Dictionary<string, double> figures = field.Source != null ? company.Years[year] : Companies[company.Code].Years.TryGetValue(year, out var own) ? own : null;
			return figures != null && figures.TryGetValue(field.Source ?? field.Id, out double value) ? value : (double?)null;
		}

		/// <summary>The close of the day, or of the last weekday before it (at most backDays before when backDays is set), with its day.</summary>
		private KeyValuePair<DateTime, double>? Close(Company company, DateTime day, int backDays)
		{
			KeyValuePair<DateTime, double>? close = Web.CompanySeries(company, false).OnOrBefore(day);
			return close != null && (backDays <= 0 || (day - close.Value.Key).Days <= backDays) ? close : null;
		}

		/// <summary>A day as the portal writes it: 31-DEC-24.</summary>
		public static string ServerDate(DateTime day)
		{
			return day.ToString("dd", CultureInfo.InvariantCulture) + "-" + Months[day.Month - 1] + "-" + day.ToString("yy", CultureInfo.InvariantCulture);
		}

		/// <summary>
		/// How well a company answers a search, from 0 to 1: 1 when the text is its code, ISIN,
		/// ticker, RIC, SEDOL or name; else the part of the text's words that begin a word of its name,
		/// weighed by the part of its name that they cover.
		/// </summary>
		public double Match(Company company, string text)
		{
			text = text.Trim();
			Listing listing = Companies[company.Code];
			if (new[] { company.Code, company.Isin, company.Ticker, listing.Ric, listing.Sedol, company.Name }.Any(code => DataSet.Same(code, text)))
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
	}

	internal class FieldDef
	{
		public string Id { get; set; }
		public string Kind { get; set; }
		public string Source { get; set; }
		public double Scale { get; set; }
		public string Provider { get; set; } = "IN";
		public bool Estimates { get; set; }

		/// <summary>Whether the value depends on the year (the 11603 rows of an export).</summary>
		public bool Yearly => Kind != "info" && Kind != "close" && Kind != "marketcap";
	}

	/// <summary>The sources of fields a user may see, and what the portal tells FenraLin of the user's licence.</summary>
	internal class Licence
	{
		public List<string> Sources { get; set; }
		public Dictionary<string, string> Profile { get; set; }
	}

	/// <summary>What the portal holds of a company beside the web API's data.</summary>
	internal class Listing
	{
		public string Ric { get; set; }
		public string Sedol { get; set; }
		public string Sector { get; set; }
		public string SubSector { get; set; }
		public string Web { get; set; }
		public long Volume { get; set; }
		public Dictionary<int, Dictionary<string, double>> Years { get; set; }
		public Dictionary<int, List<double>> Targets { get; set; }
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
