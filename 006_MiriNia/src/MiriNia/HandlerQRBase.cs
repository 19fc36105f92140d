/*
 * Builds an Excel quick report from a CSV export through Excel interop, and holds the steps shared
 * by every quick-report layout. GetQRHandler chooses a subclass from HeaderCsv.FormatReport,
 * assigns HeaderCsv and then locates the anchor cells, so HeaderCsv must be set before
 * SetTopLeftCell runs. Handler then reads the file: ReadHeader passes the format-info part of the
 * header lines to SetOutputParameters, the subclass's ReadData fills the protected lists, and the
 * layout, header and data are written in that order. Subclasses supply the ranges, table limits
 * and writing logic, and share state with this class through the protected lists, cells and limit
 * fields.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;

using log4net;
using Lantetix.Excel.Common.Utils;
using MiriNia.Model;
using Range = Microsoft.Office.Interop.Excel.Range;
using Worksheet = Microsoft.Office.Interop.Excel.Worksheet;
using Workbook = Microsoft.Office.Interop.Excel.Workbook;
using Excel = Microsoft.Office.Interop.Excel;
using XlRgbColor = Microsoft.Office.Interop.Excel.XlRgbColor;
using System.Reflection;
using Lantetix.Excel.Functions;

namespace MiriNia
{
    /// <summary>
    /// Template for the quick-report handlers: Handler fixes the call order, and each subclass
    /// supplies the ranges, parsing and writing for one FormatReport value.
    /// </summary>
    internal abstract class HandlerQRBase : IHandler
    {
        protected static readonly ILog Log = LogManager.GetLogger(MethodBase.GetCurrentMethod().DeclaringType);
        protected const string myFontName = "Calibri Light";
        protected const string DIV_INFO = "&$$&";
        protected const int myFontSize = 10;
        protected const int myFontSizeUpdate = 9;
        protected const int myFontSizeTitle = 16;
        /// <summary>
        /// Fill colours used by FormatQRLayout: this one for the period range, ColorHeader for the
        /// title and refresh block and top borders, ColorCompanyField for the company and field
        /// ranges.
        /// </summary>
        public static readonly int ColorRightAndTop = HandlerBase.RGBtoInt(163, 217, 228);
        public static readonly int ColorHeader = HandlerBase.RGBtoInt(2, 115, 138);
        public static readonly int ColorCompanyField = HandlerBase.RGBtoInt(194, 230, 237);

        protected abstract string GetFormatInfoSeparator();
        protected abstract int GetNumLinesHeader();
        protected abstract Range GetFullRange();
        protected abstract Range GetCompanyRange();
        protected abstract Range GetFieldRange();
        protected abstract Range GetPeriodRange();
        protected abstract Range GetTitleRange();
        protected abstract void GetTableLimits();
        /// <summary>
        /// Text of the second CSV line up to the format separator, with each "#$" turned into a
        /// line break; WriteHeader attaches it as a comment on the refresh cell.
        /// </summary>
        protected string _OptionsComment;

        protected string _CurrencyLabel;

        /// <summary>
        /// On a refresh this comes from HeaderCsv.CellAddress and TopLefCell stays null; for a new
        /// report only TopLefCell is set. SetRelativeCell must derive the missing one, because
        /// later code reads both.
        /// </summary>
        protected Range _RefreshCell;
        protected Range TopLefCell;
        protected Worksheet Sheet;

        /// <summary>
        /// Filled by the subclass's GetTableLimits; ClearExcessCurrentDataArea compares the new
        /// limits with the previous ones to find cells that the smaller report no longer covers.
        /// </summary>
        protected int _NewLastRow;
        protected int _NewLastColumn;
        protected int _PreviousLastRow;
        protected int _PreviousLastColumn;

        protected List<string> CompanyCodes;
        protected List<string> CompanyLabels;
        protected List<string> FieldIds;
        protected List<string> FieldNames;
        protected List<string> PeriodComments;
        protected List<string> PeriodLabels;
        /// <summary>
        /// One number-format code per output row (SetFormatLine) or per output column
        /// (SetFormatColumn).
        /// </summary>
        protected List<string> OutputFormat;
        /// <summary>
        /// Outer list is the row and inner list the column: WriteData writes OutputValues[i][j] at
        /// offset (i, j) from the data start cell.
        /// </summary>
        protected List<List<object>> OutputValues;

        /// <summary>
        /// Receives the format-info strings collected by ReadHeader, one per header line that
        /// contains the separator.
        /// </summary>
        protected abstract void SetOutputParameters(List<string> rowColInfos);
        protected abstract void SetRelativeCell();
        protected abstract void ReadData(string[] lines, int idxStart);
        protected abstract void WriteQuickReport();
        protected abstract void SetFormatRangeData(Range start);

        public MiriNia.Model.HeaderCSV HeaderCsv
        {
            get;
            set;
        }


        public Worksheet GetSheet()
        {
            return this.Sheet;
        }

        private string _fileComment;
        public string FileComment
        {
            get
            {
                if (_fileComment == null)
                {
                    // Derives the companion comments file by inserting "_2" before the last
                    // ".csv", matched case-insensitively, e.g. "report.CSV" becomes
                    // "report_2.CSV". The name must contain ".csv": otherwise LastIndexOf returns
                    // -1 and Insert throws. A missing file is cached as "", so File.Exists runs
                    // only once per handler.
                    int idx = this.FullFileName.LastIndexOf(".csv", StringComparison.InvariantCultureIgnoreCase);
                    string comment = FullFileName.Insert(idx, "_2");
                    if (!File.Exists(comment))
                    {
                        _fileComment = "";
                    }
                    else
                    {
                        _fileComment = comment;
                    }
                }
                return _fileComment;
            }
        }

        public string FullFileName
        {
            get;
            set;
        }


        /// <summary>
        /// Any FormatReport without a case throws before a handler is returned. SetTopLeftCell
        /// reads HeaderCsv, so it is called only after HeaderCsv has been assigned.
        /// </summary>
        public static IHandler GetQRHandler(String fileName, HeaderCSV headerCsv)
        {
            HandlerQRBase handler;
            switch (headerCsv.FormatReport)
            {
                case FormatReport.MultiCompany:
                    handler = new HandlerQRMultiCompany(fileName);
                    break;
                case FormatReport.QR20MultiCompany:
                    handler = new HandlerQR20(fileName);
                    break;
                case FormatReport.OnlyOneCompany:
                    handler = new HandlerQROneCompany(fileName);
                    break;
                case FormatReport.TransposedMultiCompany:
                    handler = new HandlerQRTransposed(fileName);
                    break;

                default:
                throw new Exception("Format report unknown");
            }
            handler.HeaderCsv = headerCsv;
            handler.SetTopLeftCell();
            return handler;
        }

        protected virtual void WriteHeader()
        {
            // The refresh button is added only for a new report, so refreshing an existing report
            // does not create a second button.
            if (HeaderCsv.NewReport)
            {
                HandlerBase.AddButton(_RefreshCell, TypeCSV.QR);
            }
            ExcelWrapper.SetComment(_RefreshCell, _OptionsComment);
            TopLefCell.Value = "Quick Report";
            TopLefCell.Font.Bold = true;
            TopLefCell.Font.Size = myFontSizeTitle;
            // Puts the timestamp one row below the refresh cell, using the "G" pattern of the
            // current culture.
            _RefreshCell.Offset[1, 0].Value = string.Format("Updated: {0:G}", DateTime.Now);
            // The currency label goes three rows down and one column left of the refresh cell, or
            // two down and two left in the transposed layout.
            Range rTipoMonedaCell = _RefreshCell.Offset[3, -1];
            if (HeaderCsv.FormatReport == FormatReport.TransposedMultiCompany)
            {
                rTipoMonedaCell = _RefreshCell.Offset[2, -2];
            }
            rTipoMonedaCell.Value = _CurrencyLabel;
        }

        /// <summary>
        /// Applies one format per output row across all value columns. If a row has 5 values,
        /// lineCount is 4 and the range covers offsets 0 to 4. If setting the whole range fails,
        /// the format is retried cell by cell, skipping a null format. A successful retry skips the
        /// logging through continue; if the retry also fails, both errors are logged.
        /// OutputValues[0] is read outside the try, so an empty OutputValues throws.
        /// </summary>
        protected void SetFormatLine(Range start)
        {
            int lineCount = this.OutputValues[0].Count - 1;
            for (int idx = 0; idx < this.OutputFormat.Count; idx++)
            {
                try
                {
                    Range lineTarget = Sheet.Range[start.Offset[idx, 0], start.Offset[idx, lineCount]];
                    lineTarget.NumberFormat = HandlerBase.GetFormat(this.OutputFormat[idx]);
                }
                catch (Exception ex1)
                {
                    try
                    {
                        Range lineTarget = Sheet.Range[start.Offset[idx, 0], start.Offset[idx, lineCount]];
                        string formato = HandlerBase.GetFormat(this.OutputFormat[idx]);
                        if (formato != null)
                        {
                            foreach (Range range in lineTarget)
                            {
                                range.NumberFormat = formato;
                            }
                        }
                        continue;
                    }
                    catch (Exception ex2)
                    {
                        HandlerQRBase.Log.Error("SetFormatRangeDataByCell", ex2);
                    }
                    HandlerQRBase.Log.Error("SetFormatRangeData", ex1);
                }
            }
        }

        protected void SetFormatColumn(Range start)
        {
            // Column counterpart of SetFormatLine: each format covers one column over all value
            // rows.
            int columnCount = this.OutputValues.Count - 1;

            for (int idx = 0; idx < this.OutputFormat.Count; idx++)
            {
                try
                {
                    Range lineTarget = Sheet.Range[start.Offset[0, idx], start.Offset[columnCount, idx]];
                    // Uses NumberFormatLocal, so Excel reads the code in the user's locale, unlike
                    // the NumberFormat used by SetFormatLine.
                    lineTarget.NumberFormatLocal = HandlerBase.GetFormat(this.OutputFormat[idx]);
                }
                catch (Exception ex1)
                {
                    try
                    {
                        Range lineTarget = Sheet.Range[start.Offset[0, idx], start.Offset[columnCount, idx]];
                        string formato=HandlerBase.GetFormat(this.OutputFormat[idx]);
                        if (formato != null)
                        {
                            foreach (Range range in lineTarget)
                            {
                                range.NumberFormatLocal =formato;
                            }
                        }
                        continue;
                    }
                    catch (Exception ex2)
                    {
                        HandlerQRBase.Log.Error("SetFormatRangeDataByCell", ex2);
                    }
                    HandlerQRBase.Log.Error("SetFormatRangeData", ex1);
                }
            }
        }

        protected virtual void FormatQRLayout()
        {
            Range fullRange = this.GetFullRange();
            // Resets the whole report area first, so that formats left from an earlier layout do
            // not remain before the region colours are applied.
            fullRange.ClearFormats();
            fullRange.Cells.Font.Name = myFontName;
            fullRange.Cells.Font.Size = myFontSize;
            fullRange.Cells.Interior.Color = Excel.XlColorIndex.xlColorIndexNone;
            fullRange.Cells.Font.Bold = false;
            fullRange.Borders.LineStyle = Excel.Constants.xlNone;
            fullRange.WrapText = false;
            fullRange.HorizontalAlignment = Excel.Constants.xlBoth;
            fullRange.VerticalAlignment = Excel.Constants.xlBoth;
            TopLefCell.ColumnWidth = 35;
            TopLefCell.Font.Bold = true;
            Range rCompany = this.GetCompanyRange();
            Range rField = this.GetFieldRange();
            rCompany.Interior.Color = ColorCompanyField;
            rCompany.WrapText = true;
            rCompany.VerticalAlignment = Excel.Constants.xlCenter;
            // In the one-company and transposed layouts the company range gets the top border and
            // is centred; in the two multi-company layouts the alignments are swapped.
            if (HeaderCsv.FormatReport != FormatReport.MultiCompany && HeaderCsv.FormatReport != FormatReport.QR20MultiCompany)
            {
                rCompany.Borders[Excel.XlBordersIndex.xlEdgeTop].LineStyle = Excel.XlLineStyle.xlContinuous;
                rCompany.Borders[Excel.XlBordersIndex.xlEdgeTop].Weight = Excel.XlBorderWeight.xlMedium;
                rCompany.Borders[Excel.XlBordersIndex.xlEdgeTop].Color = ColorHeader;
                rCompany.HorizontalAlignment = Excel.Constants.xlCenter;
                rField.HorizontalAlignment = Excel.Constants.xlLeft;
            }
            else
            {
                rCompany.HorizontalAlignment = Excel.Constants.xlLeft;
                rField.HorizontalAlignment = Excel.Constants.xlCenter;
            }
            rField.WrapText = true;
            rField.VerticalAlignment = Excel.Constants.xlCenter;
            rField.Interior.Color = ColorCompanyField;
            // Only the MultiCompany layout puts the top border on the field range;
            // QR20MultiCompany does not get it.
            if (HeaderCsv.FormatReport == FormatReport.MultiCompany)
            {
                rField.Borders[Excel.XlBordersIndex.xlEdgeTop].LineStyle = Excel.XlLineStyle.xlContinuous;
                rField.Borders[Excel.XlBordersIndex.xlEdgeTop].Weight = Excel.XlBorderWeight.xlMedium;
                rField.Borders[Excel.XlBordersIndex.xlEdgeTop].Color = ColorHeader;
            }
            Range rPeriod = this.GetPeriodRange();
            rPeriod.VerticalAlignment = Excel.Constants.xlCenter;
            rPeriod.Interior.Color = ColorRightAndTop;
            rPeriod.HorizontalAlignment = Excel.Constants.xlCenter;
            Range titleRange = this.GetTitleRange();
            titleRange.Interior.Color = ColorHeader;
            titleRange.Cells.Font.Color = Excel.XlRgbColor.rgbWhite;
            titleRange.Cells.Font.Size = myFontSizeUpdate;
            titleRange.HorizontalAlignment = Excel.Constants.xlLeft;
            titleRange.VerticalAlignment = Excel.Constants.xlCenter;
            titleRange.Borders.LineStyle = Excel.Constants.xlNone;
            // Two-by-two block that starts at the refresh cell and includes the "Updated" row that
            // WriteHeader writes.
            Range range3 =Sheet.Range[_RefreshCell, _RefreshCell.Offset[1, 1]];
            range3.Interior.Color = ColorHeader;
            range3.Cells.Font.Color = Excel.XlRgbColor.rgbWhite;
            range3.Cells.Font.Size = myFontSizeUpdate;
            range3.HorizontalAlignment = Excel.Constants.xlLeft;
            range3.VerticalAlignment = Excel.Constants.xlCenter;
            range3.Borders.LineStyle = Excel.Constants.xlNone;
        }




        public void Handler()
        {
            this.OutputValues = new List<List<object>>();
            // Reads the whole CSV at once; ReadHeader returns the index of the first data line.
            string[] lines = File.ReadAllLines(this.FullFileName);
            int rowIdx = this.ReadHeader(lines);
            for (int i = rowIdx; i < lines.Length; i++)
            {
                // Double quotes are stripped only from data lines; header lines keep them until
                // ReadHeader removes them from the collected parts.
                lines[i] = lines[i].Replace("\"", "");
            }
            this.ReadData(lines, rowIdx);


            // On a refresh, cells outside the new table limits are cleared before FormatQRLayout
            // formats the new area.
            if (!HeaderCsv.NewReport)
            {
                ClearExcessCurrentDataArea();
            }
            FormatQRLayout();
            this.WriteHeader();
            WriteQuickReport();
        }



        protected int ReadHeader(string[] lines)
        {
            string formatInfoSeparator = GetFormatInfoSeparator();

            this._OptionsComment = lines[1].GetUntil(formatInfoSeparator, StringComparison.CurrentCulture).Replace("#$", "\n");
            this._CurrencyLabel = lines[2].GetUntil(formatInfoSeparator, StringComparison.CurrentCulture);

            List<string> rowColInfos = new List<string>();
            int numLinesHeader = GetNumLinesHeader();
            for (int i = 1; rowColInfos.Count < numLinesHeader && i < lines.Length; i++)
            {
                string currentHeader = lines[i];
                int idx = currentHeader.IndexOf(formatInfoSeparator);
                if (idx >= 0)
                {
                    rowColInfos.Add(currentHeader.Substring(idx).Replace(formatInfoSeparator, "").Replace("\"", ""));
                }
            }

            this.SetOutputParameters(rowColInfos);
            return rowColInfos.Count + 1;
        }


        protected static List<object> GetValues(IEnumerable<string> values)
        {
            List<object> list = new List<object>();
            foreach (string item in values)
            {
                // NumberStyles.Any with the invariant culture accepts thousands separators,
                // exponents and parentheses, so "1,234.5" becomes 1234.5 and "(5)" becomes -5.
                // Anything that does not parse is stored as HTML-decoded text.
                NumberStyles style = NumberStyles.Any;
                double num;

                if (double.TryParse(item, style, CultureInfo.InvariantCulture, out num))
                    list.Add(num);
                else
                    list.Add(HandlerBase.HtmlDecode(item));
            }
            return list;
        }


        protected void SetTopLeftCell()
        {
            // Both anchors are reset so that only the branch below, and then SetRelativeCell,
            // decide them.
            TopLefCell = _RefreshCell = null;
            Workbook oWB;
            switch (HeaderCsv.OutputLocation)
            {
                case OutputLocation.NewWorkSheet:
                    // Adds a new sheet to the workbook named HeaderCsv.FileName and anchors the
                    // report at A1.
                    oWB = FunctionsAddin.XLapp.Workbooks[HeaderCsv.FileName];
                    Worksheet writeSheet = oWB.Worksheets.Add();
                    TopLefCell = writeSheet.Range["A1", Type.Missing];
                    break;

                case OutputLocation.ActiveWorkSheet:
                    oWB = FunctionsAddin.XLapp.Workbooks[HeaderCsv.FileName];
                    Range oXl = oWB.Worksheets[HeaderCsv.SheetName].Range[HeaderCsv.CellAddress];
                    // The same cell address means the report's top-left cell for a new report and
                    // the refresh cell on a refresh.
                    if (HeaderCsv.NewReport)
                    {
                        TopLefCell = oXl;
                    }
                    else
                    {
                        _RefreshCell = oXl;
                    }
                    break;
                default:
                    // Any other output location opens a new workbook and uses A1 of its first
                    // sheet.
                    oWB = FunctionsAddin.XLapp.Workbooks.Add();
                    TopLefCell =oWB.Worksheets[1].Range["A1"];
                    break;
            }
            SetRelativeCell();
            // Runs after SetRelativeCell, because TopLefCell is still null here on a refresh until
            // the subclass derives it.
            Sheet = (Worksheet)TopLefCell.Parent;
        }


        protected void WriteData(Range startData)
        {
            // Formats are applied before the values are written, then values are set one cell at a
            // time by their list indices.
            SetFormatRangeData(startData);
            for (int i = 0; i < OutputValues.Count; i++)
            {
                List<object> data = OutputValues[i];
                for (int j = 0; j < data.Count; j++)
                {
                    startData.Offset[i, j].Value = data[j];
                }
            }
            this.WriteDataComment(startData);
        }

        /// <summary>
        /// The companion file uses the same grid as the values: line i, split on '@', puts piece j
        /// as a comment at offset (i, j). After that the file is passed to
        /// IfEngine.MoveFileToInDirOld.
        /// </summary>
        protected void WriteDataComment(Range startData)
        {
            if (FileComment.IsEmpty())
            {
                return;
            }
            string[] linesComment = File.ReadAllLines(FileComment);
            for (int i = 0; i < linesComment.Length; i++)
            {
                string[] textComments = linesComment[i].Split('@');
                for (int j = 0; j < textComments.Length; j++)
                {
                    ExcelWrapper.SetComment(startData.Offset[i, j], textComments[j]);
                }
            }
            IfEngine.MoveFileToInDirOld(FileComment);
        }

        protected bool HasFormula(Range target)
        {
            // A new report never keeps existing formulas; on a refresh, a cell that holds a
            // formula is left as it is.
            if (HeaderCsv.NewReport)
            {
                return false;
            }

            if (target == null)
            {
                return false;
            }
            return target.HasFormula;
        }

        protected void SetCellHeaderValue(Range target, string value, string comment)
        {
            // A header cell with a formula keeps its formula and loses its comments; any other
            // cell gets the new value and comment.
            if (HasFormula(target))
            {
                target.ClearComments();
            }
            else
            {
                target.Value = value;
                ExcelWrapper.SetComment(target, comment);
            }
        }


        private void ClearExcessCurrentDataArea()
        {
            this.GetTableLimits();
            Worksheet sheet = this.TopLefCell.Worksheet;
            // When the table narrows, clears from two rows below the top-left row through the
            // previous last row, in the columns after the new last column. For example, with a top
            // row of 1, a previous last column of 8 and a new last column of 6, this clears rows 3
            // to the previous last row in columns 7 and 8.
            if (this._NewLastColumn < this._PreviousLastColumn)
            {
                Range start = sheet.Cells[this.TopLefCell.Row + 2, this._NewLastColumn + 1];
                Range end = sheet.Cells[this._PreviousLastRow, this._PreviousLastColumn];
                Range range = sheet.Range[start, end];
                range.ClearContents();
                range.ClearComments();
                range.ClearFormats();
            }
            // When the table gets shorter, clears the rows below the new last row, from the
            // top-left column to the previous last column. A corner that falls in both areas is
            // simply cleared twice.
            if (this._NewLastRow < this._PreviousLastRow)
            {
                Range start = sheet.Cells[this._NewLastRow + 1, this.TopLefCell.Column];
                Range end = sheet.Cells[this._PreviousLastRow, this._PreviousLastColumn];
                Range range = sheet.Range[start, end];
                range.ClearContents();
                range.ClearComments();
                range.ClearFormats();
            }
        }
    }
}
