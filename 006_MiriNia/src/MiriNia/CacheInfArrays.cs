/*
 * Caches the results of the array-returning sheet functions (historical matrices, tables,
 * instrument searches and contributions) in a dictionary keyed by uppercased request strings. A
 * second dictionary, InfGetMatrixPendingCache, is only reset or queried for logging here. Each Get
 * method builds a key, looks it up while holding a lock on the shared
 * FunctionsAddin.cacheInfArrays instance, and returns the stored Result when the item's status
 * allows. Otherwise it passes the parameters and key to ServerService.RunDownloadData after
 * releasing the lock. The indexer getter refreshes LastAccessTime, and ClearCache uses that time
 * to evict finished entries once the cache is old or large, with shorter and shorter idle
 * thresholds.
 */
using log4net;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;
using ExcelDna.Integration;
using Lantetix.Excel.Common.Utils;
using Lantetix.Excel.Functions;
using static Lantetix.Excel.Functions.Constants;

namespace MiriNia
{
    /// <summary>
    ///     Represents the cache that is used to calculate horizontal or vertical arrays
    /// </summary>
    public class CacheInfArrays
    {
        /// <summary>
        /// ClearCache starts evicting once the start time is at least this many hours old. Partial
        /// eviction never resets that time, so after 8 hours every ClearCache call runs the
        /// eviction passes until a full erase.
        /// </summary>
        public const int CACHE_DURATION_HOURS = 8;
        /// <summary>
        /// Eviction also starts at this entry count. Only InfGetMatrixCacheValues is counted, not
        /// the pending dictionary.
        /// </summary>
        public const int CACHE_MAX_ELEMENT = 10000; //10 000 elements

        //elements of cache
        private DateTime localCacheStartTime;

        /// <summary>
        ///     Creates a new instance of the CacheInfArrays object.
        /// </summary>
        public CacheInfArrays()
        {
            // Both dictionaries use the default ordinal comparer. Keys match regardless of case
            // only because the indexer and ContainsKey uppercase every key.
            InfGetMatrixCacheValues = new Dictionary<string, CacheItem>();
            InfGetMatrixPendingCache = new Dictionary<string, CacheItem>();

            localCacheStartTime = DateTime.Now;
        }

        /// <summary>
        ///     Gets or sets the InfGetMatrix cache values
        /// </summary>
        public Dictionary<string, CacheItem> InfGetMatrixCacheValues { get; set; }

        /// <summary>
        ///     Gets or sets the InfGetMatrix pending cache values
        /// </summary>
        public Dictionary<string, CacheItem> InfGetMatrixPendingCache { get; set; }

        /// <summary>
        ///     Erase the cache if CACHE_DURATION_HOURS elapsed or if cache too big
        /// </summary>
        /// <param name="fullErase">true if total erase wanted</param>
        public void ClearCache(bool fullErase = false)
        {
            // The age and size test is made before the lock is taken. Only the erase or eviction
            // below runs while this instance is locked.
            if (fullErase || (DateTime.Now - localCacheStartTime).TotalHours >= CACHE_DURATION_HOURS ||
                InfGetMatrixCacheValues.Count >= CACHE_MAX_ELEMENT)
                lock (this)
                {
                    // A full erase swaps in new dictionaries instead of clearing them, drops
                    // pending items as well, clears CacheAdvParamValidation and restarts the age
                    // clock.
                    if (fullErase)
                    {
                        //Erase all the cache
                        InfGetMatrixCacheValues = new Dictionary<string, CacheItem>();
                        InfGetMatrixPendingCache = new Dictionary<string, CacheItem>();

                        CacheAdvParamValidation.ClearCache(true);
                        localCacheStartTime = DateTime.Now;
                    }
                    else
                    {
                        // Passes run from the longest idle threshold to the shortest and stop as
                        // soon as one pass removes 2,000 or more entries, and each pass counts
                        // only its own removals. Example: with 10,000 entries, 500 idle for over
                        // 60 minutes and 1,800 more idle for over 15 minutes, neither pass reaches
                        // 2,000, so the 30-second pass also runs.
                        if (DeleteCacheEntries(DateTime.Now.AddMinutes(-60)) >= 2000) return;
                        if (DeleteCacheEntries(DateTime.Now.AddMinutes(-15)) >= 2000) return;
                        if (DeleteCacheEntries(DateTime.Now.AddSeconds(-30)) >= 2000) return;
                    }
                }

            //do it only if a reset has been done
            if (fullErase && !string.IsNullOrEmpty(Constants.DICO_PATH)) FieldManager.LoadMap(true);
        }

