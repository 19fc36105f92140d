/*
 * Data classes for currency exchange rates over a date range. A request names a currency pair and
 * a start and end date. The response maps each date to one rate record holding base, quote, rate
 * and value date.
 */
using System;
using System.Collections.Generic;

namespace Lantetix.Excel.Common.Model
{
    public class FxRateMapResponse
    {
        /// <summary>
        /// Keyed by the full DateTime, so two values on the same day with different times are
        /// separate entries.
        /// </summary>
        public Dictionary<DateTime, FxRateAdapterResponse> Data { get; set; }

        public FxRateMapResponse()
        {
            Data = new Dictionary<DateTime, FxRateAdapterResponse>();
        }

        /// <summary>
        /// A null argument becomes an empty dictionary, so both constructors leave Data non-null;
        /// the public setter can still assign null later.
        /// </summary>
        public FxRateMapResponse(Dictionary<DateTime, FxRateAdapterResponse> data)
        {
            Data = data ?? new Dictionary<DateTime, FxRateAdapterResponse>();
        }
    }

    public class FxRateAdapterResponse
    {
        public string Base { get; set; }
        public string Quote { get; set; }
        public double Rate { get; set; }
        public DateTime ValueDate { get; set; }
    }

    public class FxRatesRangeRequest
    {
        public string CurrencyFrom { get; set; }
        public string CurrencyTo { get; set; }
        /// <summary>
        /// The dates are kept as plain strings, and nothing here checks their format or that the
        /// start comes before the end.
        /// </summary>
        public string StartDate { get; set; }
        public string EndDate { get; set; }
    }
}
