/*
 * Requests daily price history for one ticker and hands the parsed series, optionally split- and
 * dividend-adjusted, to a callback supplied by the caller. GetDaily builds a tagged request and
 * stores a DailyCallbackItem under a new reference number. It then sends the request through
 * LantetixComms, with ClientServer as the response handler. When a reply arrives, ClientServer
 * passes historical-tick replies to ResponseDaily, which looks up the pending item by the header's
 * reference, decodes prices, dividends and adjustment factors, applies the requested adjustments
 * and responds. The pending-item dictionary and the request counter are shared by these paths and
 * guarded by one lock object.
 */
using System;
using System.Threading;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using Newtonsoft.Json;

namespace Lantetix
{
    public class HistoricalData
    {
        /// <summary>
        /// Thrown by GetDaily when access is refused; the message is kept in a private field.
        /// </summary>
        public class HistoricalDataException : System.Exception
        {
            private string msg;
            public HistoricalDataException(string aMsg)
            {
                msg = aMsg;
            }
        };

        /// <summary>
        /// One daily bar. Every field is nullable, so a value absent from the reply stays null, and
        /// the nullable arithmetic in the adjustment passes leaves it null.
        /// </summary>
        public class HistoryItem
        {
            public int? date;
            public double? open;
            public double? high;
            public double? low;
            public double? last;
            public double? volume;
            public double? turnover;
            /// <summary>
            /// Cumulative split factor for this bar, set only by the split pass; the dividend pass
            /// divides by it to get back the unadjusted last price.
            /// </summary>
            public double? adjustSplitFactor;
        }

        public class DividendItem
        {
            public int? exDate;
            public double? dividend;
            public string currency;
        }

        public class AdjustmentItem
        {
            public int? date;
            /// <summary>
            /// Defaults to 1, so a missing factor leaves prices unchanged.
            /// </summary>
            public double? adjustment = 1;
        }

        /// <summary>
        /// Passed to the callback; each list keeps the order in which its records appear in the
        /// reply.
        /// </summary>
        public class HistoryItems
        {
            public LinkedList<HistoryItem> prices = new LinkedList<HistoryItem>();
            public LinkedList<DividendItem> dividends = new LinkedList<DividendItem>();
            public LinkedList<AdjustmentItem> adjustments = new LinkedList<AdjustmentItem>();
        }

        /// <summary>
        /// Receives the decoded data, or feed -1, a null ticker and empty lists when the wait time
        /// runs out first; userId comes back unchanged.
        /// </summary>
        public delegate void DailyCallback(int feed, string ticker, HistoryItems items, int userId);

        /// <summary>
        /// Pending request: holds the adjustment flags and the callback, and runs a background
        /// thread that reports a timeout unless Respond cancels it first.
        /// </summary>
        private class DailyCallbackItem
        {
            public bool adjDividend, adjSplit;
            private DailyCallback cb;
            private CancellationTokenSource source = new CancellationTokenSource();
            private TimeSpan waitTime;
            private int userId;

            public DailyCallbackItem(TimeSpan timeout, DailyCallback c, int user)
            {
                cb = c;
                waitTime = timeout;
                userId = user;
                // The thread starts at construction, so the wait time counts from when the request
                // is registered.
                new Thread(RespondTimeout) { IsBackground = true }.Start();
            }

            private void RespondTimeout()
            {
                // WaitOne returns true as soon as the token is cancelled; false means waitTime
                // passed with no call to Respond.
                if (!source.Token.WaitHandle.WaitOne(waitTime))
                    cb(-1, null, new HistoryItems(), userId);
            }

            public void Respond(int feed, string ticker, HistoryItems items)
            {
                // Cancelling before the callback wakes the waiting thread so that it skips the
                // timeout report.
                source.Cancel();
                cb(feed, ticker, items, userId);
            }
        }

        /// <summary>
        /// Last reference number issued; it is incremented under crit, so each request gets its own
        /// key in dailyCallbacks and in the request header.
        /// </summary>
        private int requestId;
        private LantetixComms ids;
        private Dictionary<int, DailyCallbackItem> dailyCallbacks = new Dictionary<int, DailyCallbackItem>();
        /// <summary>
        /// Guards requestId and dailyCallbacks.
        /// </summary>
        private object crit = new Object();

        public HistoricalData(LantetixComms inIds)
        {
            ids = inIds;
        }

