/*
 * Serializable shapes for an instrument lookup response: LantetixItemsDto carries the query
 * metadata and a typed list of LantetixItemDto results, each holding an instrument's identifiers
 * and feed details.
 */
using System;
using System.Collections.Generic;

namespace WelnoFen
{
    [Serializable]
    public class LantetixItemDto
    {
        public int feed { get; set; }

        public string fullname { get; set; }

        public string isin { get; set; }

        public int type { get; set; }

        public string company_id { get; set; }

        public int sort { get; set; }

        public string currency { get; set; }

        public string bloomberg_ticker { get; set; }

        public string galsato_key { get; set; }

        public string symbol { get; set; }

        public string feed_code { get; set; }

        public string feed_description { get; set; }

        /// <summary>
        /// Combines feed code and symbol as "feed_code:symbol"; for example, X and Y give "X:Y". A
        /// null part becomes empty text.
        /// </summary>
        public string InstrumentCode
        {
            get
            {
                return feed_code + ":" + symbol;
            }
        }
    }

    [Serializable]
    public class LantetixItemsDto
    {
        public string host { get; set; }

        public string query_type { get; set; }

        public int query_id { get; set; }

        public List<LantetixItemDto> results { get; set; }
    }
}
