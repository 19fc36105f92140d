using System;
using Microsoft.Office.Interop.Excel;
using Lantetix.Excel.Common.Utils;

namespace MiriNia
{
	/// <summary>
	/// A multi-company quick report of the 2.0 layout (format 100), which the engine answers like
	/// format 1. Its refresh cell is the report's top-left corner: the field row is one row below,
	/// from the third column, with the period row under it; the companies run down the refresh
	/// cell's column from the fourth row, their names beside them and their values from the third
	/// column. The report's options stay in the comment two rows below the refresh cell, where
	/// XmlCreator reads those of a 2.0 report.
	/// </summary>
	internal class HandlerQR20 : HandlerQRMultiCompany
	{
		public HandlerQR20(string fileName) : base(fileName)
		{
		}

		protected override Range GetFullRange()
		{
			return Sheet.Range[_RefreshCell, _RefreshCell.Offset[2 + OutputValues.Count, 1 + FieldIds.Count]];
		}

		protected override Range GetCompanyRange()
		{
			return Sheet.Range[_RefreshCell.Offset[3, 0], _RefreshCell.Offset[2 + CompanyCodes.Count, 1]];
		}

		protected override Range GetFieldRange()
		{
			return Sheet.Range[_RefreshCell.Offset[1, 2], _RefreshCell.Offset[1, 1 + FieldIds.Count]];
		}

		protected override Range GetPeriodRange()
		{
			return Sheet.Range[_RefreshCell.Offset[2, 2], _RefreshCell.Offset[2, 1 + PeriodLabels.Count]];
		}

		protected override Range GetTitleRange()
		{
			return Sheet.Range[_RefreshCell, _RefreshCell.Offset[2, 1]];
		}

		protected override void GetTableLimits()
		{
			Range firstCompany = _RefreshCell.Offset[3, 0];
			_PreviousLastRow = String.IsNullOrWhiteSpace(firstCompany.Offset[1, 0].Text) ? firstCompany.Row : firstCompany.get_End(XlDirection.xlDown).Row;
			Range firstField = _RefreshCell.Offset[1, 2];
			_PreviousLastColumn = String.IsNullOrWhiteSpace(firstField.Offset[0, 1].Text) ? firstField.Column : firstField.get_End(XlDirection.xlToRight).Column;
			_NewLastRow = _RefreshCell.Row + 2 + CompanyCodes.Count;
			_NewLastColumn = _RefreshCell.Column + 1 + FieldIds.Count;
		}

		/// <summary>
		/// The report starts at its refresh cell.
		/// </summary>
		protected override void SetRelativeCell()
		{
			if (TopLefCell != null)
			{
				_RefreshCell = TopLefCell;
			}
			else
			{
				TopLefCell = _RefreshCell;
			}
		}

		protected override void WriteHeader()
		{
			ExcelWrapper.SetComment(_RefreshCell.Offset[2, 0], _OptionsComment);
			_RefreshCell.Offset[2, 0].Value = _CurrencyLabel;
			_RefreshCell.Offset[1, 0].Value = string.Format("Updated: {0:G}", DateTime.Now);
		}

		protected override void WriteQuickReport()
		{
			for (int i = 0; i < FieldIds.Count; i++)
			{
				Range header = _RefreshCell.Offset[1, 2 + i];
				SetCellHeaderValue(header, FieldNames[i], FieldIds[i]);
				SetCellHeaderValue(header.Offset[1, 0], PeriodLabels[i], PeriodComments[i]);
			}
			for (int i = 0; i < CompanyCodes.Count; i++)
			{
				Range company = _RefreshCell.Offset[3 + i, 0];
				if (!HasFormula(company))
				{
					company.Value = CompanyCodes[i];
				}
				company.Offset[0, 1].Value = CompanyLabels[i];
			}
			WriteData(_RefreshCell.Offset[3, 2]);
		}
	}
}
