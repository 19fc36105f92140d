// Stand-in for Microsoft Excel's interop types (Microsoft.Office.Interop.Excel): the in-memory
// cells behind the stand-in, and how Excel takes in, stores and shows a value, an address and an error.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Reflection;
using System.Runtime.InteropServices;
using System.Text;
using System.Text.RegularExpressions;

namespace Microsoft.Office.Interop.Excel
{
	/// <summary>
	/// One cell: its constant or last calculated value (null, double, string, bool, or an Int32 error
	/// code), its formula ("=...", or null), its comment and the formats set on it (null: all defaults).
	/// </summary>
	internal class Cell
	{
		internal object Value;
		internal string Formula;
		internal Comment Comment;
		internal Dictionary<string, object> Format;

		// The cells of the array formula that this cell belongs to, or null.
		internal Range ArrayArea;

		internal bool IsFilled
		{
			get { return Value != null || Formula != null; }
		}

		internal string NumberFormat
		{
			get { return Format != null && Format.TryGetValue("NumberFormat", out object format) ? (string)format : "General"; }
		}
	}

	internal static class Xl
	{
		internal const int MaxRows = 1048576;
		internal const int MaxColumns = 16384;

		// Excel hands errors out as Int32 codes 0x800A0000 + the error's number.
		private const int ErrorBase = unchecked((int)0x800A0000);
		internal const int ErrName = ErrorBase + 2029;
		internal const int ErrNA = ErrorBase + 2042;
		internal const int ErrValue = ErrorBase + 2015;

		private static readonly Dictionary<int, string> ErrorTexts = new Dictionary<int, string>
		{
			{ 2000, "#NULL!" }, { 2007, "#DIV/0!" }, { 2015, "#VALUE!" }, { 2023, "#REF!" },
			{ 2029, "#NAME?" }, { 2036, "#NUM!" }, { 2042, "#N/A" }, { 2043, "#GETTING_DATA" }
		};

		private static readonly Regex Area = new Regex(
			@"^\$?([A-Z]{1,3})\$?(\d+)(?::\$?([A-Z]{1,3})\$?(\d+))?$|^\$?([A-Z]{1,3}):\$?([A-Z]{1,3})$|^\$?(\d+):\$?(\d+)$",
			RegexOptions.IgnoreCase);

		/// <summary>
		/// The error Excel raises when a call on a range, a sheet or a book fails.
		/// </summary>
		internal static COMException Error()
		{
			return new COMException("Exception from HRESULT: 0x800A03EC", unchecked((int)0x800A03EC));
		}

		internal static bool IsMissing(object value)
		{
			return value == null || value is Missing;
		}

		/// <summary>
		/// A COM collection's item: by 1-based position, or by name without regard to case.
		/// </summary>
		internal static T Item<T>(List<T> items, object index, Func<T, string> name)
		{
			T found;
			if (index is string text)
			{
				found = items.Find(item => string.Equals(name(item), text, StringComparison.OrdinalIgnoreCase));
			}
			else
			{
				int position = Convert.ToInt32(index);
				found = position >= 1 && position <= items.Count ? items[position - 1] : default(T);
			}
			if (found == null)
			{
				throw new COMException("Invalid index.", unchecked((int)0x8002000B));
			}
			return found;
		}

		/// <summary>
		/// Reads an A1 area ("B2", "$B$2:$D$9", "B:D", "2:9") into its rows and columns, 1-based.
		/// </summary>
		internal static bool TryParseArea(string text, out int row1, out int column1, out int row2, out int column2)
		{
			row1 = column1 = row2 = column2 = 0;
			Match match = Area.Match(text.Trim());
			if (!match.Success)
			{
				return false;
			}
			GroupCollection g = match.Groups;
			if (g[1].Success)
			{
				row1 = ParseRow(g[2].Value);
				column1 = ColumnNumber(g[1].Value);
				row2 = g[3].Success ? ParseRow(g[4].Value) : row1;
				column2 = g[3].Success ? ColumnNumber(g[3].Value) : column1;
			}
			else if (g[5].Success)
			{
				row1 = 1;
				row2 = MaxRows;
				column1 = ColumnNumber(g[5].Value);
				column2 = ColumnNumber(g[6].Value);
			}
			else
			{
				column1 = 1;
				column2 = MaxColumns;
				row1 = ParseRow(g[7].Value);
				row2 = ParseRow(g[8].Value);
			}
			return row1 >= 1 && row2 >= 1 && row1 <= MaxRows && row2 <= MaxRows
				&& column1 >= 1 && column2 >= 1 && column1 <= MaxColumns && column2 <= MaxColumns;
		}

