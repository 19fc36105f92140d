/*
 * Holds plain string values under uppercased keys. The whole dictionary is discarded, rather than
 * individual entries evicted, when a reset is forced, the cache is 8 hours old or it holds 250,000
 * entries. No locking is done here.
 */
using System;
using System.Collections.Generic;
using Lantetix.Excel.Common.Utils;
using Lantetix.Excel.Functions;
using static Lantetix.Excel.Functions.Constants;

namespace MiriNia
{
    /// <summary>
    ///     Cache for InfGet function
    /// </summary>
    public class CacheInfGetPanel
    {
        public const int CACHE_DURATION_HOURS = 8;
        public const int CACHE_MAX_ELEMENT = 250000; // 250 000 elements

        //elements of cache
        private Dictionary<string, string> myLocalCache;

        private DateTime localCacheStartTime;

        public CacheInfGetPanel()
        {
            myLocalCache = new Dictionary<string, string>();
            localCacheStartTime = DateTime.Now;
        }

        public string this[string key]
        {
            // Throws KeyNotFoundException for a missing key, so check ContainsKey first. Reads do
            // not track access time.
            get { return myLocalCache[key.ToUpper()]; }

            set { myLocalCache[key.ToUpper()] = value; }
        }

        public void ClearCache(bool forceReset = false)
        {
            // Every reset, forced or not, also clears CacheAdvParamValidation and reloads the
            // field map when DICO_PATH is set.
            if (forceReset || (DateTime.Now - localCacheStartTime).TotalHours >= CACHE_DURATION_HOURS ||
                myLocalCache.Count >= CACHE_MAX_ELEMENT)
            {
                myLocalCache = new Dictionary<string, string>();

                CacheAdvParamValidation.ClearCache(true);
                localCacheStartTime = DateTime.Now;

                //do it only if a reset has been done
                if (!string.IsNullOrEmpty(Constants.DICO_PATH)) FieldManager.LoadMap(true);
            }
        }

        public DateTime GetStartTime()
        {
            return localCacheStartTime;
        }

        public int GetNbElements()
        {
            return myLocalCache.Count;
        }

        internal bool ContainsKey(string key)
        {
            return myLocalCache.ContainsKey(key.ToUpper());
        }

        internal static string GetKey(string companyCode, string fieldId, string advParam)
        {
            // Only advParam is uppercased here, but the indexer and ContainsKey uppercase the
            // whole key, so abc, px, r and ABC, PX, R reach the same entry.
            return companyCode + "_" + fieldId + "_" + advParam.ToUpper();
        }
    }
}
