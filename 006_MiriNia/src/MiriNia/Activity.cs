using System;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;
using log4net;
using Lantetix.Excel.Functions;
using Lantetix.Excel.Common.Business;
using Lantetix.Excel.Common.Utils;
using System.IO;

namespace MiriNia
{
    /// <summary>
    /// Collects usage counters and cache sizes as key/value pairs for the activity report.
    /// </summary>
    public class Activity
    {
        private static readonly ILog Log = LogManager.GetLogger(MethodBase.GetCurrentMethod().DeclaringType);

        private int nbInfGetCall = 0;
        private int nbCodeConvertCall = 0;
        private int nbInfGetMatrixCall = 0;
        /// <summary>
        /// The creation time, the first Actual_Time; each report then gives the current time.
        /// </summary>
        private readonly DateTime actualTime = DateTime.Now;
        private readonly Dictionary<string, object> listActivities;
        private string cacheName;
        private string cacheHandlerName;
        private string cacheCodeConvertName;

        public Activity()
        {
            listActivities = new Dictionary<string, object>();
            Initialize();
        }

        private void Initialize()
        {
            listActivities.Add("Actual_Time", actualTime);

            // The cache names are the second dot-separated segment of each cache's type name, e.g.
            // "A.B.C" gives "B"; a name without a dot throws.
            string nameCachePanel = FunctionsAddin.cacheInfGetPanel.GetType().ToString();
            string nameCache = FunctionsAddin.cacheInfGet.GetType().ToString();
            string nameCacheConvert = FunctionsAddin.cacheCodeConvert.GetType().ToString();

            string[] compName = nameCachePanel.Split('.');
            cacheName = compName[1];
            listActivities.Add(cacheName + "_Restart_Time", FunctionsAddin.cacheInfGetPanel.GetStartTime());
            // Sizes start at 0 and are filled in only by UpdateStats, except the code-convert
            // cache which is read now.
            listActivities.Add(cacheName + "_Actual_Size", 0);

            compName = nameCache.Split('.');
            cacheHandlerName = compName[1];
            listActivities.Add(cacheHandlerName + "_Restart_Time", FunctionsAddin.cacheInfGet.GetStartTime());
            // A fixed figure written into the report, not read from the cache.
            listActivities.Add(cacheHandlerName + "_Size_Max", 8000000);
            listActivities.Add(cacheHandlerName + "_Actual_Size", 0);
            listActivities.Add(cacheHandlerName + "_Pending_Size", 0);

            compName = nameCacheConvert.Split('.');
            cacheCodeConvertName = compName[1];
            listActivities.Add(cacheCodeConvertName + "_Restart_Time", FunctionsAddin.cacheCodeConvert.GetStartTime());
            listActivities.Add(cacheCodeConvertName + "_Actual_Size", FunctionsAddin.cacheCodeConvert.CodeConvertCache.Count);

            listActivities.Add("Nb_InfGet", nbInfGetCall);
            listActivities.Add("Nb_CodeConvert", nbCodeConvertCall);
        }

        public void AddInfGetCall()
        {
            nbInfGetCall++;
            listActivities["Nb_InfGet"] = nbInfGetCall;
        }

        public void AddCodeConvertCall()
        {
            nbCodeConvertCall++;
            listActivities["Nb_CodeConvert"] = nbCodeConvertCall;
        }

        public void AddInfGetMatrixCall()
        {
            nbInfGetMatrixCall++;
            // This key is absent until the first matrix call, so it appears in the report only
            // after one, and UpdateStats never refreshes it.
            listActivities["Nb_InfGetMatrix"] = nbInfGetMatrixCall;
        }

        public void UpdateStats()
        {
            listActivities[cacheName + "_Restart_Time"] = FunctionsAddin.cacheInfGetPanel.GetStartTime();
            listActivities[cacheName + "_Actual_Size"] = FunctionsAddin.cacheInfGetPanel.GetNbElements();

            listActivities[cacheHandlerName + "_Restart_Time"] = FunctionsAddin.cacheInfGet.GetStartTime();
            listActivities[cacheHandlerName + "_Actual_Size"] = FunctionsAddin.cacheInfGet.InfGetCacheValues.Count;
            listActivities[cacheHandlerName + "_Pending_Size"] = FunctionsAddin.cacheInfGet.InfGetPendingCache.Count;

            listActivities[cacheCodeConvertName + "_Restart_Time"] = FunctionsAddin.cacheCodeConvert.GetStartTime();
            listActivities[cacheCodeConvertName + "_Actual_Size"] = FunctionsAddin.cacheCodeConvert.CodeConvertCache.Count;

            listActivities["Nb_InfGet"] = nbInfGetCall;
            listActivities["Nb_CodeConvert"] = nbCodeConvertCall;
        }


