using System;
using Lantetix.Excel.Common.Business;

namespace Lantetix.Excel.Common.IDP
{
    public class LantetixInstrument
    {
        public int status;            // 0: undefined, 1: valid, 2: invalid
        public LantetixComms.Feed feed;
        public string Ticker;
        public string galsato_key;
        public string companyCode;

        /**
         Use For HistoricalDS 
         */
        public string feedCode
        {
            get
            {
                return feed == null ? "" : feed.feedcode;
            }
        }

        /**
          Use For RtDS
          */
        public int feedID
        {
            get
            {
                return feed == null ? 0 : feed.feednu;
            }
        }

        public string instrumentCode {
            get { return string.Format("{0}{1}{2}", feedCode, ':', Ticker); }
        }

        public LantetixInstrument(string myInput)
        {
            if (IDPUtils.IsLantetixCode(myInput) || IDPUtils.IsGalsatoCode(myInput))
                status = BuildIfrontCode(myInput);
            else
            {
                companyCode = myInput;
                status = 3;
            }
        }

        public LantetixInstrument(string myInput, string myGalsatoCode)
        {
            galsato_key = myGalsatoCode;
            status = BuildIfrontCode(myInput);
        }

        public override string ToString()
        {
            return GetCodeTicker();
        }

        public bool isValid()
        {
            if (status == 1)
                return feed != null;
            if (status == 3)
                return true;
            return false;
        }

        private int BuildIfrontCode(string myinput)
        {
            if (IDPUtils.IsGalsatoCode(myinput))
            {
                galsato_key = myinput;
                return 1; // valid
            }

            int feed_id;
            string feed_code;

            string[] split = myinput.Split(':');
            if (split.Length < 2) return 0;

            feed_code = split[0];
            LantetixIDP.GetFeeds();
            if (int.TryParse(feed_code, out feed_id))
                feed = LantetixIDP.Comms.GetFeedByFeednu(feed_id);
            else
            {
                feed = LantetixIDP.Comms.GetFeedByFeedCode(feed_code);
                if (feed == null)
                {
                    feed = LantetixIDP.Comms.GetFeedByFeedCode(feed_code.ToUpper());
                }
            }


            if (feed == null)
                return 2;

            Ticker = split[1];
            return 1; // valid
        }

        public static string ConvertInstrument(string inputInstrument)
        {
            if (string.IsNullOrEmpty(inputInstrument) || !inputInstrument.Contains(":"))
                return string.Empty;

            string[] aux = inputInstrument.Split(':');

            if (aux.Length <= 1)
                return string.Empty;

            string stringCodeFeed = aux[0];
            string stringTicker = aux[1];
            int feednu;
            if (!int.TryParse(stringCodeFeed, out feednu))
            {
                LantetixComms.Feed codeFeed = LantetixIDP.Comms.GetFeedByFeedCode(stringCodeFeed);
                if (codeFeed == null)
                    return string.Empty;
                feednu = codeFeed.feednu;
            }

            return String.Format("{0}{1}{2}", feednu, ':', stringTicker);
        }

        public bool IsValidFeed()
        {
            return !(status == 2);
        }

        /**
         * Use this function to send to IDP XML
         */

        public string GetIdTicker()
        {
            if (status != 1)
                return String.Empty;
            return String.Format("{0}{1}{2}", feedID, ':', Ticker);
        }

        /**
         * Use this function to send to Fetch RTData
         */

        public string GetCodeTicker()
        {
            if (status == 0 || status == 2)
                return String.Empty;
            if (status == 3)
                return companyCode;
            if (feed == null && !string.IsNullOrEmpty(galsato_key))
                return galsato_key;
            return String.Format("{0}{1}{2}", feedCode, ':', Ticker);
        }

        public static string GetCodeTicker(string code, string ticker)
        {
            return String.Format("{0}{1}{2}", code, ':', ticker);
        }

        public static string GetCodeTicker(string input)
        {
            return input;
        }

        public static string GetFeedDescription(int feednu)
        {
            LantetixComms.Feed feed = LantetixIDP.Comms.GetFeedByFeednu(feednu);
            if (feed != null)
                return feed.description;
            return string.Empty;
        }

        public static string GetFeedCode(int feednu)
        {
            LantetixComms.Feed feed = LantetixIDP.Comms.GetFeedByFeednu(feednu);
            if (feed != null)
                return feed.feedcode;
            return string.Empty;
        }
    }
}