		private static int ParseRow(string digits)
		{
			return int.TryParse(digits, out int row) ? row : 0;
		}

		internal static int ColumnNumber(string letters)
		{
			int column = 0;
			foreach (char letter in letters.ToUpperInvariant())
			{
				column = column * 26 + (letter - 'A' + 1);
			}
			return column;
		}

		internal static string ColumnLetters(int column)
		{
			string letters = string.Empty;
			for (int n = column; n > 0; n = (n - 1) / 26)
			{
				letters = (char)('A' + (n - 1) % 26) + letters;
			}
			return letters;
		}

		/// <summary>
		/// A sheet or book name as a reference writes it: quoted when it holds more than letters, digits,
		/// '_' and '.'.
		/// </summary>
		internal static string QuoteName(string name)
		{
			foreach (char c in name)
			{
				if (!char.IsLetterOrDigit(c) && c != '_' && c != '.' && c != '[' && c != ']')
				{
					return "'" + name.Replace("'", "''") + "'";
				}
			}
			return name;
		}

		/// <summary>
		/// What a cell keeps of a value that the code writes, as COM hands it to Excel: numbers become
		/// doubles, a date its serial number, an ErrorWrapper its error; text is taken as typed in
		/// (see <see cref="Enter"/>).
		/// </summary>
		internal static object Normalise(object value)
		{
			switch (value)
			{
				case null:
				case DBNull _:
				case Missing _:
					return null;
				case string text:
					return text;
				case bool flag:
					return flag;
				case DateTime date:
					return date.ToOADate();
				case ErrorWrapper error:
					return error.ErrorCode;
				case IConvertible number when !(value is char):
					return number.ToDouble(CultureInfo.InvariantCulture);
			}
			return value.ToString();
		}

		/// <summary>
		/// Enters a value in a cell as Excel does: "" empties it, "=..." is a formula, a leading
		/// apostrophe keeps text as text, and text that reads as a number, TRUE/FALSE or a date (invariant
		/// culture) becomes that value.
		/// </summary>
		internal static void Enter(Application application, Worksheet sheet, int row, int column, object input)
		{
			object value = Normalise(input);
			Cell cell = sheet.GetCell(row, column, true);
			cell.Formula = null;
			cell.ArrayArea = null;
			if (value is string text)
			{
				if (text.Length > 1 && text[0] == '=')
				{
					cell.Formula = text;
					cell.Value = null;
					if (application.Calculation == XlCalculation.xlCalculationAutomatic)
					{
						application.Calculate(new Range(sheet, row, column, row, column));
					}
					return;
				}
				value = ReadTyped(text, cell);
			}
			else if (input is DateTime && cell.NumberFormat == "General")
			{
				SetFormat(cell, "NumberFormat", "m/d/yyyy");
			}
			cell.Value = value;
		}

		private static object ReadTyped(string text, Cell cell)
		{
			if (text.Length == 0)
			{
				return null;
			}
			if (text[0] == '\'')
			{
				return text.Substring(1);
			}
			if (double.TryParse(text, NumberStyles.Float | NumberStyles.AllowThousands, CultureInfo.InvariantCulture, out double number))
			{
				return number;
			}
			if (bool.TryParse(text, out bool flag))
			{
				return flag;
			}
			if (char.IsDigit(text[0]) && DateTime.TryParse(text, CultureInfo.InvariantCulture, DateTimeStyles.NoCurrentDateDefault, out DateTime date))
			{
				// A time alone is the fraction of a day.
				bool timeOnly = date.Date == DateTime.MinValue;
				if (cell.NumberFormat == "General")
				{
					SetFormat(cell, "NumberFormat", timeOnly ? "h:mm:ss" : "m/d/yyyy");
				}
				return timeOnly ? date.TimeOfDay.TotalDays : date.ToOADate();
			}
			return text;
		}

		internal static void SetFormat(Cell cell, string key, object value)
		{
			if (cell.Format == null)
			{
				cell.Format = new Dictionary<string, object>();
			}
			cell.Format[key] = value;
		}

