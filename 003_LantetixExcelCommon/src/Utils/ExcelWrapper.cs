using Lantetix.Excel.Common.Business;
using System;
using System.Diagnostics;

namespace Lantetix.Excel.Common.Utils
{
    /// <summary>
    /// Helpers over the running Excel.
    /// </summary>
    public static class ExcelWrapper
    {
        /// <summary>
        /// Ends the Excel processes: all of them when all is true, otherwise only those without a
        /// window of their own (instances left behind in the background), so that a user's Excel
        /// is never closed unasked.
        /// </summary>
        public static void KillExcelInstance(bool all)
        {
            foreach (Process excel in ProcessInfo.GetProcessesList("EXCEL.EXE"))
            {
                if (all || excel.MainWindowHandle == IntPtr.Zero)
                    excel.Kill();
            }
        }
    }
}
