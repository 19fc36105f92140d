/*
 * Runs a text symbol search and returns one merged, ranked result. It queries every server that
 * serves the NORM field for feeds with NORM1 or NORM2 access. GetSymbols groups the feeds by
 * server with GetPsfs, creates a ResultAggregator sized to the server count, and sends each server
 * one SEARCH request listing its feeds. ClientServer routes SEARCH replies to ResponseSymbols,
 * which decodes records, adds the feed code and description, and passes them to the aggregator
 * found by the reply's reference. The aggregator's task waits for all last replies or the timeout,
 * trims the sorted result to the query's limit and invokes the callback once.
 */
using System;
using System.Collections.Generic;
using System.Linq;

namespace Lantetix
{
	public class SymbolSearch
	{
		public class SymbolSearchException : Exception 
		{
			private string msg;
			public SymbolSearchException(string aMsg)
			{
				msg = aMsg;
			}
		}
		
		public class SymbolItem : IComparable<SymbolItem>
		{
			public int feed;
			public int type;
			public int sort;
			public string currency;
			public string fullname;
			public string company_id;
			public string isin;
			public string symbol;
			public string mic;
			public string operatingMic;
			public string bloomberg_ticker;
			public string galsato_key;
			public string feed_code;
			public string feed_description;

			/// <summary>
			/// Ordering uses sort, highest first, then feed and symbol, so hits with an equal sort
			/// value are kept apart in a SortedSet.
			/// </summary>
			public int CompareTo(SymbolItem other) 
			{
				// Let's decide that a higher sort should be first
				int c = this.sort.CompareTo(other.sort) * -1;
				// For a sort of 9 against 3, CompareTo gives 1, which is negated to -1, so 9 comes
				// first; equal sorts fall through to feed, then to an ordinal symbol comparison.
				if (c != 0) return c;
				c = this.feed.CompareTo(other.feed);
				if (c != 0) return c;
				return string.CompareOrdinal(this.symbol, other.symbol);
			}
		}
		
		public class SymbolItems
		{
			/// <summary>
			/// Ordered by SymbolItem.CompareTo, so iteration runs from the highest sort down.
			/// </summary>
			public SortedSet<SymbolItem> symbols = new SortedSet<SymbolItem>();
		}
		
		public class QueryParams
		{
			public string query;
			/// <summary>
			/// A value of 0 or less means no LIMIT tag is sent and the aggregator does no trimming.
			/// </summary>
			public int resultLimit;
		}
		
		public delegate void SymbolsCallback(SymbolItems items, int userId);
		
		private int requestId;
		private LantetixComms ids;
		private object crit = new object();
		private Dictionary<int, ResultAggregator> resultHandlers = new Dictionary<int, ResultAggregator>();

		public SymbolSearch(LantetixComms inIds)
		{
			ids = inIds;
		}
		
		~SymbolSearch()
		{
			ids.DelClientServer(ClientServer);
		}

		public void GetSymbols(QueryParams query, SymbolsCallback cb, int userId)
		{
			GetSymbols(query, cb, TimeSpan.FromSeconds(10), userId);
		}

		public void GetSymbols(QueryParams query, SymbolsCallback cb, TimeSpan waitTime, int userId, int feedId = -1)
		{
			lock(crit)	
			{
				ResultAggregator aggregator = null;
				try
				{
					// When no aggregator could be set up, for example with no accessible feed,
					// the callback is invoked with an empty result.
					var psfs = GetPsfs(feedId);
					// GetPsfs throws SymbolSearchException before this line when no server
					// qualifies, which leads to the empty-result callback in the catch.
					aggregator = new ResultAggregator(cb, psfs.Count, waitTime, query.resultLimit, resultHandlers, userId);

					foreach (var kv in psfs)
					{
						RequestSymbols(query, kv.Key, aggregator, kv.Value);
					}
				}
				catch(Exception)
				{
					// An exception raised after the aggregator exists is dropped here; the
					// aggregator's task still invokes the callback after the wait, with whatever
					// arrived.
					if (aggregator == null)
					{
						cb(new SymbolItems(), userId);
					}
				}
			}
		}
		
