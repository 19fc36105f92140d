using log4net;
using System;
using System.Collections.Generic;
using System.Reflection;
using Lantetix.Excel.Common.Utils;
using Lantetix.Excel.Functions;
using static Lantetix.Excel.Functions.Constants;

namespace MiriNia
{
    /// <summary>
    ///     Cache for InfGet function
    /// </summary>
    public class CacheInfGet
    {
        /// <summary>
        /// Age and size thresholds checked by ClearCache; 8 hours since the last erase or eviction, or
        /// 8,000,000 entries.
        /// </summary>
        public const int CACHE_DURATION_HOURS = 8;
        public const int CACHE_MAX_ELEMENT = 8000000; // 8 000 000 elements

        //elements of cache
        private DateTime localCacheStartTime;

        public CacheInfGet()
        {
            InfGetCacheValues = new Dictionary<string, CacheItem>();
            InfGetPendingCache = new Dictionary<string, CacheItem>();
            localCacheStartTime = DateTime.Now;
        }

        /// <summary>
        ///     Gets or sets the InfGet cache values
        /// </summary>
        public Dictionary<string, CacheItem> InfGetCacheValues { get; set; }

        public Dictionary<string, CacheItem> InfGetPendingCache { get; set; }

        /// <summary>
        ///     Erase the cache
        /// </summary>
        /// <param name="fullErase">true if total erase wanted</param>
        public void ClearCache(bool fullErase = false)
        {
            // The age and size checks decide whether to take the lock; inside, a full erase clears
            // everything, otherwise entries not used since the current cycle started are evicted.
            if (fullErase || (DateTime.Now - localCacheStartTime).TotalHours >= CACHE_DURATION_HOURS ||
                InfGetCacheValues.Count >= CACHE_MAX_ELEMENT)
                lock (this)
                {
                    if (fullErase)
                    {
                        //Erase all the cache
                        InfGetCacheValues = new Dictionary<string, CacheItem>();
                        InfGetPendingCache = new Dictionary<string, CacheItem>();

                        // The advanced-parameter validation cache is reset together with this one
                        // so both start from the same state.
                        CacheAdvParamValidation.ClearCache(true);
                        localCacheStartTime = DateTime.Now;
                    }
                    else
                    {
                        DeleteOldEntries(localCacheStartTime);
                        localCacheStartTime = DateTime.Now;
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
        private int DeleteOldEntries(DateTime olderThan)
        {
            var toEvict = new List<string>();

            foreach (var keyValuePair in InfGetCacheValues)
                if (keyValuePair.Value.Status > CacheItemStatus.INIT &&
                    keyValuePair.Value.LastAccessTime < olderThan)
                    toEvict.Add(keyValuePair.Key);

            // Keys are collected first and removed afterwards because a Dictionary cannot be
            // modified while it is enumerated.
            foreach (var s in toEvict) InfGetCacheValues.Remove(s);

            return toEvict.Count;
        }

        /// <summary>
        ///     Allows Excel to calculate the cache tables
        /// </summary>
        /// <param name="companyCode"></param>
        /// <param name="fieldId"></param>
        /// <param name="advParam"></param>
        /// <param name="custom_field"></param>
        /// <returns>Excel ReturnValue of the cached item</returns>
        public string GetInfGetValue(string companyCode, string fieldId, string advParam, string custom_field)
        {
            FunctionsAddin.activity.AddInfGetCall();

            // A custom field replaces the field id in the key, so two formulas differing only in
            // custom_field cache separately; the download still receives both values.
            var cacheField = custom_field.IsNotEmpty() ? custom_field : fieldId;
            var cacheKey = GetKey(companyCode, cacheField, advParam);
            lock (FunctionsAddin.cacheInfGet)
            {
                // Items at CALCULATING or later are answered from cache; INIT items fall through
                // and go to RunDownloadData again.
                if (FunctionsAddin.cacheInfGet.ContainsKey(cacheKey))
                {
                    var item = FunctionsAddin.cacheInfGet[cacheKey];
                    if (item.Status >= CacheItemStatus.CALCULATING)
                        return item.Result.ToString();
                    if (item.Status == CacheItemStatus.INIT && item.Result.ToString().EqualsIgnoreCase("#GETTINGDATA"))
                        log.Debug(string.Format("GetInfGetValue: result set with {0} - request: {1} - status: {2} - pending: {3}",
                            "#GETTINGDATA", companyCode + "_" + fieldId, item.Status,
                            FunctionsAddin.cacheInfGet.InfGetPendingCache.ContainsKey(cacheKey)));
                }
            }

            var server = new ServerService();
            var parameters = new[] {companyCode, fieldId, advParam, custom_field};
            return server.RunDownloadData(CacheItemCaller.INFGET, parameters, cacheKey);
        }

        /// <summary>
        ///     Gets or sets a cached item (null if not existing)
        /// </summary>
        /// <param name="key"></param>
        /// <returns>the cached item</returns>
        public CacheItem this[string key]
        {
            // Keys are uppercased on every access, so lookups are case-insensitive as long as all
            // writes go through this indexer. A hit refreshes LastAccessTime, which protects it
            // from age eviction.
            get
            {
                if (!InfGetCacheValues.ContainsKey(key.ToUpper()))
                    return null;
                {
                    var item = InfGetCacheValues[key.ToUpper()];
                    item.LastAccessTime = DateTime.Now;
                    return item;
                }
            }

            set { InfGetCacheValues[key.ToUpper()] = value; }
        }

        internal bool ContainsKey(string key)
        {
            return InfGetCacheValues.ContainsKey(key.ToUpper());
        }

        /// <summary>
        ///     Gets the key for one CachedValue
        /// </summary>
        /// <param name="companyCode">the company code</param>
        /// <param name="fieldId">the Id of the field</param>
        /// <param name="advParam">the date Range of the field if historical values; otherwise empty string</param>
        /// <returns></returns>
        internal static string GetKey(string companyCode, string fieldId, string advParam)
        {
            // Only advParam is uppercased here; the indexer uppercases the whole key later.
            // Example: "ABC", "PE", "fy2020" gives "ABC_PE_FY2020".
            return companyCode + "_" + fieldId + "_" + advParam.ToUpper();
        }

        private static readonly ILog log = LogManager.GetLogger(MethodBase.GetCurrentMethod().DeclaringType);
    }
}
