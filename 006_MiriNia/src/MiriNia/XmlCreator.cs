/*
 * Builds XML request files, plus one JSON portfolio file, from the state of the running Excel
 * instance: the active workbook, the selection, cell text and cell comments at fixed offsets from
 * a refresh cell. Each public entry point builds an element, usually with the Excel_Reference
 * header from GetCoreHeader plus a run name or report payload. It then passes that element to
 * WriteToIndir, which checks IfEngine.LaunchEngine, saves the file under the temp folder with a
 * type-prefixed random name and hands the name to IfEngine.moveFileToIndir. After a report file is
 * written and the engine check passes, UpdatingStatus overwrites the cell below the refresh cell
 * with a progress message. Workbook and worksheet refreshes gather every report found on the
 * sheets into one Workbook element and write a single file.
 */
#region

using Lantetix.Excel.Common.Utils;
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Text;
using System.Xml.Linq;
using log4net;
using Lantetix.Excel.Common;
using Lantetix.Excel.Functions;
using Lantetix.Excel.Common.View;
using MiriNia.Model;
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;
using Microsoft.Office.Interop.Excel;
using Lantetix.Excel.Common.Business;
using CommentWrapper = Lantetix.Excel.Common.Utils.CommentWrapper;

#endregion


namespace MiriNia
{
	internal static class XmlCreator
	{
		/// <summary>
		/// Element names used in the generated XML; changing a value changes that element's name in
		/// every document built here.
		/// </summary>
		private const string TG_EXCEL_REFERENCE = "Excel_Reference";
		private const string TG_HWND = "HWnd";
		private const string TG_EXCEL_VERSION = "Excel_Version";
		private const string TG_PATH = "path";
		private const string TG_FILE = "file";
		private const string TG_SHEET = "sheet";
		private const string TG_CELL = "cell";
		private const string TG_COL = "col";
		private const string TG_SET_TITLE = "SetTitle";
		private const string TG_TYPE_REQUEST = "typeRequest";
		private const string TG_DATE_FORMAT = "dateFormat";
		private const string TG_LIST_SEPARATOR = "OUTPUTLISTSEPARATOR";
		private const string TG_DECIMAL_SEPARATOR = "OUTPUTDECIMALSEPARATOR";

		private const string TG_COMMAND = "Command";
		private const string TG_RUN = "run";
		private const string TG_WORKBOOK = "Workbook";

		private const string TG_TIMESERIES = "timeseries";
		private const string TG_QUICKREPORT = "quickreport";

		private const string TG_EFCODE = "efcode";
		private const string TG_FIELDID = "fieldid";

		private const string TG_ROWS = "rows";
		private const string TG_ROW = "row";
		private const string TG_COLUMNS = "columns";
		private const string TG_COLUMN = "column";

		private const string TG_PERIOD = "period";
		private const string TG_REFRESH = "refresh";

		private const string TG_SET = "set";
		private const string TG_OPTIONS = "options";

		private const string TG_COMPANIES = "companies";

		/// <summary>
		/// Not an element name but a key looked up inside the options text by
		/// CommentWrapper.GetInt32Value in GetXml_QR.
		/// </summary>
		private const string FORMAT_REPORT = "Format Report";
		private const string TG_COMPANIESNAME = "CompaniesName";
		private const string TG_SYNC = "Sync";
		private const string TG_INTERACTIVE = "InteractiveMode";
		private const string TG_CODE_LOOKUP = "CodeLookUp";
		private const string TG_GENERATE_EFCODE = "GenerateEfCode";

		private const string TG_EDIT_TS = "editTS";
		private const string TG_EDIT_QR = "editQR";

		private const string TG_WIDE_COMPANY = "WideCompanyFmt";
		private const string TG_POST_MACRO = "POSTTREATMENTMACRO";
		private const string TG_TABLE = "Table";
		private const string TG_HEADER = "header";
		private const string TG_TIMEOUT = "timeout";
		private const string TG_INSTRUMENTTYPE = "instrumentType";

		private static readonly log4net.ILog Log =
			log4net.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType);

		/// <summary>
		/// Resolved once when the type is initialised; WriteToIndir saves every XML file here
		/// before handing its name on.
		/// </summary>
		private static readonly string LocalTempPath = Path.GetTempPath();

		/// <summary>
		/// Font colour UpdatingStatus applies to the status cell while a report is being refreshed
		/// or edited.
		/// </summary>
		public static readonly System.Drawing.Color COLOR_UPDATING = System.Drawing.Color.FromArgb(136, 196, 36);
		/// <summary>
		/// One shared generator for the five-digit number in file names produced by
		/// GetRandomMiddleName.
		/// </summary>
		private static System.Random Rand = new Random();

		/// <summary>
		/// Generate a temp xls file
		/// </summary>
		/// <returns>the full path for the temp xls</returns>
		static string GetTempFilePath()
		{
			// The name depends only on the window handle, e.g. Hwnd 4242 gives
			// "<temp>\4242-Sydatix.xls", so each Excel instance reuses one file.
			string path = Path.Combine(Path.GetTempPath(), string.Format("{0}-Sydatix.xls", FunctionsAddin.XLapp.Hwnd));
			try
			{
				FunctionsAddin.XLapp.Workbooks.Open(path);
			}
			catch
			{
				// Any failure to open, such as the file not existing yet, falls through to
				// creating and saving a fresh hidden workbook at the same path.
				CreateHiddenXls(path);
			}
			return path;
		}


		static void CreateHiddenXls(string path)
		{
			// Alerts are off during SaveAs so Excel does not stop on a confirmation prompt, such
			// as overwriting an existing file at the path.
			FunctionsAddin.XLapp.DisplayAlerts = false;
			_Workbook hidden = (_Workbook)FunctionsAddin.XLapp.Workbooks.Add();
			// The window is hidden before saving; Excel stores window visibility with the
			// workbook.
			hidden.Windows[1].Visible = false;
			hidden.SaveAs(path, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing, XlSaveAsAccessMode.xlNoChange, Type.Missing, Type.Missing, Type.Missing, Type.Missing, Type.Missing);
			FunctionsAddin.XLapp.DisplayAlerts = true;
		}

