/*
 * Waits until Excel is fully closed and then installs an Excel add-in for the current user. Files
 * are copied from the Xla folder next to this executable into a per-user local application data
 * folder, and the add-in file EfFull.xla is then registered through SetupSettings. Main ensures
 * only one instance runs and polls until no Excel process remains, then calls RunTask once.
 * RunTask stops the dependent processes, copies the files, updates the registry and relaunches
 * FenraLin.exe with "--afterUpdate". The program ends through Environment.Exit either in
 * OpenEngine or in Main.
 */
using System;
using System.IO;
using System.Reflection;
using System.Linq;
using System.Threading;
using System.Diagnostics;
using System.Windows;
using System.Windows.Threading;
using log4net;

using Lantetix.Excel.Common.View.Notification;
using Lantetix.Excel.Common.Utils;
using Lantetix.Excel.Common.View;
using Lantetix.Excel.Common.Business;

namespace InstallationMonitor
{
    /// <summary>
    /// Starting Class - Main
    /// </summary>
    public class Program
    {
        private static readonly ILog Log = LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType);
        private static readonly string SOURCE_XLA_PATH = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Xla"));
        /// <summary>
        /// Per-user target folder for the add-in files, set up as the Xla subfolder of "Lantetix
        /// Analytics" under local application data.
        /// </summary>
        private static readonly string DESTINY_XLA_PATH = Path.GetFullPath(Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "Lantetix Analytics" + @"\Xla"));
        private static readonly string CLEAR_REG_PATH = Path.Combine(AppFolder.getFolder(AppFolder.folderTags.scriptsFolder), "Clean_XL_Registry.vbs");
        private const string EXCEL_PROCESS = "EXCEL.EXE";
        private const string EXCEL_APPLICATION = "EXCEL";
        private const string XLA_NAME = "EfFull.xla";

        /// <summary>
        /// Set when RunTask starts and never cleared, so any later call returns at once.
        /// </summary>
        internal static bool onGoing = false;
        /// <summary>
        /// Stays null unless a command-line argument is given, and is passed unchanged to the
        /// registry insert.
        /// </summary>
        private static string _excelVersion = null;

        ///<summary>
        /// The Main of Process Manager Installation
        ///</summary>
        [STAThreadAttribute()]
        public static void Main(string[] args)
        {
            Log.Info("Start");
            // The count includes this process, so any value above one means another instance is
            // already running.
            int nbProcess = ProcessInfo.GetProcessCount(typeof(Program).GetTypeInfo().Assembly.GetName().Name);
            if (nbProcess > 1)
            {
                Log.Info("Exiting cause the process is already running.");
                Environment.Exit(0);
            }

            // Without the source folder nothing can be copied, so the user is offered a download
            // and Main returns without installing.
            if (!Directory.Exists(SOURCE_XLA_PATH))
            {
                Log.Debug("Launch failed cause the folder do not Exists(" + SOURCE_XLA_PATH + ")");
                string message = "The Excel add-in's installation file can't be found. Would you like to download it now ?";
                new IfMessageBox().ShowMessage(message, MessageBoxButton.OKCancel, "", "download", false, false);
                return;
            }

            // Only the first argument is used, and it is taken as the Excel version.
            if (args != null && args.Any())
            {
                Log.Debug("Has argument");
                _excelVersion = args[0].ToString();
            }

            int count = 0;
            while (true)
            {
                // Each pass asks the wrapper to end Excel and then counts what is still running,
                // so the install starts only once the count reaches zero.
                ExcelWrapper.KillExcelInstance(false);
                int nbExcel = ProcessInfo.GetProcessCount(EXCEL_APPLICATION);
                if (nbExcel == 0)
                {
                    // RunTask normally exits inside OpenEngine, so this Exit is reached only when
                    // RunTask returns early or the engine launch fails.
                    RunTask();
                    Log.Debug("The end!");
                    Environment.Exit(0);
                }
                else
                {
                    Thread.Sleep(200);
                }

                // Because count starts at 0, the warning appears on the first waiting pass and
                // then every 300 passes, about 300 × 200 ms = 60 s.
                if (count % 300 == 0)
                {
                    Log.Debug("wait for closing excel");
                    Notifier.ShowNotification("Microsoft Excel [" + nbExcel.ToString() + "] is still running. The excel add-in installation can't be finalized", 3000);
                }
                count++;
            }
        }

        [STAThread]
        private static void RunTask()
        {
            if (onGoing)
            { return; }

            onGoing = true;

            try
            {
                Log.Debug("Lets go!");

                Notifier.ShowNotification("Updating files", 3000);
                // This process is stopped before copying, presumably so it does not hold files in
                // the destination folder.
                KillProcess("Lantetix.Excel.Manager.IDP.exe");
                // Both folder tags point at the destination before the copy, so later lookups
                // resolve to the user's copy.
                AppFolder.setFolder(AppFolder.folderTags.mngrXlaFolder, DESTINY_XLA_PATH);
                AppFolder.setFolder(AppFolder.folderTags.xlaFolder, DESTINY_XLA_PATH);

                // When the copy fails, the method returns before the registry step, though the
                // finally block still logs "Finish!".
                if (!SetupSettings.UserInstallCopyXLAandTools(SOURCE_XLA_PATH, DESTINY_XLA_PATH))
                {
                    Notifier.ShowError("An error occurred. Files not copied.", 10000);
                    return;
                }
                Log.Debug("After UpdateFiles");
                // Path detection runs after the copy so it sees the newly copied files.
                AppFolder.AutoDetectXllandXlaPath();

                // UpdateRegistry catches its own errors, so a failed registry write does not stop
                // the success message below.
                UpdateRegistry();
                Log.Debug("After UpdateRegistry");

                Log.Debug("After Uninstall Function module");
                Notifier.ShowNotification("Lantetix Excel Add-in was successfully installed.\nExcel will start in few sec.", 15000);

                Log.DebugFormat("Engine process nb : {0}", ProcessInfo.GetProcessCount("FenraLin.exe"));
                // The running engine is ended before it is relaunched with "--afterUpdate".
                KillProcess("FenraLin.exe");
                Log.DebugFormat("Engine process nb : {0}", ProcessInfo.GetProcessCount("FenraLin.exe"));

                Notifier.ShowNotification("--Starting Excel--.", 10000);
                OpenEngine();
            }
            catch (Exception e)
            {
                Log.Error(String.Format("RunTask - HResult:{0}.", e.HResult), e);
                Notifier.ShowError("An error occurred. Please make sure all instances of Excel are closed, then install again.", 10000);
                return;
            }
            finally
            {
                Log.Info("Finish!");
            }
        }

        /// <summary>
        /// Starts FenraLin.exe from the program folder and ends the whole program on success; on
        /// failure it only logs and returns to RunTask.
        /// </summary>
        private static void OpenEngine()
        {
            try
            {
                string app = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "FenraLin.exe"));
                Log.Info("Start Open Engine");
                Process.Start(app, "--afterUpdate");
                Log.Info("Finish!");
                Environment.Exit(0);
            }
            catch (Exception e)
            {
                Log.Error(String.Format("OpenEngine - HResult:{0}.", e.HResult), e);
            }
        }

        /// <summary>
        /// Kills every matching process and then polls every 500 ms until none remain, with no
        /// upper limit on the wait. Exceptions are logged and swallowed, so the caller always
        /// continues.
        /// </summary>
        private static void KillProcess(string processName)
        {
            int count = 0;
            Log.Info("Start Kill Process " + processName);
            try
            {
                Process[] pList = ProcessInfo.GetProcessesList(processName);
                // A null list means there is nothing to kill, so the method returns without
                // waiting.
                if (pList == null)
                    return;
                foreach (Process p in pList)
                {
                    p.Kill();
                }
                int nbProcess = ProcessInfo.GetProcessCount(processName);
                Log.Debug("Nb process " + processName + " : " + nbProcess);

                while (nbProcess != 0)
                {
                    Thread.Sleep(500);
                    // The notice appears on the first poll and then every 60 polls, about 60 × 500
                    // ms = 30 s.
                    if (count % 60 == 0)
                    {
                        Log.Debug("wait for closing " + processName);
                        Notifier.ShowNotification("Process " + processName + " is still running. The excel add-in installation can't be finalized", 3000);
                    }
                    count++;
                    nbProcess = ProcessInfo.GetProcessCount(processName);
                }
            }
            catch (Exception e)
            {
                Log.Error(String.Format("KillProcess - HResult:{0}.", e.HResult), e);
            }
        }

        private static void UpdateRegistry()
        {
            try
            {
                // DESTINY_XLA_PATH is rooted, so Path.Combine ignores the base directory and the
                // result is DESTINY_XLA_PATH\EfFull.xla.
                bool doRegistry = SetupSettings.InsertToExcelOpenRegistry(Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory,
                                            DESTINY_XLA_PATH, XLA_NAME)),
                                            XLA_NAME, _excelVersion);
                if (doRegistry)
                {
                    Log.Info("Registry updated!");
                }
                else
                {
                    // A false result only logs a warning, and the install still reports success.
                    Log.Warn("REGISTRY NOT UPDATED!!!");
                }
            }
            catch (Exception e)
            {
                Log.Error(String.Format("UpdateRegistry - HResult:{0}.", e.HResult), e);
            }

        }

        private static void ClearRegistry()
        {
            if (File.Exists(CLEAR_REG_PATH))
            {
                Log.Debug("Start script: " + CLEAR_REG_PATH);
                // Waits at most 500 ms for the script, and the script may keep running after that.
                Process.Start(CLEAR_REG_PATH).WaitForExit(500);
            }
        }

    }
}
