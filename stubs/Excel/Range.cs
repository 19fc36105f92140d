// Stand-in for Microsoft Excel's interop types (Microsoft.Office.Interop.Excel): Range, a rectangle of
// cells of the in-memory Excel, with the members that the suite's code calls, and a cell's Comment.
using System;
using System.Collections;
using System.Globalization;
using System.Text;

namespace Microsoft.Office.Interop.Excel
{
	/// <summary>
	/// A rectangle of cells on one sheet; rows and columns count from 1 and the bounds are inclusive.
	/// A range reads and writes the sheet's cells, so what one range writes another reads back.
	/// </summary>
	public class Range : IEnumerable
	{
		// What Count, a single index and a loop go through: cells, rows or columns.
		private enum Unit
		{
			Cells,
			Rows,
			Columns
		}

		private readonly Unit unit;

		internal readonly int Row2;
		internal readonly int Column2;

		internal Range(Worksheet worksheet, int row1, int column1, int row2, int column2)
			: this(worksheet, row1, column1, row2, column2, Unit.Cells)
		{
		}

		private Range(Worksheet worksheet, int row1, int column1, int row2, int column2, Unit unit)
		{
			if (Math.Min(row1, row2) < 1 || Math.Min(column1, column2) < 1
				|| Math.Max(row1, row2) > Xl.MaxRows || Math.Max(column1, column2) > Xl.MaxColumns)
			{
				throw Xl.Error();
			}
			Worksheet = worksheet;
			Row = Math.Min(row1, row2);
			Column = Math.Min(column1, column2);
			Row2 = Math.Max(row1, row2);
			Column2 = Math.Max(column1, column2);
			this.unit = unit;
		}

		internal Application Application
		{
			get { return Worksheet.Application; }
		}

		public Worksheet Worksheet { get; }

		public dynamic Parent
		{
			get { return Worksheet; }
		}

		public int Row { get; }

		public int Column { get; }

		private int RowCount
		{
			get { return Row2 - Row + 1; }
		}

		private int ColumnCount
		{
			get { return Column2 - Column + 1; }
		}

		public int Count
		{
			get { return unit == Unit.Rows ? RowCount : unit == Unit.Columns ? ColumnCount : RowCount * ColumnCount; }
		}

		public Range Cells
		{
			get { return new Range(Worksheet, Row, Column, Row2, Column2, Unit.Cells); }
		}

		public Range Rows
		{
			get { return new Range(Worksheet, Row, Column, Row2, Column2, Unit.Rows); }
		}

		public Range Columns
		{
			get { return new Range(Worksheet, Row, Column, Row2, Column2, Unit.Columns); }
		}

		/// <summary>
		/// [row, column]: the cell at that place counted from this range's first cell (0 or less, or
		/// past the range, reaches outside it); [n]: the n-th cell, row or column. Setting enters a value.
		/// </summary>
		public dynamic this[object RowIndex, object ColumnIndex = null]
		{
			get { return At(RowIndex, ColumnIndex); }
			set { At(RowIndex, ColumnIndex).SetValue((object)value); }
		}

		private Range At(object rowIndex, object columnIndex)
		{
			if (Xl.IsMissing(columnIndex))
			{
				int n = Convert.ToInt32(rowIndex);
				switch (unit)
				{
					case Unit.Rows:
						return new Range(Worksheet, Row + n - 1, Column, Row + n - 1, Column2);
					case Unit.Columns:
						return new Range(Worksheet, Row, Column + n - 1, Row2, Column + n - 1);
				}
				return CellAt(Row + (n - 1) / ColumnCount, Column + (n - 1) % ColumnCount);
			}
			int column = columnIndex is string letters ? Xl.ColumnNumber(letters) : Convert.ToInt32(columnIndex);
			return CellAt(Row + Convert.ToInt32(rowIndex) - 1, Column + column - 1);
		}

		private Range CellAt(int row, int column)
		{
			return new Range(Worksheet, row, column, row, column);
		}

