/*
 * Schedules throttled contributions on one background thread. AddContrib starts the thread on
 * first use, merges a query's settings and data into the instrument's ContribElement, and queues
 * the element keyed by its NextUpdateTime. ContributionLoop takes the earliest element once it is
 * due, publishes it, moves its time forward by the throttle interval and queues it again, so a
 * busy instrument is published about once per interval. Contributions pause while
 * contributionStatus is not ONPLAY. The static counters and timestamp feed the server indicators.
 */
using Lantetix.Excel.Common.Business;
using Lantetix.Excel.Common.IDP;
using Lantetix.IDP.Wrapper;
using log4net;
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;
using System;
using System.Collections.Generic;
using System.IO;
using System.Threading;

namespace Lantetix.Excel.Manager.IDP
{
    class ContribManagement
    {
        /// <summary>
        /// Elements sorted by due time. It stays null until StartContribThread runs, and it is also
        /// used as its own lock.
        /// </summary>
        public static SortedList<DateTime, ContribElement> ContribQueue;
        /// <summary>
        /// The loop runs until this is true.
        /// </summary>
        private static bool terminated;
        private static readonly ILog log = LogManager.GetLogger("file");
        private static readonly ILog ContributionLog = LogManager.GetLogger("file_contrib");
        public static long NumberOfInstrumentContribution = 0;
        public static long NumberOfFailedContribution = 0;

        public static DateTime LastContributionSendTime;

        /// <summary>
        /// Changed by SelfMonitor.GetIndicator from a client's server_mode.
        /// </summary>
        public static IDPUtils.IDPserverMode contributionStatus = IDPUtils.IDPserverMode.ONPLAY;

        /// <summary>
        /// Returns 0 before the contribution thread has started.
        /// </summary>
        public static int getContributeQueueSize()
        {
            if (ContribQueue == null)
                return 0;

            return ContribQueue.Count;
        }
        /// <summary>
        /// Expects "instrument_code". It also accepts an optional "settings" JSON object of
        /// string-to-int values and an optional "data" map of field values.
        /// </summary>
        public static void  AddContrib(JObject myContrib, int myIdpQueryId)
        {
            if (ContribQueue == null) {
                StartContribThread(); 
                    }

            ContribElement ctrelmt = ContribElement.GetContribElement( myContrib.GetValue("instrument_code").ToString(), myIdpQueryId);
            if (myContrib.ContainsKey("settings"))
            {
                string setmap = myContrib.GetValue("settings").ToString();
                try
                {
                    // The settings are read as integers, so any non-integer value makes the whole
                    // block fail. That failure is logged and the settings are ignored, but the
                    // data is still applied.
                    Dictionary<string, int> setup = JsonConvert.DeserializeObject<Dictionary<string, int>>(setmap);
                    if (setup.ContainsKey("decimaldigit"))
                    {
                        int d = setup["decimaldigit"];
                    }
                    if (setup.ContainsKey("throttling"))
                    {
                        // For example, "throttling": 2000 spaces later contributions 2 s apart.
                        ctrelmt.throwttleInsterval = setup["throttling"];
                    }
                }
                catch (Exception e)
                {
                    log.Error("AddContrib: invalid settings "+setmap);
                }
            }
            if (myContrib.ContainsKey("data"))
            {
                // New values replace pending values for the same field.
                Dictionary<string, object> dataMap = JsonConvert.DeserializeObject <Dictionary<string, object>> (myContrib.GetValue("data").ToString());
                foreach (var data in dataMap)
                {
                    ctrelmt.AddData( data.Key, data.Value);
                }
            }


            // The element keeps its earlier NextUpdateTime, so new data does not reset or shorten
            // the throttle.
            ContribQueueAdd(ctrelmt);
        }

        /// <summary>
        /// Creates the queue before starting the thread, because the loop locks the queue
        /// immediately.
        /// </summary>
        static void StartContribThread()
        {
            ContribQueue = new SortedList<DateTime, ContribElement>();
            terminated = false;
            Thread UpdateThread = new Thread(ContributionLoop) { Name = "ContributionThread" };
            UpdateThread.Start();
        }

