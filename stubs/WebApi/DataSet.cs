// Stand-in for the data behind the Lantetix web API (see Program.cs): the classes that
// webapi-data.json, shipped beside LantetixWebApi.exe, is read into, and what is computed from
// them alone: a company's weekday closes, its yearly figures and estimates, an index's level,
// currency conversion, and the dates and periods that a request names.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Text.RegularExpressions;
using Newtonsoft.Json;

namespace LantetixWebApi
{
    internal class DataSet
    {
        public int TokenSeconds { get; set; }
        public int RefreshSeconds { get; set; }
        public List<User> Users { get; set; }
        public List<CurrencyRate> Currencies { get; set; }
        public List<FieldDef> Fields { get; set; }
        public Dictionary<string, List<string>> ApiParameters { get; set; }
        public List<Company> Companies { get; set; }
        public List<IndexDef> Indexes { get; set; }
        public List<WatchList> UserLists { get; set; }
        public Dictionary<string, string> Zones { get; set; }

        public static DataSet Load(string path)
        {
            return JsonConvert.DeserializeObject<DataSet>(File.ReadAllText(path));
        }

        public Company FindCompany(string code)
        {
            return Companies.FirstOrDefault(c => Same(c.Code, code));
        }

        /// <summary>
        /// The zone of the company's country (the country itself when the data names none).
        /// </summary>
        public string ZoneOf(Company company)
        {
            return Zones != null && Zones.TryGetValue(company.Country, out string zone) ? zone : company.Country;
        }

        /// <summary>
        /// The active companies of the company's template (its kind of business) but itself, in its
        /// country (ByCountry), its zone (ByZone) or anywhere (any other scope).
        /// </summary>
        public IEnumerable<Company> Peers(Company company, string scope)
        {
            Func<Company, bool> near = Same("ByCountry", scope) ? c => c.Country == company.Country
                : Same("ByZone", scope) ? c => ZoneOf(c) == ZoneOf(company)
                : (Func<Company, bool>)(c => true);
            return Companies.Where(c => c != company && c.Active && c.Template == company.Template && near(c));
        }

        public IndexDef FindIndex(string name)
        {
            return Indexes.FirstOrDefault(i => Same(i.Name, name));
        }

        public FieldDef FindField(string id)
        {
            return Fields.FirstOrDefault(f => Same(f.Id, id));
        }

        public CurrencyRate FindCurrency(string code)
        {
            return Currencies.FirstOrDefault(c => Same(c.Code, code));
        }

        /// <summary>
        /// The factor that turns an amount in one currency into the other (rates are per EUR).
        /// </summary>
        public double Rate(string from, string to)
        {
            return FindCurrency(to).Rate / FindCurrency(from).Rate;
        }

        /// <summary>
        /// The company's closes, or its market capitalisation (close times shares).
        /// </summary>
        public Series CompanySeries(Company company, bool marketCap)
        {
            Quotes q = company.Quotes;
            return new Series(q.From, Min(q.To ?? DateTime.Today, DateTime.Today),
                day => marketCap ? q.Close(day) * company.Shares : q.Close(day));
        }

        /// <summary>
        /// The index level, to 2 decimals: base times the members' closes, in the index currency,
        /// over the same sum on the base date. It runs while every member has a close.
        /// </summary>
        public Series IndexSeries(IndexDef index)
        {
            List<Series> members = index.Members.Select(code => CompanySeries(FindCompany(code), false)).ToList();
            List<string> currencies = index.Members.Select(code => FindCompany(code).QuoteCurrency).ToList();
            Func<DateTime, double?> sum = day =>
            {
                double total = 0;
                for (int i = 0; i < members.Count; i++)
                {
                    double? close = members[i].On(day);
                    if (close == null)
                        return null;
                    total += close.Value * Rate(currencies[i], index.Currency);
                }
                return total;
            };
            double? baseSum = sum(index.BaseDate);
            return new Series(members.Max(m => m.First), members.Min(m => m.Last), day =>
            {
                double? total = sum(day);
                return total == null || baseSum == null ? (double?)null : Math.Round(total.Value * index.Base / baseSum.Value, 2);
            });
        }

