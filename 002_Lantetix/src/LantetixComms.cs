/*
 * Wraps the native data-service object held in ids. The constructor configures its proxy from the
 * registry and registers private handlers for its connect, disconnect, realtime, client-server,
 * enumeration and error events. During login, enumeration records fill the PS, feeds, feedsCode
 * and chainsFeed tables, and Enum marks login complete for WaitLogin to see. RequestData stores
 * each request under a fresh id that comes back as userData, so the client-server handlers can
 * gather the reply chunks and hand them to the caller's delegate. Realtime, connect and disconnect
 * events go to every delegate registered through the Add methods, with crit held.
 */
using System;
using System.Collections;
using System.Runtime.InteropServices;
using System.Collections.Generic;

namespace Lantetix
{
	#region Class LantetixComms

	public class LantetixComms
	{
		/// <summary>
		/// Guards the three callback sets, requests and requestId; the lookup tables are locked on
		/// the table objects themselves instead.
		/// </summary>
		object crit = new object();

		#region Private Declarations

		/// <summary>
		/// Sets, so adding the same delegate twice keeps one entry, since delegates compare equal
		/// by target and method.
		/// </summary>
		private HashSet<Connected> cbConnected = new HashSet<Connected>();
		private HashSet<Disconnected> cbDisconnected = new HashSet<Disconnected>();
		private HashSet<Realtime> cbRealtime = new HashSet<Realtime>();
		/// <summary>
		/// Maps the id sent with each request to its caller's state until the final reply is
		/// handled or DelClientServer drops it.
		/// </summary>
		private Dictionary<int, StoredRequest> requests = new Dictionary<int, StoredRequest>();

		/// <summary>
		/// reference is echoed back as refData in the reply header; bufs collects each reply chunk
		/// in arrival order until the final one arrives.
		/// </summary>
		private class StoredRequest
		{
			public int reference;
			public ClientServer cs;
			public LinkedList<byte[]> bufs = new LinkedList<byte[]>();
		}

		/// <summary>
		/// Incremented under crit before each request, so ids start at 1 and differ for every
		/// request made through this instance.
		/// </summary>
		private int requestId;

		private const string BASE_ADDRESS_HKCU = @"Software\VB and VBA Program Settings\EfFull\";
		private const string BASE_ADDRESS_HKLM = @"Software\Lantetix.Excel\";

		#endregion

		#region Public Declarations

		/// <summary>The request codes that IntradayData sends.</summary>
		public enum Requests
		{
			GetIntraday = (int)Lantetix.Realtime.Request.INTRADAY
		}

		public LantetixDSDll ids;
		public bool loginOk;
		public bool errorLogin;
		bool jaltarelFeatures = false;
        bool jaltarelPlusFeatures = false;

        public Hashtable PS; // "pid:sid", ProviderService
		public Hashtable symbols; // "feed:symbol", MonitorSymbol
		public Hashtable feeds; // feednu, Feed
		public Hashtable feedsCode; // feedcode, Feed

        public Hashtable chainsFeed; // feednu, Feed with chain data

		#endregion

		#region Events

        public void AddConnected(Connected p)
		{
			lock (crit)
			{
				cbConnected.Add(p);
			}
		}

        public void DelConnected(Connected p)
		{
			lock (crit)
			{
				cbConnected.Remove(p);
			}
		}

        public void AddDisconnected(Disconnected p)
		{
			lock (crit)
			{
				cbDisconnected.Add(p);
			}
		}

        public void DelDisconnected(Disconnected p)
		{
			lock (crit)
			{
				cbDisconnected.Remove(p);
			}
		}

