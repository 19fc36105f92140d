// Stand-in for Microsoft Excel's interop types (Microsoft.Office.Interop.Excel): Excel cannot run
// here, so this holds an in-memory Excel with only the members that the suite's code calls. Formulas
// stay text on their cells; a host plugs in Evaluator (formulas) and MacroRunner (macros).
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Runtime.InteropServices;
using Microsoft.Office.Core;

namespace Microsoft.Office.Interop.Excel
{
	public delegate void AppEvents_SheetSelectionChangeEventHandler(object Sh, Range Target);

	[ProgId("Excel.Application")]
	public class Application
	{
		[ThreadStatic]
		private static object caller;

		private Workbook activeWorkbook;

		public Application()
		{
			Workbooks = new Workbooks(this);
			Hwnd = Process.GetCurrentProcess().Id;
		}

		/// <summary>
		/// The host's evaluation of what the in-memory Excel cannot evaluate itself (anything but a
		/// reference or a defined name): given the text, it returns the value, an Int32 error code for
		/// an error (Excel's codes, e.g. -2146826246 for #N/A), or a Range. Caller is the cell being
		/// calculated, if any.
		/// </summary>
		public Func<string, object> Evaluator { get; set; }

		/// <summary>
		/// The host's macros: given the macro's name as Run got it and its arguments, it runs the macro
		/// and returns its result.
		/// </summary>
		public Func<string, object[], object> MacroRunner { get; set; }

		/// <summary>
		/// Raised when a range is selected.
		/// </summary>
		public event AppEvents_SheetSelectionChangeEventHandler SheetSelectionChange;

		/// <summary>
		/// Stands for Excel's main window handle: this process's id unless the host sets another.
		/// </summary>
		public int Hwnd { get; set; }

		public string Version { get; set; } = "16.0";

		/// <summary>
		/// In automatic mode a formula is calculated as it is entered; CalculateFull calculates them all.
		/// </summary>
		public XlCalculation Calculation { get; set; } = XlCalculation.xlCalculationAutomatic;

		public bool ScreenUpdating { get; set; } = true;

		public bool DisplayAlerts { get; set; } = true;

		/// <summary>
		/// Whether Excel's window shows; one started by automation starts hidden.
		/// </summary>
		public bool Visible { get; set; }

		/// <summary>
		/// False while a cell is being edited; the in-memory Excel has no edit mode, so it is always ready.
		/// </summary>
		public bool Ready
		{
			get { return true; }
		}

		public Workbooks Workbooks { get; }

		public Workbook ActiveWorkbook
		{
			get { return activeWorkbook; }
		}

		internal Worksheet ActiveWorksheet
		{
			get { return activeWorkbook?.ActiveWorksheet; }
		}

		public dynamic ActiveSheet
		{
			get { return ActiveWorksheet; }
		}

		public Range ActiveCell
		{
			get { return ActiveWorksheet?.ActiveCell; }
		}

		public dynamic Selection
		{
			get { return ActiveWorksheet?.Selection; }
		}

		/// <summary>
		/// The active book's sheets.
		/// </summary>
		public Sheets Worksheets
		{
			get { return activeWorkbook?.Worksheets; }
		}

		public Range.References Range
		{
			get { return new Range.References(this, null); }
		}

		/// <summary>
		/// What called the code running on this thread: the cell (or an array formula's cells) being
		/// calculated, or the name of the button whose macro runs, which the host sets around the run;
		/// null otherwise.
		/// </summary>
		public dynamic Caller
		{
			get { return caller; }
			set { caller = value; }
		}

		public InternationalItems International
		{
			get { return new InternationalItems(this); }
		}

		/// <summary>
		/// The regional settings asked for, from the current culture.
		/// </summary>
		public dynamic get_International(object Index = null)
		{
			CultureInfo culture = CultureInfo.CurrentCulture;
			switch ((XlApplicationInternational)Convert.ToInt32(Index))
			{
				case XlApplicationInternational.xlDecimalSeparator:
					return culture.NumberFormat.NumberDecimalSeparator;
				case XlApplicationInternational.xlThousandsSeparator:
					return culture.NumberFormat.NumberGroupSeparator;
				case XlApplicationInternational.xlDateSeparator:
					return culture.DateTimeFormat.DateSeparator;
				case XlApplicationInternational.xlDateOrder:
					// 0 month-day-year, 1 day-month-year, 2 year-month-day.
					string pattern = culture.DateTimeFormat.ShortDatePattern;
					int day = pattern.IndexOf('d');
					int month = pattern.IndexOf('M');
					return pattern.IndexOf('y') < Math.Min(day, month) ? 2 : day < month ? 1 : 0;
			}
			throw Xl.Error();
		}

		/// <summary>
		/// The add-ins Excel knows; AddIns2 is the same list, as the in-memory Excel opens no add-in by itself.
		/// </summary>
		public AddIns AddIns { get; } = new AddIns();

		public AddIns AddIns2
		{
			get { return AddIns; }
		}