		public OffsetItems Offset
		{
			get { return new OffsetItems(this); }
		}

		public Range get_Offset(object RowOffset = null, object ColumnOffset = null)
		{
			int rows = Xl.IsMissing(RowOffset) ? 0 : Convert.ToInt32(RowOffset);
			int columns = Xl.IsMissing(ColumnOffset) ? 0 : Convert.ToInt32(ColumnOffset);
			return new Range(Worksheet, Row + rows, Column + columns, Row2 + rows, Column2 + columns);
		}

		public ResizeItems Resize
		{
			get { return new ResizeItems(this); }
		}

		/// <summary>
		/// The range from the same first cell with that many rows and columns (as many as now when left out).
		/// </summary>
		public Range get_Resize(object RowSize = null, object ColumnSize = null)
		{
			int rows = Xl.IsMissing(RowSize) ? RowCount : Convert.ToInt32(RowSize);
			int columns = Xl.IsMissing(ColumnSize) ? ColumnCount : Convert.ToInt32(ColumnSize);
			if (rows < 1 || columns < 1)
			{
				throw Xl.Error();
			}
			return new Range(Worksheet, Row, Column, Row + rows - 1, Column + columns - 1);
		}

		public EndItems End
		{
			get { return new EndItems(this); }
		}

		/// <summary>
		/// Where Ctrl+arrow goes from the first cell: to the last filled cell of the block it is in, or,
		/// from an empty cell or a block's last cell, to the next filled cell, or else to the sheet's edge.
		/// </summary>
		public Range get_End(XlDirection Direction)
		{
			int rowStep = Direction == XlDirection.xlDown ? 1 : Direction == XlDirection.xlUp ? -1 : 0;
			int columnStep = Direction == XlDirection.xlToRight ? 1 : Direction == XlDirection.xlToLeft ? -1 : 0;
			int row = Row;
			int column = Column;
			Func<bool> canMove = () => row + rowStep >= 1 && row + rowStep <= Xl.MaxRows
				&& column + columnStep >= 1 && column + columnStep <= Xl.MaxColumns;
			Func<int, int, bool> filled = (r, c) => Worksheet.GetCell(r, c, false)?.IsFilled == true;
			if (filled(row, column) && canMove() && filled(row + rowStep, column + columnStep))
			{
				while (canMove() && filled(row + rowStep, column + columnStep))
				{
					row += rowStep;
					column += columnStep;
				}
			}
			else
			{
				while (canMove())
				{
					row += rowStep;
					column += columnStep;
					if (filled(row, column))
					{
						break;
					}
				}
			}
			return CellAt(row, column);
		}

		public AddressItems AddressLocal
		{
			get { return new AddressItems(this); }
		}

		/// <summary>
		/// The A1 address, "$B$2" or "$B$2:$D$9" ("B2" without the absolute markers); External adds the
		/// book and sheet, "[Book1]Sheet1!$B$2". The in-memory Excel writes A1 style only.
		/// </summary>
		public string get_Address(object RowAbsolute = null, object ColumnAbsolute = null,
			XlReferenceStyle ReferenceStyle = XlReferenceStyle.xlA1, object External = null, object RelativeTo = null)
		{
			string rowMark = Xl.IsMissing(RowAbsolute) || Convert.ToBoolean(RowAbsolute) ? "$" : string.Empty;
			string columnMark = Xl.IsMissing(ColumnAbsolute) || Convert.ToBoolean(ColumnAbsolute) ? "$" : string.Empty;
			string address = columnMark + Xl.ColumnLetters(Column) + rowMark + Row;
			if (Row2 != Row || Column2 != Column)
			{
				address += ":" + columnMark + Xl.ColumnLetters(Column2) + rowMark + Row2;
			}
			if (!Xl.IsMissing(External) && Convert.ToBoolean(External))
			{
				address = Xl.QuoteName("[" + Worksheet.Workbook.Name + "]" + Worksheet.Name) + "!" + address;
			}
			return address;
		}