        /// <summary>
        /// Unregisters the response handler when the object is collected.
        /// </summary>
        ~HistoricalData()
        {
            ids.DelClientServer(ClientServer);
        }

        /// <summary>
        /// Same as the overload below, with a 30-second wait time.
        /// </summary>
        public int GetDaily(int feed, string ticker, DailyCallback cb, int userId, int startDate = 0, int endDate = 0, bool dividendAjust = false, bool splitAdjust = true)
        {
            return GetDaily(feed, ticker, cb, TimeSpan.FromSeconds(30), userId, startDate, endDate, dividendAjust, splitAdjust);
        }

        /// <summary>
        /// Returns the reference number that keys the pending callback; results arrive later
        /// through cb. Start and end dates of 0 are sent as given.
        /// </summary>
        public int GetDaily(int feed, string ticker, DailyCallback cb, TimeSpan waitTime, int userId, int startDate = 0, int endDate = 0, bool dividendAjust = false, bool splitAdjust = true)
        {
            lock (crit)
            {
                var psList = new LinkedList<LantetixComms.PidSid>();
                // Throws if GetPS fails for this feed and type 2; otherwise the first PidSid
                // returned goes into the header.
                if (!ids.GetPS(feed, 2 /* Company Instrument */, ref psList))
                    throw new HistoricalDataException("No access to historical data");

                var dataIds = new MakeIDS();

                dataIds.Add(6 /* Feed */, feed);
                dataIds.Add(5 /* Symbol */, ticker);
                dataIds.Add(545 /* Start Date */, startDate);
                dataIds.Add(546 /* End Date */, endDate);
                dataIds.Add(1616 /* Tick Flags */, 2 /* Daily */);

                LantetixComms.RequestHeader header = new LantetixComms.RequestHeader();
                header.ps = psList.First();
                header.reference = ++requestId;
                header.request = 12 /* Historical Ticks */;
                // Registered before RequestData is called, so a reply that arrives at once still
                // finds its entry.
                var item = new DailyCallbackItem(waitTime, cb, userId);
                item.adjDividend = dividendAjust;
                item.adjSplit = splitAdjust;
                dailyCallbacks[requestId] = item;

                ids.RequestData(header, ref dataIds, ClientServer);

                return requestId;
            }
        }

