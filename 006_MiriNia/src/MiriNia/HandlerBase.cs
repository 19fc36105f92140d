/*
 * Scans the add-in's temp folder for result files, sends each CSV to a handler chosen by the type
 * in its first (header) line, and moves handled or cancelled files out of the folder. The
 * constructor resolves the target cell through SetRequestCell, so a handler always has its anchor
 * (or null) before parsing starts. GetInfosCSV must run before SetReturnRange and RangeFill,
 * because it turns the raw lines into '@'-split arrays and sets the row and column counts they
 * use. During GetNewCsv, Excel calculation is set to manual and screen updating is switched off
 * while a handler runs, and both are restored in a finally block. Other helpers update a request's
 * status cell on cancel, rebuild the REFRESH/EDIT buttons next to the anchor, and build
 * locale-aware number formats.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics.CodeAnalysis;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using System.Windows;
using MiriNia.Model;
using Lantetix.Excel.Common;
using Lantetix.Excel.Common.Business;
using Lantetix.Excel.Common.Utils;
using Lantetix.Excel.Common.View;
using Lantetix.Excel.Functions;
using ExcelShape = Microsoft.Office.Interop.Excel.Shape;

namespace MiriNia
{
    internal abstract class HandlerBase : IHandler
    {
        /// <summary>
        /// Row count and column count of the parsed data; GetInfosCSV sets both, and NbCols
        /// includes one extra column past the first data row's width, clamped to the sheet edge.
        /// </summary>
        public int NbLines;
        public int NbCols;
        /// <summary>
        /// Top-left cell of the report; stays null when SetRequestCell fails, and GetSheet and
        /// CornerRangeReset return early in that case.
        /// </summary>
        public Microsoft.Office.Interop.Excel.Range ReportCellAnchor;
        public Microsoft.Office.Interop.Excel.Range TopLefCell;
        /// <summary>
        /// Output block computed by SetReturnRange; it is reset to null first, so a failed
        /// computation leaves it null.
        /// </summary>
        public Microsoft.Office.Interop.Excel.Range rData;
        /// <summary>
        /// Index 0 keeps the header line as a string; from DataStartLine on, entries are strings
        /// until GetInfosCSV replaces them with string arrays.
        /// </summary>
        public List<object> linesCol;
        public int DataStartLine;
        /// <summary>
        /// True only when SetRequestCell created a brand-new workbook for the report.
        /// </summary>
        public bool AddWb;
        protected static readonly log4net.ILog Log = log4net.LogManager.GetLogger(MethodBase.GetCurrentMethod().DeclaringType);

        /// <summary>
        /// Colours are in Excel's BGR integer layout, e.g. (2, 115, 138) gives 2 + 115*256 +
        /// 138*65536 = 9073410.
        /// </summary>
        public static readonly int ColorHeader = RGBtoInt(2, 115, 138);
        public static readonly int ColorRightAndTop = RGBtoInt(163, 217, 228);
        public static readonly int ColorInstrmuentName = RGBtoInt(194, 230, 237);

        /// <summary>
        /// Held for the whole folder scan so two scans cannot pick up and move the same file at
        /// once.
        /// </summary>
        public static object lockDirWatch = new object();
        public static object lockDirWatchJson = new object();

        public abstract void Handler();

        public HeaderCSV HeaderCsv { get; set; }

        public string FullFileName { get; set; }

        /// <summary>
        /// Null-conditional, so a handler without an anchor reports no sheet; GetNewCsv then treats
        /// it as not protected.
        /// </summary>
        public Microsoft.Office.Interop.Excel.Worksheet GetSheet()
        {
            return ReportCellAnchor?.Worksheet;
        }

        /// <summary>
        /// SetRequestCell runs last because it reads HeaderCsv, which must already be assigned.
        /// </summary>
        protected HandlerBase(string myFile, List<object> mylinesCol, HeaderCSV headerCsv)
        {
            HeaderCsv = headerCsv;
            FullFileName = myFile;
            linesCol = mylinesCol;
            SetRequestCell();
        }

        public static void GetNewCsv()
        {
            lock (lockDirWatch)
            {
                // The pattern puts two '?' wildcards before the name from
                // XmlCreator.GetRootMiddleName and accepts any extension; the extension check
                // below decides what is done with each match.
                var filter = "??" + XmlCreator.GetRootMiddleName() + "*.*";
                foreach (var fichier in Directory.GetFiles(AppFolder.getFolder(AppFolder.folderTags.Temp), filter, SearchOption.TopDirectoryOnly))
                {
                    var ext = Path.GetExtension(fichier).ToUpper();
                    // For .ERR files only the first line is parsed as a header; the file is moved
                    // only when it carries a cancel request, otherwise it stays and is seen again
                    // on the next scan.
                    if (ext.Equals(".ERR"))
                    {
                        var headerCsv = new HeaderCSV((string)ReadReturnTable(fichier)[0]);
                        if (headerCsv.RequestCancel)
                        {
                            UpdateStatus(headerCsv);
                            IfEngine.MoveFileToInDirOld(fichier);
                        }
                    }
                    else if (ext.Equals(".CSV"))
                    {
                        var fileName = Path.GetFileName(fichier);
                        // Names starting with '~' and names containing "_2.csv" (any case) are
                        // skipped and left in the folder.
                        if (fileName[0] == '~' || fileName.ContainsIgnoreCase("_2.csv")) continue;
                        // Because finally runs even on continue, a skipped or cancelled file also
                        // restores calculation to this default and turns screen updating back on.
                        var calc = Microsoft.Office.Interop.Excel.XlCalculation.xlCalculationAutomatic;
                        try
                        {
                            var myTable = ReadReturnTable((string)fichier);
                            var headerCsv = new HeaderCSV((string)myTable[0]);
                            // A cancelled request only gets its status cell updated and its file
                            // moved; no handler is created.
                            if (headerCsv.RequestCancel)
                            {
                                UpdateStatus(headerCsv);
                                IfEngine.MoveFileToInDirOld(fichier);
                                continue;
                            }

                            IHandler rh = null;
                            switch (headerCsv.TypeCsv)
                            {
                                case TypeCSV.PG:
                                case TypeCSV.PF:
                                    rh = new HandlerPG(fichier, myTable, headerCsv);
                                    break;
                                case TypeCSV.GN:
                                    rh = new HandlerGN(fichier, myTable, headerCsv);
                                    break;
                                case TypeCSV.ER:
                                    rh = new HandlerER(fichier, myTable, headerCsv);
                                    break;
                                case TypeCSV.ET:
                                    rh = new HandlerEdit20(fichier, myTable, headerCsv);
                                    break;
                                case TypeCSV.TS:
                                    rh = new HandlerTS(fichier, myTable, headerCsv);
                                    break;
                                case TypeCSV.QR:
                                    // QR handlers come from a factory that is given the file name
                                    // and header but not the lines already read here.
                                    rh = HandlerQRBase.GetQRHandler(fichier, headerCsv);
                                    break;
                                case TypeCSV.EQ:
                                    if (headerCsv.RequestCancel)
                                    {
                                        UpdateStatus(headerCsv);
                                        break;
                                    }
                                    rh = new HandlerEdit20(fichier, myTable, headerCsv);
                                    break;
                                // CL leaves rh null and unknown types continue at once; in both
                                // cases the file stays in the folder.
                                case TypeCSV.CL:
                                    break;
                                default:
                                    continue;
                            }

                            // When there is no handler, the request is cancelled, or the target
                            // sheet's contents are protected, the file is not moved, so it is
                            // picked up again on a later scan.
                            if (rh == null || headerCsv.RequestCancel
                                || rh.GetSheet()?.ProtectContents == true) continue;
                            {
                                // The current mode is captured before switching to manual so that
                                // the finally block can put it back.
                                calc = FunctionsAddin.XLapp.Calculation;
                                FunctionsAddin.XLapp.ScreenUpdating = false;
                                FunctionsAddin.XLapp.Calculation =
                                    Microsoft.Office.Interop.Excel.XlCalculation.xlCalculationManual;
                                rh.Handler();
                                // The file is moved only after Handler returns normally; if
                                // Handler throws, the file stays in the folder.
                                IfEngine.MoveFileToInDirOld(fichier);
                            }
                        }
                        catch (COMException ex1)
                        {
                            Log.Error("GetNewCsv", ex1);
                        }
                        catch (Exception ex)
                        {
                            new IfMessageBox().ShowMessage("Unhandled Error in Report !", MessageBoxButton.OK);
                            Log.Error("GetNewCsv", ex);
                        }
                        finally
                        {
                            FunctionsAddin.XLapp.Calculation = calc;
                            FunctionsAddin.XLapp.ScreenUpdating = true;
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Rewrites the status cell one row below the request cell, but only while it still shows
        /// an in-progress tag or an ERROR text; QR20 requests and requests without a cancel flag
        /// are left untouched.
        /// </summary>
        private static void UpdateStatus(HeaderCSV headerCsv)
        {
            if (!headerCsv.RequestCancel) return;
            var offset = 1;
            if (headerCsv.TypeRequest == TypeRequest.QR20) return;

            Microsoft.Office.Interop.Excel.Workbook wb = FunctionsAddin.XLapp.Workbooks[headerCsv.FileName];
            Microsoft.Office.Interop.Excel.Range status = ((Microsoft.Office.Interop.Excel.Range)wb.Worksheets[headerCsv.SheetName].Range[headerCsv.CellAddress]).Offset[offset, 0];
            if ("Editing Report In Progress ...".Equals(status.Text) ||
                "Updating Report In Progress ...".Equals(status.Text) ||
                status.Text.StartsWith("ERROR"))
            {
                // The cell comment is read before ClearComments removes it, because its text
                // becomes the restored value when there is no cancel message.
                var comment = ExcelWrapper.GetCommentStr(status);

                // A non-empty cancel message replaces the status text in red; otherwise the
                // comment text is put back as the status value.
                if (headerCsv.CancelMessage != null && headerCsv.CancelMessage.IsNotEmpty())
                {
                    status.Value = headerCsv.CancelMessage;
                    status.Font.Bold = false;
                    status.Font.Color = Microsoft.Office.Interop.Excel.XlRgbColor.rgbRed;
                }
                else
                {
                    status.ClearComments();
                    status.Value = comment;
                    status.Font.Bold = false;
                    // The colour is chosen from the restored text, so a restored ERROR text is red
                    // and anything else is white.
                    if (status.Text.StartsWith("ERROR"))
                    {
                        status.Font.Color = Microsoft.Office.Interop.Excel.XlRgbColor.rgbRed;
                    }
                    else
                    {
                        status.Font.Color = Microsoft.Office.Interop.Excel.XlRgbColor.rgbWhite;
                    }
                }
            }
        }

        public static string HtmlDecode(string text)
        {
            return System.Net.WebUtility.HtmlDecode(text);
        }

        /// <summary>
        /// Reads every line of the file into a list of strings, one entry per line, with the header
        /// at index 0.
        /// </summary>
        private static List<object> ReadReturnTable(string myFile)
        {
            var reader = File.ReadLines(myFile);

            var myList = new List<object>();
            foreach (var line in reader)
            {
                myList.Add(line);
            }
            return myList;
        }

        /// <summary>
        /// Example: lines [header, "\"a\"@\"b\"@\"c\"", "x@y@z"] become two string[3] rows, so
        /// NbLines = 2 and NbCols = 3 + 1 = 4, unless fewer than 4 columns remain from the anchor
        /// to the sheet's last column. Needs a non-null ReportCellAnchor.
        /// </summary>
        public void GetInfosCSV()
        {
            // skip header
            DataStartLine = 1;

            // update list : converts string to string []
            for (var i = DataStartLine; i < linesCol.Count; i++)
            {
                // All double quotes are removed before splitting, so an '@' inside a quoted field
                // still splits it.
                var test = ((string)linesCol[i]).Replace("\"", "").Split('@');
                linesCol[i] = test;
            }

            // Only the first data row sets the width; with no data row NbCols keeps its previous
            // value.
            if (linesCol.Count > DataStartLine && linesCol[DataStartLine] is string[])
            {
                NbCols = ((string[]) linesCol[DataStartLine]).Length;
            }

            NbLines = linesCol.Count - DataStartLine;
            NbCols = Math.Min(NbCols + 1, ReportCellAnchor.Parent.Columns.Count - ReportCellAnchor.Column + 1);
        }

        /// <summary>
        /// NewWorkbook and NewWorkSheet apply only when NewReport is set; every other case targets
        /// the existing workbook, sheet and cell named in the header. Any failure is logged and
        /// leaves ReportCellAnchor null.
        /// </summary>
        [SuppressMessage("ReSharper", "LocalizableElement")]
        public void SetRequestCell()
        {
            ReportCellAnchor = null;
            try
            {
                AddWb = false;
                if (HeaderCsv.NewReport)
                {
                    if (HeaderCsv.OutputLocation == OutputLocation.NewWorkbook)
                    {
                        dynamic wb = FunctionsAddin.XLapp.Workbooks.Add();
                        ReportCellAnchor = wb.Worksheets[1].Range["A1"];
                        AddWb = true;
                        return;
                    }
                    if (HeaderCsv.OutputLocation == OutputLocation.NewWorkSheet)
                    {
                        dynamic wb = FunctionsAddin.XLapp.Workbooks[HeaderCsv.FileName];
                        dynamic sh = wb.Worksheets.Add();
                        ReportCellAnchor = sh.Range["A1"];
                        return;
                    }
                }

                dynamic wb2 = FunctionsAddin.XLapp.Workbooks[HeaderCsv.FileName];
                ReportCellAnchor = (Microsoft.Office.Interop.Excel.Range)wb2.Worksheets[HeaderCsv.SheetName].Range[HeaderCsv.CellAddress];
            }
            catch (Exception e)
            {
                Log.Error(nameof(SetRequestCell), e);
            }
        }

        /// <summary>
        /// Clears the anchor cell only when it still shows one of the in-progress tags, so a value
        /// already written there is kept.
        /// </summary>
        public void CornerRangeReset()
        {
            if (ReportCellAnchor == null)
                return;

            if (IsCommandTag(ReportCellAnchor.Value as string))
            {
                ReportCellAnchor.ClearContents();
                ReportCellAnchor.Interior.ColorIndex = 0;
            }
        }

        public static bool IsCommandTag(string str)
        {
            return "Updating Report In Progress ...".Equals(str) || "Editing Report In Progress ...".Equals(str);
        }

        /// <summary>
        /// Builds a block whose top-left is the anchor, NbLine + Lineref rows tall and NbCol
        /// columns wide. Example: anchor at row 5, column 2, with Lineref 2, NbLine 10 and NbCol 4
        /// gives rows 5 to 16 and columns 2 to 5.
        /// </summary>
        public void SetReturnRange(int Lineref, int NbLine, int NbCol, bool SkipFirstColum = false)
        {
            try
            {
                rData = null;
                dynamic sheet = ReportCellAnchor.Parent;

                var iTopLeft = ReportCellAnchor.Row;
                var iBotRight = ReportCellAnchor.Row + NbLine + Lineref - 1;
                var jTopLeft = ReportCellAnchor.Column;
                var jBotRight = ReportCellAnchor.Column + NbCol - 1;

                rData = sheet.Range[sheet.Cells[iTopLeft, jTopLeft], sheet.Cells[iBotRight, jBotRight]];
            }
            catch (Exception e)
            {
                Log.Error(nameof(SetReturnRange), e);
            }
        }


        public void RangeFill(Microsoft.Office.Interop.Excel.Range rTo, bool Decode = false)
        {
            for (var i = DataStartLine; i <= NbLines; i++)
            {
                var rowFull = (string[])linesCol[i];
                for (var j = 0; j < NbCols; j++)
                {
                    if (Decode)
                    {
                        try
                        {
                            // A row shorter than NbCols throws IndexOutOfRangeException, which is
                            // swallowed and leaves that cell unchanged; this always happens for
                            // the extra column GetInfosCSV adds.
                            rTo.Cells[i, j + 1] = HtmlDecode(rowFull[j]);
                        }
                        catch (IndexOutOfRangeException)
                        {
                        }
                        catch (Exception e)
                        {
                            Log.Error(e);
                        }
                    }
                    else
                    {
                        try
                        {
                            rTo.Cells[i, j + 1] = rowFull[j];
                        }
                        catch (IndexOutOfRangeException)
                        {

                        }
                        catch (Exception e)
                        {
                            Log.Error(e);
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Red goes in the low byte and blue in the high byte, the order Excel expects for colour
        /// values.
        /// </summary>
        public static int RGBtoInt(int red, int green, int blue)
        {
            return red | (green << 8) | (blue << 16);
        }

        /// <summary>
        /// Runs the three steps in the order they depend on: parse the lines, size rData with two
        /// extra rows, then write HTML-decoded values starting at the anchor itself.
        /// </summary>
        public void CSVToCL()
        {
            if (ReportCellAnchor == null)
                return;
            GetInfosCSV();
            SetReturnRange(2, NbLines, NbCols);
            RangeFill(ReportCellAnchor, true);
        }

        /// <summary>
        /// Returns on the first cell that has a formula; a range with none is walked fully.
        /// </summary>
        public bool containsFormula(Microsoft.Office.Interop.Excel.Range myRange)
        {
            foreach (Microsoft.Office.Interop.Excel.Range myCell in myRange)
            {
                if (myCell.HasFormula)
                    return true;
            }
            return false;
        }

        public void ClearData(Microsoft.Office.Interop.Excel.Range myRange, int NbLine, int NbCol)
        {
            dynamic sheet = myRange.Parent;
            // The end cell is taken relative to myRange, so the row index is NbLine.
            // The width is NbCol + 1 columns.
            Microsoft.Office.Interop.Excel.Range rToClear = sheet.Range[myRange.Cells[1, 1], myRange.Cells[NbLine, NbCol + 1]];
            // Formats are cleared as well, so colours and number formats from an earlier report do
            // not remain.
            rToClear.ClearContents();
            rToClear.ClearFormats();
        }

        /// <summary>
        /// Only TS21 and QR21 requests get their buttons rebuilt; every other request type leaves
        /// the sheet's buttons unchanged.
        /// </summary>
        public void CheckButtons()
        {
            switch (HeaderCsv.TypeRequest)
            {
                case TypeRequest.TS21:
                    DeleteButtons(ReportCellAnchor);
                    AddButton(ReportCellAnchor, TypeCSV.TS);
                    break;
                case TypeRequest.QR21:
                    DeleteButtons(ReportCellAnchor);
                    AddButton(ReportCellAnchor, TypeCSV.QR);
                    break;
                default:
                    break;
            }
        }

        /// <summary>
        /// Removes a button labelled EDIT whose top-left is the cell right of the anchor, and one
        /// labelled REFRESH whose top-left is the anchor; the labels are compared after
        /// upper-casing.
        /// </summary>
        private void DeleteButtons(Microsoft.Office.Interop.Excel.Range r)
        {
            dynamic sh1 = r.Worksheet;
            var cell1 = r;
            var cell2 = r.Offset[0, 1];
            var bCount = 1;
            while (bCount < sh1.Buttons().Count)
            {
                dynamic b = sh1.Buttons(bCount);
                if (b.TopLeftCell.Row == cell2.Row && b.TopLeftCell.Column == cell2.Column &&
                    b.Text.ToUpper() == "EDIT")
                {
                    b.Delete();
                }
                else if (b.TopLeftCell.Row == cell1.Row && b.TopLeftCell.Column == cell1.Column &&
                    b.Text.ToUpper() == "REFRESH")
                {
                    b.Delete();
                }
                bCount += 1;
            }
        }

        /// <summary>
        /// Resizes the anchor and its right neighbour, removes any form control already starting in
        /// them, then adds a button in each, inset 5 points on every side.
        /// </summary>
        internal static void AddButton(Microsoft.Office.Interop.Excel.Range cell, TypeCSV typeCsv)
        {
            Microsoft.Office.Interop.Excel.Shapes shapes = cell.Worksheet.Shapes;
            var cell1 = cell;
            var cell2 = cell.Offset[0, 1];
            // The cells are resized before the buttons are added, because each button's position
            // and size are read from the cell after resizing.
            cell1.RowHeight = 35;
            cell1.ColumnWidth = 11;
            cell2.ColumnWidth = 11;

            // Delete shapes
            DeleteShapeFromCell(cell1, shapes);
            ExcelShape shp1 = shapes.AddFormControl(Microsoft.Office.Interop.Excel.XlFormControl.xlButtonControl,
                cell1.Left + 5, cell1.Top + 5, cell1.Width - 10, cell1.Height - 10);
            shp1.OLEFormat.Object.Text = "REFRESH";
            shp1.OLEFormat.Object.Font.Name = "Calibri Light";
            shp1.OLEFormat.Object.Font.Size = 10;
            DeleteShapeFromCell(cell2, shapes);
            ExcelShape shp2 = shapes.AddFormControl(Microsoft.Office.Interop.Excel.XlFormControl.xlButtonControl,
                cell2.Left + 5, cell2.Top + 5, cell2.Width - 10, cell2.Height - 10);
            shp2.OLEFormat.Object.Text = "EDIT";
            shp2.OLEFormat.Object.Font.Name = "Calibri Light";
            shp2.OLEFormat.Object.Font.Size = 10;
            // Only TS and QR get macros attached; for any other type the buttons are created with
            // no action.
            if (typeCsv == TypeCSV.TS)
            {
                shp1.OnAction = "XL_UPDATETS";
                shp2.OnAction = "XL_EditSettingsNewTS";
            }
            else if (typeCsv == TypeCSV.QR)
            {
                shp1.OnAction = "RefreshActiveQR";
                shp2.OnAction = "XL_EditSettingsNewQR";
            }
        }

        /// <summary>
        /// Deletes only form controls whose top-left cell is the given cell; when no collection is
        /// passed, the cell's own sheet is used.
        /// </summary>
        protected static void DeleteShapeFromCell(Microsoft.Office.Interop.Excel.Range cell, Microsoft.Office.Interop.Excel.Shapes shapes = null)
        {
            if (shapes == null)
            {
                shapes = cell.Worksheet.Shapes;
            }
            foreach (ExcelShape shape in shapes)
            {
                if (shape.Type == Microsoft.Office.Core.MsoShapeType.msoFormControl)
                {
                    if(ExcelWrapper.SameCell(shape.TopLeftCell, cell))
                    {
                        shape.Delete();
                    }
                }
            }
        }

        /// <summary>
        /// Codes are matched case-insensitively, and an empty or unknown code gives null.
        /// Separators come from Excel's international settings, e.g. "F4" with ',' and '.' gives
        /// "#,##0.0000".
        /// </summary>
        internal static string GetFormat(string code)
        {
            if (code.IsEmpty()) return null;
            switch (code.ToUpper())
            {
                case "D":
                    return ExcelWrapper.getExcelLocalDateFormat(FunctionsAddin.XLapp);
                case "L":
                    var thousSep = FunctionsAddin.XLapp.International[Microsoft.Office.Interop.Excel.XlApplicationInternational.xlThousandsSeparator];
                    return $"#{thousSep}###{thousSep}###{thousSep}##0";
                case "F2":
                    var decSep = FunctionsAddin.XLapp.International[Microsoft.Office.Interop.Excel.XlApplicationInternational.xlDecimalSeparator];
                    return $"0{decSep}00";
                case "F4":
                    var thousSep2 = FunctionsAddin.XLapp.International[Microsoft.Office.Interop.Excel.XlApplicationInternational.xlThousandsSeparator];
                    var decSep2 = FunctionsAddin.XLapp.International[Microsoft.Office.Interop.Excel.XlApplicationInternational.xlDecimalSeparator];
                    return $"#{thousSep2}##0{decSep2}0000";
                case "P":
                    return "0%";
                case "P2":
                    var decSep3 = FunctionsAddin.XLapp.International[Microsoft.Office.Interop.Excel.XlApplicationInternational.xlDecimalSeparator];
                    return $"0{decSep3}00%";
                case "P4":
                    var decSep4 = FunctionsAddin.XLapp.International[Microsoft.Office.Interop.Excel.XlApplicationInternational.xlDecimalSeparator];
                    return $"0{decSep4}0000%";
                case "DT":
                    return ExcelWrapper.getExcelLocalDateFormat(FunctionsAddin.XLapp) + " mm:ss";
                case "DH":
                    return ExcelWrapper.getExcelLocalDateFormat(FunctionsAddin.XLapp) + " hh:mm:ss";
                case "T1":
                    return "hh:mm:ss";
                default:
                    return null;
            }
        }

        [SuppressMessage("ReSharper", "BuiltInTypeReferenceStyle")]
        public static Boolean IsEmptyOrBlank(Microsoft.Office.Interop.Excel.Range r)
        {
            if (r.Value == null)
            {
                return true;
            }
            if (r.Value.ToString() == "")
            {
                return true;
            }
            else
            {
                return false;
            }
        }
    }
}