		public string get_AddressLocal(object RowAbsolute = null, object ColumnAbsolute = null,
			XlReferenceStyle ReferenceStyle = XlReferenceStyle.xlA1, object External = null, object RelativeTo = null)
		{
			return get_Address(RowAbsolute, ColumnAbsolute, ReferenceStyle, External, RelativeTo);
		}

		/// <summary>
		/// One cell's value, or a 1-based object[rows, columns] for more; a number shown as a date
		/// comes back as a DateTime, an error as its Int32 code.
		/// </summary>
		public dynamic Value
		{
			get { return GetValue(true); }
			set { SetValue((object)value); }
		}

		/// <summary>
		/// As Value, but dates stay serial numbers.
		/// </summary>
		public dynamic Value2
		{
			get { return GetValue(false); }
			set { SetValue((object)value); }
		}

		public dynamic get_Value(object RangeValueDataType = null)
		{
			return GetValue(true);
		}

		public void set_Value(object RangeValueDataType, object value)
		{
			SetValue(value);
		}

		private object GetValue(bool asDate)
		{
			return Gather(cell => Xl.ValueOf(cell, asDate));
		}

		private object Gather(Func<Cell, object> read)
		{
			if (RowCount == 1 && ColumnCount == 1)
			{
				return read(Worksheet.GetCell(Row, Column, false));
			}
			Array values = Array.CreateInstance(typeof(object), new[] { RowCount, ColumnCount }, new[] { 1, 1 });
			ForEachCell((row, column) => values.SetValue(read(Worksheet.GetCell(row, column, false)), row - Row + 1, column - Column + 1));
			return values;
		}

		/// <summary>
		/// Enters a value in every cell, or an array over the range: a one-row or one-column array is
		/// repeated across the other way, and cells past a larger array's end get #N/A.
		/// </summary>
		private void SetValue(object value)
		{
			Application application = Application;
			Array array = value as Array;
			if (array == null)
			{
				ForEachCell((row, column) => Xl.Enter(application, Worksheet, row, column, value));
				return;
			}
			int height = array.Rank == 2 ? array.GetLength(0) : 1;
			int width = array.GetLength(array.Rank - 1);
			ForEachCell((row, column) =>
			{
				int i = height == 1 ? 0 : row - Row;
				int j = width == 1 ? 0 : column - Column;
				object item = i >= height || j >= width ? new System.Runtime.InteropServices.ErrorWrapper(Xl.ErrNA)
					: array.Rank == 2 ? array.GetValue(array.GetLowerBound(0) + i, array.GetLowerBound(1) + j)
					: array.GetValue(array.GetLowerBound(0) + j);
				Xl.Enter(application, Worksheet, row, column, item);
			});
		}

		/// <summary>
		/// A cell's formula, or its constant as text; setting it enters the text as Value does. Formulas
		/// are kept as written (no translation between Formula and FormulaLocal).
		/// </summary>
		public dynamic Formula
		{
			get { return Gather(Xl.FormulaOf); }
			set { SetValue((object)value); }
		}

		/// <summary>
		/// The first cell's formula; setting it enters one array formula over all the cells, whose
		/// result array is laid out over them.
		/// </summary>
		public dynamic FormulaArray
		{
			get { return Xl.FormulaOf(Worksheet.GetCell(Row, Column, false)); }
			set
			{
				string formula = Convert.ToString((object)value, CultureInfo.InvariantCulture);
				Range area = Cells;
				ForEachCell((row, column) =>
				{
					Cell cell = Worksheet.GetCell(row, column, true);
					cell.Formula = formula;
					cell.Value = null;
					cell.ArrayArea = area;
				});
				if (Application.Calculation == XlCalculation.xlCalculationAutomatic)
				{
					Application.Calculate(area);
				}
			}
		}

		public dynamic FormulaLocal
		{
			get { return Gather(Xl.FormulaOf); }
			set { SetValue((object)value); }
		}