        /// <summary>
        /// The lock is held only for the lookup and the final removal, so decoding and the callback
        /// run without it. Replies with an unknown reference are ignored.
        /// </summary>
        private void ResponseDaily(ref LantetixComms.ClientServerHeader header, ref LinkedList<DecodeIDS> decoders)
        {
            DailyCallbackItem item;
            lock (crit)
            {
                if (!dailyCallbacks.TryGetValue(header.refData, out item))
                    return;
            }

            // Stay -1 and empty if the reply carries no feed or symbol tag.
            int respFeed = -1;
            string respTicker="";
            var items = new HistoryItems();

            foreach (var dec in decoders)
            {
                // Dates are delta-encoded within each decoder: the first tag 31 gives the full
                // value and later ones are added to it, so 100, then 3, then 1 give 100, 103 and
                // 104. curDate starts again for each decoder.
                int? curDate = null;
                var price = new HistoryItem();
                var dividend = new DividendItem();
                var adjusment = new AdjustmentItem();
                while (dec.HasMore())
                {
                    var id = dec.Get();
                    switch (id.tag)
                    {
                        case 6: // Feed
                            respFeed = dec.GetInt32(id);
                            break;
                        case 5: // Symbol
                            respTicker = dec.GetString(id);
                            break;
                        case 31: // Date
                            if (!curDate.HasValue)
                                curDate = dec.GetInt32(id);
                            else
                                curDate += dec.GetInt32(id);
                            price.date = curDate;
                            break;
                        case 23: // Open
                            price.open = dec.GetBCD(id);
                            break;
                        case 24: // High
                            price.high = dec.GetBCD(id);
                            break;
                        case 25: // Low
                            price.low = dec.GetBCD(id);
                            break;
                        case 9: // Last
                            price.last = dec.GetBCD(id);
                            break;
                        case 26: // Turnover
                            price.turnover = dec.GetBCD(id);
                            break;
                        case 16: // Volume
                            price.volume = dec.GetBCD(id);
                            break;
                        case 4131: // Adjustment Date
                            adjusment.date = dec.GetInt32(id);
                            break;
                        case 4129: // Adjustment Factor
                            adjusment.adjustment = dec.GetBCD(id);
                            // An adjustment or dividend is stored when its value tag arrives, and
                            // only if a positive date came before it; a null date compares as
                            // false, and the value is then overwritten by the next one.
                            if (adjusment.date > 0)
                            {
                                items.adjustments.AddLast(adjusment);
                                adjusment = new AdjustmentItem();
                            }
                            break;
                        case 532: // Ex Dividend Date
                            dividend.exDate = dec.GetInt32(id);
                            break;
                        case 533: // Dividend
                            dividend.dividend = dec.GetBCD(id);
                            if (dividend.exDate > 0)
                            {
                                items.dividends.AddLast(dividend);
                                dividend = new DividendItem();
                            }
                            break;
                        // The currency goes onto the dividend being built, so a currency tag that
                        // arrives after the dividend tag lands on the next record.
                        case 521: // Currency Code
                            dividend.currency = dec.GetString(id);
                            break;
                        // Tag 0 closes a bar; a bar without a positive date is not stored, and its
                        // fields carry over into the next bar.
                        case 0: // Transaction
                            if (price.date > 0)
                            {
                                items.prices.AddLast(price);
                                price = new HistoryItem();
                            }
                            break;
                        default:
                            break;
                    }
                }
            }

            // Walks the bars from last to first and expects bars and adjustments both in ascending
            // date order. The factor accumulates: when the newest unused adjustment is dated after
            // the current bar, it is multiplied in, and at most one is used per bar. Example: a
            // factor of 0.5 dated 50, with bars dated 60 and 40, leaves bar 60 unchanged and
            // halves bar 40's prices while doubling its volume.
            if ((item.adjSplit) && (items.adjustments.Count > 0))
            {
                int ai = items.adjustments.Count;
                double adj = 1;
                foreach (var price in items.prices.Reverse())
                {
                    if (ai > 0)
                    {
                        AdjustmentItem aa = items.adjustments.ElementAt(ai - 1);
                        if (aa.date > price.date)
                        {
                            adj *= aa.adjustment.GetValueOrDefault(1);
                            ai--;
                        }
                    }
                    price.open *= adj;
                    price.high *= adj;
                    price.low *= adj;
                    price.last *= adj;
                    // Volume moves opposite to the prices, so price times volume stays the same.
                    price.volume /= adj;
                    price.adjustSplitFactor = adj;
                }
            }

            // The same backward walk for dividends: at the first bar before an ex-date, the factor
            // is multiplied by 1 minus the dividend over that bar's unadjusted last price, and
            // every earlier bar inherits it. Example: a dividend of 2, a last price of 100 and a
            // split factor of 1 give 0.98.
            if ((item.adjDividend) && (items.dividends.Count > 0))
            {
                int di = items.dividends.Count;
                double? adj = 1;
                foreach (var price in items.prices.Reverse())
                {
                    if (di > 0)
                    {
                        DividendItem aa = items.dividends.ElementAt(di - 1);
                        if (aa.exDate > price.date)
                        {
                            double prev = 1;
                            // price.last is already split-adjusted here but not yet
                            // dividend-adjusted for this bar; dividing by adjustSplitFactor (1
                            // when the split pass did not run) gives back the raw price.
                            double? adjDivExDate = aa.dividend / (price.last / price.adjustSplitFactor.GetValueOrDefault(1));
                            double? change = prev - adjDivExDate;
                            // A null dividend or last price makes change null; the dividend is
                            // then not used up and is tried again on the next earlier bar.
                            if (change != null)
                            {
                                adj *= change;
                                di--;
                            }
                        }
                    }
                    price.open *= adj;
                    price.high *= adj;
                    price.low *= adj;
                    price.last *= adj;
                    price.volume /= adj;
                }
            }

            // The callback runs before the entry is removed; the removal happens under the
            // lock used by GetDaily.
            item.Respond(respFeed, respTicker, items);
            lock (crit)
                dailyCallbacks.Remove(header.refData);
        }

        /// <summary>
        /// Handler registered with LantetixComms; only request type 12 is processed, and other
        /// types are ignored here.
        /// </summary>
        private void ClientServer(ref LantetixComms.ClientServerHeader header, ref LinkedList<DecodeIDS> decoders)
        {
            if (header.requestType == 12 /* Historical Ticks */)
                ResponseDaily(ref header, ref decoders);
        }
    }
}