		/// <summary>
		/// With no cell, or no open workbook, a new workbook is created and its first sheet's A1
		/// becomes the reference cell, so the header always carries a path, file, sheet and cell.
		/// </summary>
		static XElement GetCoreHeader(Range cell, string myTypeRequest = "")
		{

			Workbook wbk;
			if (cell == null || FunctionsAddin.XLapp.Workbooks.Count == 0)//can be null if executer off cell selection
			{
				wbk = FunctionsAddin.XLapp.Workbooks.Add();
				cell = wbk.Worksheets[1].Range["A1"];
			}
			else
			{
				wbk = FunctionsAddin.XLapp.ActiveWorkbook; //the active workbook can be the personal.xlsb
			}

			// The engine is started here even when only a header is built; the return value is not
			// checked at this point.
			IfEngine.LaunchEngine();

			XElement headerXml = new XElement(TG_EXCEL_REFERENCE);
			headerXml.Add(new XElement(TG_HWND, FunctionsAddin.XLapp.Hwnd));
			headerXml.Add(new XElement(TG_EXCEL_VERSION, FunctionsAddin.XLapp.Version));
			headerXml.Add(new XElement(TG_PATH, new XCData(wbk.Path)));
			headerXml.Add(new XElement(TG_FILE, new XCData(wbk.Name)));
			headerXml.Add(new XElement(TG_SHEET, new XCData(cell.Worksheet.Name)));
			headerXml.Add(new XElement(TG_CELL, FunctionsAddin.RangeAddress(cell)));
			// Column is Excel's 1-based index, e.g. 3 for column C.
			headerXml.Add(new XElement(TG_COL, cell.Column));
			// The typeRequest element is omitted entirely when the argument is empty, which is the
			// default used by NewCommand callers such as CommandXml.
			if (myTypeRequest.IsNotEmpty())
				headerXml.Add(new XElement(TG_TYPE_REQUEST, myTypeRequest));

			// The date system and the "@" list separator are fixed; only the decimal separator
			// follows the user's Excel international settings, e.g. "," on many European locales.
			headerXml.Add(new XElement(TG_DATE_FORMAT, "XL1900"));
			headerXml.Add(new XElement(TG_LIST_SEPARATOR, "@"));

			headerXml.Add(new XElement(TG_DECIMAL_SEPARATOR, FunctionsAddin.XLapp.get_International(XlApplicationInternational.xlDecimalSeparator)));


			return headerXml;
		}

		/// <summary>
		/// Builds a Command element holding the header for the active cell and the run name; on any
		/// exception it logs and returns null, so callers that add to the result fail and fall into
		/// their own catch.
		/// </summary>
		static XElement NewCommand(string command, string myTypeRequest = "")
		{
			try
			{
				return new XElement(TG_COMMAND, GetCoreHeader(FunctionsAddin.GetActiveCell(), myTypeRequest),
						new XElement(TG_RUN, command));
			}
			catch (Exception e)
			{
				Log.Error("NewCommand", e);
			}
			return null;
		}

		/// <summary>
		/// Sends editTS as a "CD" command with options read from the refresh cell; unlike EditTS it
		/// neither sends instrument codes nor marks the status cell.
		/// </summary>
		internal static void CommandEditTS20(Range refreshCell)
		{
			try
			{
				TypeRequest typeRequest;
				XCData tsOptions = GetTSOptions(refreshCell, out typeRequest);

				// typeRequest is TS20 or TS21, as chosen by GetTSOptions from where the options
				// comment was found.
				WriteToIndir(new XElement(TG_COMMAND, GetCoreHeader(refreshCell, typeRequest.ToString()),
					new XElement(TG_RUN, TG_EDIT_TS),
					 new XElement(TG_OPTIONS, tsOptions)), "CD");
			}
			catch (Exception e)
			{
				Log.Error("CommandEditTS20", e);
			}
		}

		/// <summary>
		/// Same as CommandEditTS20 but for quick reports, with options and QR20/QR21 taken from
		/// GetQROptions.
		/// </summary>
		internal static void CommandEditQR20(Range refreshCell)
		{
			try
			{
				TypeRequest typeRequest;
				XCData qrOptions = GetQROptions(refreshCell, out typeRequest);

				WriteToIndir(new XElement(TG_COMMAND, GetCoreHeader(refreshCell, typeRequest.ToString()),
					new XElement(TG_RUN, TG_EDIT_QR),
					 new XElement(TG_OPTIONS, qrOptions)), "CD");
			}
			catch (Exception e)
			{
				Log.Error("CommandEditQR20", e);
			}
		}



		/// <summary>
		/// Instrument codes come from the cell right of the refresh cell: an empty cell yields its
		/// comment text, a formula pointing at a range yields that range's non-empty codes, and
		/// otherwise the row of cells starting there.
		/// </summary>
		static XCData GetDataTSCodes(Range refreshCell, TypeRequest myRequest)
		{
			List<string> codes = new List<string>();

			var read = refreshCell.Offset[0, 1];

			// Example: refresh cell C5 with D5 blank sends the trimmed comment of D5, or empty
			// text when D5 has no comment.
			if (string.IsNullOrWhiteSpace(read.Text))
			{
				return new XCData(GetComments(read));
			}


			Range range = FunctionsAddin.GetRangeFromFormula(read);

			if (range != null)
			{
				codes = GetInstrumentCodesFromRange(range);
			}
			else
			{
				int startRow = read.Row;
				int startColumn = read.Column;
				int endColumn = startColumn;

				// The neighbour is checked first because End(xlToRight) from a lone filled cell
				// would jump to the next filled block; with codes in D5:F5, endColumn becomes 6
				// and three codes are read.
				if (!string.IsNullOrWhiteSpace(read.Offset[0, 1].Text))
				{
					endColumn = read.End[XlDirection.xlToRight].Column;
				}

				Worksheet sheet = refreshCell.Worksheet;
				for (int c = startColumn; c <= endColumn; c++)
				{
					Range instrumentCell = sheet.Cells[startRow, c];
					// Displayed text is used, untrimmed, so number formatting affects the code
					// sent.
					codes.Add(instrumentCell.Text);
				}


			}
			// Codes are newline-separated inside a CDATA section.
			return new XCData(string.Join("\n", codes));
		}