		/// <summary>
		/// True when every cell holds a formula, false when none does, null when some do.
		/// </summary>
		public dynamic HasFormula
		{
			get
			{
				int formulas = 0;
				ForEachCell((row, column) => formulas += Worksheet.GetCell(row, column, false)?.Formula != null ? 1 : 0);
				return formulas == RowCount * ColumnCount ? true : formulas == 0 ? (object)false : null;
			}
		}

		/// <summary>
		/// The text the cells show, or null when they show different texts.
		/// </summary>
		public string Text
		{
			get
			{
				string text = Xl.Display(Worksheet.GetCell(Row, Column, false));
				bool same = true;
				ForEachCell((row, column) => same &= Xl.Display(Worksheet.GetCell(row, column, false)) == text);
				return same ? text : null;
			}
		}

		public Comment Comment
		{
			get { return Worksheet.GetCell(Row, Column, false)?.Comment; }
		}

		/// <summary>
		/// Gives the first cell a comment; a cell that has one already cannot take another.
		/// </summary>
		public Comment AddComment(object Text = null)
		{
			Cell cell = Worksheet.GetCell(Row, Column, true);
			if (cell.Comment != null)
			{
				throw Xl.Error();
			}
			cell.Comment = new Comment(Xl.IsMissing(Text) ? string.Empty : Text.ToString());
			return cell.Comment;
		}

		public void ClearComments()
		{
			Worksheet.EachCell(Row, Column, Row2, Column2, (row, column, cell) => cell.Comment = null);
		}

		public void ClearContents()
		{
			Worksheet.EachCell(Row, Column, Row2, Column2, (row, column, cell) =>
			{
				cell.Value = null;
				cell.Formula = null;
				cell.ArrayArea = null;
			});
		}

		public void ClearFormats()
		{
			Worksheet.EachCell(Row, Column, Row2, Column2, (row, column, cell) => cell.Format = null);
		}

		/// <summary>
		/// Clears contents, formats and comments.
		/// </summary>
		public void Clear()
		{
			ClearContents();
			ClearFormats();
			ClearComments();
		}

		public Font Font
		{
			get { return new Font(key => GetFormat("Font." + key), (key, value) => SetFormat("Font." + key, value)); }
		}

		public Interior Interior
		{
			get { return new Interior(key => GetFormat("Interior." + key), (key, value) => SetFormat("Interior." + key, value)); }
		}

		public Borders Borders
		{
			get { return new Borders(this); }
		}

		public dynamic NumberFormat
		{
			get { return GetFormat("NumberFormat"); }
			set { SetFormat("NumberFormat", Convert.ToString((object)value, CultureInfo.InvariantCulture)); }
		}

		/// <summary>
		/// NumberFormat with the current culture's decimal and thousands separators in place of '.' and ','.
		/// </summary>
		public dynamic NumberFormatLocal
		{
			get
			{
				object format = GetFormat("NumberFormat");
				return format == null ? null : SwapSeparators((string)format, true);
			}
			set { SetFormat("NumberFormat", SwapSeparators(Convert.ToString((object)value, CultureInfo.InvariantCulture), false)); }
		}

		private static string SwapSeparators(string format, bool toLocal)
		{
			NumberFormatInfo culture = CultureInfo.CurrentCulture.NumberFormat;
			string[] from = toLocal ? new[] { ".", "," } : new[] { culture.NumberDecimalSeparator, culture.NumberGroupSeparator };
			string[] to = toLocal ? new[] { culture.NumberDecimalSeparator, culture.NumberGroupSeparator } : new[] { ".", "," };
			StringBuilder result = new StringBuilder();
			bool quoted = false;
			for (int i = 0; i < format.Length; i++)
			{
				int match = quoted ? -1 : string.CompareOrdinal(format, i, from[0], 0, from[0].Length) == 0 ? 0
					: string.CompareOrdinal(format, i, from[1], 0, from[1].Length) == 0 ? 1 : -1;
				if (match >= 0)
				{
					result.Append(to[match]);
					i += from[match].Length - 1;
					continue;
				}
				quoted ^= format[i] == '"';
				result.Append(format[i]);
			}
			return result.ToString();
		}

