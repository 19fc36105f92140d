/*
 * Fetches chain data from every server that offers the SYMBOLSEARCH field and merges the replies
 * into a single callback: either the list of chains for a feed, or the contents of one named
 * chain. getChains picks the servers with GetPsfs, creates a ChainsDataResultAggregator sized to
 * that server count, and registers each request id in the shared resultHandlers map before
 * sending. Replies come back through ClientServer, which routes on request type to a decoder; the
 * decoder rebuilds ChainsDataItem records and hands them to the aggregator found by the reply's
 * reference. The aggregator's background task fires the callback once, when every server has sent
 * its last reply or the wait time ends. It then removes its ids, so any later replies are ignored.
 */
using System;
using System.Collections.Generic;
using System.Linq;

namespace Lantetix
{
	public class ChainsData
	{
		public class ChainsDataException : Exception 
		{
			private string msg;
			public ChainsDataException(string aMsg)
			{
				msg = aMsg;
			}
		}
		
		/// <summary>
		/// One decoded record; a field whose tag is absent from a reply keeps its default of 0 or
		/// null.
		/// </summary>
		public class ChainsDataItem
		{
			public int feed;
			public int provider_id;
			public int sort;
			public int chain_feed;
			public int chain_symbol_feed;
			public string chain_name;
			public string chain_type;
			public string chain_descr;
			public string chain_symbol_ticker;
			public string symbol_type;
			public string symbol_subtype;
			public string currency;
			public string symbol;
			public string exch_symbol;
			public string isin;
			public string fullname;
		}
		
		public class ChainsDataItems
		{
			public List<ChainsDataItem> symbols = new List<ChainsDataItem>();
		}
		
		/// <summary>
		/// Called once per request from the aggregator's background task, with the records that
		/// arrived before the wait ended; userId is passed through unchanged.
		/// </summary>
		public delegate void ChainsDataCallback(ChainsDataItems items, int userId);
		
		/// <summary>
		/// Incremented for each sent request and used as its reference, so replies can be matched
		/// to their aggregator; it is changed only inside the crit lock taken by getChains.
		/// </summary>
		private int requestId;
		private LantetixComms ids;
		private object crit = new object();
		/// <summary>
		/// Maps a request reference to the aggregator waiting for it; shared with every aggregator
		/// this instance creates, which add and remove entries under a lock on this dictionary.
		/// </summary>
		private Dictionary<int, ChainsDataResultAggregator> resultHandlers = new Dictionary<int, ChainsDataResultAggregator>();

		public ChainsData(LantetixComms inIds)
		{
			ids = inIds;
		}
		
		/// <summary>
		/// Unregisters the reply handler from the comms object when this instance is collected.
		/// </summary>
		~ChainsData()
		{
			ids.DelClientServer(ClientServer);
		}
		
		/// <summary>
		/// Uses a 10-second wait and leaves feedId at -1, so every qualifying feed's server is
		/// asked.
		/// </summary>
		public void getChainsDetails(int feed, string chain_name, ChainsDataCallback cb, int userId)
		{
			getChains(feed, chain_name, cb, TimeSpan.FromSeconds(10), userId, true);
		}
		
		public void getChainsList(int feed, string chain_name, ChainsDataCallback cb, int userId)
		{
			getChains(feed, chain_name, cb, TimeSpan.FromSeconds(10), userId, false);
		}
		
		/// <summary>
		/// GetPsfs throws ChainsDataException when no feed offers SYMBOLSEARCH, before any
		/// aggregator is built, so the callback is not invoked for that call. With two servers
		/// found, the aggregator waits for two last replies and two requests go out with references
		/// n+1 and n+2.
		/// </summary>
		public void getChains(int feed, string chain_name, ChainsDataCallback cb, TimeSpan waitTime, int userId, bool chainsDetails, int feedId = -1)
		{
			lock(crit)	
			{
				var psfs = GetPsfs(feedId);
				// The count passed here must equal the number of requests sent below, because each
				// server's last reply signals the countdown once.
				var aggregator = new ChainsDataResultAggregator(cb, psfs.Count, waitTime, resultHandlers, userId);
				
				foreach (var kv in psfs)
				{
					if (chainsDetails)
					{
						requestChainsDetails(feed, chain_name, aggregator, kv.Key);
					}
					else
					{
						requestChainsList(feed, aggregator, kv.Key);						
					}
				}
			}
		}
		
		/// <summary>
		/// Groups feeds by the first server GetPS returns for SYMBOLSEARCH, so feeds on one server
		/// share one request. Feeds 1 and 2 on server A and feed 3 on B give {A: [1, 2], B: [3]}.
		/// The chain requests use only the keys and send the caller's feed.
		/// </summary>
		private Dictionary<LantetixComms.PidSid, List<int>> GetPsfs(int feedId = -1)
		{
			Dictionary<LantetixComms.PidSid, List<int>> allPsfs = new Dictionary<LantetixComms.PidSid, List<int>>();
			
			foreach (LantetixComms.Feed fe in ids.feeds.Values)
			{
				int feednu = (int)fe.feednu;
				// -1 means no filter; any other value keeps only that feed number.
				if(feedId != -1 && feedId != feednu)
				{
					continue;
				}
				
				LinkedList<LantetixComms.PidSid> list = new LinkedList<LantetixComms.PidSid>();
				if (ids.GetPS(feednu, ReqField.SYMBOLSEARCH, ref list))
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
				throw new ChainsDataException("No access to chains service");
			}
			return allPsfs;
		}
		
