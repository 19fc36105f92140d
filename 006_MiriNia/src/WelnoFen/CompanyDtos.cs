/*
 * Serializable data carriers for company-level records: metadata, timestamped contribution
 * history, ESG items, raw contribution query results and summary statistics. Several of them embed
 * the shared IntrumentData identifier block defined at the end. The only logic is the
 * FundamentalFYE date reformatting and the field count of a history entry; everything else is
 * plain get/set storage.
 */
using System;
using System.Collections.Generic;
using System.Globalization;

namespace WelnoFen
{
    [Serializable]
    public class CompanyMetaDto
    {
        /// <summary>
        /// Holds the fiscal-year-end text as it was set; the getter may replace it with a
        /// reformatted version.
        /// </summary>
        private string _fundamentalFYE;

        public int Entity { get; set; }

        public string Instrument { get; set; }

        public IntrumentData InstrumentData { get; set; }

        public string EstimatesSource { get; set; }

        public string EstimatesTemplate { get; set; }

        public string fundamentalSource { get; set; }

        public string fundamentalTemplate { get; set; }

        public string Isin { get; set; }

        /// <summary>
        /// When the stored text parses as a date (round-trip kind, current culture), the getter
        /// rewrites the backing field as day, abbreviated month and four-digit year in the current
        /// culture and returns that, so reading changes the stored value; text that does not parse,
        /// or null, is returned unchanged.
        /// </summary>
        public string FundamentalFYE
        {
            get
            {
                DateTime date;
                if (DateTime.TryParse(_fundamentalFYE, null, DateTimeStyles.RoundtripKind, out date))
                {
                    _fundamentalFYE = date.ToString("d MMM yyyy", CultureInfo.CurrentCulture);
                }
                return _fundamentalFYE;
            }
            set
            {
                _fundamentalFYE = value;
            }
        }
    }

    [Serializable]
    public class ContributionHistoryDto
    {
        public DateTime time { get; set; }

        public string feed { get; set; }

        public Dictionary<string, object> data { get; set; }

        /// <summary>
        /// Returns the number of entries in data, or 0 when data is null, so callers need not check
        /// for null first.
        /// </summary>
        public int getNbField()
        {
            if (data == null)
                return 0;

            return data.Count;
        }
    }

    [Serializable]
    public class EsgItemDto
    {
        public IntrumentData InstrumentData { get; set; }

        public string Instrument { get; set; }

        public string Id { get; set; }

        public string Value { get; set; }

        public string Source { get; set; }

        public int Scrore { get; set; }

        public int Relevance { get; set; }

        public string Treelevel { get; set; }

        public string Metadata { get; set; }

        public bool IsNullVal { get; set; }
    }

    [Serializable]
    public class ContributionItemDto
    {
        public string host { get; set; }

        public string query_type { get; set; }

        public int query_id { get; set; }

        public object results { get; set; }

        public string contribution_time { get; set; }
    }

    [Serializable]
    public class SummaryStatsItemDto
    {
        public IntrumentData InstrumentData { get; set; }

        public string Instrument { get; set; }

        public string Id { get; set; }

        public double Value { get; set; }

        public string ValueDate { get; set; }

        public string StartDate { get; set; }

        public string EndDate { get; set; }

        public bool IsNullVal { get; set; }

        public Dictionary<string, double> details { get; set; }
    }

    [Serializable]
    public class IntrumentData
    {
        public string Id { get; set; }

        public string Name { get; set; }

        public string Isin { get; set; }

        public string Ticker { get; set; }

        public string PrimarySymbol { get; set; }
    }
}
