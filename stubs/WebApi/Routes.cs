// Stand-in for the routes of the Lantetix web API that the add-in 006_MiriNia calls (see
// Program.cs): each reply is computed from the request's body (company or index, field, period or
// dates, frequency, currency, scale factor, rounding, statistic) and the data set. The names in
// the replies are those that the add-in's WelnoFen DTOs, Model.Field, IndexInfoListDto and
// Model.UserLists read.
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text.RegularExpressions;

namespace LantetixWebApi
{
    internal class Routes
    {
        /// <summary>
        /// The kinds of reply object, by the number the add-in gives them (Constants.EntityType).
        /// </summary>
        private enum Entity
        {
            FinancialItem = 0,
            FinancialMeta = 1,
            CompanyInfo = 2,
            CalculatedItem = 4,
            TimePoint = 5,
            IndexQuote = 9,
            IndexMeta = 10,
            Lookup = 12,
            TimePointRange = 16,
            ShareholderItem = 17,
            OfficerItem = 18,
            EstimatesAsReported = 22,
            DetailsItem = 24,
            TableMatrix = 25,
            CompanyMetaFull = 26,
            EsgItem = 29
        }

        private const string DefaultSource = "INQ";

        /// <summary>
        /// Service numbers (Constants.ServiceType) of the fields that /api/v1/company/ serves:
        /// fundamentals, interim, estimates, historical estimates, financial metadata.
        /// </summary>
        private static readonly int[] YearServices = { 1, 2, 3, 4, 12 };

        private static readonly string[] InfoFields = { "NAME", "CURRENCY", "QUOTECURRENCY" };

        private static readonly string[] Statistics = { "MEAN", "MEDIAN", "HIGH", "LOW" };

        private static readonly string[] Frequencies = { "Daily", "Weekly", "Monthly", "Yearly" };

        /// <summary>
        /// The scale factors: id, name, divisor.
        /// </summary>
        private static readonly Tuple<string, string, double>[] Scales =
        {
            Tuple.Create("U", "unit", 1.0),
            Tuple.Create("K", "thousands", 1e3),
            Tuple.Create("M", "millions", 1e6),
            Tuple.Create("B", "billions", 1e9)
        };

        private readonly DataSet data;

        public Routes(DataSet data)
        {
            this.data = data;
        }

        /// <summary>
        /// GET /api/v1/dictionary/layer: the fields, each authorized if the caller's services
        /// cover it.
        /// </summary>
        public object Dictionary(Call call)
        {
            return data.Fields.Select(f => new
            {
                id = f.Id, name = f.Name, category = f.Category, alias = f.Alias, type = f.Type, format = f.Format, unit = f.Unit,
                scale = f.Scale, convert = f.Convert, services = f.Services, authorized = call.User.MayUse(f)
            }).ToList();
        }

        /// <summary>
        /// GET /api/v1/dictionary/api-parameter/items: the advanced parameters accepted, by
        /// function.
        /// </summary>
        public object ApiParameters(Call call)
        {
            return data.ApiParameters;
        }

        /// <summary>
        /// GET /api/v1/dictionary/api-parameter/scale-factor.
        /// </summary>
        public object ScaleFactors(Call call)
        {
            return Scales.Select(s => new { id = s.Item1, description = s.Item2 }).ToList();
        }

        /// <summary>
        /// GET /api/v1/dictionary/currencies: the currencies that the data has rates for.
        /// </summary>
        public object Currencies(Call call)
        {
            return data.Currencies.Select(c => new { code = c.Code, name = c.Name, countryCode = c.CountryCode }).ToList();
        }

        /// <summary>
        /// GET /api/v1/index/info/list.
        /// </summary>
        public object IndexList(Call call)
        {
            return data.Indexes.Select(i => new { name = i.Name, countryCode = i.CountryCode }).ToList();
        }

        /// <summary>
        /// GET /api/v1/get-user-lists: the caller's watch lists.
        /// </summary>
        public object UserLists(Call call)
        {
            var lists = data.UserLists.Where(l => l.Owner == call.User.Name).ToList();
            return new
            {
                _meta = new
                {
                    size = lists.Count, cached = false, expire = 0, page_size = lists.Count, cache_source = "", cache_type = "",
                    request_timestamp = DateTimeOffset.UtcNow.ToUnixTimeMilliseconds() / 1000.0, elapsed_time = 0
                },
                _data = lists.Select(l => new { node = new { id = l.Id, name = l.Name } }).ToList(),
                _pagination = new { size = lists.Count, page_size = lists.Count }
            };
        }

