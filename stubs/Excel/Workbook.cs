// Stand-in for Microsoft Excel's interop types (Microsoft.Office.Interop.Excel): a workbook of the
// in-memory Excel, its sheets, windows and defined names.
using System;
using System.Collections;
using System.Collections.Generic;

namespace Microsoft.Office.Interop.Excel
{
	public interface _Workbook
	{
		Windows Windows { get; }

		void SaveAs(object Filename = null, object FileFormat = null, object Password = null, object WriteResPassword = null,
			object ReadOnlyRecommended = null, object CreateBackup = null, XlSaveAsAccessMode AccessMode = XlSaveAsAccessMode.xlNoChange,
			object ConflictResolution = null, object AddToMru = null, object TextCodepage = null, object TextVisualLayout = null,
			object Local = null);
	}

	/// <summary>
	/// A workbook, held in memory only: it starts with one sheet, "Sheet1".
	/// </summary>
	public class Workbook : _Workbook
	{
		internal Workbook(Application application, string name, string path)
		{
			Application = application;
			Name = name;
			Path = path;
			Worksheets = new Sheets(this);
			Worksheets.Add();
		}

		public Application Application { get; }

		public string Name { get; private set; }

		/// <summary>
		/// The folder the book was opened from or saved to ("" until then).
		/// </summary>
		public string Path { get; private set; }

		public string FullName
		{
			get { return Path.Length == 0 ? Name : System.IO.Path.Combine(Path, Name); }
		}

		public Sheets Worksheets { get; }

		public Sheets Sheets
		{
			get { return Worksheets; }
		}

		internal Worksheet ActiveWorksheet { get; set; }

		public Windows Windows { get; } = new Windows();

		public Names Names { get; } = new Names();

		/// <summary>
		/// Gives the book the file's name and folder; the in-memory Excel writes no file.
		/// </summary>
		public void SaveAs(object Filename = null, object FileFormat = null, object Password = null, object WriteResPassword = null,
			object ReadOnlyRecommended = null, object CreateBackup = null, XlSaveAsAccessMode AccessMode = XlSaveAsAccessMode.xlNoChange,
			object ConflictResolution = null, object AddToMru = null, object TextCodepage = null, object TextVisualLayout = null,
			object Local = null)
		{
			if (!Xl.IsMissing(Filename))
			{
				string fullName = System.IO.Path.GetFullPath(Filename.ToString());
				Name = System.IO.Path.GetFileName(fullName);
				Path = System.IO.Path.GetDirectoryName(fullName);
			}
		}

		public void Close(object SaveChanges = null)
		{
			Application.Workbooks.Remove(this);
		}
	}

	/// <summary>
	/// The sheets of a book, by 1-based position or by name.
	/// </summary>
	public class Sheets : IEnumerable
	{
		private readonly Workbook workbook;
		private readonly List<Worksheet> items = new List<Worksheet>();
		private int made;

		internal Sheets(Workbook workbook)
		{
			this.workbook = workbook;
		}

		public int Count
		{
			get { return items.Count; }
		}

		public dynamic this[object Index]
		{
			get { return Xl.Item(items, Index, sheet => sheet.Name); }
		}

		/// <summary>
		/// Adds a sheet "SheetN" before the active sheet and makes it the active one.
		/// </summary>
		public dynamic Add()
		{
			Worksheet sheet = new Worksheet(workbook, "Sheet" + ++made);
			items.Insert(workbook.ActiveWorksheet == null ? items.Count : items.IndexOf(workbook.ActiveWorksheet), sheet);
			workbook.ActiveWorksheet = sheet;
			return sheet;
		}

		internal Worksheet Find(string name)
		{
			return items.Find(sheet => string.Equals(sheet.Name, name, StringComparison.OrdinalIgnoreCase));
		}

		public IEnumerator GetEnumerator()
		{
			return items.ToArray().GetEnumerator();
		}
	}

	/// <summary>
	/// The windows of a book: the in-memory Excel shows each book in one window.
	/// </summary>
	public class Windows
	{
		private readonly List<Window> items = new List<Window> { new Window() };

		internal Windows()
		{
		}

		public Window this[object Index]
		{
			get { return Xl.Item(items, Index, window => null); }
		}
	}

	public class Window
	{
		internal Window()
		{
		}

		public bool Visible { get; set; } = true;
	}

	/// <summary>
	/// The book's defined names.
	/// </summary>
	public class Names
	{
		private readonly List<Name> items = new List<Name>();

		internal Names()
		{
		}

		/// <summary>
		/// Defines a name (again) for a range, or for what a text "=..." refers to: "=Sheet1!$A$1",
		/// a constant such as "=5" or "=\"text\"", or a formula.
		/// </summary>
		public Name Add(object Name = null, object RefersTo = null)
		{
			string refersTo = RefersTo is Range range
				? "=" + Xl.QuoteName(range.Worksheet.Name) + "!" + range.get_Address()
				: Convert.ToString(RefersTo);
			items.RemoveAll(name => string.Equals(name.Text, Name.ToString(), StringComparison.OrdinalIgnoreCase));
			Name added = new Name(Name.ToString(), refersTo);
			items.Add(added);
			return added;
		}

		internal Name Find(string text)
		{
			return items.Find(name => string.Equals(name.Text, text, StringComparison.OrdinalIgnoreCase));
		}
	}

	public class Name
	{
		internal Name(string text, string refersTo)
		{
			Text = text;
			RefersTo = refersTo;
		}

		internal string Text { get; }

		public string RefersTo { get; }
	}
}
