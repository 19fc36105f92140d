/*
 * Resolves an input string to galsato keys by sending a GALSATO_KEY_LOOKUP request to each server
 * that serves GALSATO_KEY for the chosen feed. GalsatoLookUp picks the servers with GetPsfs,
 * builds a LookUpResultAggregator sized to that count, and registers every request id in the
 * shared resultHandlers map. Replies pass through ClientServer to ResponseSymbols, which decodes
 * records and hands them to the aggregator found by the reply's reference. The aggregator's task
 * fires the callback once, after all last replies or the wait time, and then drops its ids.
 */
using System;
using System.Collections.Generic;
using System.Linq;

namespace Lantetix
{
	/// <summary>
	/// Maps input strings to galsato keys by asking every server that offers the GALSATO_KEY field, and
	/// merges the replies.
	/// </summary>
	public class GalsatoSymbolLookup
	{
		public class GalsatoSymbolLookupException : Exception 
		{
			private string msg;
			public GalsatoSymbolLookupException(string aMsg)
			{
				msg = aMsg;
			}
		}
		
		public class GalsatoSymbolLookupItem
		{
			public int feed;
			public string symbol;
			public string galsato_key;
		}
		
		public class GalsatoSymbolLookupItems
		{
			/// <summary>
			/// The comparer orders items by galsato_key, then symbol, then feed, so an identical triple
			/// coming from two servers is stored only once.
			/// </summary>
			public SortedSet<GalsatoSymbolLookupItem> symbols = new SortedSet<GalsatoSymbolLookupItem>(Comparer<GalsatoSymbolLookupItem>.Create(CompareItems));

			/// <summary>
			/// Comparison is ordinal, and null sorts before any string. ("K1", "S", 5) and ("K1",
			/// "S", 7) differ only in feed and stay separate; two items equal in all three fields
			/// compare as 0, and the set keeps the first.
			/// </summary>
			private static int CompareItems(GalsatoSymbolLookupItem x, GalsatoSymbolLookupItem y)
			{
				int c = string.CompareOrdinal(x.galsato_key, y.galsato_key);
				if (c != 0)
				{
					return c;
				}
				c = string.CompareOrdinal(x.symbol, y.symbol);
				if (c != 0)
				{
					return c;
				}
				return x.feed.CompareTo(y.feed);
			}
		}

		public delegate void GalsatoSymbolLookupCallback(GalsatoSymbolLookupItems items, int userId);
		
		/// <summary>
		/// Static, so the first answer is cached for every instance; nothing shown resets it.
		/// </summary>
		private static bool? isGALSATOPermissioned;

		private int requestId;
		private LantetixComms ids;
		private object crit = new object();
		private Dictionary<int, LookUpResultAggregator> resultHandlers = new Dictionary<int, LookUpResultAggregator>();

		public GalsatoSymbolLookup(LantetixComms inIds)
		{
			ids = inIds;
		}
		
		~GalsatoSymbolLookup()
		{
			ids.DelClientServer(ClientServer);
		}

		/// <summary>
		///	IsGalsatoPermissioned
		/// </summary>
		/// <returns> 
		///		IsGalsatoPermissioned
		///	</returns>
		public bool IsGalsatoPermissioned()
		{
			// Read outside the lock; only computing the value takes crit.
			if(isGALSATOPermissioned != null)
			{
				return (bool)isGALSATOPermissioned;
			}

			lock(crit)
			{
				// True when at least one feed numbered 832 has a server for GALSATO_KEY, because
				// GetPsfs returns null when none does.
				var psfs = GetPsfs(832);
				isGALSATOPermissioned = psfs != null;
				return (bool)isGALSATOPermissioned;
			}
		}

		public void GalsatoLookUp(string GalsatoInput, GalsatoSymbolLookupCallback cb, int userId)
		{
			// Uses a 10-second wait and the default feed 832.
			GalsatoLookUp(GalsatoInput, cb, TimeSpan.FromSeconds(10), userId);
		}

		/// <summary>
		///	GalsatoLookUp
		/// </summary>
		/// <param name="GalsatoInput">
		///		A string that is used to look up symbols on galsato (eg 151.163451 or .WFC)
		///	</param>
		/// <param name="cb">
		///		The callback for the result
		///	</param>
		/// <param name="waitTime">
		///		Wait time till the aggregation is canceled
		///	</param>
		/// <param name="userId">
		///		Id of the User
		///	</param>
		/// <param name="feedId">
		///		The feed. Default is the 832 galsato shop feed
		///	</param>
		public void GalsatoLookUp(string GalsatoInput, GalsatoSymbolLookupCallback cb, TimeSpan waitTime, int userId, int feedId = 832)
		{
			lock(crit)	
			{
				var psfs = GetPsfs(feedId);
				// GetPsfs returns null rather than throwing, so the exception is raised here,
				// before any aggregator exists and without invoking the callback.
				if(psfs == null)
				{
					throw new GalsatoSymbolLookupException("No access to lookup service");
				}

				var aggregator = new LookUpResultAggregator(cb, psfs.Count, waitTime, resultHandlers, userId);
				
				foreach (var kv in psfs)
				{
					LookUp(GalsatoInput, aggregator, kv.Key);
				}
			}
		}
		
