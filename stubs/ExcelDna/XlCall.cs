// Stand-in for Excel-DNA's ExcelDna.Integration (not served by any registry): XlCall, Excel's C API
// as the add-in calls it, answered from the host's in-memory Excel (ExcelDnaUtil.Application).
// Function numbers are those of the C API. The host sets Caller around each worksheet function call
// and gets a sheet's id from xlSheetId.
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using Microsoft.Office.Interop.Excel;

namespace ExcelDna.Integration
{
	public class XlCall
	{
		public const int xlfCaller = 89;
		public const int xlfReftext = 146;
		public const int xlfGetWorkspace = 186;
		public const int xlfGetDocument = 188;
		public const int xlcEcho = 141 | 0x8000;
		public const int xlcOptionsCalculation = 318 | 0x8000;
		public const int xlSheetId = 4 | 0x4000;

		[ThreadStatic]
		private static ExcelReference caller;

		// Sheet names by id: id n is sheetNames[n - 1].
		private static readonly List<string> sheetNames = new List<string>();

		/// <summary>
		/// The cell whose formula is being calculated on this thread, which xlfCaller returns; null
		/// outside a worksheet function call.
		/// </summary>
		public static ExcelReference Caller
		{
			get { return caller; }
			set { caller = value; }
		}

		/// <summary>
		/// xlfCaller: the calling cell, or #REF! outside a worksheet function call.
		/// xlfReftext(reference, a1): the reference's text, "[Book1]Sheet1!$A$1:$B$2" or in R1C1 style.
		/// xlfGetWorkspace(40): whether the screen is redrawn; xlcEcho(on) sets it.
		/// xlfGetDocument(14): the calculation mode, 1 automatic or 3 manual; xlcOptionsCalculation(mode)
		/// sets it (2, automatic but for data tables, is automatic: the in-memory Excel has no data tables).
		/// xlSheetId(name): a reference with no cells whose SheetId stands for the sheet "[Book1]Sheet1".
		/// Any other call fails with XlCallException, as Excel fails a function it does not know.
		/// </summary>
		public static object Excel(int xlFunction, params object[] parameters)
		{
			Application application = ExcelDnaUtil.Application;
			switch (xlFunction)
			{
				case xlfCaller:
					return (object)caller ?? ExcelError.ExcelErrorRef;
				case xlfReftext:
					return RefText((ExcelReference)parameters[0], parameters.Length > 1 && (bool)parameters[1]);
				case xlfGetWorkspace when Convert.ToInt32(parameters[0]) == 40:
					return application.ScreenUpdating;
				case xlcEcho:
					application.ScreenUpdating = (bool)parameters[0];
					return true;
				case xlfGetDocument when Convert.ToInt32(parameters[0]) == 14:
					return application.Calculation == XlCalculation.xlCalculationManual ? 3 : 1;
				case xlcOptionsCalculation:
					application.Calculation = Convert.ToInt32(parameters[0]) == 3
						? XlCalculation.xlCalculationManual : XlCalculation.xlCalculationAutomatic;
					return true;
				case xlSheetId:
					return new ExcelReference(0, 0, 0, 0, SheetId((string)parameters[0]));
			}
			throw new XlCallException("Function " + xlFunction + " is not available in this host.");
		}

		private static IntPtr SheetId(string sheetName)
		{
			lock (sheetNames)
			{
				int index = sheetNames.FindIndex(name => string.Equals(name, sheetName, StringComparison.OrdinalIgnoreCase));
				if (index < 0)
				{
					sheetNames.Add(sheetName);
					index = sheetNames.Count - 1;
				}
				return new IntPtr(index + 1);
			}
		}

		private static string RefText(ExcelReference reference, bool a1)
		{
			StringBuilder text = new StringBuilder();
			if (reference.SheetId != IntPtr.Zero)
			{
				string sheetName;
				lock (sheetNames)
				{
					int index = reference.SheetId.ToInt32() - 1;
					if (index < 0 || index >= sheetNames.Count)
					{
						throw new XlCallException("Unknown sheet id " + reference.SheetId + ".");
					}
					sheetName = sheetNames[index];
				}
				// A name with anything but letters, digits, '_', '.' and the book's brackets is quoted.
				bool quoted = sheetName.Any(c => !char.IsLetterOrDigit(c) && "_.[]".IndexOf(c) < 0);
				text.Append(quoted ? "'" + sheetName.Replace("'", "''") + "'" : sheetName).Append('!');
			}
			text.Append(CellText(reference.RowFirst, reference.ColumnFirst, a1));
			if (reference.RowLast != reference.RowFirst || reference.ColumnLast != reference.ColumnFirst)
			{
				text.Append(':').Append(CellText(reference.RowLast, reference.ColumnLast, a1));
			}
			return text.ToString();
		}

		private static string CellText(int row, int column, bool a1)
		{
			if (!a1)
			{
				return "R" + (row + 1) + "C" + (column + 1);
			}
			string letters = string.Empty;
			for (int n = column + 1; n > 0; n = (n - 1) / 26)
			{
				letters = (char)('A' + (n - 1) % 26) + letters;
			}
			return "$" + letters + "$" + (row + 1);
		}
	}

	/// <summary>
	/// Thrown when a C API call fails.
	/// </summary>
	public class XlCallException : Exception
	{
		public XlCallException(string message) : base(message)
		{
		}
	}
}