		public dynamic HorizontalAlignment
		{
			get { return GetFormat("HorizontalAlignment"); }
			set { SetFormat("HorizontalAlignment", Convert.ToInt32((object)value)); }
		}

		public dynamic VerticalAlignment
		{
			get { return GetFormat("VerticalAlignment"); }
			set { SetFormat("VerticalAlignment", Convert.ToInt32((object)value)); }
		}

		public dynamic WrapText
		{
			get { return GetFormat("WrapText"); }
			set { SetFormat("WrapText", Convert.ToBoolean((object)value)); }
		}

		/// <summary>
		/// The width of the range's columns in characters of the standard font, or null when they differ;
		/// setting it sets the whole columns.
		/// </summary>
		public dynamic ColumnWidth
		{
			get
			{
				double width = Worksheet.ColumnWidth(Column);
				for (int column = Column + 1; column <= Column2; column++)
				{
					if (Worksheet.ColumnWidth(column) != width)
					{
						return null;
					}
				}
				return width;
			}
			set
			{
				for (int column = Column; column <= Column2; column++)
				{
					Worksheet.SetColumnWidth(column, Convert.ToDouble((object)value));
				}
			}
		}

		/// <summary>
		/// The height of the range's rows in points, or null when they differ; setting it sets the whole rows.
		/// </summary>
		public dynamic RowHeight
		{
			get
			{
				double height = Worksheet.RowHeight(Row);
				for (int row = Row + 1; row <= Row2; row++)
				{
					if (Worksheet.RowHeight(row) != height)
					{
						return null;
					}
				}
				return height;
			}
			set
			{
				for (int row = Row; row <= Row2; row++)
				{
					Worksheet.SetRowHeight(row, Convert.ToDouble((object)value));
				}
			}
		}

		/// <summary>
		/// Distance in points from the sheet's left edge.
		/// </summary>
		public double Left
		{
			get { return Worksheet.Left(Column); }
		}

		public double Top
		{
			get { return Worksheet.Top(Row); }
		}

		public double Width
		{
			get { return Worksheet.Left(Column2 + 1) - Worksheet.Left(Column); }
		}

		public double Height
		{
			get { return Worksheet.Top(Row2 + 1) - Worksheet.Top(Row); }
		}

		/// <summary>
		/// A protected sheet's cells cannot be edited (the in-memory Excel keeps every cell locked).
		/// </summary>
		public bool AllowEdit
		{
			get { return !Worksheet.ProtectContents; }
		}

		/// <summary>
		/// Selects the range, activating its sheet and book; the first cell becomes the active cell.
		/// </summary>
		public dynamic Select()
		{
			Worksheet.Select(this);
			return true;
		}

		/// <summary>
		/// Excel selects the cell and opens its Insert Function dialog; the in-memory Excel has no dialogs,
		/// so only the selection happens.
		/// </summary>
		public dynamic FunctionWizard()
		{
			return Select();
		}

		/// <summary>
		/// Calculates the range's formulas again (see Application.Evaluate).
		/// </summary>
		public void Calculate()
		{
			Application application = Application;
			Worksheet.EachCell(Row, Column, Row2, Column2, (row, column, cell) =>
			{
				// An array formula is calculated once, from its first cell.
				Range area = cell.ArrayArea;
				if (cell.Formula != null && (area == null || (area.Row == row && area.Column == column)))
				{
					application.Calculate(CellAt(row, column));
				}
			});
		}

		/// <summary>
		/// Goes through the cells row by row (through the rows or columns for Rows and Columns).
		/// </summary>
		public IEnumerator GetEnumerator()
		{
			int count = Count;
			for (int i = 1; i <= count; i++)
			{
				yield return At(i, null);
			}
		}

		private void ForEachCell(Action<int, int> action)
		{
			for (int row = Row; row <= Row2; row++)
			{
				for (int column = Column; column <= Column2; column++)
				{
					action(row, column);
				}
			}
		}