		public CommandBars CommandBars { get; } = new CommandBars();

		public COMAddIns COMAddIns { get; } = new COMAddIns();

		/// <summary>
		/// A reference ("A1", "Sheet1!A1:B2", "=A1") gives its Range and a defined name its value, from the
		/// model; anything else goes to Evaluator, or is #NAME? without one.
		/// </summary>
		public dynamic Evaluate(object Name)
		{
			return Evaluate(Convert.ToString(Name, CultureInfo.InvariantCulture), ActiveWorksheet);
		}

		private object Evaluate(string text, Worksheet sheet)
		{
			object found = Lookup(text, sheet);
			if (found != null)
			{
				return found;
			}
			return Evaluator != null ? Evaluator(text) : Xl.ErrName;
		}

		/// <summary>
		/// Runs a macro through MacroRunner; without one, no macro is available and Run fails as Excel does.
		/// </summary>
		public dynamic Run(object Macro, params object[] Arg)
		{
			if (MacroRunner == null)
			{
				throw new COMException("Cannot run the macro '" + Macro + "'. The macro may not be available in this workbook or all macros may be disabled.",
					unchecked((int)0x800A03EC));
			}
			return MacroRunner(Convert.ToString(Macro), Arg ?? new object[0]);
		}

		/// <summary>
		/// Calculates every formula of every open book.
		/// </summary>
		public void CalculateFull()
		{
			foreach (Workbook book in Workbooks.All())
			{
				foreach (Worksheet sheet in book.Worksheets)
				{
					sheet.Cells.Calculate();
				}
			}
		}

		/// <summary>
		/// Closes every book.
		/// </summary>
		public void Quit()
		{
			foreach (Workbook book in Workbooks.All())
			{
				book.Close();
			}
		}

		/// <summary>
		/// Calculates a cell's formula, or an array formula over its cells: Caller is the cell (the
		/// array's cells) meanwhile, and a failed evaluation gives #VALUE!.
		/// </summary>
		internal void Calculate(Range cell)
		{
			Cell target = cell.Worksheet.GetCell(cell.Row, cell.Column, false);
			if (target?.Formula == null)
			{
				return;
			}
			Range area = target.ArrayArea ?? cell;
			object previous = caller;
			caller = area;
			object result;
			try
			{
				result = Evaluate(target.Formula, cell.Worksheet);
			}
			catch (Exception)
			{
				result = Xl.ErrValue;
			}
			finally
			{
				caller = previous;
			}
			if (target.ArrayArea == null)
			{
				target.Value = Xl.FromResult(result);
				return;
			}
			// An array result is laid out over the cells, a one-dimensional one as a row, with #N/A past
			// its end; any other result fills them all.
			Array array = result as Array;
			area.Worksheet.EachCell(area.Row, area.Column, area.Row2, area.Column2, (row, column, member) =>
			{
				int i = row - area.Row;
				int j = column - area.Column;
				object item = result;
				if (array != null)
				{
					bool inside = array.Rank == 2 ? i < array.GetLength(0) && j < array.GetLength(1) : i == 0 && j < array.Length;
					item = !inside ? Xl.ErrNA
						: array.Rank == 2 ? array.GetValue(array.GetLowerBound(0) + i, array.GetLowerBound(1) + j)
						: array.GetValue(array.GetLowerBound(0) + j);
				}
				member.Value = Xl.FromResult(item);
			});
		}

		internal void Activate(Workbook book)
		{
			activeWorkbook = book;
		}

		internal void OnSheetSelectionChange(Worksheet sheet, Range target)
		{
			SheetSelectionChange?.Invoke(sheet, target);
		}

		internal Range GetRange(Worksheet sheet, object cell1, object cell2)
		{
			Range first = ToRange(sheet, cell1);
			if (Xl.IsMissing(cell2))
			{
				return first;
			}
			Range second = ToRange(sheet, cell2);
			if (second.Worksheet != first.Worksheet)
			{
				throw Xl.Error();
			}
			return new Range(first.Worksheet, Math.Min(first.Row, second.Row), Math.Min(first.Column, second.Column),
				Math.Max(first.Row2, second.Row2), Math.Max(first.Column2, second.Column2));
		}

		private Range ToRange(Worksheet sheet, object cell)
		{
			Range range = cell as Range ?? Lookup(Convert.ToString(cell, CultureInfo.InvariantCulture), sheet ?? ActiveWorksheet) as Range;
			if (range == null)
			{
				throw Xl.Error();
			}
			return range;
		}