        /// <summary>
        /// POST /api/v1/get-user-list {"watchListId"}: one of the caller's lists with its
        /// companies.
        /// </summary>
        public object UserList(Call call)
        {
            string id = call.Get("watchListId");
            WatchList list = data.UserLists.FirstOrDefault(l => l.Id == id && l.Owner == call.User.Name)
                ?? throw new ApiError(404, 3004, "Invalid code [" + id + "]: no such list");
            var items = list.Companies.Select(data.FindCompany).Select((c, i) => new
            {
                isin = c.Isin, name = c.Name, sort = i + 1, issuer_id = c.Code, company_code = c.Code
            });
            return new { node = new { id = list.Id, name = list.Name, attributes = new { list = items.ToList(), schema = "company" } } };
        }

        /// <summary>
        /// GET /api/v1/get-user-lists-details: the caller's lists with their size and last change.
        /// </summary>
        public object UserListsDetails(Call call)
        {
            var lists = data.UserLists.Where(l => l.Owner == call.User.Name)
                .Select(l => new { name = l.Name, size = l.Companies.Count, date = l.Changed.ToString("yyyy-MM-dd") }).ToList();
            return new { data = lists };
        }

        /// <summary>
        /// POST /api/v1/get-user-list-by-name {"ListName"}: the companies of one of the caller's
        /// lists.
        /// </summary>
        public object UserListByName(Call call)
        {
            string name = call.Get("ListName");
            WatchList list = data.UserLists.FirstOrDefault(l => l.Owner == call.User.Name && DataSet.Same(l.Name, name))
                ?? throw new ApiError(404, 3004, "Invalid code [" + name + "]: no such list");
            return new { data = list.Companies.Select(data.FindCompany).Select(Peer).ToList() };
        }

        /// <summary>
        /// POST /api/v1/peer {"PeerType", "CompanyCode"}: the active companies of the company's
        /// template (its kind of business) but itself, in its country (ByCountry), its zone (ByZone)
        /// or anywhere (Generic).
        /// </summary>
        public object Peers(Call call)
        {
            string code = call.Get("CompanyCode");
            Company company = data.FindCompany(code) ?? throw new ApiError(404, 3001, "Invalid Company Code [" + code + "]");
            string type = call.Get("PeerType") ?? "Generic";
            if (!new[] { "ByCountry", "ByZone", "Generic" }.Any(t => DataSet.Same(t, type)))
                throw new ApiError(400, 3030, "AdvParam : Invalid parameter [PeerType]");
            return new { data = data.Peers(company, type).Select(Peer).ToList() };
        }

        /// <summary>
        /// POST /api/v1/timeserie/fxrate/range {"CurrencyFrom", "CurrencyTo", "StartDate",
        /// "EndDate"}: the rate of each weekday between the dates, keyed by day.
        /// </summary>
        public object FxRateRange(Call call)
        {
            string from = call.Get("CurrencyFrom"), to = call.Get("CurrencyTo");
            CurrencyRate baseCurrency = data.FindCurrency(from) ?? throw new ApiError(400, 3032, "Currency : Invalid currency code or name [" + from + "]");
            CurrencyRate quote = data.FindCurrency(to) ?? throw new ApiError(400, 3032, "Currency : Invalid currency code or name [" + to + "]");
            DateTime start = DataSet.ResolveDate(call.Get("StartDate")) ?? throw new ApiError(400, 3024, "Invalid or missing start date [" + call.Get("StartDate") + "]");
            DateTime end = DataSet.ResolveDate(call.Get("EndDate")) ?? throw new ApiError(400, 3025, "Invalid or missing end date or duration [" + call.Get("EndDate") + "]");
            var rates = new SortedDictionary<string, object>();
            for (DateTime day = start; day <= end; day = day.AddDays(1))
            {
                if (Quotes.IsWeekday(day))
                    rates[day.ToString("yyyy-MM-dd")] = new { @base = baseCurrency.Code, quote = quote.Code, rate = data.Rate(baseCurrency.Code, quote.Code), valueDate = day.ToString("yyyy-MM-dd") };
            }
            return new { data = rates };
        }

