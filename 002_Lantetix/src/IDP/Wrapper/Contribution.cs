/*
 * Static wrapper around a native contribution interface: Start opens a session with
 * ANSI-marshalled credentials, Publish sends one record of fields for a feed and symbol, and Stop
 * ends the session. Publish checks the shared IsConnected flag, which Start does not set, so
 * callers must set it themselves. For each record, Publish opens it natively, sets every field
 * according to its runtime type, appends a JSON summary to the shared ContributionDetails array,
 * and then flushes. All state is static and shared by every caller in the process.
 */
using System;
using System.Runtime.InteropServices;
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;

namespace Lantetix.IDP.Wrapper
{
    public class Contribution
    {
        private static bool _isConnected = false;
        /// <summary>
        /// Publish only ever appends entries here and never removes any. An entry is appended only
        /// after every field has been set.
        /// </summary>
        private static JArray _contributionDetails = new JArray();

        public static bool IsConnected { get { return _isConnected; } set { _isConnected = value; } }
        public static JArray ContributionDetails { get { return _contributionDetails; } set { _contributionDetails = value; } }

        public static bool Start(string username, string password)
        {
            // Both unmanaged ANSI copies are freed right after the call returns, so the pointers
            // are valid only while it runs.
            IntPtr ptr_ws_user = Marshal.StringToCoTaskMemAnsi(username);
            IntPtr ptr_ws_pass = Marshal.StringToCoTaskMemAnsi(password);
            bool result = LantetixDSDll.IDSContributionStart(ptr_ws_user, ptr_ws_pass, true);
            Marshal.FreeCoTaskMem(ptr_ws_user);
            Marshal.FreeCoTaskMem(ptr_ws_pass);
            return result;
        }

        public static bool Stop() { return LantetixDSDll.IDSContributionStop(); }

        public static bool Publish(int feed, string symbol, System.Collections.Generic.Dictionary<int, object> data, out string errorMessage, out string contribMessage, bool static_fields = false)
        {
            errorMessage = "";
            bool result;
            string strMsg = "";
            contribMessage = "";

            // This returns before any native call is made when the flag is false, whatever Start
            // returned.
            if (!IsConnected)
            {
                errorMessage = "Login error: invalid credentials or Contribution not enabled.";
                return false;
            }

            IntPtr ptr_symbol = Marshal.StringToCoTaskMemAnsi(symbol);
            result = LantetixDSDll.IDSContributeOpen(feed, ptr_symbol);
            Marshal.FreeCoTaskMem(ptr_symbol);
            if (!result)
            {
                errorMessage = "feed not open for Contribution.";
                return false;
            }

            DateTime now = DateTime.Now;
            JObject jdata = new JObject();
            string key = string.Format("[{0}:{1}]", feed, symbol);
            strMsg = "Contrib  " + key;
            if (static_fields)
            {
                // These two fixed integer fields go ahead of the caller's data. Their results are
                // not checked.
                LantetixDSDll.IDSContributeSetInt(2, 2);
                LantetixDSDll.IDSContributeSetInt(8193, 73);
            }
            foreach (System.Collections.Generic.KeyValuePair<int, object> field in data)
            {
                // A null value throws here; types other than int, long, double, float and string
                // send nothing and fail the set.
                Type type = field.Value.GetType();
                // Both int and long are sent as Int64. If a set fails midway, earlier fields stay
                // set, nothing is flushed and no summary is logged.
                if (type.Equals(typeof(int)) || type.Equals(typeof(long)))
                {
                    result = LantetixDSDll.IDSContributeSetInt(field.Key, Convert.ToInt64(field.Value));
                }
                else if (type.Equals(typeof(double)) || type.Equals(typeof(float)))
                {
                    result = LantetixDSDll.IDSContributeSetDouble(field.Key, Convert.ToDouble(field.Value));
                }
                else if (type.Equals(typeof(string)))
                {
                    // The same pointer variable is reused for each string value and freed after
                    // every call.
                    ptr_symbol = Marshal.StringToCoTaskMemAnsi((string)field.Value);
                    result = LantetixDSDll.IDSContributeSetString(field.Key, ptr_symbol);
                    Marshal.FreeCoTaskMem(ptr_symbol);
                }
                else
                {
                    result = false;
                }
                if (!result)
                {
                    errorMessage = "Error on Contribution set.";
                    return false;
                }

                // The field key becomes the JSON property name as a decimal string, for example
                // key 25 becomes "25".
                JProperty p_field = new JProperty(string.Format("{0}", field.Key), field.Value);
                jdata.Add(p_field);
                // For feed 3, symbol ABC and field 25 = 1.5, the message reads "Contrib
                // [3:ABC]25=>1.5 ", with numbers formatted by the current culture.
                strMsg += String.Format("{0}=>{1} ", field.Key, field.Value);
            }

            // The time is read once before the loop and formatted as local long time.
            JProperty p_time = new JProperty("time", now.ToLongTimeString());
            JProperty p_feed = new JProperty("feed", key);
            JProperty p_data = new JProperty("data", jdata);
            // The summary is stored before the flush, so a record whose flush fails still appears
            // in ContributionDetails.
            _contributionDetails.Add(new JObject(p_time, p_feed, p_data));
            result = LantetixDSDll.IDSContributeFlush();
            if (!result)
            {
                errorMessage = "Error on Contribution flush.";
                return false;
            }
            else
            {
                // contribMessage is filled only after a successful flush. On any failure it stays
                // empty.
                contribMessage = strMsg;
            }
            return result;
        }
    }
}