		/// <summary>
		/// Returns trimmed, non-empty cell texts in Range.Cells order; on a COM error it logs and
		/// returns an empty list, dropping codes already read.
		/// </summary>
		static List<string> GetInstrumentCodesFromRange(Range range)
		{
			try
			{
				List<string> newList = new List<string>();
				foreach (Range cell in range.Cells)
				{
					string code = cell.Text.Trim();
					if (code.IsNotEmpty())
					{
						newList.Add(code);
					}

				}
				return newList;
			}
			catch (Exception e)
			{
				Log.Error("GetInstrumentCodesFromRange", e);
			}
			return new List<string>();
		}

		/// <summary>
		/// Pairs non-empty cells in enumeration order, row by row for a single area, as key then
		/// value; e.g. cells "Currency","EUR","Scale","1" give two key pairs, and an unpaired
		/// trailing key is dropped.
		/// </summary>
		static string GetExtentionOptionsFromCell(Range range)
		{
			try
			{
				StringBuilder sb = new StringBuilder();
				// The leading newline separates the appended pairs from the comment options they
				// are joined to in GetTSOptions and GetQROptions.
				sb.Append(Environment.NewLine);
				bool esIndex = true;
				string index = null;
				foreach (Range cell in range.Cells)
				{
					string str = cell.Text.Trim();
					if (str.IsNotEmpty())
					{
						if (esIndex)
						{
							index = str;
						}
						else
						{
							sb.Append(CommentWrapper.GetKeyPairString(index, str));
						}
						esIndex = !esIndex;
					}

				}
				return sb.ToString();
			}
			catch (Exception e)
			{
				Log.Error("GetExtentionOptionsFromCell", e);
			}
			return string.Empty;
		}



		/// <summary>
		/// Writes the JSON straight into the indir folder under a name such as
		/// "4821_Portfolio.json", using a four-digit number from 1000 to 9999.
		/// </summary>
		static void WriteJsonToIndir(string content)
		{
			// Nothing is written when the engine cannot be launched; the user gets a message
			// instead.
			if (!IfEngine.LaunchEngine())
			{
				new IfMessageBox().ShowMessage("Error : Engine not running", System.Windows.MessageBoxButton.OK, "", null, false, false);
				return;
			}

			Random random = new Random();
			try
			{

				string middle = random.Next(1000, 10000).ToString() + "_Portfolio.json";
				File.WriteAllText(Path.Combine(AppFolder.getFolder(AppFolder.folderTags.indir), middle), content);
			}
			catch (Exception e)
			{
				Log.Error("WriteJsonToIndir", e);
			}

		}

		/// <summary>
		/// Extension used by every XML request; type becomes the file name prefix, e.g. "CD", "TS",
		/// "QR", "WB", "CL" or "GN". Exceptions from saving propagate to the caller's catch.
		/// </summary>
		static void WriteToIndir(this XElement xElement, string type)
		{
			if (!IfEngine.LaunchEngine())
			{
				new IfMessageBox().ShowMessage("Error : Engine not running", System.Windows.MessageBoxButton.OK, "", null, false, false);
				return;
			}

			string middle = GetRandomMiddleName(type);


			// Declares UTF-8 so the file's encoding is stated explicitly in the document.
			XDocument xml = new XDocument(new XDeclaration("1.0", "UTF-8", null), xElement);
			xml.Save(Path.Combine(LocalTempPath, middle));

			// Only the bare file name is passed; at this point the file exists in LocalTempPath.
			IfEngine.moveFileToIndir(middle);

		}


		/// <summary>
		/// Resolves an identifier by priority: the text of the cell a formula refers to, else the
		/// cell's non-empty comment, else the cell's own displayed text.
		/// </summary>
		static string GetCellValue(Range range)
		{
			Range rangeFromFormula = FunctionsAddin.GetRangeFromFormula(range);
			if (rangeFromFormula != null)
			{
				string ret = rangeFromFormula.Text;
				return ret;
			}
			else
			{
				Comment comment = range.Comment;
				if (comment == null || comment.Text().IsEmpty())
				{
					return range.Text;
				}
				return comment.Text();

			}
		}

		/// <summary>
		/// Sends a bare command, with header and run name only, as a "CD" file.
		/// </summary>
		internal static void CommandXml(string Command)
		{
			WriteToIndir(NewCommand(Command), "CD");
		}

		/// <summary>
		/// Example: type "QR", machine "PC1", Hwnd 4242, random 17 gives "QR - PC1_4242_00017.xml";
		/// the upper bound is exclusive, so the number runs from 00000 to 99998.
		/// </summary>
		private static string GetRandomMiddleName(string type)
		{
			return string.Format("{0} - {1}_{2}_{3:00000}.xml", type, Environment.MachineName,
				FunctionsAddin.XLapp.Hwnd, Rand.Next(0, 99999));
		}

		/// <summary>
		/// Returns the fixed part of GetRandomMiddleName's output between the type prefix and the
		/// number, e.g. " - PC1_4242_".
		/// </summary>
		public static string GetRootMiddleName()
		{
			return string.Format(" - {0}_{1}_", Environment.MachineName, FunctionsAddin.XLapp.Hwnd);
		}

		/// <summary>
		/// Detects an optional two-row portfolio header at the top-left of the selection, with
		/// labels "Portfolio name" and "Currency" matched case-insensitively. When found it returns
		/// a one-object array holding the values to their right; otherwise it returns an empty
		/// array.
		/// </summary>
		static JArray GetHeaderPortfolio()
		{
			JArray headers = new JArray();
			Dictionary<string, string> headers2 = new Dictionary<string, string>();
			try
			{

				// Selection is not a Range when, for example, a shape is selected; the result then
				// stays empty.
				Range activeCell = FunctionsAddin.XLapp.Selection as Range;
				if (activeCell != null)
				{
					int startRow = activeCell.Row;
					int startColumn = activeCell.Column;


					Worksheet sheet = activeCell.Worksheet;
					Range Cell = sheet.Cells[startRow, startColumn];

					string name = Cell.Text;

					Cell = sheet.Cells[startRow + 1, startColumn];
					string currency = Cell.Text;



					if (name.EqualsIgnoreCase("Portfolio name") && currency.EqualsIgnoreCase("Currency"))

					{
						headers2.Add("portfolio_name", sheet.Cells[startRow, startColumn + 1].Text);
						headers2.Add("portfolio_currency", sheet.Cells[startRow + 1, startColumn + 1].Text);
						headers.Add(JObject.FromObject(headers2));
					}
				}
			}
			catch (Exception e)
			{
				Log.Error("GetColumnsPortfolio", e);
			}
			return headers;
		}

