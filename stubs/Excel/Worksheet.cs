// Stand-in for Microsoft Excel's interop types (Microsoft.Office.Interop.Excel): a worksheet of the
// in-memory Excel, its cells, column widths and row heights, and its form buttons (Shapes).
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using Microsoft.Office.Core;

namespace Microsoft.Office.Interop.Excel
{
	public class Worksheet
	{
		private const double StandardWidth = 8.43;
		private const double StandardHeight = 15;

		// Cells by row * (MaxColumns + 1) + column; only cells that were written or formatted are here.
		private readonly Dictionary<long, Cell> cells = new Dictionary<long, Cell>();
		private readonly Dictionary<int, double> columnWidths = new Dictionary<int, double>();
		private readonly Dictionary<int, double> rowHeights = new Dictionary<int, double>();

		internal Worksheet(Workbook workbook, string name)
		{
			Workbook = workbook;
			Name = name;
			Shapes = new Shapes(this);
			ActiveCell = Selection = new Range(this, 1, 1, 1, 1);
		}

		internal Workbook Workbook { get; }

		internal Range ActiveCell { get; private set; }

		internal Range Selection { get; private set; }

		public string Name { get; set; }

		internal Application Application
		{
			get { return Workbook.Application; }
		}

		public dynamic Parent
		{
			get { return Workbook; }
		}

		public Range.References Range
		{
			get { return new Range.References(Application, this); }
		}

		public Range Cells
		{
			get { return new Range(this, 1, 1, Xl.MaxRows, Xl.MaxColumns); }
		}

		public Range Columns
		{
			get { return Cells.Columns; }
		}

		public Shapes Shapes { get; }

		/// <summary>
		/// Buttons(): the sheet's form buttons; Buttons(n or name): one of them.
		/// </summary>
		public dynamic Buttons(object Index = null)
		{
			Buttons buttons = new Buttons(Shapes);
			return Xl.IsMissing(Index) ? (object)buttons : buttons[Index];
		}

		public bool ProtectContents { get; private set; }

		/// <summary>
		/// Protects the cells: no cell can be edited any more (Range.AllowEdit).
		/// </summary>
		public void Protect()
		{
			ProtectContents = true;
		}

		internal Cell GetCell(int row, int column, bool create)
		{
			long key = (long)row * (Xl.MaxColumns + 1) + column;
			lock (cells)
			{
				if (!cells.TryGetValue(key, out Cell cell) && create)
				{
					cell = new Cell();
					cells[key] = cell;
				}
				return cell;
			}
		}

		/// <summary>
		/// Calls action for each kept cell inside the rows and columns given.
		/// </summary>
		internal void EachCell(int row1, int column1, int row2, int column2, Action<int, int, Cell> action)
		{
			KeyValuePair<long, Cell>[] kept;
			lock (cells)
			{
				kept = cells.ToArray();
			}
			foreach (KeyValuePair<long, Cell> pair in kept)
			{
				int row = (int)(pair.Key / (Xl.MaxColumns + 1));
				int column = (int)(pair.Key % (Xl.MaxColumns + 1));
				if (row >= row1 && row <= row2 && column >= column1 && column <= column2)
				{
					action(row, column, pair.Value);
				}
			}
		}

		internal double ColumnWidth(int column)
		{
			return columnWidths.TryGetValue(column, out double width) ? width : StandardWidth;
		}

		internal void SetColumnWidth(int column, double width)
		{
			if (width < 0 || width > 255)
			{
				throw Xl.Error();
			}
			columnWidths[column] = width;
		}

		internal double RowHeight(int row)
		{
			return rowHeights.TryGetValue(row, out double height) ? height : StandardHeight;
		}

		internal void SetRowHeight(int row, double height)
		{
			if (height < 0 || height > 409)
			{
				throw Xl.Error();
			}
			rowHeights[row] = height;
		}

		// A column w characters wide is w * 7 + 5 pixels (7-pixel digits of the standard font), 0 when
		// hidden; a pixel is 0.75 point.
		private double ColumnPoints(int column)
		{
			double width = ColumnWidth(column);
			return width <= 0 ? 0 : Math.Round(width * 7 + 5) * 0.75;
		}

		/// <summary>
		/// Points from the sheet's left edge to the column's left side.
		/// </summary>
		internal double Left(int column)
		{
			double left = 0;
			for (int c = 1; c < column; c++)
			{
				left += ColumnPoints(c);
			}
			return left;
		}

		internal double Top(int row)
		{
			return (row - 1) * StandardHeight + rowHeights.Where(pair => pair.Key < row).Sum(pair => pair.Value - StandardHeight);
		}

