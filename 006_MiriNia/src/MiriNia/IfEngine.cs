using System;
using System.Diagnostics;
using System.IO;
using System.Reflection;
using Lantetix.Excel.Common.Business;
using log4net;

namespace MiriNia
{
    /// <summary>
    /// The engine FenraLin.exe, in the programs' folder, takes its jobs from files dropped in the
    /// indir folder; files it has answered are kept in InDirOld.
    /// </summary>
    internal static class IfEngine
    {
        private const string ENGINE_EXE = "FenraLin.exe";

        private static readonly ILog Log = LogManager.GetLogger(MethodBase.GetCurrentMethod().DeclaringType);

        internal static string getEnginePath()
        {
            return AppFolder.getFolder(AppFolder.folderTags.bin);
        }

        /// <summary>
        /// Starts the engine unless it runs (without opening Excel, which runs already) and tells
        /// whether it runs.
        /// </summary>
        internal static bool LaunchEngine()
        {
            if (ProcessInfo.IsAlreadyRunning(ENGINE_EXE))
            {
                return true;
            }
            try
            {
                Process engine = Process.Start(Path.Combine(getEnginePath(), ENGINE_EXE), "/openexcel:no");
                engine.WaitForExit(2500);
            }
            catch (Exception e)
            {
                Log.Error("LaunchEngine", e);
            }
            return ProcessInfo.IsAlreadyRunning(ENGINE_EXE);
        }

        internal static void CloseEngine()
        {
            foreach (Process engine in ProcessInfo.GetProcessesList(ENGINE_EXE))
            {
                try
                {
                    engine.Kill();
                }
                catch (Exception e)
                {
                    Log.Warn("CloseEngine", e);
                }
            }
        }

        /// <summary>
        /// Moves a job file written in the temp folder into the engine's indir folder.
        /// </summary>
        internal static void moveFileToIndir(string fileName)
        {
            File.Move(Path.Combine(Path.GetTempPath(), fileName), Path.Combine(AppFolder.getFolder(AppFolder.folderTags.indir), fileName));
        }

        /// <summary>
        /// Moves an answered file into InDirOld, over an older one of the same name.
        /// </summary>
        internal static void MoveFileToInDirOld(string file)
        {
            string target = Path.Combine(AppFolder.getFolder(AppFolder.folderTags.ArchiveFolder), Path.GetFileName(file));
            if (File.Exists(target))
            {
                File.Delete(target);
            }
            File.Move(file, target);
        }
    }
}
