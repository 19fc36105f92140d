using Lantetix.Excel.Common.Business;
using log4net;
using Microsoft.VisualBasic;
using Microsoft.Win32;
using System;
using System.Diagnostics;
using System.IO;
using System.Reflection;
using System.Runtime.InteropServices;
using System.Text.RegularExpressions;

namespace Lantetix.Excel.Common.Utils
{
    using Excel = Microsoft.Office.Interop.Excel;

    /// <summary>
    /// Helpers over the running Excel.
    /// </summary>
    public static class ExcelWrapper
    {
        private const string XLA_NAME = "EfFull.xla";

        private static readonly ILog Log = LogManager.GetLogger(MethodBase.GetCurrentMethod().DeclaringType);

        private static bool? excel365;

        /// <summary>
        /// Macros run in Excel by the engine: done, failed, and retried while Excel was busy.
        /// </summary>
        public static int StatisicNumberOfExcelOK;
        public static int StatisicNumberOfExcelFailed;
        public static int StatisicNumberOfExcelRetry;

        /// <summary>
        /// The Excel instances handed out by OpenExcel and not yet released by ExcelRCO.
        /// </summary>
        public static int NbCOMObject;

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

        /// <summary>
        /// Whether the installed Office is the subscription one, whose Excel spills arrays by itself;
        /// its click-to-run configuration names the O365 products.
        /// </summary>
        public static bool isExcel365()
        {
            if (excel365 == null)
            {
                try
                {
                    using (RegistryKey key = Registry.LocalMachine.OpenSubKey(@"SOFTWARE\Microsoft\Office\ClickToRun\Configuration"))
                    {
                        excel365 = Convert.ToString(key?.GetValue("ProductReleaseIds")).Contains("O365");
                    }
                }
                catch (Exception e)
                {
                    Log.Warn("isExcel365", e);
                    excel365 = false;
                }
            }
            return excel365.Value;
        }

        /// <summary>
        /// The address of the range relative to its sheet, e.g. "B2" or "B2:C5".
        /// </summary>
        public static string RangeAddress(Excel.Range range)
        {
            return range.get_Address(false, false);
        }

        /// <summary>
        /// Turns a reference the next step round, as F4 does in Excel: B2, $B$2, B$2, $B2, B2.
        /// Anything but a single cell address, after an optional sheet name, is returned as is.
        /// </summary>
        public static string SetFixedIndex(string address)
        {
            int sheetEnd = address.LastIndexOf('!') + 1;
            Match cell = Regex.Match(address.Substring(sheetEnd), @"^(\$?)([A-Za-z]+)(\$?)([0-9]+)$");
            if (!cell.Success)
            {
                return address;
            }
            bool fixedColumn = cell.Groups[1].Value.Length > 0;
            bool fixedRow = cell.Groups[3].Value.Length > 0;
            // The column flips each step; the row is fixed after B2 and $B$2.
            bool nextRow = fixedColumn == fixedRow;
            return address.Substring(0, sheetEnd) + (fixedColumn ? "" : "$") + cell.Groups[2].Value + (nextRow ? "$" : "") + cell.Groups[4].Value;
        }

        /// <summary>
        /// Replaces the cell's comment by the text; an empty text only removes it.
        /// </summary>
        public static void SetComment(Excel.Range range, string text)
        {
            range.ClearComments();
            if (!string.IsNullOrEmpty(text))
            {
                range.AddComment(text);
            }
        }

        public static string GetCommentStr(Excel.Range range)
        {
            Excel.Comment comment = range.Comment;
            return comment == null ? string.Empty : comment.Text();
        }

        public static bool SameCell(Excel.Range first, Excel.Range second)
        {
            return first.Worksheet.Name == second.Worksheet.Name && first.Row == second.Row && first.Column == second.Column;
        }

        /// <summary>
        /// The short date format of the user's Excel, in the day, month and year order and with the
        /// separator that its international settings give.
        /// </summary>
        public static string getExcelLocalDateFormat(Excel.Application app)
        {
            string separator = Convert.ToString(app.International[Excel.XlApplicationInternational.xlDateSeparator]);
            switch (Convert.ToInt32(app.International[Excel.XlApplicationInternational.xlDateOrder]))
            {
                case 0:
                    return "mm" + separator + "dd" + separator + "yyyy";
                case 2:
                    return "yyyy" + separator + "mm" + separator + "dd";
                default:
                    return "dd" + separator + "mm" + separator + "yyyy";
            }
        }

        private static string EfFullPath()
        {
            return Path.Combine(AppFolder.getFolder(AppFolder.folderTags.root), XLA_NAME);
        }

        /// <summary>
        /// Opens the engine's EfFull.xla in this Excel when it is not open.
        /// </summary>
        public static void OpenEfFull(Excel.Application app)
        {
            try
            {
                if (!CheckIfXlaLoaded(app))
                {
                    app.Workbooks.Open(EfFullPath());
                }
            }
            catch (Exception e)
            {
                Log.Error("OpenEfFull", e);
            }
        }

