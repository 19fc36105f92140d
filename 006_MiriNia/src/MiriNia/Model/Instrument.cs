/*
 * Holds instrument identifiers, either passed one by one or read from a JSON object, and checks
 * whether text looks like a usable code. IsValidCode tries the IDPUtils checks in turn and falls
 * back to the seven-character pattern in IsValidEfCode. TimeSeriePoint is a plain id, date and
 * value triple, all strings.
 */
using System.Text.RegularExpressions;
using Lantetix.Excel.Common.Business;
using Lantetix.Excel.Common.Utils;
using Newtonsoft.Json.Linq;

namespace MiriNia.Model
{
    class Instrument
    {
        public string Name;
        public string Code;
        public string Country;
        public string Isin;
        public string Ticker;
        public string SearchEntry;
        public string LantetixFeedId;
        public string LantetixFeedName;
        public string LantetixCurr;
        public string LantetixMic;
        public string LantetixType;
        public string bloomberg_ticker;
        public string lantetixCompanyId;
        public string InstrumentId;
        public int InstrumentType; 

        public Instrument(string Name, string Code, string Country, string Isin, string Ticker, string SearchEntry, 
            string LantetixFeedId, string LantetixFeedName, string LantetixCurr, string LantetixMic, string LantetixType, 
            string bloomberg_ticker, string LantetixCompanyId, int instrumentType)
        {
            this.Name = Name;
            this.Code = Code;
            this.Country = Country;
            this.Isin = Isin;
            this.Ticker = Ticker;
            this.SearchEntry = SearchEntry;
            this.LantetixFeedId = LantetixFeedId;
            this.LantetixFeedName = LantetixFeedName;
            this.LantetixCurr = LantetixCurr;
            this.LantetixMic = LantetixMic;
            this.LantetixType = LantetixType;
            this.bloomberg_ticker = bloomberg_ticker;
            this.lantetixCompanyId = LantetixCompanyId;
            InstrumentType = instrumentType;
        }

        /// <summary>
        /// Only name, efcode, country, isin, ticker and primary_instrument are read. SearchEntry,
        /// the Lantetix fields, bloomberg_ticker and lantetixCompanyId stay null. A missing key
        /// gives null through the string cast.
        /// </summary>
        public Instrument(JObject jObject, int instrumentType)
        {
            Name = (string) jObject.GetValue("name");
            Code = (string) jObject.GetValue("efcode");
            Country = (string) jObject.GetValue("country");
            Isin = (string) jObject.GetValue("isin");
            Ticker = (string) jObject.GetValue("ticker");
            InstrumentId = (string) jObject.GetValue("primary_instrument");
            InstrumentType = instrumentType;
        }

        public static bool IsValidCode(string strInput)
        {
            // Empty input is rejected first; after that, the first check that passes returns true.
            if (strInput.IsEmpty())
                return false;

            if (IDPUtils.IsLantetixCode(strInput))
                return true;

            if (IDPUtils.IsGalsatoCode(strInput))
                return true;

            if (IDPUtils.IsValidIsin(strInput))
                return true;

            return IsValidEfCode(strInput);
        }

        public static bool IsValidEfCode(string input)
        {
            if (input.Length == 7)
            {
                // The pattern matches exactly seven characters and the length is fixed at seven,
                // so any match spans the whole input. Example: "A1234BC" passes, while "1234567"
                // fails because the last two characters must be letters.
                Regex r = new Regex(@"[0-9A-Za-z]{1}[0-9]{4}[A-Za-z]{2}");

                return r.Match(input).Success;
            }
            return false;
        }
    }

    class TimeSeriePoint
    {
        public string id { get; set; }

        public string date { get; set; }

        public string value { get; set; }

        public TimeSeriePoint(string id, string date, string value)
        {
            this.id = id;
            this.date = date;
            this.value = value;
        }
    }
}