        /// <summary>
        ///     Gets the start time of this cache
        /// </summary>
        /// <returns></returns>
        public DateTime GetStartTime()
        {
            return localCacheStartTime;
        }

        /// <summary>
        ///     Deletes all entries in the local cache that have not been used since the "olderThan"
        /// </summary>
        /// <param name="olderThan"></param>
        /// <returns></returns>
        private int DeleteCacheEntries(DateTime olderThan)
        {
            // Keys are gathered first and removed in a second loop, because removing from a
            // Dictionary while enumerating it throws InvalidOperationException.
            var toEvict = new List<string>();

            // Only items with Status above INIT can be evicted, so items still at INIT stay
            // however long they sit. LastAccessTime is refreshed by every indexer read.
            foreach (var keyValuePair in InfGetMatrixCacheValues)
                if (keyValuePair.Value.Status > CacheItemStatus.INIT &&
                    keyValuePair.Value.LastAccessTime < olderThan)
                    toEvict.Add(keyValuePair.Key);

            foreach (var s in toEvict) InfGetMatrixCacheValues.Remove(s);

            // ClearCache compares this count with 2,000 to decide whether to stop.
            return toEvict.Count;
        }

        /// <summary>
        ///     Allows Excel calculation
        /// </summary>
        /// <param name="companyCode"></param>
        /// <param name="fieldId"></param>
        /// <param name="advParam"></param>
        /// <param name="periods"></param>
        /// <param name="custom_field"></param>
        /// <returns>Excel ReturnValue of the cached item</returns>
        public object GetInfGetMatrixValue(string companyCode, string fieldId, string advParam,
                                           List<string> periods, string custom_field)
        {
            FunctionsAddin.activity.AddInfGetMatrixCall();

            // A non-empty custom_field replaces fieldId in the key, but the download parameters
            // below still carry both fieldId and custom_field.
            var cacheField = custom_field.IsNotEmpty() ? custom_field : fieldId;
            // Example: company ABC, field PX, advParam RANGE and periods "Q1 ", "Q2", "Q4" give
            // RANGE_ABC_PX_Q1_Q4. Middle periods are not part of the key.
            var cacheKey = GetKey(companyCode, cacheField, advParam, periods);
            // The lookup locks the shared FunctionsAddin.cacheInfArrays, not necessarily this
            // instance. It reads through that instance's indexer, so a hit also marks the item as
            // recently used.
            lock (FunctionsAddin.cacheInfArrays)
            {
                if (FunctionsAddin.cacheInfArrays.ContainsKey(cacheKey))
                {
                    var item = FunctionsAddin.cacheInfArrays[cacheKey];
                    // Any status at or above CALCULATING in enum order returns the stored Result
                    // unchanged. Lower statuses fall through to a new download request.
                    if (item.Status >= CacheItemStatus.CALCULATING)
                        return item.Result;
                    // An INIT item whose Result is the #GETTINGDATA marker is only logged,
                    // together with whether its key is pending. Execution still continues to the
                    // server call.
                    if (item.Status == CacheItemStatus.INIT && item.Result.ToString().EqualsIgnoreCase("#GETTINGDATA"))
                        log.Debug(string.Format("GetInfGetHistMatrixValue: result set with {0} - request: {1} - status: {2} - pending: {3}",
                            "#GETTINGDATA", companyCode + "_" + fieldId, item.Status,
                            FunctionsAddin.cacheInfArrays.InfGetMatrixPendingCache.ContainsKey(cacheKey)));
                }
            }

            // The download runs after the lock is released and is given the same cache key that
            // was looked up.
            var server = new ServerService();
            var parameters = new[] {companyCode, fieldId, advParam, custom_field};
            return server.RunDownloadData(CacheItemCaller.INFGETHIST, parameters, cacheKey);
        }