        /// <summary>
        /// Once the entries are gone, later reply chunks for their ids find no entry and are
        /// answered with 0 by the client-server handlers.
        /// </summary>
        public void DelClientServer(ClientServer p)
		{
            // Keys are collected first and removed in a second pass, because removing from a
            // Dictionary while enumerating it makes the enumeration throw.
            var toBeRemoved = new LinkedList<int>();
			lock (crit)
			{
                foreach (var item in requests) {
                    if(item.Value.cs == p) {
                        toBeRemoved.AddLast(item.Key);
                    }
                }
                foreach(var item in toBeRemoved) {
                    requests.Remove(item);
                }        
			}
		}

        public void AddRealtime(Realtime p)
		{
			lock (crit)
			{
				cbRealtime.Add(p);
			}
		}

        public void DelRealtime(Realtime p)
		{
			lock (crit)
			{
				cbRealtime.Remove(p);
			}
		}

		#endregion

		#region private code

		#region Monitoring

        /// <summary>
        /// The entry is stored before SendRequest so that a reply carrying this requestId finds it;
        /// the provider is connected here and disconnected by the client-server handler once the
        /// final reply is processed. Returns true only when SendRequest returns 1.
        /// </summary>
        public bool RequestData(RequestHeader header, ref MakeIDS request, ClientServer proc)
		{
			lock (crit)
			{
				requestId++;

				StoredRequest sr = new StoredRequest();
				sr.cs = proc;
				sr.reference = header.reference;

				requests[requestId] = sr;

				LantetixDSDll.IDSConnectProvider(header.ps.pid, header.ps.sid);

				return ids.SendRequest(header.ps.pid, header.ps.sid, header.request, requestId, request.buf, request.bufpos) == 1;
			}
		}

		#region main datastructures

        /// <summary>
        /// PS keys are built from these two fields as the string pid:sid.
        /// </summary>
        public struct PidSid : IComparable<PidSid>
		{
			public int pid;
			public int sid;
			public PidSid(int inPid, int inSid)
			{
				pid = inPid;
				sid = inSid;
			}

			#region IComparable Members

            /// <summary>
            /// Returns 0 for equal pairs, 1 when other is at least as large in both fields, and -1
            /// otherwise; for example, this (1,2) against (3,4) gives 1, and against (0,5) gives
            /// -1.
            /// </summary>
            public int CompareTo(PidSid other)
			{
				if (other.pid == pid && other.sid == sid) return 0;
				else if (other.pid >= pid && other.sid >= sid) return 1;
				return -1;
			}

			#endregion
		}

        /// <summary>
        /// Stored in symbols under feed:symbol and on the symbols list of each matching
        /// ProviderService, from which DSConnected resubscribes it.
        /// </summary>
        public class MonitorSymbol
		{
			public int feed;
			public string symbol;
			public int startTime;
			public int endTime;
			public int timeoutSecs;
			public MonitorSymbol(int inFeed, string inSymbol, int istartTime, int iendTime, int itimeoutSecs)
			{
				feed = inFeed;
				symbol = inSymbol;
				startTime = istartTime;
				endTime = iendTime;
				timeoutSecs = itimeoutSecs;
			}
		}

        /// <summary>
        /// Created by Enum on the first Providers record for a pid:sid. hosts gathers host:port
        /// strings from every record for it, feeds is filled by ProvFeeds records and symbols by
        /// Monitor. The parameterless constructor leaves all three collections null.
        /// </summary>
        public class ProviderService
		{
			public int provider;
			public int service;
			public string name;
			public string serviceName;
			public int serviceType;
			public HashSet<int> feeds;
            public HashSet<string> hosts;
            public LinkedList<MonitorSymbol> symbols;

			public ProviderService() { }
			public ProviderService(int pid, int sid, string pName, string sName, int inServiceType)
			{
				provider = pid;
				service = sid;
				name = pName;
				serviceName = sName;
				serviceType = inServiceType;
				feeds = new HashSet<int>();
                hosts = new HashSet<string>();
                symbols = new LinkedList<MonitorSymbol>();
			}
		}