        private object Peer(Company c)
        {
            return new { companyCode = c.Code, companyName = c.Name, countryCodeThreeLetter = new System.Globalization.RegionInfo(c.Country).ThreeLetterISORegionName, isin = c.Isin, ticker = c.Ticker };
        }

        /// <summary>
        /// POST /api/v1/lookup/company {"search", "activeOnly", "limit"}: the companies whose code,
        /// ISIN, instrument code, Bloomberg code or ticker is the text, then those whose name
        /// starts with it, then those whose name holds it.
        /// </summary>
        public object Lookup(Call call)
        {
            string text = call.Get("search") ?? "";
            bool activeOnly = string.Equals(call.Get("activeOnly"), "true", StringComparison.OrdinalIgnoreCase);
            int limit = int.TryParse(call.Get("limit"), out int n) && n > 0 ? n : 20;
            Func<Company, int> rank = c =>
                text.Length == 0 ? 0
                : new[] { c.Code, c.Isin, c.Ticker }.Concat(c.InstrumentCodes).Concat(c.BloombergCodes).Any(code => DataSet.Same(code, text)) ? 1
                : c.Name.StartsWith(text, StringComparison.OrdinalIgnoreCase) ? 2
                : c.Name.IndexOf(text, StringComparison.OrdinalIgnoreCase) >= 0 ? 3 : 0;
            var results = data.Companies.Where(c => (!activeOnly || c.Active) && rank(c) > 0).OrderBy(rank).Take(limit)
                .Select(c => new
                {
                    id = c.Code, name = c.Name, isin = new[] { c.Isin }, lantetix_code = c.InstrumentCodes, bg_code = c.BloombergCodes,
                    ticker = c.Ticker, country_code = c.Country
                }).ToList();
            return Data(new { entity = Entity.Lookup, count = results.Count, results });
        }

        /// <summary>
        /// POST /api/v1/company/: a reported figure of the fiscal year, or the statistic of the
        /// analysts' estimates for a year not reported yet; FYE is the day the year ends.
        /// </summary>
        public object Fundamentals(Call call)
        {
            Company company = CompanyOf(call);
            FieldDef field = FieldOf(call, f => f.Services.Any(YearServices.Contains));
            string statistic = Statistic(call);
            int? year = FiscalYear(call, company);
            string end = year == null ? null : company.FiscalYearEnd(year.Value).ToString("yyyy-MM-dd");
            if (field.Id == "FYE")
                return Data(new { entity = Entity.FinancialMeta, instrumentData = Instrument(company), id = field.Id, source = Source(call), value = end, isNullVal = end == null });

            double? value = Adjust(call, field, year == null ? null : company.YearValue(field.Id, year.Value, statistic), company.Currency, out string currency);
            return Data(new
            {
                entity = Entity.FinancialItem, instrumentData = Instrument(company), id = field.Id, source = Source(call), valueDate = end,
                currency, value, isNullVal = value == null
            });
        }

        /// <summary>
        /// POST /api/v1/timeserie/company/: the close (PRICE) or the market capitalisation
        /// (MARKETCAP) on the day asked, or on the last weekday before it.
        /// </summary>
        public object CompanyPoint(Call call)
        {
            Company company = CompanyOf(call);
            FieldDef field = FieldOf(call, IsQuoteField);
            var point = data.CompanySeries(company, field.Id == "MARKETCAP").OnOrBefore(PointDate(call, company));
            double? value = Adjust(call, field, point?.Value, company.QuoteCurrency, out string currency);
            return Data(new
            {
                entity = Entity.TimePoint, instrumentData = Instrument(company), id = field.Id, source = Source(call),
                valueDate = point?.Key.ToString("yyyy-MM-dd"), currency, value, isNullVal = value == null
            });
        }

        /// <summary>
        /// POST /api/v1/timeserie/company/range: the closes or market capitalisations between two
        /// days.
        /// </summary>
        public object CompanyRange(Call call)
        {
            Company company = CompanyOf(call);
            FieldDef field = FieldOf(call, IsQuoteField);
            return Range(call, field, data.CompanySeries(company, field.Id == "MARKETCAP"), company.QuoteCurrency, Instrument(company));
        }