        /// <summary>
        /// Same lookup flow as GetInfGetMatrixValue for a caller chosen by the argument.
        /// listParameters fills GetKey's advParam slot and no periods are used, so the key is
        /// listParameters_companyCode_fieldId.
        /// </summary>
        public object GetInfGetOtherMatrixValue(string companyCode, string fieldId, string listParameters,
                                                CacheItemCaller caller)
        {
            FunctionsAddin.activity.AddInfGetMatrixCall();

            var cacheKey = GetKey(companyCode, fieldId, listParameters);
            lock (FunctionsAddin.cacheInfArrays)
            {
                if (FunctionsAddin.cacheInfArrays.ContainsKey(cacheKey))
                {
                    var item = FunctionsAddin.cacheInfArrays[cacheKey];
                    if (item.Status >= CacheItemStatus.CALCULATING)
                        return item.Result;
                    if (item.Status == CacheItemStatus.INIT && item.Result.ToString().EqualsIgnoreCase("#GETTINGDATA"))
                        log.Debug(string.Format("GetInfGetTable: result set with {0} - request: {1} - status: {2} - pending: {3}",
                            "#GETTINGDATA", companyCode + "_" + fieldId, item.Status,
                            FunctionsAddin.cacheInfArrays.InfGetMatrixPendingCache.ContainsKey(cacheKey)));
                }
            }

            var server = new ServerService();
            var parameters = new[] {companyCode, fieldId, listParameters};
            return server.RunDownloadData(caller, parameters, cacheKey);
        }

        /// <summary>
        /// The search key joins the caller's enum name, the uppercased search text, listParameters
        /// and an empty last part. Example: INFINSTRUMENTSEARCH with text abc and parameters P
        /// gives INFINSTRUMENTSEARCH_ABC_P_.
        /// </summary>
        public object GetCacheMatrixSearchItem(string search_string, string listParameters,
                                               CacheItemCaller callerID)
        {
            FunctionsAddin.activity.AddInfGetMatrixCall();

            var cacheKey = CreateCacheKey(callerID, search_string.ToUpper(), listParameters, string.Empty);
            lock (FunctionsAddin.cacheInfArrays)
            {
                if (FunctionsAddin.cacheInfArrays.ContainsKey(cacheKey))
                {
                    var item = FunctionsAddin.cacheInfArrays[cacheKey];
                    if (item.Status >= CacheItemStatus.CALCULATING)
                        return item.Result;
                    if (item.Status == CacheItemStatus.INIT && item.Result.ToString().EqualsIgnoreCase("#GETTINGDATA"))
                        log.Debug(string.Format("GetCacheMatrixSearchItem: result set with {0} - request: {1} - status: {2} - pending: {3}",
                            "#GETTINGDATA", search_string + "_" + callerID, item.Status,
                            FunctionsAddin.cacheInfArrays.InfGetMatrixPendingCache.ContainsKey(cacheKey)));
                }
            }

            var server = new ServerService();
            var parameters = new[] {search_string, listParameters};
            return server.RunDownloadData(callerID, parameters, cacheKey);
        }