		/// <summary>
		/// What a cell keeps of a formula's result: an Int32 is an error code (as Evaluate gives errors),
		/// a range gives its first cell's value and an array its first item.
		/// </summary>
		internal static object FromResult(object result)
		{
			switch (result)
			{
				case int error:
					return error;
				case Range range:
					return range.Worksheet.GetCell(range.Row, range.Column, false)?.Value;
				case Array array when array.Length > 0:
					foreach (object first in array)
					{
						return FromResult(first);
					}
					break;
			}
			return Normalise(result);
		}

		/// <summary>
		/// A cell's value as Value gives it: a number shown as a date or a time comes back as a DateTime.
		/// </summary>
		internal static object ValueOf(Cell cell, bool asDate)
		{
			if (cell == null)
			{
				return null;
			}
			if (asDate && cell.Value is double serial && IsDateFormat(cell.NumberFormat))
			{
				return DateTime.FromOADate(serial);
			}
			return cell.Value;
		}

		internal static string FormulaOf(Cell cell)
		{
			if (cell?.Formula != null)
			{
				return cell.Formula;
			}
			switch (cell?.Value)
			{
				case null:
					return string.Empty;
				case double number:
					return number.ToString("R", CultureInfo.InvariantCulture);
				case bool flag:
					return flag ? "TRUE" : "FALSE";
				case int error:
					return ErrorText(error);
			}
			return (string)cell.Value;
		}

		internal static string ErrorText(int error)
		{
			return ErrorTexts.TryGetValue(error - ErrorBase, out string text) ? text : "#VALUE!";
		}

		/// <summary>
		/// The text a cell shows: its value through its number format, in the current culture.
		/// </summary>
		internal static string Display(Cell cell)
		{
			switch (cell?.Value)
			{
				case null:
					return string.Empty;
				case string text:
					return text;
				case bool flag:
					return flag ? "TRUE" : "FALSE";
				case int error:
					return ErrorText(error);
			}
			double number = (double)cell.Value;
			string format = cell.NumberFormat;
			if (format != "General" && format != "@")
			{
				try
				{
					return IsDateFormat(format)
						? DateTime.FromOADate(number).ToString(DateFormat(format), CultureInfo.CurrentCulture)
						: number.ToString(format, CultureInfo.CurrentCulture);
				}
				catch (Exception)
				{
					// A format .NET cannot read is shown as General.
				}
			}
			return number.ToString("G10", CultureInfo.CurrentCulture);
		}

		internal static bool IsDateFormat(string format)
		{
			if (format == "General")
			{
				return false;
			}
			bool quoted = false;
			foreach (char c in format)
			{
				if (c == '"')
				{
					quoted = !quoted;
				}
				else if (!quoted && "dmyhsDMYHS".IndexOf(c) >= 0)
				{
					return true;
				}
			}
			return false;
		}

		/// <summary>
		/// An Excel date format in .NET's terms: "m" is the month but beside "h" or "s" the minute, and
		/// hours are 24-hour unless AM/PM is asked for.
		/// </summary>
		private static string DateFormat(string format)
		{
			bool twelveHours = format.IndexOf("AM/PM", StringComparison.OrdinalIgnoreCase) >= 0;
			string text = Regex.Replace(format, "AM/PM", "tt", RegexOptions.IgnoreCase);
			StringBuilder result = new StringBuilder();
			char lastToken = ' ';
			for (int i = 0; i < text.Length; i++)
			{
				char c = char.ToLowerInvariant(text[i]);
				if (c == 'm')
				{
					int end = i;
					while (end < text.Length && char.ToLowerInvariant(text[end]) == 'm')
					{
						end++;
					}
					string rest = text.Substring(end).TrimStart(':', ' ', '.');
					bool minutes = lastToken == 'h' || rest.StartsWith("s", StringComparison.OrdinalIgnoreCase);
					result.Append(minutes ? 'm' : 'M', end - i);
					i = end - 1;
					lastToken = 'm';
				}
				else if (c == 'h')
				{
					result.Append(twelveHours ? 'h' : 'H');
					lastToken = 'h';
				}
				else if (c == 'd' || c == 'y' || c == 's')
				{
					result.Append(c);
					lastToken = c;
				}
				else
				{
					result.Append(text[i]);
				}
			}
			return result.ToString();
		}
	}
}