        /// <summary>
        /// POST /api/v1/timeserie/index/: the index level (PRICE) on the day asked, or on the last
        /// weekday before it.
        /// </summary>
        public object IndexPoint(Call call)
        {
            IndexDef index = IndexOf(call);
            FieldDef field = FieldOf(call, f => f.Id == "PRICE");
            var point = data.IndexSeries(index).OnOrBefore(PointDate(call, null));
            double? value = Adjust(call, field, point?.Value, index.Currency, out string currency);
            return Data(new
            {
                entity = Entity.IndexQuote, instrument = index.Name, id = field.Id, valueDate = point?.Key.ToString("yyyy-MM-dd"),
                currency, value, isNullVal = value == null
            });
        }

        /// <summary>
        /// POST /api/v1/timeserie/index/range: the index levels between two days.
        /// </summary>
        public object IndexRange(Call call)
        {
            IndexDef index = IndexOf(call);
            FieldDef field = FieldOf(call, f => f.Id == "PRICE");
            return Range(call, field, data.IndexSeries(index), index.Currency, new { id = index.Name, name = index.Description });
        }

        /// <summary>
        /// POST /api/v1/company/info/: a field of the company's information; without a field, the
        /// company's metadata (as CompanyLookUp.getCompanyMeta asks it).
        /// </summary>
        public object CompanyInfo(Call call)
        {
            Company company = CompanyOf(call);
            if (call.Get("id") == null)
            {
                return Data(new
                {
                    entity = Entity.CompanyMetaFull, instrument = company.Code, instrumentData = Instrument(company), isin = company.Isin,
                    fundamentalSource = DefaultSource, fundamentalTemplate = company.Template, estimatesSource = DefaultSource,
                    estimatesTemplate = company.Template, fundamentalFYE = company.FiscalYearEnd(company.LastReportedYear).ToString("yyyy-MM-dd")
                });
            }
            FieldDef field = FieldOf(call, f => InfoFields.Contains(f.Id));
            string value = field.Id == "NAME" ? company.Name : field.Id == "CURRENCY" ? company.Currency : company.QuoteCurrency;
            return Data(new { entity = Entity.CompanyInfo, instrumentData = Instrument(company), id = field.Id, source = Source(call), value, isNullVal = false });
        }

        /// <summary>
        /// POST /api/v1/index/info/: the index's name (NAME) or currency.
        /// </summary>
        public object IndexInfo(Call call)
        {
            IndexDef index = IndexOf(call);
            FieldDef field = FieldOf(call, f => InfoFields.Contains(f.Id));
            string value = field.Id == "NAME" ? index.Description : index.Currency;
            return Data(new { entity = Entity.IndexMeta, instrument = index.Name, id = field.Id, value, isNullVal = false });
        }

        /// <summary>
        /// POST /api/v1/company/esg: the ESG score of the fiscal year, the mean of its E, S and G
        /// pillars to one decimal.
        /// </summary>
        public object Esg(Call call)
        {
            Company company = CompanyOf(call);
            FieldDef field = FieldOf(call, f => f.Id == "ESGSCORE");
            int? year = FiscalYear(call, company);
            Dictionary<string, double> pillars = null;
            if (year != null)
                company.Esg.TryGetValue(year.Value, out pillars);
            double? score = pillars == null ? (double?)null : Round(call, Math.Round(pillars.Values.Average(), 1));
            return Data(new
            {
                entity = Entity.EsgItem, instrumentData = Instrument(company), instrument = company.Code, id = field.Id, source = Source(call),
                value = score, scrore = (int)Math.Round(score ?? 0), treelevel = "0",
                metadata = pillars == null ? null : string.Join(", ", pillars.Select(p => p.Key + " " + p.Value)), isNullVal = score == null
            });
        }

