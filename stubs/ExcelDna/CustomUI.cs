// Stand-in for Excel-DNA's ExcelDna.Integration.CustomUI (not served by any registry): the ribbon and
// the custom task panes. Nothing is drawn: a task pane keeps its object model (title, size, dock
// position, visibility, the WinForms control it hosts) for the host and the add-in to read.
using Microsoft.Office.Interop.Excel;

namespace ExcelDna.Integration.CustomUI
{
	/// <summary>
	/// Base of the add-in's ribbon; the host calls the ribbon's callbacks by name.
	/// </summary>
	public class ExcelRibbon
	{
	}

	public interface IRibbonUI
	{
	}

	public interface IRibbonControl
	{
		string Id { get; }
	}

	public enum MsoCTPDockPosition
	{
		msoCTPDockPositionRight = 2
	}

	public enum MsoCTPDockPositionRestrict
	{
		msoCTPDockPositionRestrictNoChange = 1
	}

	public delegate void CustomTaskPaneEventHandler(CustomTaskPane customTaskPaneInst);

	public class CustomTaskPane
	{
		private bool visible;

		internal CustomTaskPane(object contentControl, string title)
		{
			ContentControl = contentControl;
			Title = title;
			Window = Application?.ActiveWorkbook?.Windows[1];
		}

		/// <summary>
		/// Raised when Visible changes.
		/// </summary>
		public event CustomTaskPaneEventHandler VisibleStateChange;

		public object ContentControl { get; }

		public string Title { get; }

		public Application Application
		{
			get { return ExcelDnaUtil.Application; }
		}

		/// <summary>
		/// The window the pane belongs to: the active workbook's window when the pane was made.
		/// </summary>
		public object Window { get; }

		public int Width { get; set; }

		public MsoCTPDockPosition DockPosition { get; set; }

		public MsoCTPDockPositionRestrict DockPositionRestrict { get; set; }

		public bool Visible
		{
			get { return visible; }
			set
			{
				if (visible != value)
				{
					visible = value;
					VisibleStateChange?.Invoke(this);
				}
			}
		}

		/// <summary>
		/// Removes the pane from its window, without raising VisibleStateChange.
		/// </summary>
		public void Delete()
		{
			visible = false;
		}
	}

	public static class CustomTaskPaneFactory
	{
		public static CustomTaskPane CreateCustomTaskPane(object userControl, string title)
		{
			return new CustomTaskPane(userControl, title);
		}
	}
}
