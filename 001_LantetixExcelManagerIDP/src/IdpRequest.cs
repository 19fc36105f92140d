/*
 * Carries one JSON query from a client socket until an answer is sent back on that socket.
 * Creating a request gives it a sequential id, registers it in IdpQueries, records latency from
 * query_time, and waits until it is in LantetixLink.IdpWaitingQueries. LantetixLink later calls
 * Start, which dispatches on query_type. Contributions go to ContribManagement and are answered
 * through ContribCallBack, and symbol searches run asynchronously and are answered through
 * SearchCallBack. Ping, server_indicators and contribution_history are answered at once. Each
 * answer marks the request completed and removes it from IdpQueries.
 */
using Lantetix.Excel.Common.IDP;
using Lantetix.IDP.Wrapper;
using log4net;
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Net.Sockets;
using static Lantetix.SymbolSearch;

namespace Lantetix.Excel.Manager.IDP
{
    class IdpRequest
    {
        /// <summary>
        /// Start and IsCompleted compare with &gt;=, so both COMPLETED and CANCELED count as
        /// finished.
        /// </summary>
        private const int SEARCH_REQUEST_STATUS_PROGRESS = 1;
        private const int SEARCH_REQUEST_STATUS_COMPLETED = 2;
        private const int SEARCH_REQUEST_STATUS_CANCELED = 4;

        public int status;
        /// <summary>
        /// Remaining attempts that LantetixLink counts down on timeouts. Contributions set it to
        /// -1, which is outside the retry condition (retryCount &gt; 0).
        /// </summary>
        public int retryCount;
        /// <summary>
        /// Reset on every Start, so a timeout is measured from the latest attempt.
        /// </summary>
        public DateTime myStartTime;
        private static readonly ILog log = LogManager.GetLogger("file");


        private JObject query;
        public readonly int IdpQueryId;
        /// <summary>
        /// The first request gets id 1.
        /// </summary>
        static int idCount = 1;


        private Socket socket;
        public static Dictionary<int, IdpRequest> IdpQueries = new Dictionary<int, IdpRequest>();
        /// <summary>
        /// Milliseconds between the client's query_time and the creation of the latest request that
        /// carried one. latency_max keeps the largest value seen.
        /// </summary>
        public static long latency;
        public static long latency_max;
        public static int getLantetixRequestListCount()
        {
            lock (IdpQueries)
            {
                return IdpQueries.Count;
            }
        }
        /// <summary>
        /// Returns null once the request has been answered, cancelled or never existed.
        /// </summary>
        public static IdpRequest getIDPRequestById(int id)
        {
            lock (IdpQueries)
            {
                if (IdpQueries.ContainsKey(id))
                    return IdpQueries[id];
            }
            return null;
        }

        public static void removeRequestById(int id)
        {
            lock (IdpQueries)
            {
                if (IdpQueries.ContainsKey(id))
                    IdpQueries.Remove(id);
            }
        }
        /// <summary>
        /// Called from the socket receive callback. Because it blocks until the request is queued,
        /// that callback waits too.
        /// </summary>
        public IdpRequest(JObject myQuery, Socket mySocket)
        {
           
            socket = mySocket;
            query = myQuery;
            IdpQueryId = idCount++;
            status = SEARCH_REQUEST_STATUS_PROGRESS;
            retryCount = LantetixLink.MAX_RETRY_COUNT;
            lock (IdpQueries)
            {
                IdpQueries.Add(IdpQueryId, this);

                if (myQuery.ContainsKey("query_time"))
                {
                    // query_time must convert to DateTime. For example, a query stamped 250 ms
                    // before arrival gives latency 250.
                    latency = (long)DateTime.Now.Subtract((DateTime)myQuery["query_time"]).TotalMilliseconds ;
                    if (latency > IdpRequest.latency_max)
                        IdpRequest.latency_max = latency ;

                }
            }

            // Retries every 200 ms until the request is queued. The collection has no capacity
            // bound, so the first attempt normally succeeds.
            while (LantetixLink.IdpWaitingQueries.TryAdd(this, 200) == false)
            {              
                
                System.Threading.Thread.Sleep(200);
            }
        }

        /// <summary>
        /// Returns early for finished requests. LantetixLink calls it again to retry a code search
        /// that timed out.
        /// </summary>
        public void Start()
        {
            if (status >= SEARCH_REQUEST_STATUS_COMPLETED)
                return;
            myStartTime = DateTime.Now;
            status = SEARCH_REQUEST_STATUS_PROGRESS;
            string query_type = (string)query["query_type"];
            if (query_type.Equals("contribution"))
            {

                retryCount = -1;
                ContribManagement.AddContrib(query, IdpQueryId);

              
            }
            else if (query_type.Equals("code_search"))
            {
          
                // Only code searches enter IdpActiveQueries, where LantetixLink tracks their
                // timeouts and retries.
                lock (LantetixLink.IdpActiveQueries)
                {
                    if ( LantetixLink.IdpActiveQueries.ContainsKey(IdpQueryId) == false)
                        LantetixLink.IdpActiveQueries.Add(IdpQueryId, this);
                }

             
                // Up to 10 results when max_results is absent.
                int maxResult =(query.ContainsKey("max_results")?(int)query["max_results"]:10);
               
                SymbolSearch(( string)query["input"], maxResult);
            }
            else if (query_type.Equals("ping"))
            {
               
                PingCallBack(IdpQueryId);

            }
            else if (query_type.Equals("server_indicators"))
            {
                GetServerIndicators(IdpQueryId);

            }
            else if (query_type.Equals("contribution_history"))
            {
                GetContributionHistory(IdpQueryId);

            }
            else
            {
                Console.WriteLine("Unknown query type '{0}'", query_type);
            }


        }