        /// <summary>
        /// The contribution key joins the caller name, the uppercased instrument code, the
        /// contribution and listParameters. Hits are decided by exact status rather than by the
        /// CALCULATING threshold.
        /// </summary>
        public object GetCacheMatrixContributionItem(string instrumentCode, string contribution,
                                                     string listParameters, CacheItemCaller callerID)
        {
            FunctionsAddin.activity.AddInfGetMatrixCall();

            var cacheKey = CreateCacheKey(callerID, instrumentCode.ToUpper(), contribution, listParameters);
            lock (FunctionsAddin.cacheInfArrays)
            {
                if (FunctionsAddin.cacheInfArrays.ContainsKey(cacheKey))
                {
                    var item = FunctionsAddin.cacheInfArrays[cacheKey];
                    // TERMINATED returns the Result. INIT returns it only when a Result is already
                    // set. FULL and STOPPED return fixed error text without reaching the server.
                    // Every other status, including INIT with a null Result, goes on to
                    // RunDownloadData.
                    switch (item.Status)
                    {
                        case CacheItemStatus.TERMINATED:
                            return item.Result;
                        case CacheItemStatus.INIT:
                            if (item.Result != null)
                                return item.Result; //INIT but result set: Pending Contribution in receiver
                            break;
                        case CacheItemStatus.FULL:
                            return "#QUEUE_FULL - The value is not send cause the queue of contributions to send is full.";
                        case CacheItemStatus.STOPPED:
                            return "#STOPPED - The value is not send cause the Engine is in stop mode.";
                    }
                }
            }

            var server = new ServerService();
            var parameters = new[] {instrumentCode, contribution, listParameters};
            return server.RunDownloadData(callerID, parameters, cacheKey);
        }

        /// <summary>
        ///     Gets or sets a cached item
        /// </summary>
        /// <param name="key"></param>
        /// <returns>the cached item</returns>
        public CacheItem this[string key]
        {
            get
            {
                // The getter throws KeyNotFoundException for a missing key, so callers check
                // ContainsKey first while holding the lock. Each read marks the item as used for
                // DeleteCacheEntries.
                var item = InfGetMatrixCacheValues[key.ToUpper()];
                item.LastAccessTime = DateTime.Now;
                return item;
            }
            // The setter stores under the uppercased key and replaces any existing item.
            set { InfGetMatrixCacheValues[key.ToUpper()] = value; }
        }

        /// <summary>
        ///     Return true if the key is in cache
        /// </summary>
        /// <param name="key"></param>
        /// <returns></returns>
        internal bool ContainsKey(string key)
        {
            return InfGetMatrixCacheValues.ContainsKey(key.ToUpper());
        }

        /// <summary>
        ///     Gets the key for one CachedValue
        /// </summary>
        /// <param name="companyCode">the company code</param>
        /// <param name="fieldId">the Id of the field</param>
        /// <param name="advParam">the date Range of the field if historical values; otherwise empty string</param>
        /// <param name="periods"></param>
        /// <param name="cacheAdvancedParam"></param>
        /// <returns></returns>
        internal static string GetKey(string companyCode, string fieldId, string advParam,
                                      List<string> periods = null, bool cacheAdvancedParam = false)
        {
            // cacheAdvancedParam switches the separator from an underscore to CR LF. advParam
            // comes first; when it is empty the key starts with the separator, e.g. _ABC_PX.
            var ch = cacheAdvancedParam ? "\r\n" : "_";
            var th = advParam.IsNotEmpty() ? advParam : string.Empty;
            th = th + ch + companyCode + ch + fieldId;

            // A non-null periods list must hold at least one entry, since First() is called. One
            // period is appended once; two or more append only the first and last, each trimmed.
            if (periods != null)
            {
                if (periods.Count > 1)
                    return th + ch + periods.First().Trim() + ch + periods.Last().Trim();
                return th + ch + periods.First().Trim();
            }

            return th;
        }

        internal static string CreateCacheKey(CacheItemCaller callerID, string param1, string param2, string param3)
        {
            // Enum.GetName supplies the caller's member name as the prefix, so the same parameters
            // under different callers give different keys.
            return Enum.GetName(typeof(CacheItemCaller), callerID) + "_" + param1 + "_" + param2 + "_" + param3;
        }

        /// <summary>
        /// log4net logger for this class, used by the #GETTINGDATA debug messages.
        /// </summary>
        private static readonly ILog log = LogManager.GetLogger(MethodBase.GetCurrentMethod().DeclaringType);
    }
}
