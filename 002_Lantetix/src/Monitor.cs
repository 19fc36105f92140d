/*
 * Watches symbols carried on feed 6 and raises spool timeout notifications when a symbol's source
 * sequence number has stopped changing during one of its checkpoint time windows. The constructor
 * registers three callbacks with ids.ids and starts a background thread. Run waits for login,
 * records the provider/service pairs offering feed 6 and connects to their hosts. Connected then
 * subscribes and sends request 5, whose reply ReceiveClientServerEx parses into per-host symbol
 * tables, and ReceiveRealtime refreshes sequence numbers. Once a second Run scans those tables
 * under lock (hosts), the same lock that guards the callback set.
 */
using System;
using System.Threading;
using System.Collections;
using System.Collections.Generic;

namespace Lantetix
{
	public class Monitor
	{
		/// <summary>
		/// A checkpoint window: start and stop are compared with the HHMMSS integer Run builds, and
		/// frequency is the allowed number of seconds without a sequence number change (0 disables
		/// the window).
		/// </summary>
		private class Phase
		{
			public int start;
			public int stop;
			public int frequency;
			
			public Phase(int inStart, int inStop, int inFreq)
			{
				start = inStart;
				stop = inStop;
				frequency = inFreq;
			}
		}

		/// <summary>
		/// State for one symbol id: tick holds the DateTime ticks of the last sequence number
		/// change, and inAlert records whether the previous scan raised an event for it.
		/// </summary>
		private class Symbol
		{
			public int id;
			public string spool = "";
			public string tz = "";
			public int seqnu = 0;
			/// <summary>
			/// Starts at construction time, so a new symbol's silence is measured from when it was
			/// parsed.
			/// </summary>
			public long tick = DateTime.Now.Ticks;
			public bool inAlert = false;
			public List<Phase> phases;
			public string machine = "";
			public string process = "";
			public int feedNu;
			public string feedDescr = "";
			
			public Symbol(int inId)
			{
				id = inId;
				phases = new List<Phase>();
			}
			
			/// <summary>
			/// Splits on both ':' and '-' and needs exactly three parts, so "90000-173000-60" gives
			/// start 90000, stop 173000, frequency 60; a non-numeric part makes Convert.ToInt32
			/// throw out of this method.
			/// </summary>
			public void AddPhase(string s)
			{
				if (s == "") return;
				
				string[] l = s.Split(new char[]{':', '-'});
				if (3 != l.Length)
					return;
					
				phases.Add(new Phase(Convert.ToInt32(l[0]),
									Convert.ToInt32(l[1]),
									Convert.ToInt32(l[2])));
			}
			
			/// <summary>
			/// Resets tick only when the number actually differs, so a repeated value does not
			/// count as activity.
			/// </summary>
			public void SetSeqNu(int s)
			{
				if (seqnu == s) 
					return;

				seqnu = s;
				tick = DateTime.Now.Ticks;
			}

		}
		
		/// <summary>
		/// Symbols from one provider/service/host connection, keyed by symbol id.
		/// </summary>
		private class Host
		{
			public Hashtable syms;
			public string host;
			public int pid;
			public int sid;
			
			public Host()
			{
				syms = new Hashtable();
			}
		}
		
		private Thread thread;
		bool sendAllEvents;
		LantetixComms ids;
		Hashtable hosts;
		/// <summary>
		/// Keys are the bitwise OR of provider and service; callbacks ignore pairs whose key Run
		/// has not added.
		/// </summary>
		HashSet<Int64> ps;

		/// <summary>
		/// secs is the seconds since the last sequence number change; firstAlert marks the first
		/// event of an alert run, and clear marks the notification sent when that run ends.
		/// </summary>
		public class SpoolTimeoutData
		{
			public int secs;
			public string machine = "";
			public string converter = "";
			public string streamingServerIp;
			public string spool = "";
			public int feedNu;
			public string feedDescr = "";
			public bool firstAlert;
			public bool clear;
		}

