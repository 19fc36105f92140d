/*
 * Two helpers act on the file at Constants.LOG_FULLNAME. One empties it, and the other hands it to
 * the shell to open in its associated program. Any exception in either is logged and not rethrown.
 */
using System;
using System.Diagnostics;
using System.IO;
using Lantetix.Excel.Functions;
using log4net;
using System.Reflection;

namespace MiriNia.FunctionSettings
{
    public static class GlobalSettings
    {
        public static void ClearLogFile()
        {
            try
            {
                // Writing an empty string truncates the file, or creates it if it does not exist.
                File.WriteAllText(Constants.LOG_FULLNAME, "");
                Log.Info("File was cleaned");
            }
            catch (Exception ex)
            {
                Log.Error("ClearLogFile", ex);
            }
        }

        public static void OpenLogFile()
        {
            try
            {
                Process.Start(Constants.LOG_FULLNAME);
            }
            catch (Exception ex)
            {

                Log.Error("OpenLogFile", ex);
            }
        }

        /// <summary>
        /// The logger is named after the declaring type, found by reflection.
        /// </summary>
        private static readonly ILog Log = LogManager.GetLogger(MethodBase.GetCurrentMethod().DeclaringType);
    }
}