		/// <summary>
		/// Skips feeds filtered out by feedId or lacking NORM1/NORM2 access, then groups the rest
		/// by the first server GetPS returns for NORM. Feeds 1 and 2 on server A give {A: [1, 2]},
		/// and that list is sent as FEED tags in A's request.
		/// </summary>
		private Dictionary<LantetixComms.PidSid, List<int>> GetPsfs(int feedId = -1)
		{
			Dictionary<LantetixComms.PidSid, List<int>> allPsfs = new Dictionary<LantetixComms.PidSid, List<int>>();
			
			foreach (LantetixComms.Feed fe in ids.feeds.Values)
			{
				int feednu = (int)fe.feednu;
				if(feedId != -1 && feedId != feednu)
				{
					continue;
				}

				//dont add if there is no access to the markets
				if(!IsFeedMarketAccessible(feednu))
				{
					continue;
				}
				
				LinkedList<LantetixComms.PidSid> list = new LinkedList<LantetixComms.PidSid>();
				if (ids.GetPS(feednu, ReqField.NORM, ref list))
				{
					if (!allPsfs.ContainsKey(list.First()))
					{
						allPsfs.Add(list.First(), new List<int>());
					}
					allPsfs[list.First()].Add(feednu);
				}
			}
			
			if (allPsfs.Count == 0)
			{
				throw new SymbolSearchException("No access to search");
			}
			return allPsfs;
		}
		
		/// <summary>
		///	IsFeedMarketAccessible
		/// </summary>
		/// <param name="feed">The feed to check</param>
		/// <returns> 
		///		True if there is access to the NORM1 or NORM2 market
		///	</returns>
		private bool IsFeedMarketAccessible(int feed)
		{
			LinkedList<LantetixComms.PidSid> psList = new LinkedList<LantetixComms.PidSid>();
			LinkedList<LantetixComms.PidSid> ps2List = new LinkedList<LantetixComms.PidSid>();
			// The boolean results of GetPS are not used; access depends only on whether either
			// list received an entry.
			ids.GetPS(feed, ReqField.NORM1, ref psList);
			ids.GetPS(feed, ReqField.NORM2, ref ps2List);
			return psList.Count > 0 || ps2List.Count > 0;
		}
		
		private void RequestSymbols(QueryParams query, LantetixComms.PidSid pidSid, ResultAggregator cb, List<int> feeds)
		{
			MakeIDS mids = new MakeIDS();
			mids.Add(Tags.LOOKUP_QUERY, query.query);
			
			// With a limit of 0 or less, the request carries no LIMIT tag.
			if(query.resultLimit > 0)
			{
				mids.Add(Tags.LIMIT, query.resultLimit);
			}
			
			// Fields to query
			mids.Add(Tags.IN_DATA_begin, (int)Tags.BLOOMBERG_TICKER);
			mids.Add(Tags.IN_DATA_begin, (int)Tags.GALSATO_KEY);
			mids.Add(Tags.IN_DATA_begin, (int)Tags.CURRENCY);
			mids.Add(Tags.IN_DATA_begin, (int)Tags.COMPANY_ID);
			
			// Every feed grouped under this server goes into this one request.
			foreach(int s in feeds)
			{
				mids.Add(Tags.FEED, s);
			}
			
			LantetixComms.RequestHeader rh = new LantetixComms.RequestHeader();
			rh.ps = pidSid;
			// The reference comes from the counter under crit and is registered with the
			// aggregator before sending.
			rh.reference = ++requestId;
			rh.request = (short)RequestType.SEARCH;
			cb.AddRequest(requestId);
			
			ids.RequestData(rh, ref mids, ClientServer);
		}
		