		public delegate void SpoolTimeout(SpoolTimeoutData data);
		HashSet<SpoolTimeout> spoolTimeout;
		/// <summary>
		/// Takes the hosts lock because Run enumerates this set while holding it.
		/// </summary>
		public void AddSpoolTimeout(SpoolTimeout s)
		{
			lock (hosts)
			{
				spoolTimeout.Add(s);
			}
		}

		public void DelSpoolTimeout(SpoolTimeout s)
		{
			lock (hosts)
			{
				spoolTimeout.Remove(s);
			}
		}

		/// <summary>
		/// The thread is a background thread, so it does not keep the process alive.
		/// </summary>
		public Monitor(ref LantetixComms inIds, bool allEvents = false)
		{
			ids = inIds;
			sendAllEvents = allEvents;

            ids.ids.AddClientServer(ReceiveClientServerEx); 
			ids.ids.AddRealtime(ReceiveRealtime);
			ids.ids.AddConnected(Connected);
			
			hosts = new Hashtable();
			ps = new HashSet<Int64>();
			spoolTimeout = new HashSet<SpoolTimeout>();

			thread = new Thread(Run);
			thread.IsBackground = true;
			thread.Start();
		}
		
		~Monitor()
		{
            ids.ids.DelClientServer(ReceiveClientServerEx);
            ids.ids.DelRealtime(ReceiveRealtime);
            ids.ids.DelConnected(Connected);
		}

		/// <summary>
		/// Drops the host's stored symbols so the setup reply requested below rebuilds them from
		/// scratch.
		/// </summary>
		int Connected(LantetixDSDll.ConnectedData c)
		{
            Int64 key = c.pid | c.sid;

            if (!ps.Contains(key))
            {
                return 1;
            }

            string hkey = c.pid.ToString() + ":" + c.sid.ToString() + " " + c.address;

            Host h = (Host) hosts[hkey];
            if (null != h)
            {
                lock (hosts)
                {
                    h.syms.Clear();
                }
            }

            // Request 5 is the only request type ReceiveClientServerEx processes.
            int[] feeds = new int[1] {6};
            ids.ids.SubscribeFeedsEx(c.pid, c.sid, c.address, c.port, feeds, 255);

            MakeIDS rf = new MakeIDS();
            rf.AddInt32(6, 6);
            ids.ids.SendRequestEx(c.pid, c.sid, c.address, c.port, 5, 0, rf.buf, rf.bufpos);
            return 1;
        }

        /// <summary>
        /// Takes the text after the last backslash and parses its first run of digits as the feed
        /// number; for example "x\\feed12.dat" gives "feed12.dat", then 12. Without a backslash or
        /// a digit, nothing changes, and a failed conversion is swallowed, leaving feedNu and
        /// feedDescr as they were.
        /// </summary>
        void SpoolToFeedNu(ref Symbol s)
		{
			string spool = s.spool;

            int i = spool.LastIndexOf("\\");
            if (-1 != i)
            {
                spool = spool.Remove(0, i + 1);

                i = 0;
                while (i != spool.Length &&
                    ((spool[i] < '0') || (spool[i] > '9')))
                {
                    i++;
                }

                if (i < spool.Length)
                {
                    int cnt = 0;
                    while (((i + cnt) != spool.Length) &&
                        ((spool[i + cnt] >= '0') && (spool[i + cnt] <= '9')))
                    {
                        cnt++;
                    }

                    string num = spool.Substring(i, cnt);

                    try
                    {
                        s.feedNu = Convert.ToInt32(num);
                        LantetixComms.Feed output = new LantetixComms.Feed();
                        if (ids.GetFeed(s.feedNu, ref output))
                        {
                            s.feedDescr = output.description;
                        }
                    }
                    catch
                    {
                    }
                }
            }
		}