        /// <summary>
        /// A date of a request: yyyyMMdd or yyyy-MM-dd, or TODAY, YESTERDAY, CWS, CMS or CYS (the
        /// start of the week, month or year) with an optional offset such as TODAY-5D or CMS+1M
        /// (days when no unit is given). Null for anything else.
        /// </summary>
        public static DateTime? ResolveDate(string text)
        {
            if (text == null)
                return null;
            if (DateTime.TryParseExact(text.Trim(), new[] { "yyyyMMdd", "yyyy-MM-dd" }, CultureInfo.InvariantCulture, DateTimeStyles.None, out DateTime date))
                return date;
            Match m = Regex.Match(text.Trim().ToUpperInvariant(), @"^(TODAY|YESTERDAY|CWS|CMS|CYS)(?:([+-])(\d+)([A-Z]*))?$");
            if (!m.Success)
                return null;
            DateTime today = DateTime.Today;
            switch (m.Groups[1].Value)
            {
                case "YESTERDAY": date = today.AddDays(-1); break;
                case "CWS": date = today.AddDays(-(((int)today.DayOfWeek + 6) % 7)); break;
                case "CMS": date = new DateTime(today.Year, today.Month, 1); break;
                case "CYS": date = new DateTime(today.Year, 1, 1); break;
                default: date = today; break;
            }
            if (!m.Groups[2].Success)
                return date;
            int n = int.Parse(m.Groups[3].Value) * (m.Groups[2].Value == "-" ? -1 : 1);
            return Shift(date, n, m.Groups[4].Value.Length == 0 ? "D" : m.Groups[4].Value);
        }

        /// <summary>
        /// The fiscal year that a period names: a year (2024), or LASTY (the last reported year),
        /// FY (FY0, the year after it) or CY (this calendar year), each with an optional offset as
        /// in LASTY-1, FY1, FY-1 or CY+1. Null for any other text.
        /// </summary>
        public static int? ResolvePeriod(string period, int lastReportedYear)
        {
            Match m = Regex.Match(period.Trim().ToUpperInvariant(), @"^(?:(\d{4})|(LASTY|FY|CY)([+-]?)(\d*))$");
            if (!m.Success)
                return null;
            if (m.Groups[1].Success)
                return int.Parse(m.Groups[1].Value);
            int offset = m.Groups[4].Value.Length == 0 ? 0 : int.Parse(m.Groups[4].Value) * (m.Groups[3].Value == "-" ? -1 : 1);
            switch (m.Groups[2].Value)
            {
                case "LASTY": return lastReportedYear + offset;
                case "FY": return lastReportedYear + 1 + offset;
                default: return DateTime.Today.Year + offset;
            }
        }

        /// <summary>
        /// Moves a date by n days, weeks, months or years (D, DAY(S), W, WEEK(S), M, MONTH(S), Y,
        /// YEAR(S)); null for another unit.
        /// </summary>
        public static DateTime? Shift(DateTime date, int n, string unit)
        {
            switch (unit.ToUpperInvariant().TrimEnd('S'))
            {
                case "D": case "DAY": return date.AddDays(n);
                case "W": case "WEEK": return date.AddDays(7 * n);
                case "M": case "MONTH": return date.AddMonths(n);
                case "Y": case "YEAR": return date.AddYears(n);
                default: return null;
            }
        }

        public static DateTime Min(DateTime a, DateTime b)
        {
            return a < b ? a : b;
        }

        public static bool Same(string a, string b)
        {
            return string.Equals(a, b?.Trim(), StringComparison.OrdinalIgnoreCase);
        }
    }