		/// <summary>
		/// Reads column titles from the selection's first row, or two rows lower when a portfolio
		/// header exists. Keys are "column" plus the absolute column number, e.g. selection B3:D10
		/// gives column2 to column4.
		/// </summary>
		static Dictionary<string, string> GetColumnsPortfolio(JArray headers)
		{
			Dictionary<string, string> columns = new Dictionary<string, string>();

			try
			{

				Range activeCell = FunctionsAddin.XLapp.Selection as Range;

				if (activeCell != null)
				{
					int startRow;

					if (headers.HasValues)
					{
						startRow = activeCell.Row + 2;

					}
					else
					{
						startRow = activeCell.Row;
					}

					int startColumn = activeCell.Column;
					int columnCount = activeCell.Columns.Count;
					Worksheet sheet = activeCell.Worksheet;


					// Converts the width into the last column index: start 2 with width 3 gives 4.
					columnCount = startColumn + columnCount - 1;

					for (int c = startColumn; c <= columnCount; c++)
					{
						Range instrumentCell = sheet.Cells[startRow, c];
						string column = instrumentCell.Text;

						// Empty titles and repeated titles are skipped, so only the first column
						// with a given title is kept.
						if (column != "" && !columns.ContainsValue(column))
						{
							columns.Add(TG_COLUMN + c.ToString(), column);
						}
					}

				}
			}
			catch (Exception e)
			{
				Log.Error("GetColumnsPortfolio", e);
			}

			return columns;
		}

		/// <summary>
		/// Data rows start one row below the column-title row and end at the selection's last row.
		/// E.g. for B3:D10 (8 rows) without a header: 4 to 4+8-2=10; with a header: 6 to 6+8-4=10.
		/// </summary>
		static JArray GetRowsPortfolio(JArray headers, Dictionary<string, string> columns)
		{
			JArray portfolioRows = new JArray();
			try
			{
				Dictionary<string, string> newRow;

				Range activeCell = FunctionsAddin.XLapp.Selection as Range;
				if (activeCell != null)
				{
					int startRow;

					if (headers.HasValues)
					{
						startRow = activeCell.Row + 3;

					}
					else
					{
						startRow = activeCell.Row + 1;

					}
					int startColumn = activeCell.Column;
					// The span is the number of collected titles counted from the selection's
					// first column. Every column in it must have a key in columns; a missing key
					// throws, and the catch returns the rows already built.
					int columnCount = columns.Count;
					int rowCount = activeCell.Rows.Count;
					int endRow;

					if (headers.HasValues)
					{
						endRow = startRow + rowCount - 4;

					}
					else
					{
						endRow = startRow + rowCount - 2;

					}

					columnCount = startColumn + columnCount - 1;

					Worksheet sheet = activeCell.Worksheet;

					for (int r = startRow; r <= endRow; r++)
					{
						newRow = new Dictionary<string, string>();
						for (int c = startColumn; c <= columnCount; c++)
						{
							Range instrumentCell = sheet.Cells[r, c];
							string cell = instrumentCell.Text;
							string key = columns[TG_COLUMN + c.ToString()];
							newRow.Add(key, cell);
						}

						// Each row becomes an object mapping column title to the cell's displayed
						// text.
						portfolioRows.Add(JObject.FromObject(newRow));
					}
				}
			}
			catch (Exception e)
			{
				Log.Error("GetRowsPortfolio", e);
			}
			return portfolioRows;
		}

		/// <summary>
		/// Collects the displayed text of every selected cell, empty ones included, newline-joined;
		/// on error a marker line is appended after whatever was read.
		/// </summary>
		static XCData GetSelectedValues()
		{
			List<string> codes = new List<string>();
			try
			{
				Range activeCell = FunctionsAddin.XLapp.Selection as Range;
				if (activeCell != null)
				{

					foreach (Range cell in activeCell.Cells)
					{
						codes.Add(cell.Text);
					}
				}
			}
			catch (Exception e)
			{
				Log.Error("GetSelectedValues", e);
				codes.Add("ERROR List!");
			}
			return new XCData(string.Join("\n", codes));
		}

		/// <summary>
		/// Options come from the refresh cell's comment (TS21). When that is blank, the comment
		/// three rows below is used and, if non-empty, the request becomes TS20. With neither, the
		/// request stays TS21 with empty options.
		/// </summary>
		static XCData GetTSOptions(Range refreshCell, out TypeRequest typeRequest)
		{
			typeRequest = TypeRequest.TS21;

			string comments = GetComments(refreshCell);
			if (string.IsNullOrWhiteSpace(comments))
			{
				comments = GetComments(refreshCell.Offset[3, 0]);
				if (comments.IsNotEmpty())
				{
					typeRequest = TypeRequest.TS20;
				}
			}

			Range range = FunctionsAddin.GetRangeFromFormula(refreshCell);
			if (range != null)
			{
				// When the refresh cell's formula refers to a range, key/value pairs read from
				// that range are appended to the comment options.
				comments = comments.Trim() + GetExtentionOptionsFromCell(range);
			}
			return new XCData(comments);
		}