		/// <summary>
		/// Builds one Symbol from the tags before each SEPARATOR and stores it in the host's table;
		/// the setup fields parsed here are what Run reports in notifications.
		/// </summary>
		int ReceiveClientServerEx(int pid, int sid, string host, int port, IntPtr data, int dataLen, int request, int replyNu, int userData)
		{
			Int64 key = (Int64 )pid | (Int64) sid;

			if (!ps.Contains(key))
			{
				return 1;
			}

            if (request != 5)
            {
                // we don't care
                return 1;
            }

            DecodeIDS di = new DecodeIDS(data, dataLen);
            Symbol sym = new Symbol(0);

            Hashtable syms = null;
            lock (hosts)
            {
                // Host key is "pid:sid host", e.g. "3:1 hostA", the same format Connected and
                // ReceiveRealtime use.
                string hkey = pid.ToString() + ":" + sid.ToString() + " " + host;
                Host h = (Host) hosts[hkey];
                if (null == h)
                {
                    h = new Host();
                    hosts[hkey] = h;

                    h.pid = pid;
                    h.sid = sid;
                    h.host = host;

                }
                syms = h.syms;
            }

			while (di.HasMore())
			{
                IDSItem itm = di.Get();
                switch ((Lantetix.Realtime.Defs)itm.tag)
				{
				// A feed other than 6 abandons the rest of the message, including any symbol not
				// yet stored.
				case Realtime.Defs.FEED:
					if (di.GetInt32(itm) != 6)
						return 1;
					break;
				case Realtime.Defs.SYMBOL:
					sym.id = di.GetInt32(itm);
					break;
				case Realtime.Defs.SETUP_TIMEZONE:
					sym.tz = di.GetString(itm);
					break;
				case Realtime.Defs.CHECKPOINT_PHASE1:
					sym.AddPhase(di.GetString(itm));
					break;	
				case Realtime.Defs.CHECKPOINT_PHASE2:
					sym.AddPhase(di.GetString(itm));
					break;	
				case Realtime.Defs.CHECKPOINT_PHASE3:
					sym.AddPhase(di.GetString(itm));
					break;
				case Realtime.Defs.SOURCE_SEQNU:
					sym.seqnu = di.GetInt32(itm);
					break;
				case Realtime.Defs.SPOOL_SOURCE_MACHINE:
					sym.machine = di.GetString(itm);
					break;
				case Realtime.Defs.SPOOL_SOURCE_PROCESS:
					sym.process = di.GetString(itm);
					break;
				case Realtime.Defs.FULLNAME:
					sym.spool = di.GetString(itm);
					SpoolToFeedNu(ref sym);
					break;
                // Symbols with id 0 are discarded; storing replaces any earlier entry for that id,
                // which resets its tick and alert state.
                case Realtime.Defs.SEPARATOR:
                    if (sym.id != 0)
                    {
                        lock (hosts)
                        {
                            syms[sym.id] = sym;
                        }
                    }

					sym = null;
					sym = new Symbol(0);
					break;
				}
			}

            Console.WriteLine();
			return 1;
		}

		/// <summary>
		/// Updates sequence numbers only for symbol ids already stored by the setup reply; tags for
		/// unknown ids are ignored until the next SYMBOL tag.
		/// </summary>
		int ReceiveRealtime(int pid, int sid, string inHost, int port, IntPtr data, int dataLen)
		{
			Int64 key = (Int64 )pid | (Int64) sid;
			if (!ps.Contains(key))
			{
				return 1;
			}
			
			DecodeIDS di = new DecodeIDS(data, dataLen);
			Symbol sym = null;

            Hashtable syms = null;
            lock (hosts)
            {
                string hkey = pid.ToString() + ":" + sid.ToString() + " " + inHost;
                Host h = (Host)hosts[hkey];
                if (null == h)
                {
                    h = new Host();
                    hosts[hkey] = h;

                    h.pid = pid;
                    h.sid = sid;
                    h.host = inHost;

                }
                syms = h.syms;
            }

			while (di.HasMore())
			{
                IDSItem itm = di.Get();
                switch ((Lantetix.Realtime.Defs)itm.tag)
				{
				case Realtime.Defs.FEED:
					if (di.GetInt32(itm) != 6)
						return 1;
					break;
				case Realtime.Defs.SYMBOL:
					int id = di.GetInt32(itm);
					if (syms.Contains(id))
					{
						sym = (Symbol)syms[id];
					}
					else
					{
						sym = null;
					}

					break;
				case Realtime.Defs.SOURCE_SEQNU:
					if (null != sym)
					{
						sym.SetSeqNu(di.GetInt32(itm));
					}
					break;
                case Realtime.Defs.SEPARATOR:
                    sym = null;
                    break;
				}
			}
			return 1;
		}

