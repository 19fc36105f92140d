/*
 * Lays out a quick report on an Excel sheet with companies across the columns and one row per
 * field, each row carrying a field name and a period label in the two columns left of the data.
 * SetOutputParameters and ReadData parse '@'-separated text lines into the company, field, period,
 * format and value lists. SetRelativeCell ties TopLefCell to _RefreshCell two columns to its
 * right. The range getters and WriteQuickReport then place company headers two rows below those
 * cells and field rows from three rows below. GetTableLimits records both the extent of the table
 * already on the sheet and the extent the new data needs.
 */
using Microsoft.Office.Interop.Excel;
using System;
using System.Collections.Generic;
using System.Linq;

namespace MiriNia
{
    class HandlerQRTransposed : HandlerQRBase
    {
        public HandlerQRTransposed(string fileName)
        {
            FullFileName = fileName;
        }

        protected override string GetFormatInfoSeparator()
        {
            return "@@@@@";
        }

        protected override int GetNumLinesHeader()
        {
            return 2;
        }

        protected override Range GetFullRange()
        {
            // The end row is two rows below the refresh cell plus one per value row; e.g. 4 value
            // rows and 3 companies put the end 6 rows down and 2 columns right of _RefreshCell,
            // which is 4 columns right of TopLefCell.
            Range end = _RefreshCell.Offset[2 + OutputValues.Count, CompanyCodes.Count - 1];
            return Sheet.Range[TopLefCell, end];
        }

        protected override Range GetCompanyRange()
        {
            Range topLeft = _RefreshCell.Offset[2, 0];
            Range end = topLeft.Offset[0, CompanyLabels.Count - 1];
            return Sheet.Range[topLeft, end];
        }

        protected override Range GetFieldRange()
        {
            Range topLeft = TopLefCell.Offset[3, 0];
            Range end = topLeft.Offset[FieldIds.Count - 1, 0];
            return Sheet.Range[topLeft, end];
        }

        protected override Range GetPeriodRange()
        {
            Range topLeft = TopLefCell.Offset[3, 1];
            Range end = topLeft.Offset[PeriodLabels.Count - 1, 0];
            return Sheet.Range[topLeft, end];
        }

        protected override Range GetTitleRange()
        {
            // The title block covers rows 0 to 2 of the two label columns.
            return Sheet.Range[TopLefCell, TopLefCell.Offset[2, 1]];
        }

        protected Range GetPreviousTable()
        {
            Range end = TopLefCell.Offset[3, 0];
            // End[xlDown] from a cell with a blank cell beneath jumps on to the next filled cell
            // further down, so it is used only when the second field row is filled; the company
            // row is handled the same way to the right.
            if (!string.IsNullOrWhiteSpace(end.Offset[1, 0].Text))
            {
                end = end.End[XlDirection.xlDown];
            }
            Range rightCell = _RefreshCell.Offset[2, 0];
            if (!string.IsNullOrWhiteSpace(rightCell.Offset[0, 1].Text))
            {
                rightCell = rightCell.End[XlDirection.xlToRight];
            }
            Range newEnd = Sheet.Cells[end.Row, rightCell.Column];
            return Sheet.Range[TopLefCell, newEnd];
        }

        protected override void GetTableLimits()
        {
            _PreviousLastRow = TopLefCell.Offset[3, 0].Row;
            if (!string.IsNullOrWhiteSpace(TopLefCell.Offset[4, 0].Text))
            {
                _PreviousLastRow = TopLefCell.Offset[3, 0].End[XlDirection.xlDown].Row;
            }

            _PreviousLastColumn = TopLefCell.Offset[2, 2].Column;
            if (!string.IsNullOrWhiteSpace(TopLefCell.Offset[2, 3].Text))
            {
                _PreviousLastColumn = TopLefCell.Offset[2, 2].End[XlDirection.xlToRight].Column;
            }

            // E.g. top row 1 with 4 fields puts the fields on rows 4 to 7, so 7; top column 1 with
            // 3 companies puts them in columns 3 to 5, so 5.
            _NewLastRow = TopLefCell.Row + FieldIds.Count + 2;
            _NewLastColumn = TopLefCell.Column + CompanyCodes.Count + 1;
        }

        protected override void SetOutputParameters(List<string> rowColInfos)
        {
            // The first line holds company codes and the second their labels; WriteQuickReport
            // reads a label for each code, so there must be at least as many labels as codes.
            CompanyCodes = rowColInfos[0].Split('@').ToList();
            CompanyLabels = rowColInfos[1].Split('@').ToList();
        }

        protected override void SetRelativeCell()
        {
            if (TopLefCell != null)
            {
                // Whichever of the two cells is known, the other is derived from it, keeping the
                // field-name and period columns to the left of the data.
                _RefreshCell = TopLefCell.Offset[0, 2];
            }
            else
            {
                TopLefCell = _RefreshCell.Offset[0, -2];
            }
        }

        protected override void ReadData(string[] lines, int idxStart)
        {
            FieldIds = new List<string>();
            FieldNames = new List<string>();
            PeriodLabels = new List<string>();
            PeriodComments = new List<string>();
            OutputFormat = new List<string>();
            for (int i = idxStart; i < lines.Length; i++)
            {
                // Each line needs at least five '@' parts or indexing throws; parts from the sixth
                // onward are that row's values, and "#$" marks line breaks in period comments.
                string[] info = lines[i].Split('@');
                FieldIds.Add(info[0]);
                FieldNames.Add(info[1]);
                PeriodLabels.Add(info[2]);
                PeriodComments.Add(info[3].Replace("#$", "\n"));
                OutputFormat.Add(info[4]);
                OutputValues.Add(GetValues(info.Skip(5)));
            }
        }

        protected override void WriteQuickReport()
        {
            for (int numField = 0; numField < FieldIds.Count; numField++)
            {
                Range fieldCell = _RefreshCell.Offset[3 + numField, -2];
                SetCellHeaderValue(fieldCell, FieldNames[numField], FieldIds[numField]);
                SetCellHeaderValue(fieldCell.Offset[0, 1], PeriodLabels[numField], PeriodComments[numField]);
            }
            for (int i = 0; i < CompanyCodes.Count; i++)
            {
                Range cell = _RefreshCell.Offset[2, i];
                SetCellHeaderValue(cell, CompanyLabels[i], CompanyCodes[i]);
            }
            // Values start under the company header row, in the refresh cell's column.
            WriteData(_RefreshCell.Offset[3, 0]);
        }

        protected override void SetFormatRangeData(Range start)
        {
            SetFormatLine(start);
        }

    }
}