		/// <summary>
		/// Same lookup as GetTSOptions but the fallback comment is two rows below, with QR21 and
		/// QR20 as the request types.
		/// </summary>
		static XCData GetQROptions(Range refreshCell, out TypeRequest typeRequest)
		{
			typeRequest = TypeRequest.QR21;
			string comments = GetComments(refreshCell);
			if (string.IsNullOrWhiteSpace(comments))
			{
				comments = GetComments(refreshCell.Offset[2, 0]);
				if (comments.IsNotEmpty())
				{
					typeRequest = TypeRequest.QR20;
				}
			}

			Range range = FunctionsAddin.GetRangeFromFormula(refreshCell);
			if (range != null)
			{
				comments = comments.Trim() + GetExtentionOptionsFromCell(range);
			}
			return new XCData(comments);
		}


		/// <summary>
		/// Reads the report rows downwards from the given cell, optionally with their periods
		/// </summary>
		/// <returns></returns>
		static XElement GetRowsQR(Range range, string tagId, bool getPeriod = false)
		{
			XElement newRows = new XElement(TG_ROWS);

			try
			{
				//can be null if an error operation
				if (range == null || (string.IsNullOrWhiteSpace(range.Text) && (range.Comment == null || string.IsNullOrWhiteSpace(range.Comment.Text()))))
				{
					// A single empty row is emitted so the rows element is never empty, even for a
					// null or blank start cell.
					newRows.Add(new XElement(TG_ROW, ""));
					return newRows;
				}

				int startColumn = range.Column;
				int startRow = range.Row;
				int endRow = startRow;

				// Same neighbour check as for columns: with ids in B6:B10, endRow becomes 10 and
				// five rows are read.
				if (!string.IsNullOrWhiteSpace(range.Offset[1, 0].Text))
				{
					endRow = range.End[XlDirection.xlDown].Row;
				}


				Worksheet sheet = range.Worksheet;

				for (int r = startRow; r <= endRow; r++)
				{
					Range instrumentCell = sheet.Cells[r, startColumn];
					XElement rowElement = new XElement(TG_ROW, new XElement(tagId, GetCellValue(instrumentCell)));

					if (getPeriod)
					{
						// The period is the displayed text of the cell right of the id.
						Range periodCell = instrumentCell.Offset[0, 1];
						rowElement.Add(new XElement(TG_PERIOD, periodCell.Text));

						string formula2 = GetComments(periodCell);
						// A refresh element always follows the period; it carries the period
						// cell's comment only when that cell is not a formula reference, and is
						// empty otherwise.
						if (formula2.IsNotEmpty() && FunctionsAddin.GetRangeFromFormula(periodCell) == null)
						{
							rowElement.Add(new XElement(TG_REFRESH, new XCData(formula2)));
						}
						else
						{
							rowElement.Add(new XElement(TG_REFRESH, ""));
						}
					}
					newRows.Add(rowElement);
				}
			}
			catch (Exception e)
			{
				// Failures are logged as warnings, and the rows read before the error are still
				// returned.
				Log.Warn("GetRowsSimpleQR", e);
			}

			return newRows;
		}

		/// <summary>
		/// Picks the first row cell and id tag by report format; e.g. format 1 with refresh cell C2
		/// starts at B6 (4 down, 1 left). Other values give the single empty placeholder row.
		/// </summary>
		static XElement GetGeneralQRrows(Range refreshCell, int formatReport)
		{
			switch (formatReport)
			{
				case 1:
					return GetRowsQR(refreshCell.Offset[4, -1], TG_EFCODE);
				case 2:
					return GetRowsQR(refreshCell.Offset[4, -1], TG_FIELDID);
				case 3:
					return GetRowsQR(refreshCell.Offset[3, -2], TG_FIELDID, true);
				case 100:
					return GetRowsQR(refreshCell.Offset[3, 0], TG_EFCODE);
				default:
					return GetRowsQR(null, "Unknown");
			}
		}

		/// <summary>
		/// Reads ids across from the start cell; monoCompany repeats the first cell's value in
		/// every column, e.g. C4 "X", D4 "Y", E4 "Z" give three columns all carrying "X".
		/// </summary>
		static XElement GetColumnsQR(Range range, string tagId, bool getPeriod = true, bool monoCompany = false)
		{
			XElement newColumns = new XElement(TG_COLUMNS);

			try
			{
				//can be null if an error operation
				if (range == null || (string.IsNullOrWhiteSpace(range.Text) && (range.Comment == null || string.IsNullOrWhiteSpace(range.Comment.Text()))))
				{
					newColumns.Add(new XElement(TG_COLUMN, ""));
					return newColumns;
				}

				int startRow = range.Row;
				int startColumn = range.Column;
				int endColumn = startColumn;
				string prevCompany = null;

				if (!string.IsNullOrWhiteSpace(range.Offset[0, 1].Text))
				{
					endColumn = range.End[XlDirection.xlToRight].Column;
				}


				Worksheet sheet = range.Worksheet;

				for (int c = startColumn; c <= endColumn; c++)
				{
					Range fieldCell = sheet.Cells[startRow, c];

					string fieldEfCode = GetCellValue(fieldCell);

					if (monoCompany)
					{
						if (prevCompany.IsEmpty())
						{
							prevCompany = fieldEfCode;
						}
						else
						{
							fieldEfCode = prevCompany;
						}
					}

					XElement columnElement = new XElement(TG_COLUMN, new XElement(tagId,
						fieldEfCode
						));

					if (getPeriod)
					{
						// The period sits in the cell directly below each field cell, and its
						// comment feeds refresh under the same rule as for rows.
						Range periodTop = fieldCell.Offset[1, 0];
						columnElement.Add(new XElement(TG_PERIOD, periodTop.Text));

						string formula = GetComments(periodTop);
						if (formula.IsNotEmpty() && FunctionsAddin.GetRangeFromFormula(periodTop) == null)
						{
							columnElement.Add(new XElement(TG_REFRESH, new XCData(formula)));
						}
						else
						{
							columnElement.Add(new XElement(TG_REFRESH, ""));
						}
					}
					newColumns.Add(columnElement);
				}
			}
			catch (Exception e)
			{
				Log.Warn("GetRowsSimpleQR", e);
			}
			return newColumns;
		}