        static void ContributionLoop()
        {
            do
            {
                int count = 0;
                lock (ContribQueue)
                {
                    count = ContribQueue.Count;
                }
                // The loop sleeps 50 ms when nothing is queued or contributions are paused.
                if (count == 0 || contributionStatus != IDPUtils.IDPserverMode.ONPLAY)
                {
                    Thread.Sleep(50);
                    continue;
                }

                ContribElement ctrelmt = null;
                lock (ContribQueue)
                {
                    // The count is checked again under the lock because another thread may have
                    // changed the queue. Inside do-while, continue jumps to the terminated check.
                    if (ContribQueue.Count == 0)
                        continue;
                    // Index 0 holds the earliest due time.
                    ctrelmt = ContribQueue.Values[0];
                    // An element that is not yet due stays queued and is checked again on the next
                    // pass.
                    if (ctrelmt.NextUpdateTime <= System.DateTime.Now)
                    {
                        ContribQueue.RemoveAt(0);
                    }
                    else
                        ctrelmt = null;
                }

                // An element with no data is dropped from the queue here. The next AddContrib for
                // that instrument queues it again.
                if (ctrelmt != null && ctrelmt.HasData())
                {
                    ctrelmt.Contribute();
                    // The next time is set after publishing, so the interval counts from the end
                    // of Contribute.
                    ctrelmt.SetNextUpdateTime();
                    Console.WriteLine("now:" + DateTime.Now.ToLongTimeString() + "    nextUpdate: "+ ctrelmt.NextUpdateTime.ToLongTimeString());
                    ContribQueueAdd(ctrelmt);
                    displayStatus();
                }

            } while (!terminated);
        }

        private static void displayStatus()
        {
            Console.WriteLine("IdpQueries.count = {0}", IdpRequest.IdpQueries.Count);
            Console.WriteLine("ContribQueue.count = {0}", ContribQueue.Count);
            Console.WriteLine("IdpWaitingQueries (search) = {0}", LantetixLink.IdpWaitingQueries.Count);
        }
        /// <summary>
        /// Removes any existing entry for the element, then steps forward one tick at a time from
        /// NextUpdateTime until it finds a free key. For example, two elements due at T get T and
        /// T+1 tick. The adjusted time is written back so GetContribElement can later find the
        /// element by its key.
        /// </summary>
        public static void ContribQueueAdd(ContribElement Elt)
        {
            lock (ContribQueue)
            {
                int existing = ContribQueue.IndexOfValue(Elt);
                if (existing >= 0)
                    ContribQueue.RemoveAt(existing);
                DateTime updateTime= Elt.NextUpdateTime;
                while (ContribQueue.ContainsKey(updateTime))
                {
                    updateTime = updateTime.AddTicks(1);
                }
                Elt.NextUpdateTime = updateTime;
                ContribQueue.Add( updateTime, Elt);
            }

        }

        /// <summary>
        /// Writes Contribution.ContributionDetails under "ContributionList" into a new temp .json
        /// file and returns its path. It returns null if the list is empty, contributions are
        /// paused, or writing fails.
        /// </summary>
        public static string SaveContributionList()
        {
            string tmpDir = System.IO.Path.GetTempPath();

            
         
            string tmpFile = tmpDir + System.Guid.NewGuid().ToString() + ".json";

            JArray contrList = Contribution.ContributionDetails;
            if (contrList.Count>0 && contributionStatus == IDPUtils.IDPserverMode.ONPLAY)
            {
                try
                {
                    JObject rss = new JObject();
                    rss.Add("ContributionList", contrList);



                    using (System.IO.StreamWriter file = System.IO.File.CreateText(tmpFile))
                    {
                        JsonSerializer serializer = new JsonSerializer();
                        serializer.Serialize(file, rss);
                    }

                    return tmpFile;
                    
                }
                catch (Exception e)
                {
                    return null;
                }

            }
            return null;


            }
    }
}
