/*
 * Runs one dispatcher thread that starts queued IdpRequests and watches them for completion and
 * timeout. Requests arrive in IdpWaitingQueries from the IdpRequest constructor. MainLoop starts
 * them while fewer than MAX_CURENT_LANTETIX_QUERIES are active. It then scans IdpActiveQueries,
 * dropping finished requests and retrying or cancelling those running longer than
 * LANTETIX_TS_TIMEOUT seconds. StartLantetixThread creates the instance and its thread once.
 */
using Lantetix.Excel.Common.IDP;
using Lantetix.IDP.Wrapper;
using log4net;
using System;
using System.Collections.Concurrent;
using System.Collections.Generic;
using System.Threading;
using static Lantetix.SymbolSearch;

namespace Lantetix.Excel.Manager.IDP
{
    class LantetixLink
    {
        static LantetixLink _instanceLantetixManager = null;
        /// <summary>
        /// Used only as a lock object.
        /// </summary>
        static string SyncObj = string.Empty;
        
        /// <summary>
        /// Reading this starts the thread if needed.
        /// </summary>
        public LantetixLink Instance
       {
            get
            {
                StartLantetixThread();
                return _instanceLantetixManager;
            }
        }

        static void entryLoop()
        {
            _instanceLantetixManager.MainLoop();

        }

        /// <summary>
        /// Lock object shared with IdpRequest for symbol searches.
        /// </summary>
        public static string LantetixSync = string.Empty;
 
        public static Dictionary<int, IdpRequest> IdpActiveQueries = new Dictionary<int, IdpRequest>();
        public static BlockingCollection<IdpRequest> IdpWaitingQueries = new BlockingCollection<IdpRequest>();

       

        public const int MAX_CURENT_LANTETIX_QUERIES = 50;
        /// <summary>
        /// Timeout in seconds for one search attempt.
        /// </summary>
        public const int LANTETIX_TS_TIMEOUT = 20;
        public const int MAX_RETRY_COUNT = 3;

        DateTime mainloopTimer;
        void MainLoop()
        {
            while (true)
            {
                mainloopTimer = DateTime.Now;
                // Stops taking requests when 50 are active or the waiting queue is empty. TryTake
                // gives up after 200 ms.
                while (IdpActiveQueries.Count < MAX_CURENT_LANTETIX_QUERIES && IdpWaitingQueries.Count>0)
                {

                    IdpRequest r;
                    if (IdpWaitingQueries.TryTake(out r, 200) == false)
                        break;
                    r.Start();
                }


                // Finished ids are collected first and removed afterwards, because removing from a
                // Dictionary while enumerating it throws.
                List <int> req=new List<int>();
                foreach (KeyValuePair<int, IdpRequest> entery in IdpActiveQueries)
                {
                    if (entery.Value.IsCompleted())
                    {
                        req.Add(entery.Value.IdpQueryId);
                    }
                    else if (DateTime.Now.Subtract(entery.Value.myStartTime).TotalSeconds > LANTETIX_TS_TIMEOUT && entery.Value.retryCount > 0)
                    {
                        entery.Value.retryCount--;
                        if (entery.Value.retryCount == 0)
                        {
                            entery.Value.Cancel();
                            req.Add(entery.Value.IdpQueryId);
                        }
                        else
                        {
                            entery.Value.Start();
                        }
                    }
                }
                lock (IdpActiveQueries)
                {
                    foreach (int id in req)
                    {
                        IdpActiveQueries.Remove(id);

                    }
                }
                // Pauses 100 ms between scans.
                Thread.Sleep(100);

            }
        }

        /// <summary>
        /// Locks SyncObj so only one instance and thread are ever created. It sleeps 300 ms after
        /// starting the thread.
        /// </summary>
        public static void StartLantetixThread()
        {
            
            lock (SyncObj)
            {
                if (_instanceLantetixManager == null)
                {
                    _instanceLantetixManager = new LantetixLink();
                    Thread entryThread = new Thread(entryLoop) {Name="LantetixMainLoop_" };
                    entryThread.Start();
                    Thread.Sleep(300);
                    
                }
            }
            
        }
    }
}