		/// <summary>
		/// Scans PS in Hashtable enumeration order and returns the first service of type 25, 0 or 1
		/// whose feeds contain feednu. When several services qualify, that enumeration order picks
		/// the winner, not the type. Returns null when none match.
		/// </summary>
		public PidSid? GetMarketDataPS(int feednu)
		{
            PidSid? result = null; 
			lock (PS)
			{
				foreach (DictionaryEntry e in PS)
				{
					ProviderService ps = e.Value as ProviderService;
					if (ps.serviceType == 25)
                    { //FEED_QUOTE_PRIORITIZED
						foreach (int feed in ps.feeds)
						{
                            if (feed == feednu)
                            {
                                return new PidSid(ps.provider, ps.service);
                            }
						}
					}
                    if (ps.serviceType == 0)
                    { //FEED_QUOTE
                        foreach (int feed in ps.feeds)
                        {
                            if (feed == feednu)
                            {
                                return new PidSid(ps.provider, ps.service);
                            }
                        }
                    }
                    if (ps.serviceType == 1)
                    { //FEED_QUOTE_BEST
                        foreach (int feed in ps.feeds)
                        {
                            if (feed == feednu)
                            {
                                return new PidSid(ps.provider, ps.service);
                            }
                        }
                    }
				}
			}
            return result;
		}

        /// <summary>
        /// Appends every matching pid/sid without clearing pidSid first, so the result is true
        /// whenever the list holds anything afterwards, including entries that were passed in.
        /// </summary>
        public bool GetPS(int feed, int serviceType, ref LinkedList<PidSid> pidSid)
        {
            lock (PS)
            {
                foreach (DictionaryEntry e in PS)
                {
                    ProviderService ps = e.Value as ProviderService;
                    if (ps.serviceType == serviceType)
                    {
                        foreach (int f in ps.feeds)
                        {
                            if (f == feed)
                            {
                                pidSid.AddLast(new PidSid(ps.provider, ps.service));
                            }
                        }
                    }
                }
                return pidSid.Count > 0;
            }
        }

		/// <summary>
		/// Looks up the pid:sid key; when the service hasn't been enumerated, ps is set to null and
		/// false is returned.
		/// </summary>
		public bool GetPS(int pid, int sid, ref ProviderService ps)
		{
			lock (PS)
			{
                return (ps = ((ProviderService)PS[pid.ToString() + ":" + sid.ToString()])) != null;
			}
		}

		/// <summary>
		/// localTimeOffsetD is derived in Enum from feedTimeOffset; the other fields are copied
		/// straight from the exchange record.
		/// </summary>
		public class Feed
		{
			public int feednu;
			public string description = "";
			public string feedcode = "";
			public int country;
            public int dataType;
			public int mainIndexFeedId;
			public int startTime;
			public int endTime;
            public int wrapToFeed;
            public int feedTimeOffset;
            public int localTimeOffset;
            public TimeSpan localTimeOffsetD;
		}

		/// <summary>
		/// The Hashtable indexer yields null for an unknown feed number, in which case f is left
		/// unchanged and false is returned.
		/// </summary>
		public bool GetFeed(int feed, ref Feed f)
		{
			lock (feeds)
			{

				if (feeds[feed] == null) return false;
				else
				{
					f = feeds[feed] as Feed;
					return true;
				}
			}
		}

        public Feed GetFeedByFeednu(int feed) {
            lock (feeds) {
                return feeds[feed] as Feed;
            }
        }

        /// <summary>
        /// When several feeds share a code, this returns the one enumerated last, because Enum
        /// overwrites feedsCode entries by code.
        /// </summary>
        public Feed GetFeedByFeedCode(string feedCode) {
            lock (feedsCode) {
                return feedsCode[feedCode] as Feed;
            }
        }
		#endregion

		#region ids events