    /// <summary>
    /// Values by weekday between two days. On gives null for a day outside them or a weekend.
    /// </summary>
    internal class Series
    {
        private readonly Func<DateTime, double?> value;

        public Series(DateTime first, DateTime last, Func<DateTime, double?> value)
        {
            First = first;
            Last = last;
            this.value = value;
        }

        public DateTime First { get; }
        public DateTime Last { get; }

        public double? On(DateTime day)
        {
            return day < First || day > Last || !Quotes.IsWeekday(day) ? null : value(day);
        }

        /// <summary>
        /// The last value on or before the date, with its day; null before the first day.
        /// </summary>
        public KeyValuePair<DateTime, double>? OnOrBefore(DateTime date)
        {
            for (DateTime day = DataSet.Min(date.Date, Last); day >= First; day = day.AddDays(-1))
            {
                double? v = On(day);
                if (v != null)
                    return new KeyValuePair<DateTime, double>(day, v.Value);
            }
            return null;
        }

        /// <summary>
        /// The values from one day to another, the last of each week, month or year unless daily.
        /// </summary>
        public List<KeyValuePair<DateTime, double>> Between(DateTime from, DateTime to, string frequency)
        {
            var points = new List<KeyValuePair<DateTime, double>>();
            for (DateTime day = from.Date < First ? First : from.Date; day <= to && day <= Last; day = day.AddDays(1))
            {
                double? v = On(day);
                if (v == null)
                    continue;
                if (points.Count > 0 && Bucket(points[points.Count - 1].Key, frequency) == Bucket(day, frequency))
                    points.RemoveAt(points.Count - 1);
                points.Add(new KeyValuePair<DateTime, double>(day, v.Value));
            }
            return points;
        }

        private static string Bucket(DateTime day, string frequency)
        {
            switch (frequency)
            {
                case "Weekly": return day.AddDays(-(((int)day.DayOfWeek + 6) % 7)).ToString("yyyyMMdd");
                case "Monthly": return day.ToString("yyyyMM");
                case "Yearly": return day.ToString("yyyy");
                default: return day.ToString("yyyyMMdd");
            }
        }
    }

    internal class User
    {
        public string Name { get; set; }
        public string Password { get; set; }
        public string TerminalToken { get; set; }
        public List<int> Services { get; set; }

        /// <summary>
        /// A user with no list of services may use every field.
        /// </summary>
        public bool MayUse(FieldDef field)
        {
            return Services == null || field.Services.All(Services.Contains);
        }
    }

    internal class CurrencyRate
    {
        public string Code { get; set; }
        public string Name { get; set; }
        public string CountryCode { get; set; }
        public double Rate { get; set; }
    }

    internal class FieldDef
    {
        public string Id { get; set; }
        public string Name { get; set; }
        public string Category { get; set; }
        public List<string> Alias { get; set; }
        public string Type { get; set; }
        public string Format { get; set; }
        public string Unit { get; set; }
        public bool Scale { get; set; }
        public bool Convert { get; set; }
        public List<int> Services { get; set; }
    }

    internal class Company
    {
        public string Code { get; set; }
        public string Name { get; set; }
        public string Isin { get; set; }
        public string Ticker { get; set; }
        public string Country { get; set; }
        public List<string> InstrumentCodes { get; set; }
        public List<string> BloombergCodes { get; set; }
        public bool Active { get; set; }
        public string Template { get; set; }
        public string Currency { get; set; }
        public string QuoteCurrency { get; set; }
        public string Fye { get; set; }
        public long Shares { get; set; }
        public Quotes Quotes { get; set; }
        public Dictionary<int, Dictionary<string, double>> Years { get; set; }
        public Dictionary<int, Dictionary<string, List<double>>> Estimates { get; set; }
        public Dictionary<int, Dictionary<string, double>> Esg { get; set; }
        public List<Officer> Officers { get; set; }
        public List<Holder> Shareholders { get; set; }

