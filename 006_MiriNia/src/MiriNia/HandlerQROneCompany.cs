using System;
using System.Collections.Generic;
using System.Linq;
using Microsoft.Office.Interop.Excel;


namespace MiriNia
{
	/// <summary>
	/// Lays out a report with one title column at TopLefCell, the company header on row 2, period
	/// headers on row 3 and one row per field from row 4 down, with data starting one column right
	/// of TopLefCell.
	/// </summary>
	internal class HandlerQROneCompany : HandlerQRBase
	{
		public HandlerQROneCompany(string fileName)
		{
			FullFileName = fileName;
		}

		protected override string GetFormatInfoSeparator()
		{
			return "@@@";
		}

		protected override int GetNumLinesHeader()
		{
			return 4;
		}

		protected override Range GetFullRange()
		{
			// Example: with 2 output rows and 3 periods, the corner is 5 rows down and 2 columns
			// right of _RefreshCell, which covers the title column too.
			var bottomRightCell = _RefreshCell.Offset[3 + OutputValues.Count, PeriodLabels.Count - 1];
			return Sheet.Range[TopLefCell, bottomRightCell];
		}

		protected override Range GetCompanyRange()
		{
			var topLeftCell = _RefreshCell.Offset[2, 0];
			var bottomRightCell = topLeftCell.Offset[0, CompanyLabels.Count - 1];
			return Sheet.Range[topLeftCell, bottomRightCell];
		}

		protected override Range GetFieldRange()
		{
			var topLeftCell = TopLefCell.Offset[4, 0];
			var bottomRightCell = topLeftCell.Offset[FieldIds.Count - 1, 0];
			return Sheet.Range[topLeftCell, bottomRightCell];
		}

		protected override Range GetPeriodRange()
		{
			var topLeftCell = _RefreshCell.Offset[3, 0];
			var bottomRightCell = topLeftCell.Offset[0, PeriodLabels.Count - 1];
			return Sheet.Range[topLeftCell, bottomRightCell];
		}

		protected override Range GetTitleRange()
		{
			return Sheet.Range[TopLefCell, TopLefCell.Offset[3, 0]];
		}

		protected Range GetPreviousTable()
		{
			// A table with a single field row has an empty cell below it, and End[xlDown] would
			// then run far past the table, so the jump is only taken when a second row is filled.
			var check = TopLefCell.Offset[4, 0].Offset[1, 0].Text;
			Range end = TopLefCell.Offset[4, 0];
			if (!String.IsNullOrWhiteSpace(check))
			{
				end = end.End[XlDirection.xlDown];
			}

			// The column extent is read from the company header row, with the same guard against
			// jumping to the sheet edge.
			Range firstRow = _RefreshCell.Offset[2, 0];
			var checkCol = firstRow.Offset[0, 1].Text;
			int lastCol = firstRow.Column;
			if (!String.IsNullOrWhiteSpace(checkCol))
			{
				lastCol = firstRow.End[XlDirection.xlToRight].Column;
			}

			Range last = Sheet.Cells[end.Row, lastCol];
			return Sheet.Range[TopLefCell, last];
		}

		protected override void GetTableLimits()
		{
			_PreviousLastRow = TopLefCell.Offset[4, 0].Row;
			var checkEmptyRow = TopLefCell.Offset[5, 0].Text;
			if (!String.IsNullOrWhiteSpace(checkEmptyRow))
			{
				//Table is containing lines (most recent quote results), which should be cleared
				_PreviousLastRow = TopLefCell.Offset[4, 0].End[XlDirection.xlDown].Row;
			}

			_PreviousLastColumn = TopLefCell.Offset[2, 1].Column;
			var checkEmptyCol = TopLefCell.Offset[2, 2].Text;
			if (!String.IsNullOrWhiteSpace(checkEmptyCol))
			{
				//Table is containing columns (most recent quote results), which should be cleared
				_PreviousLastColumn = TopLefCell.Offset[2, 1].End[XlDirection.xlToRight].Column;
			}

			// Example: TopLefCell on row 1 with 2 fields gives row 6, since fields occupy rows 5
			// and 6 below the four header rows.
			_NewLastRow = TopLefCell.Row + FieldIds.Count + 3;
			// Periods start one column right of TopLefCell, so 3 periods on a table starting in
			// column 1 end in column 4.
			_NewLastColumn = TopLefCell.Column + PeriodLabels.Count;
		}

		protected override void SetOutputParameters(List<string> rowColInfos)
		{
			// The four header lines hold codes, labels, period labels and period comments. Each is
			// split on '@', and the period lists must match index for index.
			CompanyCodes = rowColInfos[0].Split('@').ToList();
			CompanyLabels = rowColInfos[1].Split('@').ToList();
			PeriodLabels = rowColInfos[2].Split('@').ToList();
			// "#$" marks a line break inside a period comment.
			PeriodComments = rowColInfos[3].Replace("#$", "\n").Split('@').ToList();
		}

		protected override void SetRelativeCell()
		{
			if (TopLefCell != null)
			{
				// Whichever anchor is known, the other is set from it. The data anchor always sits
				// one column right of TopLefCell.
				_RefreshCell = TopLefCell.Offset[0, 1];
			}
			else
			{
				TopLefCell = _RefreshCell.Offset[0, -1];
			}
		}

		protected override void ReadData(string[] lines, int idxStart)
		{
			FieldIds = new List<string>();
			FieldNames = new List<string>();
			OutputFormat = new List<string>();
			for (var i = idxStart; i < lines.Length; i++)
			{
				// Each line must have at least three '@' parts (id, name, format). Everything
				// after the third part becomes that row's values.
				var arrayItem = lines[i].Split('@');
				FieldIds.Add(arrayItem[0]);
				FieldNames.Add(arrayItem[1]);
				OutputFormat.Add(arrayItem[2]);
				OutputValues.Add(GetValues(arrayItem.Skip(3)));
			}
		}

		protected override void WriteQuickReport()
		{
            // Write the row headers (fields names and codes)
            for (var r = 0; r < FieldIds.Count; r++)
            {
                var cell = _RefreshCell.Offset[4 + r, -1];
                SetCellHeaderValue(cell, FieldNames[r], FieldIds[r]);
            }

            // Write the column headers (security codes and names and period labels and comments)

			var idxName = 0;
            for (var col = 0; col < PeriodLabels.Count; col++)
            {
                var securityCell = _RefreshCell.Offset[2, col];
				SetCellHeaderValue(securityCell, CompanyLabels[idxName], CompanyCodes[idxName]);
				var periodCell = securityCell.Offset[1, 0];
				SetCellHeaderValue(periodCell, PeriodLabels[col], PeriodComments[col]);
            }

            WriteData(_RefreshCell.Offset[4, 0]);
        }

		protected override void SetFormatRangeData(Range start)
		{
			SetFormatLine(start);
		}
	}
}
