/*
 * Keeps a process-wide map from parameter strings to validation results, with keys compared
 * without regard to case. SetValidationCache stores a result when one is given and looks up the
 * key when given null; GetValidationCache is the lookup form.
 */
using System;
using System.Collections.Generic;
using Lantetix.Excel.Common.Model;

namespace MiriNia
{
    /// <summary>
    /// Caches the parameter validation for certain amount of parameters. If a reset is forced or it holds 250.000 entries already, it will be cleared
    /// </summary>
    public static class CacheAdvParamValidation
    {
        private static Dictionary<string, ResultValidation> cacheResult = new Dictionary<string, ResultValidation>(StringComparer.OrdinalIgnoreCase);

        public static void ClearCache(bool forceReset = false)
        {
            // The dictionary is replaced rather than emptied, so once 250000 entries are reached,
            // the next store starts a fresh map.
            if (forceReset ||  cacheResult.Count >= (250000))
                cacheResult = new Dictionary<string, ResultValidation>(StringComparer.OrdinalIgnoreCase);
        }

        /// <summary>
        /// With a null result and an unknown key, null is returned.
        /// </summary>
        public static ResultValidation SetValidationCache(string advParamStr, ResultValidation result)
        {
            if (result != null)
            {
                ClearCache();
                cacheResult[advParamStr] = result;
            }
            else if (cacheResult.ContainsKey(advParamStr))
                return cacheResult[advParamStr];
            return result;
        }

        internal static bool Contains(string key)
        {
            return cacheResult.ContainsKey(key);
        }
        internal static ResultValidation GetValidationCache(string advParam)
        {
            return SetValidationCache(advParam, null);
        }
    }
}