		/// <summary>
		/// Only while login hasn't finished does a level 2, number 1 error set errorLogin, which
		/// makes WaitLogin return false. Every error is acknowledged with 1.
		/// </summary>
		private int Error(int level, int number, string err)
		{
			if (!loginOk)
			{
				if (level == 2 && number == 1) errorLogin = true;
			}
			return 1;
		}

        /// <summary>
        /// Each record's data pointer is marshalled into the struct that matches its type.
        /// Providers records must arrive before the ProvFeeds records for the same service, because
        /// a feed for an unknown pid:sid is dropped.
        /// </summary>
        private int Enum(LantetixDSDll.Enums type, bool deleted, IntPtr data)
		{
			if (type == LantetixDSDll.Enums.EndLogin)
				loginOk = true;
			if ( type== LantetixDSDll.Enums.Providers)
			{
				LantetixDSDll.EnumProviderService eps = (LantetixDSDll.EnumProviderService)Marshal.PtrToStructure(data, typeof(LantetixDSDll.EnumProviderService));
				string k = eps.pid.ToString()+":"+eps.sid.ToString();
				lock (PS)
				{
					ProviderService ps = (ProviderService)PS[k];
					// Only the first record for a pid:sid creates the service; later records only
					// add their endpoint to hosts.
					if ( ps == null	)
					{
						ps = new ProviderService(eps.pid,eps.sid,eps.providerName,eps.serviceDescr,eps.serviceType);
						PS[k] = ps;
					}

                    k=eps.host+":"+eps.port.ToString();
					ps.hosts.Add(k);
				}
			}

            if (type == LantetixDSDll.Enums.ProvFeeds) {
                LantetixDSDll.ProviderFeeds provFeed =  (LantetixDSDll.ProviderFeeds)Marshal.PtrToStructure(data, typeof(LantetixDSDll.ProviderFeeds));
                string k = provFeed.provider.ToString()+":"+provFeed.service.ToString();
                ProviderService ps=(ProviderService)PS[k];
                if( ps == null) return 1; 
                ps.feeds.Add(provFeed.feed);
            }

            if (type == LantetixDSDll.Enums.Exchanges) {
                LantetixDSDll.EnumExchanges enumExchanges = (LantetixDSDll.EnumExchanges)Marshal.PtrToStructure(data, typeof(LantetixDSDll.EnumExchanges));
                lock (feeds) {
                    Feed f = new Feed();
                    f.feednu = enumExchanges.feedNu;
                    f.description = enumExchanges.description;
                    // Falls back to newExchCode when exchCode is null, empty or whitespace.
                    f.feedcode = string.IsNullOrWhiteSpace(enumExchanges.exchCode) ? enumExchanges.newExchCode : enumExchanges.exchCode;
                    f.country = enumExchanges.country;
                    f.mainIndexFeedId = enumExchanges.mainindexFeed;
                    f.dataType = enumExchanges.dataType;
                    f.startTime = enumExchanges.startTime;
                    f.endTime = enumExchanges.endTime;
                    f.feedTimeOffset = enumExchanges.feedTimeOffset;
                    f.localTimeOffset = enumExchanges.localTimeOffset;
                    // feedTimeOffset is read as a signed hhmmss number: formatting 13000 with
                    // 00:00:00 gives 01:30:00, which ParseExact turns into today at 01:30, so
                    // -13000 yields +1:30 and 13000 yields -1:30. The two listed values map to
                    // zero, and any other value must read as a valid clock time or ParseExact
                    // throws.
                    if (f.feedTimeOffset == 240000 || f.feedTimeOffset == 480000) {
                        f.localTimeOffsetD = TimeSpan.FromHours(0);
                    } else if (f.feedTimeOffset < 0) {
                        int a = -f.feedTimeOffset;
                        f.localTimeOffsetD = DateTime.ParseExact((a).ToString(@"00:00:00"), "HH:mm:ss", System.Globalization.CultureInfo.InvariantCulture) - DateTime.Today;
                    } else {
                        f.localTimeOffsetD = DateTime.Today - DateTime.ParseExact((f.feedTimeOffset).ToString(@"00:00:00"), "HH:mm:ss", System.Globalization.CultureInfo.InvariantCulture);
                    }
                    f.wrapToFeed = enumExchanges.wrapToFeed;
                    // Feeds 814 and 936, 945, 946 and 10132 switch on the feature flags reported
                    // by isJaltarel and isJaltarelPlus, and the flags are never cleared
                    // once set.
                    if (f.feednu == 7040) {
                        Console.Write("1");
                    }
                    if (f.feednu == 814)
                    {
                        jaltarelFeatures = true;
                    }
                    if (f.feednu == 936 || f.feednu == 945 || f.feednu == 946 || f.feednu == 10132)
                    {
                        jaltarelPlusFeatures = true;
                    }
                    // A later feed with the same code replaces the earlier one in feedsCode.
                    feeds[f.feednu] = f;
                    feedsCode[f.feedcode] = f;
                    // Keeps the first Feed seen for a number, whereas feeds always takes the
                    // latest one.
                    if (f.dataType == 64 && !chainsFeed.ContainsKey(f.feednu)) {
                        chainsFeed[f.feednu] = f;
                    }
                }
            }

			return 1;
		}