        /// <summary>
        /// POST /api/v1/calculator/: PE, the close converted to the reporting currency over the EPS
        /// of the fiscal year. With a referencedate: the close of that day and the last year
        /// reported by then; with a referenceperiod: the close at the end of that year (today if
        /// later). The price and the EPS come back as its transparency.
        /// </summary>
        public object Calculator(Call call)
        {
            Company company = CompanyOf(call);
            FieldDef field = FieldOf(call, f => f.Id == "PE");
            DateTime date;
            int? year;
            if (call.Get("referencedate") != null)
            {
                date = PointDate(call, company);
                year = company.ReportedYearAt(date);
            }
            else
            {
                year = FiscalYear(call, company);
                date = year == null ? DateTime.Today : DataSet.Min(company.FiscalYearEnd(year.Value), DateTime.Today);
            }
            var close = data.CompanySeries(company, false).OnOrBefore(date);
            double? price = close?.Value * data.Rate(company.QuoteCurrency, company.Currency);
            double? eps = year == null ? null : company.YearValue("EPS", year.Value, null);
            double? pe = price == null || eps == null || eps == 0 ? (double?)null : Round(call, price.Value / eps.Value);
            object instrument = Instrument(company);
            return Data(new
            {
                entity = Entity.CalculatedItem, instrumentData = instrument, id = field.Id, value = pe, isNullVal = pe == null,
                transparency = new object[]
                {
                    new
                    {
                        entity = Entity.TimePoint, instrumentData = instrument, id = "PRICE", source = Source(call), valueDate = close?.Key.ToString("yyyy-MM-dd"),
                        currency = company.Currency, value = price, isNullVal = price == null
                    },
                    new
                    {
                        entity = Entity.FinancialItem, instrumentData = instrument, id = "EPS", source = Source(call),
                        valueDate = year == null ? null : company.FiscalYearEnd(year.Value).ToString("yyyy-MM-dd"), currency = company.Currency, value = eps,
                        isNullVal = eps == null
                    }
                }
            });
        }

        /// <summary>
        /// POST /api/v1/company/details/: the officers by rank, or the shareholders by size with
        /// their part of the shares.
        /// </summary>
        public object Details(Call call)
        {
            Company company = CompanyOf(call);
            FieldDef field = FieldOf(call, f => f.Id == "OFFICERS" || f.Id == "SHAREHOLDERS");
            IEnumerable<object> details;
            if (field.Id == "OFFICERS")
            {
                details = company.Officers.OrderBy(o => o.Rank).Select(o => new { entity = Entity.OfficerItem, name = o.Name, rank = o.Rank, title = o.Title });
            }
            else
            {
                details = company.Shareholders.OrderByDescending(h => h.Shares).Select(h => new
                {
                    entity = Entity.ShareholderItem, name = h.Name, nbShares = h.Shares, pctShares = Math.Round(100.0 * h.Shares / company.Shares, 2),
                    pctVotes = Math.Round(100.0 * h.Shares / company.Shares, 2)
                });
            }
            return Data(new { entity = Entity.DetailsItem, instrumentData = Instrument(company), id = field.Id, source = Source(call), details = details.ToList() });
        }

        /// <summary>
        /// POST /api/v1/company/as-reported/: the analysts' estimates as a table, a row by field and
        /// a column by fiscal year (id FY0, FY1...), each cell their statistics, converted and
        /// scaled as the field allows.
        /// </summary>
        public object AsReported(Call call)
        {
            Company company = CompanyOf(call);
            FieldDef table = FieldOf(call, f => f.Id == "ESTIMATESASREPORTED");
            string currency = TargetCurrency(call, company.Currency);
            Tuple<string, string, double> scale = Scale(call);
            List<int> years = company.Estimates.Keys.OrderBy(y => y).ToList();
            List<FieldDef> fields = data.Fields.Where(f => company.Estimates.Values.Any(e => e.ContainsKey(f.Id))).ToList();
            var rows = fields.Select((f, i) =>
            {
                double factor = (f.Convert ? data.Rate(company.Currency, currency) : 1) / (f.Scale ? scale.Item3 : 1);
                var values = years.Select(y =>
                {
                    company.Estimates[y].TryGetValue(f.Id, out List<double> estimates);
                    Dictionary<string, double> stats = estimates == null || estimates.Count == 0 ? null : Company.Statistics(estimates);
                    return new
                    {
                        entity = Entity.EstimatesAsReported, level = 1, currency = f.Convert ? currency : null, measure = f.Id, unit = f.Scale ? scale.Item1 : "U",
                        data = stats == null ? null : new
                        {
                            mean = Round(call, stats["MEAN"] * factor), median = Round(call, stats["MEDIAN"] * factor), high = Round(call, stats["HIGH"] * factor),
                            low = Round(call, stats["LOW"] * factor), sum = Round(call, stats["SUM"] * factor), amount = estimates.Count,
                            values_std_dev = Round(call, stats["STDDEV"] * factor)
                        }
                    };
                }).ToList();
                return new { id = i + 1, name = f.Name, attributes = f.Id, values };
            }).ToList();
            var columns = years.Select(y => new { name = y.ToString(), id = "FY" + (y - company.LastReportedYear - 1) }).ToList();
            return Data(new { entity = Entity.TableMatrix, instrumentData = Instrument(company), columns, rows });
        }