        public static Excel.Workbook GetEffFullXla(Excel.Application app)
        {
            try
            {
                return app.Workbooks[XLA_NAME];
            }
            catch (Exception)
            {
                return null;
            }
        }

        public static bool CheckIfXlaLoaded(Excel.Application app)
        {
            return GetEffFullXla(app) != null;
        }

        /// <summary>
        /// Whether the add-in is the one installed in the programs' XLA folder.
        /// </summary>
        public static bool CheckEffFullPath(string fullName)
        {
            return string.Equals(fullName, EfFullPath(), StringComparison.OrdinalIgnoreCase);
        }

        /// <summary>
        /// The running Excel; with start, a new one when none runs. Null when there is none to have.
        /// </summary>
        public static Excel.Application OpenExcel(bool start)
        {
            Excel.Application app = null;
            try
            {
                app = (Excel.Application)Interaction.GetObject(null, ExcelComExt.EXCEL_CLASS);
            }
            catch (Exception e)
            {
                Log.Debug("OpenExcel: no running Excel", e);
            }
            if (app == null && start)
            {
                try
                {
                    app = (Excel.Application)Interaction.CreateObject(ExcelComExt.EXCEL_CLASS);
                }
                catch (Exception e)
                {
                    Log.Error("OpenExcel", e);
                }
            }
            if (app != null)
            {
                NbCOMObject++;
            }
            return app;
        }

        /// <summary>
        /// Releases an Excel obtained through COM.
        /// </summary>
        public static void ExcelRCO(Excel.Application app)
        {
            if (app == null) return;
            if (NbCOMObject > 0) NbCOMObject--;
            if (Marshal.IsComObject(app))
            {
                Marshal.ReleaseComObject(app);
            }
        }

        public static void ShowExcelInstance(Excel.Application app)
        {
            app.Visible = true;
        }

        /// <summary>
        /// Excel is not ready while the user edits a cell, and then runs no macro.
        /// </summary>
        public static bool IsExcelEditing(Excel.Application app)
        {
            try
            {
                return !app.Ready;
            }
            catch (Exception)
            {
                return true;
            }
        }

        public static void Run(Excel.Application app, string macro)
        {
            app.Run(macro);
        }

        /// <summary>
        /// Runs a command of the add-in in the running Excel, if any.
        /// </summary>
        public static void TriggerXllCommand(string command)
        {
            Excel.Application app = OpenExcel(false);
            try
            {
                if (app != null) Run(app, command);
            }
            catch (Exception e)
            {
                Log.Error("TriggerXllCommand " + command, e);
            }
            finally
            {
                ExcelRCO(app);
            }
        }

        public static bool isSheetPresentInWrkb(Excel.Application app, string sheetName)
        {
            foreach (Excel.Worksheet sheet in app.ActiveWorkbook.Worksheets)
            {
                if (string.Equals(sheet.Name, sheetName, StringComparison.OrdinalIgnoreCase))
                {
                    return true;
                }
            }
            return false;
        }

        /// <summary>
        /// The Office version, e.g. "16.0": the running Excel's, else the installed one's.
        /// </summary>
        public static string GetExcelVersion()
        {
            Excel.Application app = OpenExcel(false);
            try
            {
                if (app != null) return app.Version;
                using (RegistryKey key = Registry.ClassesRoot.OpenSubKey(@"Excel.Application\CurVer"))
                {
                    // "Excel.Application.16"
                    string curVer = Convert.ToString(key?.GetValue(""));
                    return curVer.Length > 0 ? curVer.Substring(curVer.LastIndexOf('.') + 1) + ".0" : string.Empty;
                }
            }
            catch (Exception e)
            {
                Log.Warn("GetExcelVersion", e);
                return string.Empty;
            }
            finally
            {
                ExcelRCO(app);
            }
        }

        /// <summary>
        /// Makes Excel open EfFull.xla at start.
        /// </summary>
        public static void AddEffulFromExcelAddin()
        {
            SetupSettings.InsertToExcelOpenRegistry(EfFullPath(), XLA_NAME, GetExcelVersion());
        }

        /// <summary>
        /// Stops Excel opening EfFull.xla at start.
        /// </summary>
        public static void resetEffulFromExcelAddin()
        {
            SetupSettings.ClearFromRegistry("Software\\Microsoft\\Office\\" + GetExcelVersion() + "\\Excel\\Options", new[] { XLA_NAME });
        }

        public static void StatisticExcelReset()
        {
            StatisicNumberOfExcelOK = 0;
            StatisicNumberOfExcelFailed = 0;
            StatisicNumberOfExcelRetry = 0;
        }
    }
}