        private string GetList()
        {
            listActivities["Actual_Time"] = DateTime.Now;
            // Produces "key=value;key=value"; order follows the dictionary's insertion order in
            // practice.
            return string.Join(";", listActivities.Select(kv => kv.Key + "=" + kv.Value).ToArray());
        }

        /// <summary>
        /// send activity Stats to Piwik Reporting
        /// </summary>
        public void SendStats()
        {
            try
            {
                // Nothing is sent while both counters are zero, but they are still reset
                // afterwards. Matrix calls neither trigger a send nor are reset.
                if (nbInfGetCall != 0 || nbCodeConvertCall != 0)
                {
                    ServerService.ReportingCall(GetList(), "https://stats.example/piwik/reportingObj/ia-function-report-activity.php?user=");
                }
                nbInfGetCall = 0;
                nbCodeConvertCall = 0;
            }
            catch (Exception e)
            {
                // Errors are only logged, so a failed report never interrupts the caller.
                Log.Error(@"getStats", e);
            }
        }

        /// <summary>
        /// Environment and version facts as a "key=value;..." string, or empty if any lookup
        /// throws.
        /// </summary>
        internal static string GetInfos()
        {
            try
            {
                string xlVersion = FunctionsAddin.XLapp.Version;
                string osVersion = Environment.OSVersion.ToString();
                int countProcessor = Environment.ProcessorCount;
                string runTimeVersion = Environment.Version.ToString();
                bool is64OS = Environment.Is64BitOperatingSystem;
                bool is64Process = Environment.Is64BitProcess;
       
                Dictionary<string, object> listInfos = new Dictionary<string, object>
                {
                    { "XLVersion", xlVersion},
                    { "OSversion", osVersion },
                    { "ProcessorCount", countProcessor },
                    { "CLRversion", runTimeVersion },
                    { "Is64BitOperatingSystem", is64OS },
                    { "Is64BitProcess", is64Process },
                    { "FM_Version", "V" + FunctionsAddin.PACKAGE_VERSION },
                    { "ResponseTime", FunctionsAddin.AverageResponseTimeFromPingPong },
                };
                return string.Join(";", listInfos.Select(kv => kv.Key + "=" + kv.Value).ToArray());
            }
            catch (Exception e)
            {
                Log.Info(e);
                return string.Empty;
            }
        }

        /// <summary>
        /// Returns the dictionary when getDico is true, otherwise a " - "-prefixed string; on any
        /// failure an empty string is returned in both cases, so callers must check the type.
        /// </summary>
        internal static object GetVersions(bool getDico = false)
        {
            try
            {
                Dictionary<string, object> listVersion = new Dictionary<string, object>
                {
                    { "AddIn", "V" + RegEfFull.GetSettingValue("EfCurrentVersion") },
                    { "FunctionModule", "V" + FunctionsAddin.PACKAGE_VERSION },
                    { "Engine", string.Format("V{0}", AssemblyName.GetAssemblyName(System.IO.Path.GetFullPath(System.IO.Path.Combine(IfEngine.getEnginePath(), "FenraLin.exe"))).Version) },
                    { "InstallationMonitor", string.Format("V{0}", AssemblyName.GetAssemblyName(System.IO.Path.GetFullPath(System.IO.Path.Combine(IfEngine.getEnginePath(), "InstallationMonitor.exe"))).Version) },
                    { "IfProtocol", string.Format("V{0}", AssemblyName.GetAssemblyName(System.IO.Path.GetFullPath(System.IO.Path.Combine(IfEngine.getEnginePath(), "Lantetix.Excel.URL.Protocol.exe"))).Version) }
                };

                if (getDico)
                {
                    return listVersion;
                }
                else
                {
                    return " - " + string.Join("; ", listVersion.Select(kv => kv.Key + "=" + kv.Value).ToArray());
                }
            }
            catch (Exception e)
            {
                Log.Info(e);
                return string.Empty;
            }
        }
    }
}