		/// <summary>
		/// Picks the first column cell and options per format; e.g. format 100 with refresh cell C2
		/// starts at E3 (1 down, 2 right). Format 2 repeats the first company, and format 3 reads
		/// no period row.
		/// </summary>
		static XElement GetQRcolumns(Range refreshCell, int formatReport)
		{
			switch (formatReport)
			{
				case 1:
					return GetColumnsQR(refreshCell.Offset[2, 0], TG_FIELDID);
				case 2:
					return GetColumnsQR(refreshCell.Offset[2, 0], TG_EFCODE, true, true);
				case 3:
					return GetColumnsQR(refreshCell.Offset[2, 0], TG_EFCODE, false);
				case 100:
					return GetColumnsQR(refreshCell.Offset[1, 2], TG_FIELDID);
				default:
					return GetColumnsQR(null, "Unknown");
			}
		}

		/// <summary>
		/// Returns trimmed comment text, or an empty string when there is no comment, so callers
		/// can trim or test the result without a null check.
		/// </summary>
		static string GetComments(Range range)
		{
			Comment comment = range.Comment;
			if (comment == null || comment.Text().IsEmpty())
			{
				return string.Empty;
			}

			return range.Comment.Text().Trim();
		}



		/// <summary>
		/// Options are read first because their type request goes into the header. The document is:
		/// root tag, header with optional post macro and timeout, set with companies, then options.
		/// </summary>
		static XElement GetXml_TS(Range refreshCell, string tagName, string postMacro, int timeout)
		{

			TypeRequest myTypeRequest;
			XCData options = GetTSOptions(refreshCell, out myTypeRequest);

			XCData instruments = GetDataTSCodes(refreshCell, myTypeRequest);

			XElement headerMid = GetCoreHeader(refreshCell, myTypeRequest.ToString());
			if (postMacro.IsNotEmpty())
			{
				headerMid.Add(new XElement(TG_POST_MACRO, postMacro));
			}
			// A timeout of zero or less, the default, omits the element.
			if (timeout > 0)
			{
				headerMid.Add(new XElement(TG_TIMEOUT, timeout));
			}

			XElement xml = new XElement(tagName, headerMid,
				new XElement(TG_SET, new XElement(TG_COMPANIES, instruments)),
				new XElement(TG_OPTIONS, options));

			return xml;
		}

		static XElement GetXml_QR(Range refreshCell, string tagName, string postMacro, out bool update, int timeout)
		{
			TypeRequest requestFormat;
			XCData otionsCData = GetQROptions(refreshCell, out requestFormat);

			//ByDefault Format Excel.
			int? formatReport = CommentWrapper.GetInt32Value(otionsCData.Value, FORMAT_REPORT);
			// Options without a Format Report value take 100, as the engine reads them.
			if (!formatReport.HasValue)
				formatReport = 100;

			// Row and column positions both depend on the format read from the options, so options
			// must be parsed before either is read.
			XElement row = GetGeneralQRrows(refreshCell, formatReport.Value);
			XElement firstColumn = GetQRcolumns(refreshCell, formatReport.Value);

			XElement headerMid = GetCoreHeader(refreshCell, requestFormat.ToString());


			if (postMacro.IsNotEmpty()) headerMid.Add(new XElement(TG_POST_MACRO, postMacro));
			if (timeout > 0) headerMid.Add(new XElement(TG_TIMEOUT, timeout));

			XElement xml = new XElement(tagName, headerMid,
				new XElement(TG_SET,
						row,
						firstColumn
					), new XElement(TG_OPTIONS, otionsCData));

			// QR20 requests report update false, so callers leave the status cell untouched for
			// them.
			update = requestFormat != TypeRequest.QR20;
			return xml;
		}


		/// <summary>
		/// Marks the cell one row below the refresh cell: its current text is stored as the cell
		/// comment before being replaced with a bold, coloured progress message.
		/// </summary>
		public static void UpdatingStatus(Range refreshCell, string tagName)
		{
			Range restore = refreshCell.Offset[1, 0];

			restore.SetComment(restore.Text as string);
			restore.Value = GetUpdateMessage(tagName);
			restore.Font.Bold = true;
			restore.Font.Color = COLOR_UPDATING;
		}

		private static string GetUpdateMessage(string tagName)
		{
			// Example: "editTS" and "editQR" give the editing message; "timeseries", "quickreport"
			// and the message text passed by RefreshSheets give the updating one.
			if (tagName.StartsWith("edit"))
			{
				return "Editing Report In Progress ...";
			}
			else
			{
				return "Updating Report In Progress ...";
			}
		}

		/// <summary>
		/// The header must be read first because its presence shifts the rows used for titles and
		/// data. Output shape: {"format":"xlEngineJob","portfolio":{"header":[...],"rows":[...]}}.
		/// </summary>
		internal static void CreatePortfolioList(string function, string myRequest)
		{
			try
			{
				JArray header = GetHeaderPortfolio();
				Dictionary<string, string> columns = GetColumnsPortfolio(header);
				JArray portfolioRows = GetRowsPortfolio(header, columns);

				Dictionary<string, object> json = new Dictionary<string, object>
				{
					{ "format", "xlEngineJob" },
				};

				var portfolio = new Dictionary<string, object>
				{
					{ TG_HEADER, header },
					{ TG_ROWS, portfolioRows }
				};

				json.Add("portfolio", portfolio);
				string result = JsonConvert.SerializeObject(JObject.FromObject(json));
				WriteJsonToIndir(result);
			}
			catch (Exception e)
			{
				Log.Error("CreatePortfolioList(" + function + ")", e);
			}
		}

		internal static void ShowNewWizard(string newWizard, bool fromRibbon, string myTypeRequest = "")
		{
			try
			{
				XElement xml = NewCommand(newWizard, myTypeRequest);

				// Wizards not launched from the ribbon also receive the selected cells' text as
				// companies.
				if (!fromRibbon)
				{
					xml.Add(new XElement(TG_COMPANIES, GetSelectedValues()));
				}

				WriteToIndir(xml, "CD");
			}
			catch (Exception e)
			{
				Log.Error("ShowNewWizard(" + newWizard + ")", e);
			}
		}