        private static object Data(object value)
        {
            return new { data = value };
        }

        private object Range(Call call, FieldDef field, Series series, string nativeCurrency, object instrument)
        {
            DateTime from, to;
            Window(call, out from, out to);
            string frequency = call.Get("frequency") ?? "Daily";
            frequency = Frequencies.FirstOrDefault(f => DataSet.Same(f, frequency) || DataSet.Same(f.Substring(0, 1), frequency))
                ?? throw new ApiError(400, 3034, "Invalid frequency parameter [" + frequency + "]");
            string sort = call.Get("sort") ?? "ASC";
            if (!DataSet.Same("ASC", sort) && !DataSet.Same("DESC", sort))
                throw new ApiError(400, 3030, "AdvParam : Invalid parameter [sort]");

            var points = series.Between(from, to, frequency);
            if (DataSet.Same("DESC", sort))
                points.Reverse();
            var dataArray = points.Select(p =>
            {
                double? value = Adjust(call, field, p.Value, nativeCurrency, out string currency);
                return new
                {
                    entity = Entity.TimePointRange, instrumentData = instrument, id = field.Id, source = Source(call), valueDate = p.Key.ToString("yyyy-MM-dd"),
                    currency, value, isNullVal = false
                };
            }).ToList();
            return new { dataArray };
        }

        /// <summary>
        /// The days of a history: startdate to enddate, or referencedate and a duration after it
        /// (5D, 3W, 1M, 2Y...; YTD is from the start of the year to the referencedate).
        /// </summary>
        private static void Window(Call call, out DateTime from, out DateTime to)
        {
            DateTime? start = OptionalDate(call, "startdate", 3024, "Invalid or missing start date");
            DateTime? end;
            if (start != null)
            {
                end = OptionalDate(call, "enddate", 3025, "Invalid or missing end date or duration")
                    ?? throw new ApiError(400, 3025, "Invalid or missing end date or duration");
            }
            else
            {
                start = OptionalDate(call, "referencedate", 3024, "Invalid or missing start date")
                    ?? throw new ApiError(400, 3023, "Invalid or missing dates range (start date, end date or duration)");
                string duration = call.Get("duration") ?? "";
                Match m = Regex.Match(duration.ToUpperInvariant(), @"^(\d*)\s*-?\s*([A-Z]+)$");
                if (m.Success && m.Groups[2].Value == "YTD")
                {
                    end = start;
                    start = new DateTime(start.Value.Year, 1, 1);
                }
                else
                {
                    end = m.Success && m.Groups[1].Length > 0 ? DataSet.Shift(start.Value, int.Parse(m.Groups[1].Value), m.Groups[2].Value) : null;
                }
                if (end == null)
                    throw new ApiError(400, 3026, "Invalid or missing duration parameter [" + duration + "]");
            }
            if (start > end)
                throw new ApiError(400, 3023, "Invalid or missing dates range (start date, end date or duration)");
            from = start.Value;
            to = end.Value;
        }

        private static DateTime? OptionalDate(Call call, string key, int code, string message)
        {
            string text = call.Get(key);
            if (text == null)
                return null;
            return DataSet.ResolveDate(text) ?? throw new ApiError(400, code, message + " [" + text + "]");
        }

        /// <summary>
        /// The fiscal year that the request names: its referenceperiod, or else the last year
        /// reported by its referencedate (null if none). LTM, NTM and LASTINT give null too: the
        /// data holds no interim figures.
        /// </summary>
        private static int? FiscalYear(Call call, Company company)
        {
            string period = call.Get("referenceperiod");
            if (period != null)
            {
                if (new[] { "LTM", "NTM", "LASTINT" }.Contains(period.ToUpperInvariant()))
                    return null;
                return DataSet.ResolvePeriod(period, company.LastReportedYear)
                    ?? throw new ApiError(400, 3021, "Period : Invalid keyword [" + period + "]");
            }
            DateTime date = OptionalDate(call, "referencedate", 3021, "Period : Invalid keyword")
                ?? throw new ApiError(400, 3020, "Period : Missing parameter");
            return company.ReportedYearAt(date);
        }