		public struct ConnectedData
		{
			public int pid;
			public int sid;
			public string host;
			public int port;
			public bool firstConnection;
			public bool encrypted;
			public string encryptionMethod;
		}

		public struct DisconnectedData
		{
			public int pid;
			public int sid;
			public string host;
			public int port;
			public string reason;
		}

		public struct RealtimeHeader
		{
			public int pid;
			public int sid;
			public string host;
			public int port;
		}

		public struct RequestHeader
		{
			public PidSid ps;
			public int request;
			public int reference;
		}

		public struct ClientServerHeader
		{
			public int pid;
			public int sid;
			public string host;
			public int port;
			public int requestType;
			public int refData;
			public ReplyNu replyNu;
			public enum ReplyNu { FirstReply, MoreData, LastReply };
		}

		public delegate void Connected(ref ConnectedData data);

		/// <summary>
		/// On a first connection, replays the subscriptions that Monitor stored on the matching
		/// service, so symbols monitored before connecting get subscribed now. Callbacks run with
		/// crit held; a callback that calls AddConnected or DelConnected re-enters the lock on the
		/// same thread and changes the set mid-enumeration, which makes the foreach throw.
		/// </summary>
		private int DSConnected(LantetixDSDll.ConnectedData c)
		{
			if (c.firstConnect == 1)
			{
				if (c.pid == 0 && c.sid == 6) // kludge to subscribe to syslog
				{
					ids.SubscribeSymbolsEx(c.pid, c.sid, c.address, c.port, new int[] { 3 }, new string[] { "SYSLOG" }, 0xFF); // FEED_NONE, reset all flags
				}
				

				ProviderService ps = PS[c.pid.ToString() + ":" + c.sid.ToString()] as ProviderService;
				if (ps != null)
				{
					foreach (MonitorSymbol ms in ps.symbols)
					{
						ids.SubscribeSymbolsEx(c.pid, c.sid, c.address, c.port, new int[] { ms.feed }, new string[] { ms.symbol }, 0xFF); // FEED_NONE, reset all flags
					}
				}
			}

			ConnectedData cd;
			cd.pid = c.pid;
			cd.sid = c.sid;
			cd.host = c.address;
			cd.port = c.port;
			cd.encrypted = c.encrypted == 1;
			cd.encryptionMethod = c.encryptionMethod;
			cd.firstConnection = c.firstConnect == 1;

			lock (crit)
			{
				foreach (Connected cb in cbConnected)
				{
					cb(ref cd);
				}
			}
			return 1;
		}
        public delegate void Disconnected(ref DisconnectedData data);

