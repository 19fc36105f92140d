/*
 * Requests intraday price history from LantetixComms and hands the decoded result to a caller's
 * callback. Each request takes a new reference number and stores a callback item under it; each
 * item runs its own 30-second timeout thread. Replies come through ClientServer, the handler given
 * to RequestData, which passes them to ResponseIntraDay. That method matches the reply's refData,
 * builds price, dividend and adjustment lists, optionally applies split and dividend adjustments,
 * removes the entry and calls back. The crit lock protects the counter and the dictionary.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Threading;

namespace Lantetix
{
    using static Lantetix.LantetixComms;
    public class IntradayData
    {
        /// <summary>
        /// Incremented under crit. The same value becomes header.reference, the dictionary key and
        /// the return value, and a reply's refData is matched against it.
        /// </summary>
        private int requestId;
        private LantetixComms ids;
        /// <summary>
        /// Held while a request is built and registered. ResponseIntraDay holds it only to look up
        /// and to remove entries, so decoding runs outside the lock.
        /// </summary>
        private object crit = new object();
        private Dictionary<int, IntraDayCallbackItem> IntraDayCallbacks = new Dictionary<int, IntraDayCallbackItem>();

        /// <summary>
        /// The message is kept in a private field and not passed to the base constructor, so
        /// Exception.Message does not show it.
        /// </summary>
        public class IntradayDataException : Exception
        {
            private string msg;

            public IntradayDataException(string aMsg)
            {
                this.msg = aMsg;
            }
        }

        public class HistoryItem
        {
            /// <summary>
            /// Date as an eight-digit yyyyMMdd integer. dt is filled only when a time was also
            /// decoded for the row.
            /// </summary>
            public int? date;
            public DateTime dt;
            public double? open;
            public double? high;
            public double? low;
            public double? last;
            public double? volume;
            public double? turnover;
            public double? yield;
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
            /// Starts at 1, so an adjustment without a decoded factor leaves prices unchanged when
            /// multiplied in.
            /// </summary>
            public double? adjustment = 1;
        }

        /// <summary>
        /// Each list keeps the order in which items were decoded. The adjustment loops below pair
        /// reversed prices with these lists read from the end.
        /// </summary>
        public class HistoryItems
        {
            public LinkedList<HistoryItem> prices = new LinkedList<HistoryItem>();
            public LinkedList<DividendItem> dividends = new LinkedList<DividendItem>();
            public LinkedList<AdjustmentItem> adjustments = new LinkedList<AdjustmentItem>();
        }

        private class IntraDayCallbackItem
        {
            public bool adjDividend;
            public bool adjSplit;
            private IntraDayCallback cb;
            private CancellationTokenSource source;
            private TimeSpan waitTime;
            private int userId;

            public IntraDayCallbackItem(TimeSpan timeout, IntraDayCallback c, int user)
            {
                source = new CancellationTokenSource();
                cb = c;
                waitTime = timeout;
                userId = user;
                // The timeout thread starts in the constructor, so the 30 seconds count from
                // registration, before the request is sent.
                new Thread(RespondTimeout) { IsBackground = true }.Start();
            }

            private void RespondTimeout()
            {
                // WaitOne returns true once Respond cancels the token. Otherwise, after waitTime,
                // the callback gets feed -1, a null ticker and empty lists.
                if (!source.Token.WaitHandle.WaitOne(waitTime))
                    cb(-1, null, new HistoryItems(), userId);
            }

            public void Respond(int feed, string ticker, HistoryItems items)
            {
                // Cancelling first releases the timeout thread, so it does not also call the
                // callback.
                source.Cancel();
                cb(feed, ticker, items, userId);
            }
        }

        public delegate void IntraDayCallback(
            int feed,
            string ticker,
            HistoryItems items,
            int userId);

        public IntradayData(LantetixComms inIds)
        {
            ids = inIds;
        }

        ~IntradayData()
        {
            // Unregisters the same handler that the request methods passed to RequestData.
            ids.DelClientServer(ClientServer);
        }

        public int GetIntraday(int feed, string ticker,
                                 IntraDayCallback cb, int userId,
                                 int tradeResolution = 1, int backDays = 0,
                                 bool dividendAjust = false, bool splitAdjust = true)
        {
            lock (crit)
            {
                var dateToday = DateTime.Today;
                // Dates go out as yyyyMMdd integers. With backDays 3 the range starts three days
                // before today and ends today; with 0 it covers only today.
                var beginDate = Convert.ToInt32(dateToday.ToString("yyyyMMdd"));
                var endDate = beginDate;
                if (backDays > 0)
                {
                    var newDate = dateToday.AddDays(-1 * backDays);
                    beginDate = Convert.ToInt32(newDate.ToString("yyyyMMdd"));
                }

                var ps = ids.GetMarketDataPS(feed);
                // With no market-data value for the feed, the method throws before taking a
                // reference number or registering a callback.
                if (!ps.HasValue)
                {
                    throw new IntradayDataException("No access to delayed data");
                }

                var id = new MakeIDS();
                id.Add((int)Tags.Feed, feed);
                id.Add((int)Tags.Symbol, ticker);
                id.Add((int)Tags.FromDate, beginDate);
                id.Add((int)Tags.ToDate, endDate);
                // This sends 2 for OHLC_Volume1; GetTickIntraday sends 1 and adds start and end
                // times instead of a resolution.
                id.Add((int)Tags.OHLC_Volume1, 2);
                id.Add((int)Tags.TradeResolution, tradeResolution);
                var header = new RequestHeader();
                header.ps = ps.Value;
                header.reference = ++requestId;
                header.request = (int)LantetixComms.Requests.GetIntraday;
                var f = new Feed();
                ids.GetFeed(feed, ref f);
                var intraDayCallback = new IntraDayCallbackItem(new TimeSpan(0, 0, 30), cb, userId);
                intraDayCallback.adjDividend = dividendAjust;
                intraDayCallback.adjSplit = splitAdjust;
                // Stored before RequestData so that a reply arriving at once still finds its
                // entry.
                IntraDayCallbacks[requestId] = intraDayCallback;
                ids.RequestData(header, ref id, ClientServer);
                return requestId;
            }
        }

        /// <summary>
        /// Always asks for today only. startTime and endTime are passed on unchanged, and both
        /// default to 0.
        /// </summary>
        public int GetTickIntraday(int feed, string ticker,
                                        IntraDayCallback cb, int userId,
                                        int startTime = 0, int endTime = 0,
                                        bool dividendAjust = false, bool splitAdjust = true)
        {
            lock (crit)
            {
                var dateToday = DateTime.Today;
                var beginDate = Convert.ToInt32(dateToday.ToString("yyyyMMdd"));
                var endDate = beginDate;
                var ps = ids.GetMarketDataPS(feed);
                if (!ps.HasValue)
                {
                    throw new IntradayDataException("No access to delayed data");
                }

                var id = new MakeIDS();
                id.Add((int)Tags.Feed, feed);
                id.Add((int)Tags.Symbol, ticker);
                id.Add((int)Tags.FromDate, beginDate);
                id.Add((int)Tags.ToDate, endDate);
                id.Add((int)Tags.StartTime, startTime);
                id.Add((int)Tags.EndTime, endTime);
                id.Add((int)Tags.OHLC_Volume1, 1);
                var header = new RequestHeader();
                header.ps = ps.Value;
                header.reference = ++requestId;
                header.request = (int)LantetixComms.Requests.GetIntraday;
                var intraDayCallback = new IntraDayCallbackItem(new TimeSpan(0, 0, 30), cb, userId);
                intraDayCallback.adjDividend = dividendAjust;
                intraDayCallback.adjSplit = splitAdjust;

                IntraDayCallbacks[requestId] = intraDayCallback;

                ids.RequestData(header, ref id, ClientServer);
                return requestId;
            }
        }

        private void ResponseIntraDay(
           ref ClientServerHeader header,
            ref LinkedList<DecodeIDS> decoders)
        {
            IntraDayCallbackItem intraDayCallback = null;
            try
            {
                lock (crit)
                {
                    // A reply whose refData has no entry, because it was never registered or was
                    // already answered, is dropped.
                    if (!IntraDayCallbacks.TryGetValue(header.refData, out intraDayCallback))
                    {
                        return;
                    }
                }
                int feed = -1;
                // Filled when a Feed tag is decoded. Its localTimeOffsetD shifts every later
                // timestamp, and a default Feed applies until then.
                var f = new Feed() { };
                var ticker = "";
                HistoryItems items = new HistoryItems() { };
                int? date = null;
                int? time = null;
                foreach (var decode in decoders)
                {
                    // Date and time are reset for each decoder, as are the pending price, dividend
                    // and adjustment objects.
                    date = null;
                    time = null;
                    HistoryItem item = new HistoryItem() { };
                    DividendItem dividend = new DividendItem() { };
                    AdjustmentItem adjustment = new AdjustmentItem() { };
                    while (decode.HasMore())
                    {
                        var idsItem = decode.Get();
                        switch (idsItem.tag)
                        {
                            case (int)Tags.Separator:
                                // A separator closes a price row only if a time was seen.
                                // Otherwise the current item stays open and later tags keep
                                // filling it.
                                if (time != null)
                                {
                                    // The time integer is padded into clock form, so 93015 becomes
                                    // 09:30:15. A missing date makes ParseExact throw, which the
                                    // catch below turns into a -1 callback.
                                    var newDt = $"{date} - {((int)time).ToString("00:00:00")}";
                                    item.dt = DateTime.ParseExact(newDt, "yyyyMMdd - HH:mm:ss", CultureInfo.InvariantCulture);
                                    item.dt += f.localTimeOffsetD;
                                    // The feed offset is added first, then the value is converted
                                    // to this machine's local time.
                                    item.dt = TimeZone.CurrentTimeZone.ToLocalTime(item.dt);
                                    items.prices.AddLast(item);
                                    item = new HistoryItem() { };
                                    time = null;
                                }
                                break;
                            case (int)Tags.Symbol:
                                ticker = decode.GetString(idsItem);
                                break;
                            case (int)Tags.Feed:
                                feed = decode.GetInt32(idsItem);
                                ids.GetFeed(feed, ref f);
                                break;
                            case (int)Tags.SourceFeed:
                                // SourceFeed replaces the reported feed number but does not reload
                                // f, so timestamps keep the last Feed tag's offset.
                                feed = decode.GetInt32(idsItem);
                                break;
                            case (int)Tags.DataSize:
                                break;
                            case (int)Tags.Date:
                                date = decode.GetInt32(idsItem);
                                item.date = date;
                                break;
                            case (int)Tags.Time1:
                                time = decode.GetInt32(idsItem);
                                break;
                            case (int)Tags.Open:
                                item.open = decode.GetBCD(idsItem);
                                break;
                            case (int)Tags.High:
                                item.high = decode.GetBCD(idsItem);
                                break;
                            case (int)Tags.Low:
                                item.low = decode.GetBCD(idsItem);
                                break;
                            case (int)Tags.Last:
                                item.last = decode.GetBCD(idsItem);
                                break;
                            case (int)Tags.TurnOver:
                                item.turnover = decode.GetBCD(idsItem);
                                break;
                            case (int)Tags.Volume:
                                item.volume = decode.GetBCD(idsItem);
                                break;
                            case (int)Tags.YieldToWorst:
                                item.yield = decode.GetDouble(idsItem);
                                break;
                            case (int)Tags.ExDate:
                                dividend.exDate = decode.GetInt32(idsItem);
                                break;
                            case (int)Tags.Dividend:
                                dividend.dividend = decode.GetBCD(idsItem);
                                // A dividend is stored only if its ex-date was decoded earlier and
                                // is positive. Otherwise the amount stays pending and may be
                                // overwritten.
                                if (dividend.exDate > 0)
                                {
                                    items.dividends.AddLast(dividend);
                                    dividend = new DividendItem() { };
                                }
                                break;
                            case (int)Tags.QuoteCurrency:
                                dividend.currency = decode.GetString(idsItem);
                                break;
                            case (int)Tags.AdjustmentDate:
                                adjustment.date = decode.GetInt32(idsItem);
                                break;
                            case (int)Tags.AdjustmentFactor:
                                adjustment.adjustment = decode.GetBCD(idsItem);
                                // Adjustments follow the same rule: the factor is kept only when a
                                // positive date came first.
                                if (adjustment.date > 0)
                                {
                                    items.adjustments.AddLast(adjustment);
                                    adjustment = new AdjustmentItem() { };
                                }
                                break;
                        }
                    }
                    // Flushes the last row of a decoder that ends without a separator.
                    if (time != null)
                    {
                        var newDt = $"{date} - {((int)time).ToString("00:00:00")}";
                        item.dt = DateTime.ParseExact(newDt, "yyyyMMdd - HH:mm:ss", CultureInfo.InvariantCulture);
                        item.dt += f.localTimeOffsetD;
                        item.dt = TimeZone.CurrentTimeZone.ToLocalTime(item.dt);
                        items.prices.AddLast(item);
                        item = new HistoryItem() { };
                        time = null;
                    }
                }

                //Adjust for split
                if (intraDayCallback.adjSplit && items.adjustments.Count > 0)
                {
                    // Walks prices from newest to oldest with i pointing at the latest adjustment.
                    // Each time an adjustment's date is on or after a row's date, its factor joins
                    // the running multiplier and i moves to the previous adjustment. At most one
                    // adjustment is taken per row. Example: factor 0.5 halves that row and all
                    // older prices and doubles their volume.
                    int i = items.adjustments.Count - 1;
                    double multiplier = 1;
                    foreach (var item in items.prices.Reverse())
                    {
                        if (i >= 0)
                        {
                            var adjustment = items.adjustments.ElementAt(i);
                            if (adjustment.date >= item.date)
                            {
                                multiplier *= (adjustment.adjustment ?? 1);
                                --i;
                            }
                        }
                        item.open *= multiplier;
                        item.high *= multiplier;
                        item.low *= multiplier;
                        item.last *= multiplier;
                        // Volume is divided by the factor prices are multiplied by, so price times
                        // volume stays the same.
                        item.volume /= multiplier;
                    }
                }

                //Adjust for dividend
                if (intraDayCallback.adjDividend && items.dividends.Count > 0)
                {
                    int i = items.dividends.Count - 1;
                    double? multiplier = 1;
                    foreach (var item in items.prices.Reverse())
                    {
                        if (i >= 0)
                        {
                            var dividend = items.dividends.ElementAt(i);
                            // Uses strict greater-than, so only rows dated before the ex-date are
                            // adjusted.
                            if (dividend.exDate > item.date)
                            {
                                var one = 1;
                                // Example: dividend 2 with last 100 gives a factor of 0.98,
                                // applied to that row and every older one. A null dividend or last
                                // makes the multiplier null, and every field scaled after that
                                // becomes null.
                                var dPercentage = dividend.dividend / item.last;
                                var dFactor = one - dPercentage;
                                multiplier = multiplier * dFactor;
                                --i;
                            }
                        }
                        item.open *= multiplier;
                        item.high *= multiplier;
                        item.low *= multiplier;
                        item.last *= multiplier;
                        item.volume /= multiplier;
                    }
                }

                lock (crit)
                {
                    // Removed before responding, so a repeated reply with the same refData is
                    // dropped.
                    IntraDayCallbacks.Remove(header.refData);
                }
                var responder = intraDayCallback;
                // Cleared before Respond so that if the callback throws, the catch does not call
                // it a second time.
                intraDayCallback = null;
                responder.Respond(feed, ticker, items);
            }
            catch (Exception)
            {
                // If any step fails after a match, the entry is removed and the callback gets feed
                // -1 with empty lists. An exception from that call is swallowed.
                if (intraDayCallback != null)
                {
                    lock (crit)
                    {
                        IntraDayCallbacks.Remove(header.refData);
                    }
                    try
                    {
                        intraDayCallback.Respond(-1, null, new HistoryItems());
                    }
                    catch (Exception)
                    {
                    }
                }
            }
        }

        private void ClientServer(
                   ref ClientServerHeader header,
                   ref LinkedList<DecodeIDS> decoders)
        {
            // Only GetIntraday replies are handled; any other request type is ignored here.
            if (header.requestType == (int)LantetixComms.Requests.GetIntraday)
            {
                ResponseIntraDay(ref header, ref decoders);
            }
        }
    }
}