		/// <summary>
		/// The cell under a point given in points from the sheet's top left corner.
		/// </summary>
		internal Range CellAt(double left, double top)
		{
			int column = 1;
			for (double right = ColumnPoints(1); right <= left && column < Xl.MaxColumns; right += ColumnPoints(++column))
			{
			}
			int row = 1;
			for (double bottom = RowHeight(1); bottom <= top && row < Xl.MaxRows; bottom += RowHeight(++row))
			{
			}
			return new Range(this, row, column, row, column);
		}

		/// <summary>
		/// Makes the range the selection, its first cell the active cell, and this sheet and its book the
		/// active ones; Application.SheetSelectionChange is raised.
		/// </summary>
		internal void Select(Range range)
		{
			Application.Activate(Workbook);
			Workbook.ActiveWorksheet = this;
			Selection = range;
			ActiveCell = new Range(this, range.Row, range.Column, range.Row, range.Column);
			Application.OnSheetSelectionChange(this, range);
		}
	}

	/// <summary>
	/// The sheet's shapes: the in-memory Excel draws only form buttons.
	/// </summary>
	public class Shapes : IEnumerable
	{
		private readonly Worksheet worksheet;
		private int made;

		internal Shapes(Worksheet worksheet)
		{
			this.worksheet = worksheet;
		}

		internal List<Shape> Items { get; } = new List<Shape>();

		/// <summary>
		/// Puts a button with its top left corner at (Left, Top), in points; OLEFormat.Object is the Button.
		/// </summary>
		public Shape AddFormControl(XlFormControl Type, double Left, double Top, double Width, double Height)
		{
			Shape shape = new Shape(worksheet, Left, Top) { Name = "Button " + ++made };
			shape.OLEFormat = new OLEFormat(new Button(shape));
			Items.Add(shape);
			return shape;
		}

		public IEnumerator GetEnumerator()
		{
			return Items.ToArray().GetEnumerator();
		}
	}

	public class Shape
	{
		private readonly Worksheet worksheet;
		private readonly double left;
		private readonly double top;

		internal Shape(Worksheet worksheet, double left, double top)
		{
			this.worksheet = worksheet;
			this.left = left;
			this.top = top;
		}

		public string Name { get; set; }

		public MsoShapeType Type
		{
			get { return MsoShapeType.msoFormControl; }
		}

		/// <summary>
		/// The macro that a click runs ("" for none).
		/// </summary>
		public string OnAction { get; set; } = string.Empty;

		public OLEFormat OLEFormat { get; internal set; }

		/// <summary>
		/// The cell under the shape's top left corner.
		/// </summary>
		public Range TopLeftCell
		{
			get { return worksheet.CellAt(left, top); }
		}

		public void Delete()
		{
			worksheet.Shapes.Items.Remove(this);
		}
	}

	public class OLEFormat
	{
		internal OLEFormat(object control)
		{
			Object = control;
		}

		/// <summary>
		/// The control the shape draws.
		/// </summary>
		public dynamic Object { get; }
	}

	/// <summary>
	/// A form button: its caption, the caption's font, and the shape it is drawn as.
	/// </summary>
	public class Button
	{
		private readonly Shape shape;
		private readonly Dictionary<string, object> font = new Dictionary<string, object>();

		internal Button(Shape shape)
		{
			this.shape = shape;
			Text = shape.Name;
			Font = new Font(key => font.TryGetValue(key, out object value) ? value : Formats.Default("Font." + key), (key, value) => font[key] = value);
		}

		internal string Name
		{
			get { return shape.Name; }
		}

		public string Text { get; set; }

		public Font Font { get; }

		public Range TopLeftCell
		{
			get { return shape.TopLeftCell; }
		}

		public void Delete()
		{
			shape.Delete();
		}
	}

	/// <summary>
	/// The buttons of a sheet, in the order they were put.
	/// </summary>
	public class Buttons
	{
		private readonly List<Button> items;

		internal Buttons(Shapes shapes)
		{
			items = shapes.Items.Select(shape => (object)shape.OLEFormat.Object).OfType<Button>().ToList();
		}

		public int Count
		{
			get { return items.Count; }
		}

		public Button this[object Index]
		{
			get { return Xl.Item(items, Index, button => button.Name); }
		}
	}

	/// <summary>
	/// A point of a chart series; the in-memory Excel draws no charts, and the code only names the type.
	/// </summary>
	public class Point
	{
		private Point()
		{
		}
	}
}