		private void requestChainsDetails(int feed, string chain_name, ChainsDataResultAggregator cb, LantetixComms.PidSid pidSid)
		{
			MakeIDS mids = new MakeIDS();
			mids.Add(Tags.FEED, feed);
			mids.Add(Tags.CHAIN_NAME, chain_name);
			
			LantetixComms.RequestHeader rh = new LantetixComms.RequestHeader();
			rh.ps = pidSid;
			// Pre-increment makes the first reference 1; AddRequest runs before RequestData so the
			// handler is registered before the reply lookup happens.
			rh.reference = ++requestId;
			rh.request = (short)RequestType.CHAINS;
			cb.AddRequest(requestId);
			
			ids.RequestData(rh, ref mids, ClientServer);
		}
		
		private void requestChainsList(int feed, ChainsDataResultAggregator cb, LantetixComms.PidSid pidSid)
		{
			MakeIDS mids = new MakeIDS();
			mids.Add(Tags.FEED, feed);
			
			LantetixComms.RequestHeader rh = new LantetixComms.RequestHeader();
			rh.ps = pidSid;
			rh.reference = ++requestId;
			// Unlike the details request, only the feed tag is sent, with no chain name.
			rh.request = (short)RequestType.CHAINS_LIST;
			cb.AddRequest(requestId);
			
			ids.RequestData(rh, ref mids, ClientServer);
		}
		
