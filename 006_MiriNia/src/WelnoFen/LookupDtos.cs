using System;
using System.Collections.Generic;

namespace WelnoFen
{
    /// <summary>
    /// One company found by the company lookup; a company may have several ISINs and instrument
    /// codes.
    /// </summary>
    [Serializable]
    public class LookupItemDto
    {
        public string id { get; set; }

        public string name { get; set; }

        public List<string> isin { get; set; }

        public List<string> lantetix_code { get; set; }

        public List<string> bg_code { get; set; }

        public string ticker { get; set; }

        public string country_code { get; set; }
    }

    /// <summary>
    /// The company lookup's answer; results holds the matches in service order.
    /// </summary>
    [Serializable]
    public class LookupItemsDto
    {
        public int count { get; set; }

        public List<LookupItemDto> results { get; set; }
    }
}
