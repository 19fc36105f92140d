// Stand-in for Excel-DNA's ExcelDna.Integration (not served by any registry): the values that Excel
// hands to and takes from worksheet functions besides numbers, text, booleans and arrays.
using System;

namespace ExcelDna.Integration
{
	/// <summary>
	/// Excel's error values, numbered as the C API numbers them.
	/// </summary>
	public enum ExcelError
	{
		ExcelErrorNull = 0,
		ExcelErrorDiv0 = 7,
		ExcelErrorValue = 15,
		ExcelErrorRef = 23,
		ExcelErrorName = 29,
		ExcelErrorNum = 36,
		ExcelErrorNA = 42,
		ExcelErrorGettingData = 43
	}

	/// <summary>
	/// The value of an optional argument that the formula leaves out.
	/// </summary>
	public sealed class ExcelMissing
	{
		public static readonly ExcelMissing Value = new ExcelMissing();

		private ExcelMissing()
		{
		}
	}

	/// <summary>
	/// The value of an empty cell.
	/// </summary>
	public sealed class ExcelEmpty
	{
		public static readonly ExcelEmpty Value = new ExcelEmpty();

		private ExcelEmpty()
		{
		}
	}

	/// <summary>
	/// A rectangle of cells on one sheet: rows and columns count from 0 and both bounds are inclusive.
	/// SheetId is the id that XlCall.xlSheetId gives for the sheet's name (IntPtr.Zero: no sheet named).
	/// Two references to the same cells are equal.
	/// </summary>
	public class ExcelReference
	{
		public ExcelReference(int rowFirst, int rowLast, int columnFirst, int columnLast, IntPtr sheetId)
		{
			RowFirst = rowFirst;
			RowLast = rowLast;
			ColumnFirst = columnFirst;
			ColumnLast = columnLast;
			SheetId = sheetId;
		}

		public int RowFirst { get; }
		public int RowLast { get; }
		public int ColumnFirst { get; }
		public int ColumnLast { get; }
		public IntPtr SheetId { get; }

		public override bool Equals(object obj)
		{
			return obj is ExcelReference other && other.SheetId == SheetId && other.RowFirst == RowFirst
				&& other.RowLast == RowLast && other.ColumnFirst == ColumnFirst && other.ColumnLast == ColumnLast;
		}

		public override int GetHashCode()
		{
			return (((RowFirst * 31 + RowLast) * 31 + ColumnFirst) * 31 + ColumnLast) ^ SheetId.GetHashCode();
		}
	}
}