		private void ResponseChainsContent(ref LantetixComms.ClientServerHeader header, ref LinkedList<DecodeIDS> decoders)
		{
			// A reference not in resultHandlers, such as one whose aggregator already finished and
			// removed its ids, ends the method with nothing recorded.
			ChainsDataResultAggregator cb;
			lock (resultHandlers)
			{
				if (!resultHandlers.TryGetValue(header.refData, out cb)) return;
			}
			ChainsDataItems symbolItems = new ChainsDataItems();
			
			foreach (DecodeIDS id in decoders)
			{
				// Each decoder starts a fresh record; tags fill fields until IN_DATA_end stores
				// the record and starts the next, so fields after the final end marker are not
				// kept.
				ChainsDataItem symbolItem = new ChainsDataItem();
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
						//chain specific info	
						case Tags.CHAIN_NAME:
							symbolItem.chain_name = id.GetString(it);
							break;		
						case Tags.CHAIN_PROVIDER_ID:
							symbolItem.provider_id = id.GetInt32(it);
							break;
						case Tags.CHAIN_TYPE:
							symbolItem.chain_type = id.GetString(it);
							break;
						case Tags.CHAIN_DESCRIPTION:
							symbolItem.chain_descr = id.GetString(it);
							break;
						case Tags.CHAIN_FEED:
							symbolItem.chain_feed = id.GetInt32(it);
							break;
						case Tags.CHAIN_SYMBOL_FEED:
							symbolItem.chain_symbol_feed = id.GetInt32(it);
							break;
						case Tags.CHAIN_SYMBOL_TICKER:
							symbolItem.chain_symbol_ticker = id.GetString(it);
							break;						
						//end of chain specific info
						case Tags.ISIN:
							symbolItem.isin = id.GetString(it);
							break;
						case Tags.FULLNAME:
							symbolItem.fullname = id.GetString(it);
							break;
						case Tags.SYMBOL_TYPE:
							symbolItem.symbol_type = id.GetString(it);
							break;
						case Tags.SYMBOL_SUBTYPE:
							symbolItem.symbol_subtype = id.GetString(it);
							break;
						case Tags.CURRENCY:
							symbolItem.currency = id.GetString(it);
							break;
						case Tags.EXCH_SYMBOL:
							symbolItem.exch_symbol = id.GetString(it);
							break;
						case Tags.SORT:
							symbolItem.sort = id.GetInt32(it);
							break;
						case Tags.IN_DATA_end:
							symbolItems.symbols.Add(symbolItem);
							symbolItem = new ChainsDataItem();
							break;
						default:
							// Unhandled tags are only written to the console.
							Console.WriteLine(it.tag);
							break;
					}
				}
			}
			// Records are appended for every part, but only the last part of a multi-part reply
			// counts down the aggregator.
			cb.AddResult(symbolItems, header.replyNu == LantetixComms.ClientServerHeader.ReplyNu.LastReply);
		}
		
		/// <summary>
		/// Decodes tags the same way as ResponseChainsContent; only the request type routed here
		/// differs.
		/// </summary>
		private void ResponseChainsList(ref LantetixComms.ClientServerHeader header, ref LinkedList<DecodeIDS> decoders)
		{
			ChainsDataResultAggregator cb;
			lock (resultHandlers)
			{
				if (!resultHandlers.TryGetValue(header.refData, out cb)) return;
			}
			ChainsDataItems symbolItems = new ChainsDataItems();
			
			foreach (DecodeIDS id in decoders)
			{
				ChainsDataItem symbolItem = new ChainsDataItem();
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
						//chain specific info
						case Tags.CHAIN_NAME:
							symbolItem.chain_name = id.GetString(it);
							break;
						case Tags.CHAIN_PROVIDER_ID:
							symbolItem.provider_id = id.GetInt32(it);
							break;
						case Tags.CHAIN_TYPE:
							symbolItem.chain_type = id.GetString(it);
							break;
						case Tags.CHAIN_DESCRIPTION:
							symbolItem.chain_descr = id.GetString(it);
							break;
						case Tags.CHAIN_FEED:
							symbolItem.chain_feed = id.GetInt32(it);
							break;
						case Tags.CHAIN_SYMBOL_FEED:
							symbolItem.chain_symbol_feed = id.GetInt32(it);
							break;
						case Tags.CHAIN_SYMBOL_TICKER:
							symbolItem.chain_symbol_ticker = id.GetString(it);
							break;
						//end of chain specific info
						case Tags.ISIN:
							symbolItem.isin = id.GetString(it);
							break;
						case Tags.FULLNAME:
							symbolItem.fullname = id.GetString(it);
							break;
						case Tags.SYMBOL_TYPE:
							symbolItem.symbol_type = id.GetString(it);
							break;
						case Tags.SYMBOL_SUBTYPE:
							symbolItem.symbol_subtype = id.GetString(it);
							break;
						case Tags.CURRENCY:
							symbolItem.currency = id.GetString(it);
							break;
						case Tags.EXCH_SYMBOL:
							symbolItem.exch_symbol = id.GetString(it);
							break;
						case Tags.SORT:
							symbolItem.sort = id.GetInt32(it);
							break;
						case Tags.IN_DATA_end:
							symbolItems.symbols.Add(symbolItem);
							symbolItem = new ChainsDataItem();
							break;
						default:
							Console.WriteLine(it.tag);
							break;
					}
				}
			}
			cb.AddResult(symbolItems, header.replyNu == LantetixComms.ClientServerHeader.ReplyNu.LastReply);
		}
		
		/// <summary>
		/// Called by the comms layer for replies; request types other than CHAINS_LIST and CHAINS
		/// are ignored.
		/// </summary>
		private void ClientServer(ref LantetixComms.ClientServerHeader header, ref LinkedList<DecodeIDS> decoders)
		{
			switch (header.requestType)
			{
				case (short)RequestType.CHAINS_LIST:
					ResponseChainsList(ref header, ref decoders);
					break;
				case (short)RequestType.CHAINS:
					ResponseChainsContent(ref header, ref decoders);
					break;
			}
		}
	}
	
	/// <summary>
	/// Collects the records of one getChains call across servers and delivers them once, from a
	/// task started in the constructor.
	/// </summary>
	internal class ChainsDataResultAggregator
	{
		private ChainsData.ChainsDataCallback callback;
		private Dictionary<int, ChainsDataResultAggregator> resultHandlers;
		private List<int> requestIds;
		private System.Threading.Tasks.Task timeoutHandler;
		private System.Threading.CountdownEvent synchronizer;
		private ChainsData.ChainsDataItems result;
		private TimeSpan waitTime;
		private int userId;
		
		public ChainsDataResultAggregator(ChainsData.ChainsDataCallback cb, int count, TimeSpan timeout, Dictionary<int, ChainsDataResultAggregator> rH, int user)
		{
			resultHandlers = rH;
			waitTime = timeout;
			// Starts at the number of servers; each Signal from a last reply moves it one step
			// toward zero.
			synchronizer = new System.Threading.CountdownEvent(count);
			callback = cb;
			result = new ChainsData.ChainsDataItems();
			timeoutHandler = new System.Threading.Tasks.Task(Agregate);
			timeoutHandler.Start();
			requestIds = new List<int>();
			userId = user;
		}
		
		public void AddResult(ChainsData.ChainsDataItems items, bool isLast)
		{
			// Records from all servers are appended in arrival order, and duplicates are kept.
			result.symbols.AddRange(items.symbols);
			if (isLast) 
			{
				synchronizer.Signal();
			}
		}
		
		public void AddRequest(int reqId)
		{
			lock (resultHandlers)
			{
				requestIds.Add(reqId);
				resultHandlers.Add(reqId, this);
			}
		}
		
		/// <summary>
		/// Runs on the pool task. Wait returns when every server has sent its last reply or when
		/// waitTime passes, and the callback gets what was gathered by then: with a 10-second wait
		/// and one of two servers silent, it fires after 10 seconds with the first server's records
		/// only.
		/// </summary>
		private void Agregate()
		{
			synchronizer.Wait(waitTime);
			callback.Invoke(result, userId);
			
			// Removing the ids afterwards makes later replies for them stop at the lookup in the
			// response handlers.
			lock (resultHandlers)
			{
				foreach(int i in requestIds)
				{
					resultHandlers.Remove(i);
				}
			}
		}
	}
}