		/// <summary>
		/// What a reference or a name stands for: a Range, a name's constant, or null when the text is neither.
		/// An unqualified address is on the given sheet.
		/// </summary>
		internal object Lookup(string text, Worksheet sheet)
		{
			string reference = text.Trim();
			if (reference.StartsWith("="))
			{
				reference = reference.Substring(1).Trim();
			}
			Workbook book = sheet?.Workbook ?? activeWorkbook;
			int bang = reference.LastIndexOf('!');
			if (bang >= 0)
			{
				string prefix = reference.Substring(0, bang).Trim();
				reference = reference.Substring(bang + 1);
				if (prefix.Length > 1 && prefix[0] == '\'' && prefix[prefix.Length - 1] == '\'')
				{
					prefix = prefix.Substring(1, prefix.Length - 2).Replace("''", "'");
				}
				int close = prefix.IndexOf(']');
				if (prefix.StartsWith("[") && close > 0)
				{
					book = Workbooks.Find(prefix.Substring(1, close - 1));
					prefix = prefix.Substring(close + 1);
				}
				sheet = book?.Worksheets.Find(prefix);
				if (sheet == null)
				{
					return null;
				}
			}
			if (sheet != null && Xl.TryParseArea(reference, out int row1, out int column1, out int row2, out int column2))
			{
				return new Range(sheet, row1, column1, row2, column2);
			}
			Name name = book?.Names.Find(reference);
			return name == null ? null : NameValue(name, book);
		}

		private object NameValue(Name name, Workbook book)
		{
			object target = Lookup(name.RefersTo, book.ActiveWorksheet);
			if (target != null)
			{
				return target;
			}
			string constant = name.RefersTo.TrimStart('=').Trim();
			if (constant.Length > 1 && constant[0] == '"' && constant[constant.Length - 1] == '"')
			{
				return constant.Substring(1, constant.Length - 2).Replace("\"\"", "\"");
			}
			if (double.TryParse(constant, NumberStyles.Float, CultureInfo.InvariantCulture, out double number))
			{
				return number;
			}
			if (bool.TryParse(constant, out bool flag))
			{
				return flag;
			}
			return Evaluator != null ? Evaluator(name.RefersTo) : Xl.ErrName;
		}

		/// <summary>
		/// International[setting]: see get_International.
		/// </summary>
		public class InternationalItems
		{
			private readonly Application application;

			internal InternationalItems(Application application)
			{
				this.application = application;
			}

			public dynamic this[object Index]
			{
				get { return application.get_International(Index); }
			}
		}
	}

	/// <summary>
	/// The open books, by 1-based position or by name.
	/// </summary>
	public class Workbooks
	{
		private readonly Application application;
		private readonly List<Workbook> items = new List<Workbook>();
		private int made;

		internal Workbooks(Application application)
		{
			this.application = application;
		}

		public int Count
		{
			get { return items.Count; }
		}

		public Workbook this[object Index]
		{
			get { return Xl.Item(items, Index, book => book.Name); }
		}

		/// <summary>
		/// A new book "BookN", which becomes the active one.
		/// </summary>
		public Workbook Add()
		{
			return Opened(new Workbook(application, "Book" + ++made, string.Empty));
		}

		/// <summary>
		/// Opens a file as a book named after it, or activates it when it is open already. The in-memory
		/// Excel reads no file format: the book starts with one empty sheet.
		/// </summary>
		public Workbook Open(string Filename, object UpdateLinks = null)
		{
			string fullName = Path.GetFullPath(Filename);
			Workbook book = items.Find(open => string.Equals(open.FullName, fullName, StringComparison.OrdinalIgnoreCase));
			if (book != null)
			{
				application.Activate(book);
				return book;
			}
			if (!File.Exists(fullName))
			{
				throw new COMException("'" + Filename + "' could not be found.", unchecked((int)0x800A03EC));
			}
			return Opened(new Workbook(application, Path.GetFileName(fullName), Path.GetDirectoryName(fullName)));
		}

		private Workbook Opened(Workbook book)
		{
			items.Add(book);
			application.Activate(book);
			return book;
		}

		internal void Remove(Workbook book)
		{
			items.Remove(book);
			if (application.ActiveWorkbook == book)
			{
				application.Activate(items.LastOrDefault());
			}
		}

		internal Workbook Find(string name)
		{
			return items.Find(book => string.Equals(book.Name, name, StringComparison.OrdinalIgnoreCase));
		}

		internal Workbook[] All()
		{
			return items.ToArray();
		}
	}

	/// <summary>
	/// The add-ins Excel knows, by 1-based position or by file name.
	/// </summary>
	public class AddIns
	{
		private readonly List<AddIn> items = new List<AddIn>();

		internal AddIns()
		{
		}

		public int Count
		{
			get { return items.Count; }
		}

		public AddIn this[object Index]
		{
			get { return Xl.Item(items, Index, addIn => addIn.Name); }
		}

		/// <summary>
		/// Makes an add-in file known to Excel, not yet installed.
		/// </summary>
		public AddIn Add(string Filename)
		{
			AddIn addIn = new AddIn(Filename);
			items.Add(addIn);
			return addIn;
		}
	}

	public class AddIn
	{
		internal AddIn(string fullName)
		{
			FullName = fullName;
			Name = fullName.Substring(fullName.LastIndexOfAny(new[] { '\\', '/' }) + 1);
		}

		public string Name { get; }

		public string FullName { get; }

		public bool Installed { get; set; }
	}
}
