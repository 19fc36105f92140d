using System;
using System.Collections.Generic;
using Lantetix.Excel.Functions;
using static Lantetix.Excel.Functions.Constants;

namespace MiriNia
{
    /// <summary>
    ///     Cache for the INFCODECONVERT Formula
    /// </summary>
    public class CacheCodeConvert
    {
        //Hold the time of the cache creation
        private readonly DateTime CacheStartTime;

        /// <summary>
        ///     Creates a new Cache instance
        /// </summary>
        public CacheCodeConvert()
        {
            CodeConvertCache = new Dictionary<string, CacheItem>();
            PendingCache = new Dictionary<string, CacheItem>();
            CacheStartTime = DateTime.Now;
        }

        /// <summary>
        ///     Gets the code cache values
        /// </summary>
        public Dictionary<string, CacheItem> CodeConvertCache { get; set; }

        /// <summary>
        ///     Gets or sets the pending items for this cache.
        /// </summary>
        public Dictionary<string, CacheItem> PendingCache { get; set; }

        /// <summary>
        ///     Gets the start time of this cache
        /// </summary>
        /// <returns></returns>
        public DateTime GetStartTime()
        {
            return CacheStartTime;
        }

        /// <summary>
        ///     Gets the converted code
        /// </summary>
        /// <param name="fromSource">the from source (see Constant.CONVERT_COMPANY_X and Constant.CONVERT_INSTRUMENT_X</param>
        /// <param name="toSource">the destination source (see Constant.CONVERT_COMPANY_X and Constant.CONVERT_INSTRUMENT_X</param>
        /// <param name="inputCode">the input code</param>
        /// <returns>the converted code (if source and/or destination unknown, no conversion can be done)</returns>
        public string GetConvertedCode(string fromSource, string toSource, string inputCode)
        {
            // The key is built already uppercased, so it matches the indexer's own uppercasing.
            String cacheKey = GetKey(fromSource, toSource, inputCode);
            lock (FunctionsAddin.cacheCodeConvert)
            {
                if (FunctionsAddin.cacheCodeConvert.ContainsKey(cacheKey))
                {
                    CacheItem item = FunctionsAddin.cacheCodeConvert[cacheKey];
                    // Only items at CALCULATING or later return a cached value; anything earlier
                    // triggers RunDownloadData.
                    if (item.Status >= CacheItemStatus.CALCULATING)
                        return item.Result.ToString();
                }
            }

            var server = new ServerService();
            var parameters = new[] {fromSource, toSource, inputCode};
            return server.RunDownloadData(CacheItemCaller.INFCODECONVERT, parameters, cacheKey);
        }

        /// <summary>
        ///     Gets or sets a cached item
        /// </summary>
        /// <param name="key"></param>
        /// <returns>the cached item</returns>
        public CacheItem this[string key]
        {
            // Unlike the InfGet cache, this getter throws KeyNotFoundException for a missing key,
            // so callers must check ContainsKey first under the same lock.
            get
            {
                var item = CodeConvertCache[key.ToUpper()];
                item.LastAccessTime = DateTime.Now;
                return item;
            }

            set { CodeConvertCache[key.ToUpper()] = value; }
        }

        internal bool ContainsKey(string key)
        {
            return CodeConvertCache.ContainsKey(key.ToUpper());
        }

        /// <summary>
        ///     Gets the key of the cached value
        /// </summary>
        /// <param name="fromSource">the source</param>
        /// <param name="toSource">the destination</param>
        /// <param name="inputCode">the input code</param>
        /// <returns>the cache key</returns>
        public static string GetKey(string fromSource, string toSource, string inputCode)
        {
            // Example: "isin", "ticker", "fr0001" gives "ISIN_TICKER_FR0001". The underscore
            // separator means codes containing "_" can produce the same key from different inputs.
            return (fromSource + "_" + toSource + "_" + inputCode).ToUpper();
        }
    }
}