		/// <summary>
		/// Groups feeds by the first server GetPS returns for GALSATO_KEY; with feedId 832, only
		/// feeds numbered 832 are considered. Only the keys are used, giving one lookup per server.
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
				LinkedList<LantetixComms.PidSid> list = new LinkedList<LantetixComms.PidSid>();
				if (ids.GetPS(feednu, ReqField.GALSATO_KEY, ref list))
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
				return null;
			}
			return allPsfs;
		}
		
		private void LookUp(string GalsatoInput, LookUpResultAggregator cb, LantetixComms.PidSid pidSid)
		{
			MakeIDS mids = new MakeIDS();
			mids.Add(Tags.GALSATO_KEY, GalsatoInput);
			
			LantetixComms.RequestHeader rh = new LantetixComms.RequestHeader();
			rh.ps = pidSid;
			// The reference is bumped under crit and registered before sending, so the reply finds
			// its aggregator.
			rh.reference = ++requestId;
			rh.request = (short)RequestType.GALSATO_KEY_LOOKUP;
			cb.AddRequest(requestId);
			
			ids.RequestData(rh, ref mids, ClientServer);
		}
		
		private void ResponseSymbols(ref LantetixComms.ClientServerHeader header, ref LinkedList<DecodeIDS> decoders)
		{
			LookUpResultAggregator cb;
			lock (resultHandlers)
			{
				// Unknown or expired references return without recording anything.
				if (!resultHandlers.TryGetValue(header.refData, out cb)) return;
			}
			
			GalsatoSymbolLookupItems symbolItems = new GalsatoSymbolLookupItems();
			
			foreach (DecodeIDS id in decoders)
			{
				GalsatoSymbolLookupItem symbolItem = new GalsatoSymbolLookupItem();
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
						case Tags.GALSATO_KEY:
							symbolItem.galsato_key = id.GetString(it);
							break;
						case Tags.IN_DATA_end:
							// Records with a null or empty symbol are not added to the set.
							if(symbolItem.symbol != null && symbolItem.symbol.Length > 0)
							{
								symbolItems.symbols.Add(symbolItem);
								symbolItem = new GalsatoSymbolLookupItem();
							}
							break;
					}
				}
			}
			
			// Only the last part of a reply counts down the aggregator; earlier parts just add
			// records.
			cb.AddResult(symbolItems, header.replyNu == LantetixComms.ClientServerHeader.ReplyNu.LastReply);
			return;
		}
		
		private void ClientServer(ref LantetixComms.ClientServerHeader header, ref LinkedList<DecodeIDS> decoders)
		{
			if (header.requestType == (short)RequestType.GALSATO_KEY_LOOKUP)
			{
				ResponseSymbols(ref header, ref decoders);
			}
		}
	}
	
	/// <summary>
	/// A task started in the constructor waits on the countdown, fires the callback once with the
	/// merged set and then unregisters the request ids.
	/// </summary>
	internal class LookUpResultAggregator
	{
		private GalsatoSymbolLookup.GalsatoSymbolLookupCallback callback;
		private Dictionary<int, LookUpResultAggregator> resultHandlers;
		private List<int> requestIds;
		private System.Threading.Tasks.Task timeoutHandler;
		private System.Threading.CountdownEvent synchronizer;
		private GalsatoSymbolLookup.GalsatoSymbolLookupItems result;
		private TimeSpan waitTime;
		private int userId;
		
		public LookUpResultAggregator(GalsatoSymbolLookup.GalsatoSymbolLookupCallback cb, int count, TimeSpan timeout, Dictionary<int, LookUpResultAggregator> rH, int user)
		{
			resultHandlers = rH;
			waitTime = timeout;
			synchronizer = new System.Threading.CountdownEvent(count);
			callback = cb;
			result = new GalsatoSymbolLookup.GalsatoSymbolLookupItems();
			timeoutHandler = new System.Threading.Tasks.Task(Agregate);
			timeoutHandler.Start();
			requestIds = new List<int>();
			userId = user;
		}
		
		public void AddResult(GalsatoSymbolLookup.GalsatoSymbolLookupItems items, bool isLast)
		{
			// UnionWith uses the set's comparer, so a triple already received from another server
			// is not added again.
			result.symbols.UnionWith(items.symbols);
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
		/// Wait ends after every server's last reply or after waitTime; the callback then gets the
		/// merged set, possibly partial, and the ids are removed so later replies are ignored.
		/// </summary>
		private void Agregate()
		{
			synchronizer.Wait(waitTime);
			callback.Invoke(result, userId);
			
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