        /// <summary>
        /// Copies the native record into the public struct and passes that one copy by ref to each
        /// callback in turn, so a change made by one callback is seen by the next.
        /// </summary>
        private int DSDisconnected(LantetixDSDll.DisconnectedData c)
		{
			DisconnectedData dc;
			dc.pid = c.pid;
			dc.sid = c.sid;
			dc.port = c.port;
			dc.host = c.address;
			dc.reason = c.reason;
			lock (crit)
			{
				foreach (Disconnected cb in cbDisconnected)
				{
					cb(ref dc);
				}
			}
			return 1;
		}

		public delegate void Realtime(ref RealtimeHeader header, ref DecodeIDS data);

		/// <summary>
		/// One decoder over the native buffer is shared by all callbacks, with Restart called on it
		/// before each one. host and port stay null and 0 here because the header comes from new
		/// RealtimeHeader().
		/// </summary>
		private int DSRealtime(int pid, int sid, IntPtr data, int datalen)
		{
			DecodeIDS d = new DecodeIDS(data, datalen);
			RealtimeHeader rh = new RealtimeHeader();
			rh.pid = pid;
			rh.sid = sid;
			lock (crit)
			{
				foreach (Realtime cb in cbRealtime)
				{
					d.Restart();
					cb(ref rh, ref d);
				}
			}
			return 1;
		}

		/// <summary>
		/// Same fan-out as DSRealtime, with host and port filled in from the callback arguments.
		/// </summary>
		private int DSRealtimeEx(int pid, int sid, string host, int port, IntPtr data, int dataLen)
		{
			DecodeIDS d = new DecodeIDS(data, dataLen);
			RealtimeHeader rh;
			rh.pid = pid;
			rh.sid = sid;
			rh.host = host;
			rh.port = port;
			lock (crit)
			{
				foreach (Realtime cb in cbRealtime)
				{
					d.Restart();
					cb(ref rh, ref d);
				}
			}
			return 1;
		}

		public delegate void ClientServer(ref ClientServerHeader header, ref LinkedList<DecodeIDS> decoders);

		/// <summary>
		/// userData is the requestId from RequestData, and an unknown id gets 0. Each chunk is
		/// copied into a managed array and queued. Only replyNu 2, which casts to LastReply, goes
		/// on to wrap every stored chunk in a DecodeIDS and call the delegate under crit; the entry
		/// is then removed and the provider disconnected. For example, chunks with replyNu 0, 1 and
		/// 2 reach the delegate once, as a list of three decoders.
		/// </summary>
		private int DSClientServer(int pid, int sid, IntPtr data, int dataLen, int request, int replyNu, int userData)
		{
			lock (crit)
			{
				StoredRequest sr;
				if (!requests.TryGetValue(userData, out sr))
					return 0;

				byte[] rs = new byte[dataLen];
				Marshal.Copy(data, rs, 0, dataLen);
				sr.bufs.AddLast(rs);
				if (replyNu != 2)
					return 1;
				ClientServerHeader csh = new ClientServerHeader();
				csh.pid = pid;
				csh.sid = sid;
				csh.requestType = request;
				csh.replyNu = (ClientServerHeader.ReplyNu)((int)replyNu);
				csh.refData = sr.reference;
                LinkedList<DecodeIDS> buf = new LinkedList<DecodeIDS>();
				foreach (byte[] b in sr.bufs)
				{
					buf.AddLast(new DecodeIDS(b));
				}
				sr.cs(ref csh, ref buf);
				if (csh.replyNu == ClientServerHeader.ReplyNu.LastReply)
				{
					requests.Remove(userData);
					LantetixDSDll.IDSDisconnectProvider(pid, sid); // request complete so disconnect
				}
			}
			return 1;
		}

