/*
 * Reports server health counters and lets a client switch the contribution mode. GetIndicator
 * writes request, queue, latency and contribution counters into a server_indicators query, which
 * IdpRequest then returns to the client. It also applies an optional server_mode to
 * ContribManagement.contributionStatus. StartMonitor creates one instance with a background thread
 * that builds a similar snapshot every two seconds.
 */
using Lantetix.Excel.Common.IDP;
using Lantetix.IDP.Wrapper;
using log4net;
using Newtonsoft.Json.Linq;
using System;
using System.Threading;

namespace Lantetix.Excel.Manager.IDP
{
    public class SelfMonitor
    {
        static string SyncObj = string.Empty;
        static SelfMonitor _instanceMonitor = null;
        private static readonly ILog log = LogManager.GetLogger("file");
        /// <summary>
        /// Reading this starts the monitor if needed. Program does this during server setup.
        /// </summary>
        public SelfMonitor Instance
        {
            get
            {
                StartMonitor();

                return _instanceMonitor;
            }
        }

        static void entryLoop()
        {
            _instanceMonitor.MainLoop();
        }

        void MainLoop()
        {
            while (true)
            {
                Thread.Sleep(2 * 1000);
                JObject oIndicator = new JObject();
                oIndicator["query_type"] = "server_indicators";
                oIndicator["LantetixRequestList"] = IdpRequest.getLantetixRequestListCount();
                oIndicator["IdpActiveQueries"] = LantetixLink.IdpActiveQueries.Count;
                oIndicator["IdpWaitingQueries"] = LantetixLink.IdpWaitingQueries.Count;
                oIndicator["ThrottledQueries"] = ContribManagement.getContributeQueueSize();
                oIndicator["LastContributionUpdateTime"] = ContribManagement.LastContributionSendTime;
                oIndicator["ContributionLogin"] = Contribution.IsConnected;
            }
        }

        /// <summary>
        /// Writes the counters into the given query in place, so the caller sends the same object
        /// back.
        /// </summary>
        public static void GetIndicator(JObject oIndicator)
        {
            oIndicator["LantetixRequestList"] = IdpRequest.getLantetixRequestListCount();
            oIndicator["IdpActiveQueries"] = LantetixLink.IdpActiveQueries.Count;
            oIndicator["IdpWaitingQueries"] = LantetixLink.IdpWaitingQueries.Count;
            oIndicator["LastContributionUpdateTime"] = ContribManagement.LastContributionSendTime;
            oIndicator["NumberOfInstrumentContribution"] = ContribManagement.NumberOfInstrumentContribution;
            oIndicator["NumberOfFailedContribution"] = ContribManagement.NumberOfFailedContribution;
            oIndicator["ThrottledQueries"] = ContribManagement.getContributeQueueSize();
            oIndicator["ContributionLogin"] = Contribution.IsConnected;
            // The login status is sent as its integer value.
            oIndicator["IDPLogin"] = (int)LantetixIDP.IDPConnectionStatus;
            oIndicator["IdpLatency"] = IdpRequest.latency;
            oIndicator["IdpLatencyMax"] = IdpRequest.latency_max;
            // Enum.TryParse accepts a mode name or a number. A value that cannot be parsed leaves
            // the mode unchanged. Any mode other than ONPLAY pauses ContributionLoop and makes
            // SaveContributionList return null.
            if(oIndicator.ContainsKey("server_mode") && Enum.TryParse(oIndicator["server_mode"].ToString(),out Common.Business.IDPUtils.IDPserverMode mode))
            {
                ContribManagement.contributionStatus = mode;
            }

        }

        public static void StartMonitor()
        {

            // Locks on SyncObj so only one monitor instance and thread are created. It sleeps 300
            // ms after starting the thread.
            lock (SyncObj)
            {
                if (_instanceMonitor == null)
                {
                    _instanceMonitor = new SelfMonitor();
                    Thread entryThread = new Thread(entryLoop) { Name = "SelfMonitorLoop_" };
                    entryThread.Start();
                    Thread.Sleep(300);

                }
            }

        }
    }
}