        /// <summary>
        /// The day of one value: the referencedate, or else the end of the referenceperiod's
        /// fiscal year (the calendar year for an index).
        /// </summary>
        private static DateTime PointDate(Call call, Company company)
        {
            DateTime? date = OptionalDate(call, "referencedate", 3021, "Period : Invalid keyword");
            if (date != null)
                return date.Value;
            string period = call.Get("referenceperiod") ?? throw new ApiError(400, 3020, "Period : Missing parameter");
            int year = DataSet.ResolvePeriod(period, company?.LastReportedYear ?? DateTime.Today.Year - 1)
                ?? throw new ApiError(400, 3021, "Period : Invalid keyword [" + period + "]");
            return company?.FiscalYearEnd(year) ?? new DateTime(year, 12, 31);
        }

        private Company CompanyOf(Call call)
        {
            string code = call.Get("instrument") ?? call.Get("company");
            return data.FindCompany(code) ?? throw new ApiError(404, 3001, "Invalid Company Code [" + code + "]");
        }

        private IndexDef IndexOf(Call call)
        {
            string name = call.Get("instrument") ?? call.Get("company");
            return data.FindIndex(name) ?? throw new ApiError(404, 3003, "Invalid Index code or name [" + name + "]");
        }

        /// <summary>
        /// The field of the request ("id"), if this route serves it and the caller may use it.
        /// </summary>
        private FieldDef FieldOf(Call call, Func<FieldDef, bool> served)
        {
            string id = call.Get("id");
            if (id != null && id.StartsWith("#"))
                throw new ApiError(400, 3013, "Invalid field (name or type). Calculation fields are not handled [" + id + "]");
            FieldDef field = data.FindField(id);
            if (field == null || !served(field))
                throw new ApiError(404, 3010, "Invalid field_name [" + id + "]");
            if (!call.User.MayUse(field))
                throw new ApiError(403, 3011, "Unauthorized field [" + field.Id + "]");
            return field;
        }

        private static bool IsQuoteField(FieldDef field)
        {
            return field.Id == "PRICE" || field.Id == "MARKETCAP";
        }

        private static object Instrument(Company company)
        {
            return new { id = company.Code, name = company.Name, isin = company.Isin, ticker = company.Ticker, primarySymbol = company.InstrumentCodes.FirstOrDefault() };
        }

        private static string Source(Call call)
        {
            return call.Get("source") ?? DefaultSource;
        }

        private static string Statistic(Call call)
        {
            string statistic = call.Get("valuename");
            if (statistic != null && !Statistics.Contains(statistic.ToUpperInvariant()))
                throw new ApiError(400, 3030, "AdvParam : Invalid parameter [valuename]");
            return statistic;
        }

        /// <summary>
        /// The currency asked for; the native one when none is, or "reference" or "local".
        /// </summary>
        private string TargetCurrency(Call call, string native)
        {
            string asked = call.Get("currency");
            if (asked == null || new[] { "reference", "local", "REF", "LOC" }.Contains(asked, StringComparer.OrdinalIgnoreCase))
                return native;
            return data.FindCurrency(asked)?.Code ?? throw new ApiError(400, 3032, "Currency : Invalid currency code or name [" + asked + "]");
        }

        private static Tuple<string, string, double> Scale(Call call)
        {
            string asked = call.Get("scalefactor") ?? "U";
            return Scales.FirstOrDefault(s => DataSet.Same(s.Item1, asked) || DataSet.Same(s.Item2, asked))
                ?? throw new ApiError(400, 3030, "AdvParam : Invalid parameter [scalefactor]");
        }

        private static double Round(Call call, double value)
        {
            string asked = call.Get("roundingdecimals");
            if (asked == null)
                return value;
            if (!int.TryParse(asked, out int decimals) || decimals < 0 || decimals > 15)
                throw new ApiError(400, 3030, "AdvParam : Invalid parameter [roundingdecimals]");
            return Math.Round(value, decimals);
        }

        /// <summary>
        /// A value as the request asks it: converted to its currency (a field that converts),
        /// divided by its scale factor (a field that scales), rounded.
        /// </summary>
        private double? Adjust(Call call, FieldDef field, double? value, string native, out string currency)
        {
            currency = field.Convert ? TargetCurrency(call, native) : null;
            double divisor = Scale(call).Item3;
            if (value == null)
                return null;
            double result = value.Value;
            if (field.Convert)
                result *= data.Rate(native, currency);
            if (field.Scale)
                result /= divisor;
            return Round(call, result);
        }
    }
}