		/// <summary>
		/// Unlike DSClientServer, this removes the entry and disconnects the provider before the
		/// delegate runs, and calls the delegate without holding crit. sr stays usable after its
		/// removal from requests because the local still references it.
		/// </summary>
		private int DSClientServerEx(int pid, int sid, string host, int port, IntPtr data, int dataLen, int request, int replyNu, int userData)
		{
			StoredRequest sr;
			lock (crit)
			{
				if (!requests.TryGetValue(userData, out sr))
					return 0;

				byte[] rs = new byte[dataLen];
				Marshal.Copy(data, rs, 0, dataLen);
				sr.bufs.AddLast(rs);
				if (replyNu != 2)
					return 1;

				requests.Remove(userData);
				LantetixDSDll.IDSDisconnectProvider(pid, sid); // request complete so disconnect
			}
			ClientServerHeader csh;
			csh.pid = pid;
			csh.sid = sid;
			csh.requestType = request;
			csh.host = host;
			csh.port = port;
			csh.replyNu = (ClientServerHeader.ReplyNu)((int)replyNu);
			csh.refData = sr.reference;
			LinkedList<DecodeIDS> buf = new LinkedList<DecodeIDS>();
			foreach (byte[] b in sr.bufs)
			{
				buf.AddLast(new DecodeIDS(b));
			}
			sr.cs(ref csh, ref buf);
			return 1;
		}

		#endregion

		/// <summary>
		/// A feed:symbol pair already in symbols is ignored. The symbol is attached to every type 0
		/// service that carries the feed at the time of the call, but it is not subscribed here;
		/// DSConnected subscribes it on that service's next first connection. Services enumerated
		/// after this call don't receive it.
		/// </summary>
		public void Monitor(int feed, String symbol, int startTime, int endTime, int timeoutSecs)
		{
			string k = feed.ToString() + ":" + symbol;
			if (symbols.Contains(k)) return;

			MonitorSymbol ms = new MonitorSymbol(feed, symbol, startTime, endTime, timeoutSecs);
			symbols[k] = ms;
            LinkedList<PidSid> pidSids = new LinkedList<PidSid>();

            GetPS(feed, 0, ref pidSids);
            foreach (PidSid psid in pidSids)
            {
                ProviderService ps = PS[psid.pid.ToString() + ":" + psid.sid.ToString()] as ProviderService;

                  if (ps != null)
                  {
                      ps.symbols.AddLast(ms);
                  }
            }
		}

		#endregion

		#region built-in code

		#region Public Methods

		/// <summary>
		/// Passes the arguments on in the order ids.Init expects, with host and port first.
		/// </summary>
		public int Init(string login, string password, string host = "",int port = 80, int appNu = 0, int appver = 0)
		{
			return ids.Init(host, port, login, password, appNu, appver);
		}

		public int Init(string login, string password, string logPath, string host = "", int port = 80, int appNu = 0, int appver = 0)
		{
			return ids.Init(host, port, login, password, appNu, appver, logPath);
		}

		/// <summary>
		/// Polls every 10 ms until Enum sees EndLogin or Error flags a login failure, and blocks
		/// indefinitely if neither arrives.
		/// </summary>
		public bool WaitLogin()
		{
			while (!loginOk)
			{
				if (errorLogin) return false;
				System.Threading.Thread.Sleep(10);
			}
			return true;
		}

		#endregion

		#region Constructors

        /// <summary>
        /// Registers one handler per native event, with both the plain and Ex forms for realtime
        /// and client-server replies. The tables start empty and are filled by Enum once Init logs
        /// in.
        /// </summary>
        public LantetixComms()
		{
			ids = new LantetixDSDll();
            setProxy();
			ids.AddConnected(new LantetixDSDll.Connected(DSConnected));
			ids.AddDisconncted(new LantetixDSDll.Disconnected(DSDisconnected));
			ids.AddRealtime(new LantetixDSDll.ReceiveRealtime(DSRealtime));
			ids.AddRealtime(new LantetixDSDll.ReceiveRealtimeEx(DSRealtimeEx));
			ids.AddClientServer(new LantetixDSDll.ReceiveClientServer(DSClientServer));
			ids.AddClientServer(new LantetixDSDll.ReceiveClientServerEx(DSClientServerEx));
			ids.AddEnumerate(new LantetixDSDll.Enum(Enum));
			ids.AddError(new LantetixDSDll.Error(Error));

            PS = new Hashtable();
			symbols = new Hashtable();
			feeds = new Hashtable();
		    feedsCode = new Hashtable();
            chainsFeed = new Hashtable();

			loginOk = false;
			errorLogin = false;

            jaltarelFeatures = false;   
            jaltarelPlusFeatures = false;
		}

