using System;
using System.Collections.Generic;
using Lantetix.Excel.Common.Business;
using Lantetix.Excel.Common.Utils;
using MiriNia.Model;
using static Lantetix.Excel.Functions.Constants;

namespace MiriNia
{
    /// <summary>
    /// The user's defaults for the advanced parameters, from the settings that the engine's settings
    /// window writes (FmCurrency, FmScaleactor, FmPeriodParameter).
    /// </summary>
    public static class DefaultValues
    {
        public static string Currency => RegEfFull.GetDefaultCurrency();

        public static string ScaleFactor => RegEfFull.GetDefaultScaleactor();

        /// <summary>
        /// The setting names a kind of period: historical gives LASTY, estimates give FY0, and
        /// MANUAL gives no default period.
        /// </summary>
        public static string ReferencePeriod
        {
            get
            {
                switch (RegEfFull.GetPeriodParameter().ToUpperInvariant())
                {
                    case PERIOD_PARAMETER_HIST:
                        return PERIOD_PARAMETER_HIST_DEFAULT;
                    case PERIOD_PARAMETER_EST:
                        return PERIOD_PARAMETER_EST_DEFAULT;
                    default:
                        return string.Empty;
                }
            }
        }

        /// <summary>
        /// The settings window keeps no rounding default, so none is added to a request.
        /// </summary>
        public static string RoundingDecimals => string.Empty;

        /// <summary>
        /// What applies to each advanced parameter a panel leaves empty; an empty text where the
        /// server decides. Keys ignore case, as the history panel reads Constants.SOURCE in capitals.
        /// </summary>
        public static Dictionary<string, string> getDefaultValues(CacheItemCaller caller, Field field = null)
        {
            var values = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase)
            {
                [JSON_PARAM_CURR] = Currency,
                [JSON_PARAM_SCALE_FACTOR] = ScaleFactor,
                [JSON_PARAM_ROUNDING_DECIMALS] = RoundingDecimals,
                [JSON_PARAM_BACKD] = string.Empty,
                // AdvancedParameters adds source INQ to an INFGET request of an IPT user.
                [JSON_PARAM_SOURCE] = caller == CacheItemCaller.INFGET && RegEfFull.isLantetixIPT() ? SOURCE_INQ_NAME : SOURCE_AUTO_NAME
            };

            if (caller == CacheItemCaller.INFGETHIST)
            {
                // Functions: matrices round to 4 decimals, and INFGETHIST lays its grid out
                // vertically with a header and dates. AdvancedParameters asks target price and
                // consensus series weekly.
                values[JSON_PARAM_ROUNDING_DECIMALS] = "4";
                values[JSON_PARAM_ORIENTATION] = JSON_PARAM_ORIENTATION_VERTICAL;
                values[JSON_PARAM_HEADER] = HEADER_DATE;
                values[JSON_PARAM_FREQUENCY] = field != null && (field.FieldId.ContainsIgnoreCase("TARGETPRICE") || field.FieldId.ContainsIgnoreCase("CONSRECO")) ? WEEKLY : DAILY;
                values[JSON_PARAM_ADJUSTED] = string.Empty;
                values[JSON_PARAM_SORT] = string.Empty;
            }

            return values;
        }
    }
}
