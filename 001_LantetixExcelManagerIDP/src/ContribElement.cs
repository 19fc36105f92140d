/*
 * Keeps one pending contribution per instrument code in a static registry, so repeated requests
 * for the same instrument merge into one object. GetContribElement either reuses the registered
 * element or creates a new one, and it records the id of the query that is waiting. When it reuses
 * an element, it takes that element out of ContribManagement.ContribQueue so the element can be
 * queued again. AddData collects field values under a lock. Contribute later takes that map,
 * splits the fields into standard and static groups, publishes each group, then reports the result
 * to every recorded IdpRequest and clears the list.
 */
using Lantetix.Excel.Common.IDP;
using log4net;
using System;
using System.Collections.Generic;

namespace Lantetix.Excel.Manager.IDP
{
    class ContribElement
    {
        /// <summary>
        /// Key of this element in ContribList, and the instrument passed to LantetixInstrument when
        /// publishing.
        /// </summary>
        private string IntrumentCode;
        /// <summary>
        /// Pending field values. Null means nothing is pending, and a later value for the same
        /// field replaces the earlier one.
        /// </summary>
        private Dictionary<string, object> data;
        /// <summary>
        /// Ids of queries waiting for the next publish result. Access is guarded by locking this
        /// list, and Contribute clears it after notifying them.
        /// </summary>
        public List<int> IdpQueryList = new List<int>() ;

       
        private DateTime nextUpdateTime;
        /// <summary>
        /// Earliest time this element may be contributed, and also its key in
        /// ContribManagement.ContribQueue. ContribQueueAdd may shift it by a few ticks to keep that
        /// key unique.
        /// </summary>
        public DateTime NextUpdateTime { get => nextUpdateTime; set => nextUpdateTime = value; }
        /// <summary>
        /// Throttle interval in milliseconds. AddContrib overwrites it from the "throttling"
        /// setting, and SetNextUpdateTime treats anything under 100 as 100.
        /// </summary>
        public long throwttleInsterval;
        private const long DefaultThrowttlingInsterval = 10 * 1000; //10 seconds
        private static readonly ILog log = LogManager.GetLogger("file");
        private static readonly ILog ContributionLog = LogManager.GetLogger("file_contrib");
        /// <summary>
        /// Registry of elements by instrument code. It is created on first use and also serves as
        /// its own lock.
        /// </summary>
        private static Dictionary<string, ContribElement> ContribList = null;

        /// <summary>
        /// Private, so elements are created only through GetContribElement while ContribList is
        /// locked. It throws if the code is already registered, and it registers itself on success.
        /// </summary>
        ContribElement(string myIntrumentCode)
        {
            if (ContribList == null)
            {
                ContribList = new Dictionary<string, ContribElement>();
            }

            if (ContribList.ContainsKey(myIntrumentCode))
            {
                 throw new Exception(string.Format("internal error: instrument '{0}' already created !", myIntrumentCode));
            }
            // A new element is due at once, so its first contribution goes out on the next pass of
            // the contribution loop.
            NextUpdateTime  = System.DateTime.Now;
            data = null;
            IntrumentCode = myIntrumentCode;
            throwttleInsterval = DefaultThrowttlingInsterval;
            lock (ContribList)
            {
                ContribList[myIntrumentCode] = this;
            }
        }

        /// <summary>
        /// Returns the single element for an instrument and adds the query id to its waiting list.
        /// Lock order is ContribList, then ContribQueue, then IdpQueryList. The element is removed
        /// from the queue by its NextUpdateTime key and keeps that time, so the caller's
        /// ContribQueueAdd puts it back at the same slot.
        /// </summary>
        public static ContribElement GetContribElement(string myIntrumentCode, int myIdpQueryId)
        {
            if (ContribList == null)
            {
                ContribList = new Dictionary<string, ContribElement>();
            }

            ContribElement elt = null;
            lock (ContribList)
            {
                if (ContribList.ContainsKey(myIntrumentCode))
                {
                    elt = ContribList[myIntrumentCode];
                    lock (ContribManagement.ContribQueue)
                    {
                        // If the element is not queued but still has pending data, that state is
                        // logged as a warning.
                        if (ContribManagement.ContribQueue.ContainsKey(elt.NextUpdateTime))
                        {
                            ContribManagement.ContribQueue.Remove(elt.NextUpdateTime);
                        }
                       else if (elt.HasData())
                        {
                            log.Warn("ContribManagement.ContribQueue ctrElmt not in ContribQueue");
                        }
                    }
                }
                else
                {
                    elt = new ContribElement(myIntrumentCode);
                }
                lock (elt.IdpQueryList)
                    elt.IdpQueryList.Add(myIdpQueryId);
            }
            return elt;
        }
       /// <summary>
       /// Removes this instrument's entry from the registry when the element is finalized.
       /// </summary>
       ~ ContribElement()
        {
            lock (ContribList)
            {
                if (ContribList.ContainsKey(IntrumentCode))
                {
                    ContribList.Remove(IntrumentCode);
                }
            }
        }

        /// <summary>
        /// Locks on this, the same lock Contribute uses to take the map, so a value added during a
        /// publish lands in a fresh map for the next round.
        /// </summary>
        public void AddData(string field, object DateElement)
        {
            lock (this)
            {
                if (data == null)
                    data = new Dictionary<string, object>();
                data[field] = DateElement;
            }
        }