		/// <summary>
		/// Writes a "TS" file, then marks the status cell only when the engine check passes again.
		/// </summary>
		private static void WriteTS(Range refreshCell, string tagName, string postMacro = null, int timeout = 0)
		{
			try
			{

				WriteToIndir(GetXml_TS(refreshCell, tagName, postMacro, timeout), "TS");
				if (IfEngine.LaunchEngine())
					UpdatingStatus(refreshCell, tagName);
			}
			catch (Exception e)
			{
				Log.Error("WriteTS", e);
			}

		}

		internal static void EditTS(Range refreshCell)
		{
			WriteTS(refreshCell, TG_EDIT_TS);
		}

		internal static void RefreshTS(Range refreshCell, object postMacro = null, int timeout = 0)
		{
			// Protected sheets are refused up front because UpdatingStatus writes into the sheet;
			// a null postMacro becomes empty text, which GetXml_TS omits.
			if (refreshCell != null && refreshCell.Worksheet.ProtectContents)
			{
				ShowMessageSheetPretected(refreshCell.Worksheet.Name);
				return;
			}
			WriteTS(refreshCell, TG_TIMESERIES, postMacro != null ? postMacro.ToString() : string.Empty, timeout);
		}

		private static void WriteQR(Range refreshCell, string tagName, string postMacro = null, int timeout = 0)
		{
			try
			{
				bool update;
				XElement xml = GetXml_QR(refreshCell, tagName, postMacro, out update, timeout);

				// Status marking additionally depends on update, so QR20 reports keep their cell
				// contents.
				WriteToIndir(xml, "QR");
				if (update && IfEngine.LaunchEngine())
				{
					UpdatingStatus(refreshCell, tagName);
				}

			}
			catch (Exception e)
			{
				Log.Error("WriteQR(" + tagName + ")", e);
			}

		}


		internal static void EditQR(Range refreshCell)
		{
			WriteQR(refreshCell, TG_EDIT_QR);
		}

		internal static void RefreshQR(Range refreshCell, object postMacro = null, int timeout = 0)
		{
			// Same protection check as RefreshTS, then a quickreport request written as a "QR"
			// file.
			if (refreshCell != null && refreshCell.Worksheet.ProtectContents)
			{
				ShowMessageSheetPretected(refreshCell.Worksheet.Name);
				return;
			}
			WriteQR(refreshCell, TG_QUICKREPORT, postMacro != null ? postMacro.ToString() : string.Empty, timeout);

		}

		internal static void QuickLookup(Range cell, bool sync = false, bool interactiveCL = true, string postMacroName = "", int timeout = 0, string instrumentType = "All")
		{
			try
			{
				// Code lookups are written with the "CL" prefix.
				WriteToIndir(CodeLookup(TG_CODE_LOOKUP, cell, sync, interactiveCL, postMacroName, timeout, instrumentType), "CL");
			}
			catch (Exception e)
			{
				Log.Error("QuickLookup", e);
			}
		}

		internal static void AdvancedLookup()
		{
			try
			{

				// Uses the active cell, asynchronous and interactive, written with the "GN"
				// prefix.
				WriteToIndir(CodeLookup(TG_GENERATE_EFCODE, FunctionsAddin.GetActiveCell(), false, true), "GN");
			}
			catch (Exception e)
			{
				Log.Error("AdvancedLookup", e);
			}
		}

		/// <summary>
		/// Unlike report requests, every option element is written here even when empty or zero;
		/// the selected cells' text becomes CompaniesName.
		/// </summary>
		private static XElement CodeLookup(string rootName, Range cell, bool sync = false, bool interactiveCL = true, string postMarco = "", int timeout = 0, string instrumentType = "All")
		{
			XElement listOptions = new XElement(TG_SET,
					new XElement(TG_COMPANIESNAME, GetSelectedValues()),
					new XElement(TG_SYNC, sync),
					new XElement(TG_POST_MACRO, postMarco),
					new XElement(TG_INTERACTIVE, interactiveCL),
					new XElement(TG_TIMEOUT, timeout),
					new XElement(TG_INSTRUMENTTYPE, instrumentType)
				);

			return new XElement(rootName, GetCoreHeader(cell), listOptions);
		}


		/// <summary>
		/// Scans form-control shapes on each sheet: OnAction containing "REFRESHACTIVEQR" adds a
		/// quick report and "_UPDATETS" adds a time series, each built from the cell under the
		/// shape's top-left corner. All go into one Workbook element.
		/// </summary>
		private static void RefreshSheets(List<Worksheet> workSheets, string postMacro, int timeout)
		{
			try
			{
				XElement command = new XElement(TG_WORKBOOK);
				List<Range> rangeToUpdate = new List<Range>();
				foreach (Worksheet sheet in workSheets)
				{
					{
						// A failure on one sheet is logged and the scan continues; elements added
						// from that sheet before the failure are kept.
						try
						{
							foreach (Shape shape in sheet.Shapes)
							{
								if (shape.Type == Microsoft.Office.Core.MsoShapeType.msoFormControl)
								{
									// The QR test comes first, so an action name containing both
									// markers is treated as a quick report.
									if (shape.OnAction.ContainsIgnoreCase("REFRESHACTIVEQR"))
									{
										bool update;
										XElement xml = GetXml_QR(shape.TopLeftCell, TG_QUICKREPORT, postMacro, out update, timeout);
										command.Add(xml);
										if (update) rangeToUpdate.Add(shape.TopLeftCell);

									}
									else if (shape.OnAction.ContainsIgnoreCase("_UPDATETS"))
									{
										XElement xml = GetXml_TS(shape.TopLeftCell, TG_TIMESERIES, postMacro, timeout);
										command.Add(xml);
										rangeToUpdate.Add(shape.TopLeftCell);
									}
								}
							}
						}
						catch (Exception ex)
						{
							Log.Error("RefreshSheets: " + sheet.Name, ex);
						}

					}
				}


				// The Workbook element is written even when no matching shapes were found.
				WriteToIndir(command, "WB");

				if (IfEngine.LaunchEngine())
					rangeToUpdate.ForEach(rng => XmlCreator.UpdatingStatus(rng, "Updating Report In Progress ..."));


			}
			catch (Exception e)
			{
				Log.Error("RefreshSheets", e);
				new IfMessageBox().ShowMessage("RefreshSheets: " + e.Message, System.Windows.MessageBoxButton.OK, "", null, false, false);
			}
		}