        public bool IsCompleted()
        {  
            return (status >= SEARCH_REQUEST_STATUS_COMPLETED);
        }

        public void SymbolSearch(string searchText, int maxResult)
        {
            QueryParams myParams = new QueryParams();
            myParams.query = searchText;
            myParams.resultLimit = maxResult;

            // The LantetixSync lock serializes starting a search with handling search callbacks.
            lock (LantetixLink.LantetixSync)
            {
                SymbolSearch searchCon = new SymbolSearch(LantetixIDP.Comms);
                // The request id is passed as the user id so InstrumentDetailsCallBack can find
                // this request, with a 10 s timeout.
                searchCon.GetSymbols(myParams, InstrumentDetailsCallBack, TimeSpan.FromSeconds(10), IdpQueryId);
            }
        }

        /// <summary>
        /// If the request was already cancelled or answered, the lookup returns null and only a
        /// debug line is logged.
        /// </summary>
        private static void InstrumentDetailsCallBack(SymbolItems items, int userId)
        {
            IdpRequest r = getIDPRequestById(userId);
            lock (LantetixLink.LantetixSync)
            {
                if (r != null)
                {
                    r.SearchCallBack(items);
                }
                else
                {
                    log.Debug("ERROR");
                }
            }
        }

        /// <summary>
        /// Echoes the query back with a pong_date timestamp.
        /// </summary>
        private void PingCallBack(int IdpQueryId)
        {
            status = SEARCH_REQUEST_STATUS_COMPLETED;
            removeRequestById(IdpQueryId);
            query["pong_date"] = DateTime.Now.ToLongTimeString();
            Program.SendText(query.ToString(), socket);
        }

        private void GetServerIndicators(int IdpQueryId)
        {
            status = SEARCH_REQUEST_STATUS_COMPLETED;
            removeRequestById(IdpQueryId);
            // Fills in the indicators and may switch the contribution mode from the query's
            // server_mode.
            SelfMonitor.GetIndicator(query);

            Program.SendText(query.ToString(), socket);
        }

        private void GetContributionHistory(int IdpQueryId)
        {
            status = SEARCH_REQUEST_STATUS_COMPLETED;
            removeRequestById(IdpQueryId);

            string tmpFile = ContribManagement.SaveContributionList();


                // The value is null when no history file was written.
                query["contrib_history_file"] = tmpFile;

            Program.SendText(query.ToString(), socket);

        }


        /// <summary>
        /// Copies each symbol's fields into a "results" array and sends the whole query back.
        /// </summary>
        private void SearchCallBack(SymbolItems items)
        {
            log.Debug("search for: " + query["input"]);
            status = SEARCH_REQUEST_STATUS_COMPLETED;
            removeRequestById(IdpQueryId);
           

            string returnMessage = string.Format("Receiving from '{0}' resquet '{1}', id : {2}.", query["host"], query["query_type"],query["query_id"]);
            
            JArray siArray = new JArray ();
            foreach (SymbolItem si in items.symbols)
            {
                JObject newObj = new JObject();
                newObj["feed"] = si.feed;
                newObj["fullname"] = si.fullname;
                newObj["isin"] = si.isin;
                newObj["type"] = si.type;
                newObj["company_id"] = si.company_id;
                newObj["sort"] = si.sort;
                newObj["currency"] = si.currency;
                newObj["bloomberg_ticker"] = si.bloomberg_ticker;
                newObj["galsato_key"] = si.galsato_key;
                newObj["symbol"] = si.symbol;
                newObj["feed_code"] = si.feed_code;
                newObj["feed_description"] = si.feed_description;
                siArray.Add(newObj);
                
            }
            query.Add("results", siArray);

            Program.SendText( query.ToString(), socket);

        }

        /// <summary>
        /// The result message is whatever ContribElement.Contribute produced last for the
        /// instrument.
        /// </summary>
        public void ContribCallBack(string msg , DateTime dt)
        {
            status = SEARCH_REQUEST_STATUS_COMPLETED;
            removeRequestById(IdpQueryId);
            query.Add("results", msg);
            query.Add("contribution_time", dt.ToLongTimeString());
            Program.SendText(query.ToString(), socket);
        }

        /// <summary>
        /// Marks the request finished without sending any reply to the client.
        /// </summary>
        public void Cancel()
        {
            status = SEARCH_REQUEST_STATUS_CANCELED;
           
            removeRequestById(IdpQueryId);
        }
    }
}