        /// <summary>
        /// False both when no map exists and when the map is empty.
        /// </summary>
        public bool HasData()
        {
            if (data == null)
                return false;
            return data.Count>0;
        }
        /// <summary>
        /// For example, with a throttle of 10000 the element becomes due 10 s from now, and with a
        /// throttle of 0 it becomes due 100 ms from now.
        /// </summary>
        public void SetNextUpdateTime()
        {
            NextUpdateTime = System.DateTime.Now.AddMilliseconds(Math.Max(throwttleInsterval, 100));
        }

        /// <summary>
        /// Publishes all pending fields for this instrument, then answers every waiting query with
        /// the same message.
        /// </summary>
        public void Contribute()
        {
            Dictionary<string, object> data;
            lock (this)
            {
                // Takes the map and nulls the field in one locked step, so each value is published
                // at most once.
                data = this.data;
                this.data = null;
            }
            // With nothing pending it returns early, and waiting queries are neither notified nor
            // cleared.
            if (data == null)
                return;

            Dictionary<int, Object> StandardContrib = new Dictionary<int, object>();
            Dictionary<int, Object> StaticContrib = new Dictionary<int, object>();
            LantetixInstrument feed = new LantetixInstrument(IntrumentCode);
            Boolean contrib_status = false;

            string ret_msg = string.Empty;
            string log_msg = string.Empty;
            string log_msg2 = string.Format("IPD CONTRIB {0} on [{1}] data: ", System.DateTime.Now.ToShortTimeString(), IntrumentCode);

            // Each key is resolved through RTDFieldManager. Unknown fields and fields without
            // ids_hex count as failures and are skipped. The rest are keyed by ids_hex_int, and
            // Dictionary.Add throws if two fields share the same ids_hex_int.
            foreach (var dataelement in data)
            {
                MiriNia.Model.RTDFields field = MiriNia.RTDFieldManager.getFieldById(dataelement.Key);
                if (field == null)
                {
                    ret_msg = "field " + dataelement.Key.ToUpper() + " is unkwon.";
                    ContributionLog.Error(ret_msg);
                    ContribManagement.NumberOfFailedContribution++;
                }
                else if (string.IsNullOrWhiteSpace(field.ids_hex))
                {
                    ret_msg = "field " + dataelement.Key.ToUpper() + " is not open for contribution.";
                    ContributionLog.Error(ret_msg);
                    ContribManagement.NumberOfFailedContribution++;
                }
                else if (field.isStatic())
                {
                    StaticContrib.Add(field.ids_hex_int, dataelement.Value);
                }
                else
                {
                    StandardContrib.Add(field.ids_hex_int, dataelement.Value);
                }

                // Every field is added to this console line, including rejected ones.
                log_msg2 += dataelement.Key + ":" + dataelement.Value?.ToString() + "  ";
            }
            Console.WriteLine(log_msg2);
            if (feed != null)
            {
                // A feedID of 0 is treated as an unknown feed or one closed to contribution.
                if (feed.feedID != 0)
                {
                    if (StandardContrib.Count > 0)
                    {
                        // The standard group is published with false and the static group with
                        // true. A success updates LastContributionSendTime and the success count;
                        // a failure logs ret_msg and increments the failure count.
                        contrib_status = Lantetix.IDP.Wrapper.Contribution.Publish(feed.feedID, feed.Ticker, StandardContrib, out ret_msg, out log_msg, false);

                        if (contrib_status == false)
                        {
                            ContributionLog.Error(ret_msg);
                            ContribManagement.NumberOfFailedContribution++;
                        }
                        else
                        {
                            ContributionLog.Info(log_msg);
                            ContribManagement.LastContributionSendTime = System.DateTime.Now;
                            ContribManagement.NumberOfInstrumentContribution++;
                        }
                    }

                    if (StaticContrib.Count > 0)
                    {
                        contrib_status = Lantetix.IDP.Wrapper.Contribution.Publish(feed.feedID, feed.Ticker, StaticContrib, out ret_msg, out log_msg, true);

                        if (contrib_status == false)
                        {
                            ContributionLog.Error(ret_msg);
                            ContribManagement.NumberOfFailedContribution++;
                        }
                        else
                        {
                            ContributionLog.Info(log_msg);
                            ContribManagement.LastContributionSendTime = System.DateTime.Now;
                            ContribManagement.NumberOfInstrumentContribution++;
                        }
                    }
                }
                else
                    ret_msg = "Feed '" + IntrumentCode + "' doesn't exist or is not open for contribution.";
            }
            else
                ret_msg = "Feed '" + IntrumentCode + "' doesn't exist or is not open for contribution.";

            // ret_msg holds whatever was set last. For example, if both publishes succeed, it
            // holds the message from the static publish; if no feed exists, it holds the feed
            // error. Ids with no matching request are written to the console.
            lock (IdpQueryList)
            {
                foreach (int IdpQueryId in IdpQueryList)
                {
                    IdpRequest r = IdpRequest.getIDPRequestById(IdpQueryId);
                    if (r != null)
                    {
                        r.ContribCallBack(ret_msg, System.DateTime.Now);
                    }
                    else
                    {
                        Console.WriteLine("IdpRequest not found with id : " + IdpQueryId.ToString());
                    }
                }
                IdpQueryList.Clear();
            }
        }
        /// <summary>
        /// Instrument code and due time, as shown in logs.
        /// </summary>
        public override string ToString()
        {
            return IntrumentCode +" - "+ NextUpdateTime.ToString();
        }
    }
}