		internal static void RefreshWorksheet(string postMacro = "", int timeout = 0)
		{
			// A protected active sheet stops the refresh with a message and writes nothing.
			if (FunctionsAddin.ActiveWorksheet.ProtectContents)
			{
				ShowMessageSheetPretected(FunctionsAddin.ActiveWorksheet.Name);
				return;
			}
			List<Worksheet> sheets = new List<Worksheet> { FunctionsAddin.ActiveWorksheet };
			RefreshSheets(sheets, postMacro, timeout);
		}

		internal static void RefreshWorkbook(string postMacro = "", int timeout = 0)
		{
			Workbook wborbook = FunctionsAddin.ActiveWorkbook;
			List<Worksheet> unprotectedSheets = new List<Worksheet>();

			// Protected sheets are skipped without a message; when every sheet is protected,
			// nothing is written.
			foreach (Worksheet sheet in wborbook.Worksheets)
			{
				if (!sheet.ProtectContents)
				{
					unprotectedSheets.Add(sheet);
				}
			}
			if (unprotectedSheets.Any())
			{
				RefreshSheets(unprotectedSheets, postMacro, timeout);
			}



		}

		internal static void CheckForUpdate(Boolean fromStartup = false)
		{
			try
			{
				DateTime lastChekUpdate;
				// Only startup calls are throttled: a stored timestamp that parses and is less
				// than 24 hours old ends the call. A missing or unparsable value lets the check
				// run.
				if (fromStartup &&
					 DateTime.TryParseExact(RegEfFull.GetSettingValue("EfLastCheckUpdates"), "dd\\/MM\\/yyyy HH:mm:ss", System.Globalization.CultureInfo.InvariantCulture, System.Globalization.DateTimeStyles.None, out lastChekUpdate) &&
					Microsoft.VisualBasic.DateAndTime.DateDiff(Microsoft.VisualBasic.DateInterval.Hour, lastChekUpdate, DateTime.Now, Microsoft.VisualBasic.FirstDayOfWeek.Sunday, Microsoft.VisualBasic.FirstWeekOfYear.Jan1) < 24)   //If less than 24 hours since the last check dont update
					return;

				// The timestamp is stored before the command is sent, with escaped slashes so they
				// are written literally and match the parse pattern above.
				RegEfFull.SetSettingValue("EfLastCheckUpdates", DateTime.Now.ToString("dd\\/MM\\/yyyy HH:mm:ss"));

				WriteToIndir(NewCommand("CheckForUpdate"), "CD");
			}
			catch (Exception e)
			{
				Log.Error("CheckForUpdate", e);
			}
		}

		internal static void DownloadTable(string tableName)
		{
			try
			{
				XElement xml = NewCommand("DownloadTable");
				// The table name travels as the options text of a DownloadTable command.
				xml.Add(new XElement(TG_OPTIONS, tableName));
				WriteToIndir(xml, "CD");
			}
			catch (Exception e)
			{
				Log.Error("DownloadTable(" + tableName + ")", e);
			}
		}

		internal static void DownloadPG(bool setTitle = false)
		{
			try
			{
				XElement xml = NewCommand("DownloadUserPeerGroup");
				// The flag is written as "true" or "false" under a lower-case settitle element.
				xml.Add(new XElement("settitle", setTitle));
				WriteToIndir(xml, "CD");
			}
			catch (Exception e)
			{
				Log.Error("DownloadPG()", e);
			}
		}


		internal static void Xl_Download(string requestTable, string parameter1, string parameter2,
				Range outputCell, bool synchronous, string postMacro, bool displayTitle,
				int displayWide, bool interactive, int timeout)
		{
			try
			{
				// An empty first parameter is sent as "?". For PeerGroup, parameter1 goes into
				// companies and parameter2 becomes the options, e.g. ("PeerGroup", "GRP1", "2")
				// sends companies GRP1 and options 2.
				string parameter = parameter1.IsNotEmpty() ? parameter1 : "?";
				XElement headerMid = GetCoreHeader(outputCell);
				if (postMacro.IsNotEmpty()) headerMid.Add(new XElement(TG_POST_MACRO, postMacro));

				XElement command = new XElement(TG_COMMAND,
					new XElement(TG_RUN, "Download_Table"), headerMid);

				if (requestTable.EqualsIgnoreCase("PeerGroup"))
				{
					command.Add(new XElement(TG_COMPANIES, new XCData(parameter)));
					parameter = parameter2;
				}

				command.Add(new XElement(TG_TABLE, GetTableParameter(requestTable)));
				command.Add(new XElement(TG_OPTIONS, parameter));
				command.Add(new XElement(TG_SET_TITLE, displayTitle));
				command.Add(new XElement(TG_SYNC, synchronous));
				command.Add(new XElement(TG_INTERACTIVE, interactive));
				// Timeout is written only when positive; the title, sync, interactive and wide
				// flags are always written.
				if (timeout > 0) command.Add(new XElement(TG_TIMEOUT, timeout));
				command.Add(new XElement(TG_WIDE_COMPANY, displayWide));
				WriteToIndir(command, "CD");
			}
			catch (Exception e)
			{
				Log.Error("Xl_Download", e);
			}
		}

		private static string GetTableParameter(string requestTable)
		{
			// Matching is case-insensitive; "userlist" and "list" both map to UserList, and
			// unmatched names become "unknown".
			switch (requestTable.ToLower())
			{
				case "table":
					return TG_TABLE;
				case "userlist":
				case "list":
					return "UserList";
				case "constituant":
					return "Constituant";
				case "peergroup":

					return "PeerGroup";

				case "userlists":
					return "UserLists";
				default:
					return "unknown";
			}
		}

		private static void ShowMessageSheetPretected(string sheetName)
		{
			// Shared message for refreshes refused because the sheet has ProtectContents set.
			new IfMessageBox().ShowMessage("The worksheet '" + sheetName + "' is protected for modifications.", System.Windows.MessageBoxButton.OK, "", null, false, false);
		}
	}
}