		private void ResponseSymbols(ref LantetixComms.ClientServerHeader header, ref LinkedList<DecodeIDS> decoders)
		{
			ResultAggregator cb;
			lock(resultHandlers)
			{
				// Replies with unknown or expired references are ignored.
				if (!resultHandlers.TryGetValue(header.refData, out cb)) return;
			}
			
			SymbolItems symbolItems = new SymbolItems();
			
			foreach (DecodeIDS id in decoders)
			{
				SymbolItem symbolItem = new SymbolItem();
				while (id.HasMore())
				{
					IDSItem it = id.Get();
					switch (it.tag)
					{
						case Tags.FEED:
							symbolItem.feed = id.GetInt32(it);
							break;
						case Tags.SYMBOL:
							symbolItem.symbol = id.GetString(it);
							break;
						case Tags.FULLNAME:
							symbolItem.fullname = id.GetString(it);
							break;
						case Tags.COMPANY_ID:
							symbolItem.company_id = id.GetString(it);
							break;
						case Tags.ISIN:
							symbolItem.isin = id.GetString(it);
							break;
						case Tags.MIC:
							symbolItem.mic = id.GetString(it);
							break;
						case Tags.OPERATING_MIC:
							symbolItem.operatingMic = id.GetString(it);
							break;
						case Tags.SYMBOL_TYPE:
							symbolItem.type = id.GetInt32(it);
							break;
						case Tags.CURRENCY:
							symbolItem.currency = id.GetString(it);
							break;
						case Tags.BLOOMBERG_TICKER:
							symbolItem.bloomberg_ticker = id.GetString(it);
							break;
						case Tags.GALSATO_KEY:
							symbolItem.galsato_key = id.GetString(it);
							break;
						case Tags.SORT:
							symbolItem.sort = id.GetInt32(it);
							break;
						case Tags.IN_DATA_end:
							if(symbolItem.symbol != null && symbolItem.symbol.Length > 0)
							{
								// The feed code and description come from the feed number already
								// read for this record, so FEED must precede IN_DATA_end within a
								// record; a missing FEED leaves feed at 0.
								LantetixComms.Feed feed = ids.GetFeedByFeednu(symbolItem.feed);
								symbolItem.feed_code = feed.feedcode;
								symbolItem.feed_description = feed.description;

								// Add keeps only the first item with equal sort, feed and symbol.
								symbolItems.symbols.Add(symbolItem);
								symbolItem = new SymbolItem();
							}
							break;
					}
				}
			}
			
			// Only a last reply counts down the aggregator.
			cb.AddResult(symbolItems, header.replyNu == LantetixComms.ClientServerHeader.ReplyNu.LastReply);
			return;
		}
		
		private void ClientServer(ref LantetixComms.ClientServerHeader header, ref LinkedList<DecodeIDS> decoders)
		{
			if (header.requestType == (short)RequestType.SEARCH)
			{
				ResponseSymbols(ref header, ref decoders);
			}
		}
	}
	
	/// <summary>
	/// Merges SEARCH results across servers and calls back once, from a task started in the
	/// constructor; every access to result goes through lock(result), because replies and the final
	/// delivery can run on different threads.
	/// </summary>
	internal class ResultAggregator
	{
		private SymbolSearch.SymbolsCallback callback;
		private Dictionary<int, ResultAggregator> resultHandlers;
		private List<int> requestIds;
		private System.Threading.Tasks.Task timeoutHandler;
		private System.Threading.CountdownEvent synchronizer;
		private SymbolSearch.SymbolItems result;
		private TimeSpan waitTime;
		private int limit;
		private int userId;
		
		public ResultAggregator(SymbolSearch.SymbolsCallback cb, int count, TimeSpan timeout, int l, Dictionary<int, ResultAggregator> rH, int user)
		{
			resultHandlers = rH;
			waitTime = timeout;
			limit = l;
			synchronizer = new System.Threading.CountdownEvent(count);
			callback = cb;
			result = new SymbolSearch.SymbolItems();
			timeoutHandler = new System.Threading.Tasks.Task(Agregate);
			timeoutHandler.Start();
			requestIds = new List<int>();
			userId = user;
		}
		
		public void AddResult(SymbolSearch.SymbolItems items, bool isLast)
		{
			// Because of SymbolItem.CompareTo, UnionWith drops only a hit whose sort, feed and
			// symbol equal one already stored.
			lock(result)
			{
				result.symbols.UnionWith(items.symbols);
			}
			if (isLast) 
			{
				synchronizer.Signal();
			}
		}
		
		public void AddRequest(int reqId)
		{
			lock(resultHandlers)
			{
				requestIds.Add(reqId);
				resultHandlers.Add(reqId, this);
			}
		}
		
		private void Agregate()
		{
			// Returns after every server's last reply or after waitTime, whichever comes first.
			synchronizer.Wait(waitTime);

			lock(result)
			{
				// Take follows the set's order, so a limit of 2 over sorts 9, 5 and 3 keeps 9 and
				// 5. The callback gets that trimmed copy; with no limit or an empty set, it gets
				// the shared set itself, still under the lock.
				if(limit > 0 && result.symbols.Count > 0)
				{
					SymbolSearch.SymbolItems items = new SymbolSearch.SymbolItems();
					items.symbols.UnionWith(result.symbols.Take(limit));
					callback.Invoke(items, userId);
				}
				else
				{
					callback.Invoke(result, userId);
				}
			}
			
			
			// Dropping the ids makes later replies for this search return early in
			// ResponseSymbols.
			lock(resultHandlers)
			{
				foreach(int i in requestIds)
				{
					resultHandlers.Remove(i);
				}
			}
		}
	}
}