        public int LastReportedYear => Years.Keys.Max();

        public DateTime FiscalYearEnd(int year)
        {
            return DateTime.ParseExact(year.ToString("0000") + "-" + Fye, "yyyy-MM-dd", CultureInfo.InvariantCulture);
        }

        /// <summary>
        /// The last reported fiscal year that ended on or before the date; null if none.
        /// </summary>
        public int? ReportedYearAt(DateTime date)
        {
            var years = Years.Keys.Where(y => FiscalYearEnd(y) <= date).ToList();
            return years.Count == 0 ? (int?)null : years.Max();
        }

        /// <summary>
        /// A reported figure of the year, or else the statistic (MEAN unless MEDIAN, HIGH or LOW)
        /// of the analysts' estimates for it; null when the data has neither.
        /// </summary>
        public double? YearValue(string field, int year, string statistic)
        {
            if (Years.TryGetValue(year, out var reported) && reported.TryGetValue(field, out double value))
                return value;
            if (Estimates.TryGetValue(year, out var estimates) && estimates.TryGetValue(field, out var list) && list.Count > 0)
                return Statistics(list)[(statistic ?? "MEAN").ToUpperInvariant()];
            return null;
        }

        public static Dictionary<string, double> Statistics(List<double> values)
        {
            var sorted = values.OrderBy(v => v).ToList();
            int n = sorted.Count;
            double mean = sorted.Average();
            return new Dictionary<string, double>
            {
                ["MEAN"] = mean,
                ["MEDIAN"] = n % 2 == 1 ? sorted[n / 2] : (sorted[n / 2 - 1] + sorted[n / 2]) / 2,
                ["HIGH"] = sorted[n - 1],
                ["LOW"] = sorted[0],
                ["SUM"] = sorted.Sum(),
                ["STDDEV"] = Math.Sqrt(sorted.Sum(v => (v - mean) * (v - mean)) / n)
            };
        }
    }

    /// <summary>
    /// Weekday closes from From (to To, or without end): for the n-th weekday,
    /// close = start + step*n + swing*((3n mod 7) - 3)/3, to 2 decimals.
    /// </summary>
    internal class Quotes
    {
        public DateTime From { get; set; }
        public DateTime? To { get; set; }
        public double Start { get; set; }
        public double Step { get; set; }
        public double Swing { get; set; }

        public double Close(DateTime day)
        {
            int n = Weekdays(From, day);
            return Math.Round(Start + Step * n + Swing * ((3 * n % 7) - 3) / 3.0, 2);
        }

        public static bool IsWeekday(DateTime day)
        {
            return day.DayOfWeek != DayOfWeek.Saturday && day.DayOfWeek != DayOfWeek.Sunday;
        }

        /// <summary>
        /// The weekdays from one day (included) to another (excluded).
        /// </summary>
        public static int Weekdays(DateTime from, DateTime to)
        {
            int weeks = (to - from).Days / 7;
            int n = weeks * 5;
            for (DateTime day = from.AddDays(weeks * 7); day < to; day = day.AddDays(1))
            {
                if (IsWeekday(day))
                    n++;
            }
            return n;
        }
    }

    internal class IndexDef
    {
        public string Name { get; set; }
        public string Description { get; set; }
        public string CountryCode { get; set; }
        public string Currency { get; set; }
        public double Base { get; set; }
        public DateTime BaseDate { get; set; }
        public List<string> Members { get; set; }
    }

    internal class Officer
    {
        public string Name { get; set; }
        public string Title { get; set; }
        public int Rank { get; set; }
    }

    internal class Holder
    {
        public string Name { get; set; }
        public long Shares { get; set; }
    }

    internal class WatchList
    {
        public string Id { get; set; }
        public string Name { get; set; }
        public string Owner { get; set; }
        public DateTime Changed { get; set; }
        public List<string> Companies { get; set; }
    }
}
