/*
 * Writes a time-series CSV payload, held in linesCol as rows of string arrays, into a worksheet
 * block at TopLefCell, using one of two layouts chosen by HeaderCsv.TypeRequest (TS20 or TS21).
 * Handler sets the order of steps. It records the extent of the block already on the sheet, counts
 * data rows and title columns from the parsed lines, writes the cells with RangeFill2, then adds
 * comments and formatting. Last, it clears old cells that the new block no longer covers. The
 * _Previous* and _New* fields carry absolute sheet coordinates between these steps, so
 * MemorizeCurrentDataArea must run before RangeFill2, and RangeFill2 before FormatTS20 and
 * ClearExceedingCurrentDataArea. Lines are read by fixed index: [1] format codes, [2][0] the
 * general comment, [3] the title and instrument names, [5] column titles, and data after that.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using Lantetix.Excel.Common.Utils;
using MiriNia.Model;
using Microsoft.Office.Interop.Excel;
using Constants = Microsoft.Office.Interop.Excel.Constants;
using Range = Microsoft.Office.Interop.Excel.Range;

namespace MiriNia
{
    internal class HandlerTS : HandlerBase
    {
        #region Constants

        /// <summary>
        /// Font settings shared by FormatNewTS and FormatTS20; the update size is used for the
        /// small header cells, the title size for the top-left title cell.
        /// </summary>
        private const string myFontName = "Calibri Light";
        private const int myFontSize = 10;
        private const int myFontSizeUpdate = 9;
        private const int myFontSizeTitle = 16;
        #endregion

        #region Attributes

        /// <summary>
        /// Sheet row and column of the last cell of the block already on the sheet, taken by
        /// MemorizeCurrentDataArea before anything is written; they stay 0 for a new report.
        /// </summary>
        private int _PreviousLastColumn;
        private int _PreviousLastRow;
        /// <summary>
        /// Sheet row and column of the last cell RangeFill2 wrote; if the fill throws, they keep
        /// their earlier values.
        /// </summary>
        private int _NewLastColumn;
        private int _NewLastRow;
        /// <summary>
        /// Count of data rows after the title row linesCol[5], as computed by
        /// SetNumberOfDataPoints.
        /// </summary>
        private int NumberOfDataPoints;
        /// <summary>
        /// Block size measured by MemorizeCurrentDataArea; these are reset to 0 on every run and
        /// stay 0 for a new report.
        /// </summary>
        private int CurrentNbCols;
        private int CurrentNbLines;

        #endregion

        #region Constructor / Destructor



        /// <summary>
        /// Places TopLefCell relative to ReportCellAnchor. In TS20 they are the same cell. In TS21
        /// the date column sits one column left of the anchor. A new report therefore shifts the
        /// anchor right, while an existing report looks one column left of it.
        /// </summary>
        public HandlerTS(string fileName, List<object> mylinesCol, HeaderCSV headerCsv)
            : base(fileName, mylinesCol, headerCsv)
        {
            
            // An unknown request type is thrown and then caught here, so it is only logged and the
            // object is still built.
            try
            {
                if (HeaderCsv.TypeRequest == TypeRequest.TS20)
                {
                    TopLefCell = ReportCellAnchor;
                }
                else if (HeaderCsv.TypeRequest == TypeRequest.TS21)
                {
                    if (HeaderCsv.NewReport)
                    {
                        // global -> ReportCellAnchor : Column A - Line x, new -> ReportCellAnchor : Column b - Line x
                        TopLefCell = ReportCellAnchor;
                        // TopLefCell must be taken before the anchor moves; reversing these two
                        // lines would put both on the same shifted cell.
                        ReportCellAnchor = TopLefCell.get_Offset(0, 1);

                    }
                    else
                    {
                        TopLefCell = ReportCellAnchor.get_Offset(0, -1);
                    }
                }
                else
                    throw new Exception("Unknown Times Series Format");
            }
            catch (Exception exception)
            {
                Log.Error("HandlerTS(" + fileName + ")", exception);
            }
        }
        #endregion


        public override void Handler()
        {

            // Nothing is written when no anchor was resolved for the report.
            if (ReportCellAnchor == null) return;
            // Must come before any write, because it reads the old block's extent from the sheet.
            MemorizeCurrentDataArea();
            GetInfosCSV();
            SetNumberOfDataPoints();
            SetNumberOfColumns();
            if (HeaderCsv.TypeRequest == TypeRequest.TS20)
            {
                TopLefCell = ReportCellAnchor;
                // StartLine 6 maps output row 1 to linesCol[5], so column titles land in row 4 of
                // the block and data starts at row 5.
                RangeFill2(6, NumberOfDataPoints, NbCols,  false,  TopLefCell.Cells[4, 1], true);
                
                          
                // The general comment goes on the first title cell (row 4, column 1) in this
                // layout.
                SetGeneralComment(TopLefCell.Cells[4, 1]);
                Range titleRange = TopLefCell.Cells[2, 1];
                titleRange.Font.Bold = false;// titre of time series time series 
                titleRange.Font.ColorIndex = 0; //default to black
                titleRange.ClearComments();
                titleRange.set_Value(System.Reflection.Missing.Value, ((string[])linesCol[3])[0]);
                // Old columns beyond _NewLastColumn and old rows beyond _NewLastRow are cleared
                // before FormatTS20, which formats only up to the new last cell.
                ClearExceedingCurrentDataArea();
                FormatTS20();
            }
            else
            {
                ClearBeforInput();
                // StartLine 5 maps output row 1 to linesCol[4], so row 3 of the block gets
                // instrument codes, row 4 the titles and row 5 onward the data; NbLine is raised
                // by 2 to cover those two extra header lines.
                RangeFill2(5, NumberOfDataPoints + 2, NbCols, false, TopLefCell.Cells[3, 1], true);
                // Must follow the fill, because it attaches names only to code cells that now hold
                // a value.
                SetCommentInstrumentCode();
                SetGeneralComment(TopLefCell.Cells[1, 2]);
                SetInstrumentsComment(TopLefCell.Cells[1, 3]);

                TopLefCell.set_Value(System.Reflection.Missing.Value, "Time Series");
                TopLefCell.Cells[2, 2].Value = ((string[])linesCol[3])[0];
                // The timestamp is written with the "G" pattern of the current culture, so its
                // text depends on the user's locale settings.
                TopLefCell.get_Offset(1, 0).set_Value(System.Reflection.Missing.Value, String.Format("Updated: {0:G}",DateTime.Now));

                numFormatCol((string[])linesCol[1]);
                FormatNewTS();
                CheckButtons();
                ClearExceedingCurrentDataArea();
            }
        }

        /// <summary>
        /// Clears contents, formats and comments of the area to be rewritten. For an existing
        /// report, clearing starts at row 3, so the title and update rows are not wiped before
        /// being rewritten. The bottom row is NumberOfDataPoints + 4, the last data row.
        /// </summary>
        private void ClearBeforInput()
        {
            Range ReportCellAnchorClear = HeaderCsv.NewReport ? TopLefCell : TopLefCell.get_Offset(2, 0);
            Range memoryRange = TopLefCell.Parent.Range[ReportCellAnchorClear, TopLefCell.Cells[NumberOfDataPoints + 4, NbCols]];
            memoryRange.Clear();
            
        }

        private void RangeFill2(int StartLine, int NbLine, int NbCol, bool SkipFirstClolum, Range rTo, bool Decode = false)
        {
            try
            {
                int i = 1, j = 1;
                // The upper bound keeps line + StartLine - 2 below linesCol.Count.
                for (int line = 1; line < Math.Min(StartLine + NbLine - 2, linesCol.Count - StartLine + 2); line++)
                {
                    i = line;
                    string[] linesColAll = (string[])linesCol[line + StartLine - 2];
                    // Each line is cut to NbCol cells and to its own length, so short lines just
                    // leave cells untouched.
                    for (int col = SkipFirstClolum ? 1 : 0; col < Math.Min(NbCol, linesColAll.Length); col++)
                    {
                        string s = linesColAll[col];
                        const NumberStyles styles = NumberStyles.Any;
                        double v;
                        // Any text that parses as a number in the invariant culture is stored as a
                        // double, so Excel treats it as a number. NumberStyles.Any also accepts
                        // thousands separators and exponents, so "1,234" becomes 1234.
                        if (!double.TryParse(s, styles, System.Globalization.CultureInfo.InvariantCulture, out v))
                        {
                            if (Decode)
                            {
                                s = (HtmlDecode(linesColAll[col]));
                            }
                            rTo.Cells[line, col + 1].Value = s;
                        }
                        else rTo.Cells[line, col + 1].Value = v;
                        // j tracks the widest column written on any line, and i the last line
                        // visited; together they give the bottom-right cell used by later clearing
                        // and formatting.
                        if ((col + 1) > j) j = (col + 1);
                    }
                }
                // If the loop never runs, i and j stay 1 and the last cell is rTo itself.
                _NewLastRow = rTo.Cells[i, j].Row;
                _NewLastColumn = rTo.Cells[i, j].Column;
            }
            catch (Exception e)
            {
                Log.Error("RangeFill2", e);
            }
        }
        /// <summary>
        /// Walks backward from the end of linesCol to the last line whose first cell is not empty.
        /// Lines up to index 5 are header lines, so the data count is that index minus 5. Example:
        /// Count 20, last filled line at index 17 gives 12 data points. A line that is not a string
        /// array stops the walk and gives 0.
        /// </summary>
        private void SetNumberOfDataPoints()
        {
            int i = linesCol.Count;
            string[] GetLine;
            do
            {
                i = i - 1;
                GetLine = linesCol[i] as string[];
                if (GetLine == null) break;
            } while (GetLine[0].IsEmpty());
            if (GetLine == null) NumberOfDataPoints = 0;
            else NumberOfDataPoints = i - 5;
        }

        /// <summary>
        /// NbCols is one past the last non-empty column title in linesCol[5]. Trailing empty titles
        /// are ignored: ["Date","A","B","",""] gives 3. The count is then capped at the columns
        /// left on the sheet from the anchor's column.
        /// </summary>
        private void SetNumberOfColumns()
        {
            NbCols = 0;
            var linesColTitles = linesCol[5] as string[];
            if (linesColTitles != null)
            {

                for (int i = linesColTitles.Length - 1; i >= 0; --i)
                {
                    if (linesColTitles[i].IsNotEmpty())
                    {
                        NbCols = i + 1;
                        break;
                    }
                }
            }
            NbCols = Math.Min(ReportCellAnchor.Parent.Columns.Count - ReportCellAnchor.Column + 1, NbCols);
        }
        /// <summary>
        /// Applies the TS21 layout. It sets a plain base style over the whole block, then styles
        /// the instrument code row (3), the label row (4), the date column and the header cells in
        /// A1:C2 and A1:A4. Later assignments override earlier ones where the ranges overlap, so
        /// the order matters.
        /// </summary>
        private void FormatNewTS()
        {
            // data
            try
            {
                Range formatRange = TopLefCell.Parent.Range[TopLefCell.Cells[1, 1], TopLefCell.Cells[NumberOfDataPoints + 4, NbCols]];
                formatRange.Font.Name = myFontName;
                formatRange.Font.Size = myFontSize;
                formatRange.Interior.Color = XlColorIndex.xlColorIndexNone;
                formatRange.Font.Bold = false;
                formatRange.Borders.LineStyle = Constants.xlNone;
                formatRange.WrapText = false;
                formatRange.HorizontalAlignment = Constants.xlBoth;
                formatRange.VerticalAlignment = Constants.xlBoth;


                // code instrument

                Range CodeInstrumentsRange = TopLefCell.Parent.Range[TopLefCell.Cells[3, 2], TopLefCell.Cells[3, NbCols]];
                CodeInstrumentsRange.Interior.Color = ColorInstrmuentName;
                CodeInstrumentsRange.WrapText = true;
                CodeInstrumentsRange.HorizontalAlignment = Constants.xlCenter;
                CodeInstrumentsRange.VerticalAlignment = Constants.xlCenter;
                CodeInstrumentsRange.Borders[XlBordersIndex.xlEdgeTop].LineStyle = XlLineStyle.xlContinuous;
                CodeInstrumentsRange.Borders[XlBordersIndex.xlEdgeTop].Weight = XlBorderWeight.xlMedium;
                CodeInstrumentsRange.Borders[XlBordersIndex.xlEdgeTop].Color = ColorHeader;

                //libelle
                Range libelleInstrmentsRange = TopLefCell.Parent.Range[TopLefCell.Cells[4, 2], TopLefCell.Cells[4, NbCols]];
                libelleInstrmentsRange.WrapText = true;
                libelleInstrmentsRange.HorizontalAlignment = Constants.xlCenter;
                libelleInstrmentsRange.VerticalAlignment = Constants.xlCenter;
                libelleInstrmentsRange.Interior.Color = ColorRightAndTop;

                // Date column
                Range DateColumnRange = TopLefCell.Parent.Range[TopLefCell.Cells[1, 1], TopLefCell.Cells[NumberOfDataPoints + 4, 1]];
                DateColumnRange.WrapText = true;
                DateColumnRange.ColumnWidth = 18;
                DateColumnRange.HorizontalAlignment = Constants.xlCenter;
                DateColumnRange.VerticalAlignment = Constants.xlCenter;
                DateColumnRange.Interior.Color = ColorRightAndTop;


                //titles
                Range titlesRange = TopLefCell.Parent.Range[TopLefCell.Cells[1, 1], TopLefCell.Cells[2, 3]];
                titlesRange.Interior.Color = ColorHeader;
                titlesRange.Font.Color = XlRgbColor.rgbWhite;
                titlesRange.Font.Size = myFontSizeUpdate;
                titlesRange.HorizontalAlignment = Constants.xlLeft;
                titlesRange.VerticalAlignment = Constants.xlCenter;
                titlesRange.Font.Bold = false;
                titlesRange.Borders.LineStyle = Constants.xlNone;

                Range titlesRangeUpdate = TopLefCell.Parent.Range[TopLefCell.Cells[1, 1], TopLefCell.Cells[4, 1]];
                titlesRangeUpdate.Interior.Color = ColorHeader;
                titlesRangeUpdate.Font.Color = XlRgbColor.rgbWhite;
                titlesRangeUpdate.Font.Size = myFontSizeUpdate;
                titlesRangeUpdate.HorizontalAlignment = Constants.xlLeft;
                titlesRangeUpdate.VerticalAlignment = Constants.xlCenter;
                titlesRangeUpdate.Font.Bold = false;
                titlesRangeUpdate.Borders.LineStyle = Constants.xlNone;
                TopLefCell.Font.Size = myFontSizeTitle;
                TopLefCell.RowHeight = 35;

                TopLefCell.Font.Size = myFontSizeTitle;
                TopLefCell.Font.Bold = true;
                
            }
            catch (Exception e)
            {
                Log.Error("formatNewTS", e);
            }
        }

        /// <summary>
        /// Applies the TS20 layout over the rectangle from TopLefCell to the last written cell.
        /// Existing formats are cleared first, so styling left from a larger earlier block is
        /// removed within that rectangle. Rows 1-3 and cell A4 get the header colour, row 4 columns
        /// 2 onward get the label colour, and the date column gets a date format. Finally, an
        /// outline border is drawn.
        /// </summary>
        private void FormatTS20() 
        {
            Worksheet ws = TopLefCell.Worksheet;
            Range memoryRange = ws.Cells[_NewLastRow, _NewLastColumn];
            memoryRange = ws.Range[TopLefCell, memoryRange];
            memoryRange.ClearFormats();

            memoryRange.Font.Name = myFontName;
            memoryRange.Font.Size = myFontSize;
            memoryRange.Interior.Color= XlColorIndex.xlColorIndexNone;

            memoryRange.Font.Bold = false;
            memoryRange.WrapText = false;
            memoryRange.HorizontalAlignment = Constants.xlBoth;
            memoryRange.VerticalAlignment = Constants.xlBoth;
            
            Range rngTitre = ws.Cells[TopLefCell.Row + 2, _NewLastColumn];
            Range rngTitreLigne = ws.Range[TopLefCell, rngTitre];

            rngTitreLigne.Font.Color = XlRgbColor.rgbWhite;
            rngTitreLigne.HorizontalAlignment = Constants.xlCenter;
            rngTitreLigne.VerticalAlignment = Constants.xlCenter;
            rngTitreLigne.Interior.Color = ColorHeader;

            Range rec = TopLefCell.get_Offset(3, 0);
            rec.WrapText = true;
            rec.Font.Color = XlRgbColor.rgbWhite;
            rec.HorizontalAlignment = Constants.xlCenter;
            rec.VerticalAlignment = Constants.xlCenter;
            rec.Interior.Color =ColorHeader;

            // Spans row 4 from the second column to the last written column, since rngTitre is row
            // 3 of that column.
            Range rngContenu = ws.Range[TopLefCell.get_Offset(3, 1), rngTitre.get_Offset(1, 0)];
            rngContenu.WrapText = true;
            rngContenu.HorizontalAlignment = Constants.xlCenter;
            rngContenu.VerticalAlignment = Constants.xlCenter;
            rngContenu.Interior.Color = ColorRightAndTop;
            
            Range rng_semidates = TopLefCell.get_Offset(1, 0);
            rng_semidates.HorizontalAlignment = Constants.xlLeft;
            rng_semidates.Font.Size = 9;
            rng_semidates.Font.Italic = true;
            // The date column from row 5 down to the last written row.
            Range rngUpdated = ws.Range[TopLefCell.get_Offset(4, 0), ws.Cells[_NewLastRow, TopLefCell.Column]];
            try
            {
                
                // The current culture's short date pattern is tried first; if Excel rejects it,
                // the invariant culture's pattern is tried, and each failure is only logged.
                rngUpdated.NumberFormat = System.Globalization.CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern;
                
            }
            catch (Exception exception)
            {
                
                Log.Error("FormatTS20 -> FormatDate CurrentCulture", exception);
                try
                {
                    rngUpdated.NumberFormat = System.Globalization.CultureInfo.InvariantCulture.DateTimeFormat.ShortDatePattern;
                   
                }
                catch (Exception exception1)
                {
                    Log.Error("FormatTS20 -> FormatDate InvariantCulture", exception1);
                }
                
            }
            rngUpdated.HorizontalAlignment = Constants.xlCenter;
            rngUpdated.VerticalAlignment = Constants.xlCenter;
            rngUpdated.Interior.Color = ColorRightAndTop;
            // Only the four outer edges are set, giving an outline around the block rather than a
            // grid.
            Borders borders = memoryRange.Borders;
            
            borders[XlBordersIndex.xlEdgeLeft].LineStyle = XlLineStyle.xlContinuous;
            borders[XlBordersIndex.xlEdgeTop].LineStyle = XlLineStyle.xlContinuous;
            borders[XlBordersIndex.xlEdgeRight].LineStyle = XlLineStyle.xlContinuous;
            borders[XlBordersIndex.xlEdgeBottom].LineStyle = XlLineStyle.xlContinuous;
            borders[XlBordersIndex.xlEdgeLeft].Color = ColorHeader;
            borders[XlBordersIndex.xlEdgeTop].Color = ColorHeader;    
            borders[XlBordersIndex.xlEdgeRight].Color = ColorHeader;    
            borders[XlBordersIndex.xlEdgeBottom].Color = ColorHeader;

            
        }


        /// <summary>
        /// Sets one number format per column for data rows 5 to NumberOfDataPoints + 4. Column k
        /// uses code FormatCodes[k - 1] as mapped by GetFormat, and a null result leaves the column
        /// as it is. The number of columns comes from the code list, not from NbCols.
        /// </summary>
        private void numFormatCol(string[] FormatCodes)
        {
            for (int spfCol = 1; spfCol <= FormatCodes.Length; ++spfCol)
            {
                Range rangeToFormat;
                try
                {
                    rangeToFormat = TopLefCell.Parent.Range[TopLefCell.Cells[5, spfCol],TopLefCell.Cells[NumberOfDataPoints + 4, spfCol]];
                    rangeToFormat.HorizontalAlignment = Constants.xlBoth;
                    string theFormat = GetFormat(FormatCodes[spfCol - 1]);
                    if (theFormat != null) rangeToFormat.NumberFormatLocal = theFormat;
                }
                catch (Exception exception)
                {
                    // Fallback: if setting the whole column with NumberFormatLocal throws, each
                    // cell is set through NumberFormat instead. When that succeeds, `continue`
                    // skips logging the first error; if it also fails, both errors are logged.
                    try
                    {
                        // if there is an error we apply cell by cell
                        rangeToFormat = TopLefCell.Parent.Range[TopLefCell.Cells[5, spfCol], TopLefCell.Cells[NumberOfDataPoints + 4, spfCol]];
                        string theFormat = GetFormat(FormatCodes[spfCol - 1]);
                        if (theFormat != null)
                            foreach (Range c in rangeToFormat)
                                c.NumberFormat = theFormat;
                        continue;
                    }
                    catch (Exception exception1)
                    {
                        Log.Error("numFormatColCellByCell", exception1);
                    }
                    Log.Error("numFormatCol", exception);
                }
            }
        }

        private void SetGeneralComment(Range myRange)
        {
            // An existing comment is removed first, because Excel raises an error when adding a
            // comment to a cell that already has one.
            if (myRange.Comment != null) myRange.ClearComments();
            
            string comment = ((string[]) linesCol[2])[0];
            // "#$" in the payload marks a line break inside the comment.
            comment = comment.Replace("#$", "\r\n");
            myRange.AddComment(comment);
        }
        /// <summary>
        /// Joins the instrument names linesCol[3][1..] with CRLF into one comment; index 0 is the
        /// series title, so it is skipped.
        /// </summary>
        private void SetInstrumentsComment(Range myRange)
        {
            if (myRange.Comment != null) myRange.ClearComments();
            string[] instruments = (string[]) linesCol[3];


            string comment = instruments[1];
            for (int i = 2; i < instruments.Length; i++)
            {
                comment += "\r\n" + instruments[i];
            }
            myRange.AddComment(comment);

        }
        /// <summary>
        /// Pairs names with code cells in order. Each non-formula cell with a value in row 3
        /// (columns 2..NbCols) takes the next name from linesCol[3], starting at index 1. Empty
        /// cells use up no name: codes "X", "", "Y" get instruments[1] and instruments[2].
        /// </summary>
        private void SetCommentInstrumentCode()
        {
            var cells = TopLefCell.Parent.Range[TopLefCell.Cells[3, 2], TopLefCell.Cells[3, NbCols]];
            string[] instruments = (string[]) linesCol[3];
            int instrumentsIndex = 1;

            cells.ClearComments();
            foreach (Range cell in cells)
            {
                if (!cell.HasFormula
                    && cell.get_Value() != null
                    && cell.get_Value().ToString() != "")
                {
                    cell.AddComment(instruments[instrumentsIndex]);
                    instrumentsIndex++;
                }
            }
        }

        /// <summary>
        /// Measures the block already on the sheet so that ClearExceedingCurrentDataArea can remove
        /// what the new data no longer covers. A new report returns early, leaving the previous
        /// extent at its default.
        /// </summary>
        private void MemorizeCurrentDataArea()
        {
            CurrentNbCols = CurrentNbLines = 0;
            if (HeaderCsv.NewReport) return;
            _PreviousLastColumn = TopLefCell.get_Offset(3, 1).Column;
            // End(xlToRight) is used only when the next cell is filled; from a cell with an empty
            // neighbour it would jump to a distant region or the sheet edge. Otherwise the single
            // cell at row 4, column 2 is taken as the last column.
            if (!string.IsNullOrWhiteSpace((TopLefCell.get_Offset(3, 2)).Text)) _PreviousLastColumn = (TopLefCell.get_Offset(3, 1).get_End(XlDirection.xlToRight)).Column;
            _PreviousLastRow = TopLefCell.get_Offset(4, 0).Row;
            // The same guard applies downward from row 5: without a value in row 6, row 5 is taken
            // as the last row.
            if (!string.IsNullOrWhiteSpace((TopLefCell.get_Offset(5, 0)).Text)) _PreviousLastRow = TopLefCell.get_Offset(4, 0).get_End(XlDirection.xlDown).Row;


            if (HeaderCsv.TypeRequest == TypeRequest.TS20)
            {
                if (IsEmptyOrBlank(TopLefCell.get_Offset(3, 2)))
                {
                    CurrentNbCols = 1;
                }
                else
                {
                    // CurrentNbCols counts columns from TopLefCell through the last one reached by
                    // End(xlToRight) from row 3.
                    CurrentNbCols = TopLefCell.Cells[3, 1].End[XlDirection.xlToRight].Column - TopLefCell.Column + 1;
                }

                if (IsEmptyOrBlank(TopLefCell.Cells[4, 1]))
                {
                    CurrentNbLines = 1;
                }
                else if (IsEmptyOrBlank(TopLefCell.Cells[5, 1]))
                {
                    CurrentNbLines = 2;
                }
                else
                {
                    // CurrentNbLines counts rows from TopLefCell down to the end of the filled run
                    // that starts at row 4.
                    CurrentNbLines = TopLefCell.Cells[4, 1].End[XlDirection.xlDown].Row - TopLefCell.Row + 1;
                }
            }
            else if (HeaderCsv.TypeRequest == TypeRequest.TS21)
            {
                if (IsEmptyOrBlank(TopLefCell.get_Offset(3, 2)))
                {
                    CurrentNbCols = 1;
                }
                else
                {
                    CurrentNbCols = TopLefCell.get_Offset(3, 0).get_End(XlDirection.xlToRight).Column - TopLefCell.Column + 1;
                }

                if (IsEmptyOrBlank(TopLefCell.get_Offset(4, 1)))
                {
                    CurrentNbLines = 0;
                }
                else if (IsEmptyOrBlank(TopLefCell.get_Offset(5, 1)))
                {
                    CurrentNbLines = 1;
                }
                else
                {
                    // In TS21, the count runs from TopLefCell down to the end of the filled run in
                    // the second column, starting from row 6.
                    CurrentNbLines = TopLefCell.get_Offset(5, 1).get_End(XlDirection.xlDown).Row - TopLefCell.Row + 1;
                }
            }
        }

        /// <summary>
        /// Uses the old and new extents to clear what lies outside the new block. If the block got
        /// narrower, old columns right of _NewLastColumn are cleared from row 3 down to the old
        /// last row. If it got shorter, rows below _NewLastRow are cleared out to the old last
        /// column. Example: old last row 20, new last row 15 clears rows 16 to 20.
        /// </summary>
        private void ClearExceedingCurrentDataArea()
        {
            Worksheet ws = TopLefCell.Worksheet;
            if (_NewLastColumn < _PreviousLastColumn)
            {
                Range firstCell = ws.Cells[TopLefCell.Row + 2, _NewLastColumn + 1];
                Range lastCell = ws.Cells[_PreviousLastRow, _PreviousLastColumn];
                Range range = ws.Range[firstCell, lastCell];
                range.ClearContents();
                range.ClearComments();
                range.ClearFormats();
            }

            if (_NewLastRow < _PreviousLastRow)
            {
                Range firstCell = ws.Cells[_NewLastRow + 1, TopLefCell.Column];
                Range lastCell = ws.Cells[_PreviousLastRow, _PreviousLastColumn];
                Range range = ws.Range[firstCell, lastCell];
                range.ClearContents();
                range.ClearComments();
                range.ClearFormats();
            }
        }
    }
}
