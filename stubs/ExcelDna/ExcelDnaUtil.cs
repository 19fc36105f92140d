// Stand-in for Excel-DNA's ExcelDna.Integration (not served by any registry): the add-in's entry
// points and its view of the host Excel.
using Microsoft.Office.Interop.Excel;

namespace ExcelDna.Integration
{
	/// <summary>
	/// A class of the add-in that the host calls once when it loads the add-in and once when it unloads it.
	/// </summary>
	public interface IExcelAddIn
	{
		void AutoOpen();

		void AutoClose();
	}

	public static class ExcelDnaUtil
	{
		/// <summary>
		/// The host's Excel; the host sets it before it loads the add-in.
		/// </summary>
		public static Application Application { get; set; }
	}
}