		/// <summary>
		/// A format of the cells (see Formats.Default for the keys), or null when they differ.
		/// </summary>
		internal object GetFormat(string key)
		{
			object first = Formats.Of(Worksheet.GetCell(Row, Column, false), key);
			bool same = true;
			ForEachCell((row, column) => same &= Equals(Formats.Of(Worksheet.GetCell(row, column, false), key), first));
			return same ? first : null;
		}

		internal void SetFormat(string key, object value)
		{
			ForEachCell((row, column) => Xl.SetFormat(Worksheet.GetCell(row, column, true), key, value));
		}

		/// <summary>
		/// The cells along one edge of the range.
		/// </summary>
		internal Range Edge(XlBordersIndex edge)
		{
			switch (edge)
			{
				case XlBordersIndex.xlEdgeTop:
					return new Range(Worksheet, Row, Column, Row, Column2);
				case XlBordersIndex.xlEdgeBottom:
					return new Range(Worksheet, Row2, Column, Row2, Column2);
				case XlBordersIndex.xlEdgeLeft:
					return new Range(Worksheet, Row, Column, Row2, Column);
			}
			return new Range(Worksheet, Row, Column2, Row2, Column2);
		}

		/// <summary>
		/// Offset[rows, columns]: the range moved by that many rows and columns.
		/// </summary>
		public class OffsetItems
		{
			private readonly Range range;

			internal OffsetItems(Range range)
			{
				this.range = range;
			}

			public Range this[object RowOffset, object ColumnOffset = null]
			{
				get { return range.get_Offset(RowOffset, ColumnOffset); }
			}
		}

		/// <summary>
		/// Resize[rows, columns]: see get_Resize.
		/// </summary>
		public class ResizeItems
		{
			private readonly Range range;

			internal ResizeItems(Range range)
			{
				this.range = range;
			}

			public Range this[object RowSize, object ColumnSize = null]
			{
				get { return range.get_Resize(RowSize, ColumnSize); }
			}
		}

		/// <summary>
		/// End[direction]: see get_End.
		/// </summary>
		public class EndItems
		{
			private readonly Range range;

			internal EndItems(Range range)
			{
				this.range = range;
			}

			public Range this[XlDirection Direction]
			{
				get { return range.get_End(Direction); }
			}
		}

		/// <summary>
		/// AddressLocal[rowAbsolute, columnAbsolute, style, external, relativeTo]: see get_Address.
		/// </summary>
		public class AddressItems
		{
			private readonly Range range;

			internal AddressItems(Range range)
			{
				this.range = range;
			}

			public string this[object RowAbsolute, object ColumnAbsolute = null, XlReferenceStyle ReferenceStyle = XlReferenceStyle.xlA1,
				object External = null, object RelativeTo = null]
			{
				get { return range.get_AddressLocal(RowAbsolute, ColumnAbsolute, ReferenceStyle, External, RelativeTo); }
			}
		}

		/// <summary>
		/// Range[cell1, cell2] of the Application or a Worksheet: an address ("B2", "$B$2:$D$9",
		/// "Sheet2!B2", "'[Book 1]My sheet'!B2", with or without a leading '='), a defined name, or the
		/// smallest range holding both given cells or ranges.
		/// </summary>
		public class References
		{
			private readonly Application application;
			private readonly Worksheet worksheet;

			internal References(Application application, Worksheet worksheet)
			{
				this.application = application;
				this.worksheet = worksheet;
			}

			public Range this[object Cell1, object Cell2 = null]
			{
				get { return application.GetRange(worksheet, Cell1, Cell2); }
			}
		}
	}

	/// <summary>
	/// A cell's comment.
	/// </summary>
	public class Comment
	{
		private string text;

		internal Comment(string text)
		{
			this.text = text;
		}

		/// <summary>
		/// The comment's text; given a text, it replaces the old one first.
		/// </summary>
		public string Text(object Text = null)
		{
			if (!Xl.IsMissing(Text))
			{
				text = Text.ToString();
			}
			return text;
		}
	}
}
