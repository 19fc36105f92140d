using System;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Threading;

namespace Lantetix.Excel.Common.Business
{
    /// <summary>
    /// Finds the running processes of a program by its name, given with or without ".exe" in any
    /// case, and tells when they end: the static ProcessClosed event for one process, and an
    /// instance's Terminated handler each time one process of its name ends.
    /// </summary>
    public class ProcessInfo
    {
        public static event EventHandler ProcessClosed;

        public EventHandler Terminated { get; set; }

        private readonly string processName;
        private readonly Timer watch;
        private int lastCount;

        public ProcessInfo(string processName)
        {
            this.processName = processName;
            lastCount = GetProcessCount(processName);
            watch = new Timer(_ => CheckTerminated(), null, 1000, 1000);
        }

        private void CheckTerminated()
        {
            int count = GetProcessCount(processName);
            if (count < lastCount)
                Terminated?.Invoke(this, EventArgs.Empty);
            lastCount = count;
        }

        public static Process[] GetProcessesList(string processName)
        {
            string name = processName.EndsWith(".exe", StringComparison.OrdinalIgnoreCase) ? processName.Substring(0, processName.Length - 4) : processName;
            return Process.GetProcesses().Where(p => string.Equals(NameOf(p), name, StringComparison.OrdinalIgnoreCase)).ToArray();
        }

        /// <summary>
        /// A managed program that Mono starts through Process.Start is listed under Mono's own name
        /// (mono-sgen); its own name is that of the first .exe on its command line. A process that
        /// ends while it is read has no name (Mono reads it when asked) and so is no match.
        /// </summary>
        private static string NameOf(Process process)
        {
            try
            {
                if (!process.ProcessName.StartsWith("mono", StringComparison.OrdinalIgnoreCase))
                    return process.ProcessName;
                string exe = File.ReadAllText("/proc/" + process.Id + "/cmdline").Split('\0').FirstOrDefault(a => a.EndsWith(".exe", StringComparison.OrdinalIgnoreCase));
                return exe == null ? process.ProcessName : Path.GetFileNameWithoutExtension(exe.Replace('\\', '/'));
            }
            catch (Exception)
            {
                return null;
            }
        }

        public static int GetProcessCount(string processName)
        {
            return GetProcessesList(processName).Length;
        }

        public static bool IsAlreadyRunning(string processName)
        {
            return GetProcessCount(processName) > 0;
        }

        public static void MonitorForExit(Process process)
        {
            new Thread(() =>
            {
                // Mono's WaitForExit returns at once for a process that it did not start
                while (!process.HasExited)
                    Thread.Sleep(1000);
                ProcessClosed?.Invoke(process, EventArgs.Empty);
            }) { IsBackground = true }.Start();
        }
    }
}