        /// <summary>
        /// The first SetupProxy call is made unconditionally with fixed arguments. A missing or
        /// non-numeric port falls back to 80 and a missing type to 0; GetValue's null on a registry
        /// error also fails TryParse and takes these defaults. Type 0 skips SetupProxy2.
        /// </summary>
        private void setProxy()
        {
            ids.SetupProxy(9321, "", 1);
            string proxyIP = GetValue("proxyIP", "Proxy");
            int proxyPort;
            if (!Int32.TryParse(GetValue("proxyPort", "Proxy"), out proxyPort)) proxyPort = 80;
            string proxyUsername = GetValue("proxyUsername", "Proxy");
            string proxyPassword = Crypto.Decrypt(GetValue("proxyPwd", "Proxy"));
            int proxyType;
            if (!Int32.TryParse(GetValue("proxyType", "Proxy"), out proxyType)) proxyType = 0;
            if (proxyType != 0)
            {
                ids.SetupProxy2(proxyType, proxyIP, proxyPort, proxyUsername, proxyPassword);
            }
        }
        /// <summary>
        /// Reads name under the HKCU base key plus subKey, and falls back to the HKLM base key when
        /// that HKCU key exists but lacks the value. A value absent from both yields an empty
        /// string, whereas any exception yields null.
        /// </summary>
        private static string GetValue(string name, string subKey)
        {
            Microsoft.Win32.RegistryKey rk = null;
            try
            {
                rk = Microsoft.Win32.Registry.CurrentUser.OpenSubKey(BASE_ADDRESS_HKCU + subKey);
                if (rk == null) return string.Empty;
                object o = rk.GetValue(name);
                if (o == null)
                {
                    rk = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(BASE_ADDRESS_HKLM + subKey);
                    if (rk != null)
                    {
                        o = rk.GetValue(name);
                    }
                }

                if (o == null) return string.Empty;

                return o.ToString();
            }
            catch (Exception)
            {
                return null;
            }
            finally
            {
                if (rk != null) rk.Close();
            }
        }

		/// <summary>
		/// Unregisters by building new delegates over the same methods and target, which compare
		/// equal to the registered instances under delegate equality.
		/// </summary>
		~LantetixComms()
		{
			ids.DelConnected(new LantetixDSDll.Connected(DSConnected));
			ids.DelDisconnected(new LantetixDSDll.Disconnected(DSDisconnected));
			ids.DelRealtime(new LantetixDSDll.ReceiveRealtime(DSRealtime));
			ids.DelRealtime(new LantetixDSDll.ReceiveRealtimeEx(DSRealtimeEx));
			ids.DelClientServer(new LantetixDSDll.ReceiveClientServer(DSClientServer));
			ids.DelClientServer(new LantetixDSDll.ReceiveClientServerEx(DSClientServerEx));
			ids.DelEnum(new LantetixDSDll.Enum(Enum));
			ids.DelError(new LantetixDSDll.Error(Error));
		}

        /// <summary>
        /// Both flags stay false until Enum has processed the exchange records that set them.
        /// </summary>
        public bool isJaltarel()
        {
            return jaltarelFeatures;
        }

        public bool isJaltarelPlus()
        {
            return jaltarelPlusFeatures;
        }

		#endregion
		#endregion

		#endregion
	}

	#endregion
}
