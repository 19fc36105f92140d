/*
 * Lays out an Excel quick report with one row per company and one column per field, anchored on
 * TopLefCell and _RefreshCell, which sit side by side with the refresh cell one column to the
 * right. Rows below the anchors are fixed: the anchor row plus three more form the title area,
 * offset 2 holds field names, offset 3 holds period labels, and company rows start at offset 4.
 * Header lines are split on '@' into field and period lists, and company lines into codes, labels
 * and values. WriteQuickReport then writes those headers and the data block into that layout.
 */
using Microsoft.Office.Interop.Excel;
using System;
using System.Collections.Generic;
using System.Linq;

namespace MiriNia
{
	class HandlerQRMultiCompany : HandlerQRBase
	{
		public HandlerQRMultiCompany(string fileName) : base()
		{
			FullFileName = fileName;
		}

		protected override string GetFormatInfoSeparator()
		{
			return "@@";
		}

		protected override int GetNumLinesHeader()
		{
			return 5;
		}

		protected override Range GetFullRange()
		{
			// The far corner is 3 + OutputValues.Count rows down, so the last company row, and
			// FieldIds.Count - 1 columns right; 2 companies and 3 fields give Offset[5, 2].
			Range to = _RefreshCell.Offset[3 + OutputValues.Count, FieldIds.Count - 1];
			return Sheet.Range[TopLefCell, to];
		}

		protected override Range GetCompanyRange()
		{
			var from = TopLefCell.Offset[4, 0];
			// With n company codes the range covers n rows, starting at the first company row.
			var to = from.Offset[CompanyCodes.Count - 1, 0];
			return Sheet.Range[from, to];
		}

		protected override Range GetFieldRange()
		{
			var from = _RefreshCell.Offset[2, 0];
			var to = from.Offset[0, FieldIds.Count - 1];
			return Sheet.Range[from, to];
		}

		protected override Range GetPeriodRange()
		{
			var from = _RefreshCell.Offset[3, 0];
			var to = from.Offset[0, PeriodLabels.Count - 1];
			return Sheet.Range[from, to];
		}

		protected override Range GetTitleRange()
		{
			return Sheet.Range[TopLefCell, TopLefCell.Offset[3, 0]];
		}

		protected Range GetPreviousTable()
		{
			var topLeft = TopLefCell.Offset[4, 0];
			// xlDown is used only when the next cell is filled, since from a lone cell it would
			// jump past the gap to some later filled cell.
			if (!String.IsNullOrWhiteSpace(topLeft.Offset[1, 0].Text))
			{
				topLeft = topLeft.get_End(XlDirection.xlDown);
			}

			var bottomRight = _RefreshCell.Offset[2, 0];
			if (!String.IsNullOrWhiteSpace(bottomRight.Offset[0, 1].Text))
			{
				bottomRight = bottomRight.get_End(XlDirection.xlToRight);
			}
			// Takes the last company row and the last field column found above.
			Range lastCell = Sheet.Cells[topLeft.Row, bottomRight.Column];
			return Sheet.Range[TopLefCell.Offset[2, 0], lastCell];
		}

		protected override void GetTableLimits()
		{
			_PreviousLastRow = TopLefCell.Offset[4, 0].Row;
			// The same filled-next-cell check keeps xlDown and xlToRight inside the existing
			// table.
			if (!String.IsNullOrWhiteSpace(TopLefCell.Offset[5, 0].Text))
			{
				_PreviousLastRow = TopLefCell.Offset[4, 0].get_End(XlDirection.xlDown).Row;
			}
			_PreviousLastColumn = TopLefCell.Offset[2, 1].Column;
			if (!String.IsNullOrWhiteSpace(TopLefCell.Offset[2, 2].Text))
			{
				_PreviousLastColumn = TopLefCell.Offset[2, 1].get_End(XlDirection.xlToRight).Column;
			}
			// With the top row at 10 and 2 companies, the last row is 15, so companies fill rows
			// 14 and 15.
			_NewLastRow = TopLefCell.Row + CompanyCodes.Count + 3;
			_NewLastColumn = TopLefCell.Column + FieldIds.Count;
		}

		protected override void SetOutputParameters(List<string> rowColInfos)
		{
			FieldNames = rowColInfos[0].Split('@').ToList();
			FieldIds = rowColInfos[1].Split('@').ToList();
			PeriodLabels = rowColInfos[2].Split('@').ToList();
			// "#$" becomes a line break in comments; all five lists line up by field index.
			PeriodComments = rowColInfos[3].Replace("#$", "\n").Split('@').ToList();
			OutputFormat = rowColInfos[4].Split('@').ToList();
		}

		protected override void SetRelativeCell()
		{
			// Whichever anchor is known sets the other.
			if (TopLefCell != null)
			{
				_RefreshCell = TopLefCell.Offset[0, 1];
			}
			else
			{
				TopLefCell = _RefreshCell.Offset[0, -1];
			}
		}

		protected override void ReadData(string[] lines, int idxStart)
		{
			CompanyCodes = new List<string>();
			CompanyLabels = new List<string>();
			for (int i = idxStart; i < lines.Length; i++)
			{
				// Each line needs at least a code and a label; the parts after those two are the
				// row's values.
				var partials = lines[i].Split('@');
				CompanyCodes.Add(partials[0]);
				CompanyLabels.Add(partials[1]);
				OutputValues.Add(GetValues(partials.Skip(2)));
			}
		}

		protected override void WriteQuickReport()
		{
			for (int i = 0; i < FieldIds.Count; i++)
			{
				var header = _RefreshCell.Offset[2, i];
				SetCellHeaderValue(header, FieldNames[i], FieldIds[i]);
				// Period labels and comments are indexed per field, so they need FieldIds.Count
				// entries.
				SetCellHeaderValue(header.Offset[1, 0], PeriodLabels[i], PeriodComments[i]);
			}
			for (int i = 0; i < CompanyCodes.Count; i++)
			{
				// Column -1 from the refresh cell is the top-left column, where company labels go.
				var header = _RefreshCell.Offset[4 + i, -1];
				SetCellHeaderValue(header, CompanyLabels[i], CompanyCodes[i]);
			}
			WriteData(_RefreshCell.Offset[4, 0]);
		}

		protected override void SetFormatRangeData(Range start)
		{
			SetFormatColumn(start);
		}
	}
}