        void Run()
        {
            // Polls every 100 ms until login completes, because ids.PS is read next.
            while (!ids.loginOk)
                Thread.Sleep(100);

			lock (ids.PS)
			{
				foreach (DictionaryEntry de in ids.PS)
				{
					LantetixComms.ProviderService ps2 = (LantetixComms.ProviderService)de.Value;
					// Adding the key here is what lets the callbacks accept data from this pair.
					if (ps2.feeds.Contains(6))
					{
						Int64 key = (Int64)ps2.provider | (Int64)ps2.service;
						ps.Add(key);

						foreach (string h in ps2.hosts)
						{
							// Entries without ':' are skipped, and a port that fails to convert or
							// connect is ignored.
							int pos = h.IndexOf(':');
							if (pos != -1)
							{
								string hst = h.Substring(0, pos);
								string port = h.Substring(pos + 1, h.Length - pos - 1);
								try
								{
									LantetixDSDll.IDSConnectProviderEx(ps2.provider, ps2.service, hst, Convert.ToInt32(port));
								}
								catch
								{
								}
							}
						}
					}
				}
			}
				
			while (true)
            {
				Thread.Sleep(1000);
                
				lock (hosts)
				{
					// Encodes the clock as HHMMSS, e.g. 14:05:30 becomes 140530, matching the
					// phase bounds.
					int timeNow = DateTime.Now.Hour * 100 * 100 +
								DateTime.Now.Minute * 100 +
								DateTime.Now.Second;
					long tickNow = DateTime.Now.Ticks;
					
					foreach (DictionaryEntry de in hosts)
					{
						Host h = de.Value as Host;
						
						foreach (DictionaryEntry de2 in h.syms)
						{
							Symbol sym = de2.Value as Symbol;
						
							bool wasEvent = false;
							foreach (Phase p in sym.phases)
							{
								if (0 != p.frequency &&
									timeNow >= p.start &&
									timeNow <= p.stop)
								{
									// DateTime ticks are 100 ns, so dividing by 10,000,000 gives
									// whole seconds.
									long howLong = tickNow - sym.tick;
									howLong = howLong / 10000000;
									// Strictly greater: with frequency 60, a symbol silent for 75
									// s fires with secs 75, while 60 s does not fire; each
									// matching phase fires its own event.
									if (sendAllEvents || howLong > p.frequency)
									{
										wasEvent = true;

										SpoolTimeoutData d = new SpoolTimeoutData();
										// True only for the first event since the symbol was last
										// clear, because inAlert is set immediately after.
										d.firstAlert = sym.inAlert == false;
										sym.inAlert = true;
										d.machine = sym.machine;
										d.converter = sym.process;
										d.streamingServerIp = h.host;
										d.secs = (int) howLong;
										d.spool = sym.spool;
										d.feedNu = sym.feedNu;
										d.feedDescr = sym.feedDescr;

										foreach (SpoolTimeout st in spoolTimeout)
										{
											st(d);
										}
									}
								}
							}
							
							// was in event but now cleared
							if (sym.inAlert && wasEvent == false)
							{
								// Sent once when the previous scan raised an event but this one
								// raised none, whether the number moved or the window closed.
								SpoolTimeoutData d = new SpoolTimeoutData();
								d.clear = true;
								d.machine = sym.machine;
								d.converter = sym.process;
								d.streamingServerIp = h.host;
								d.secs = 0;
								d.spool = sym.spool;
								d.feedNu = sym.feedNu;
								d.feedDescr = sym.feedDescr;
																		
								foreach (SpoolTimeout st in spoolTimeout)
								{
									st(d);
								}
							}
							
							// Carries this scan's result into the next scan's firstAlert and clear
							// decisions.
							sym.inAlert = wasEvent;
						}
					}
				}
            }
        }
	}
}
