/*
 * Tests the add-in's logic that needs no web API, on the Excel instance AddIn's static constructor
 * opens. It covers advanced-parameter validation, the INFGET cache, array resizing for a caller
 * range, reading contribution fields, symbol types, header trimming, week-start dates and
 * quick-report XML. The tests share the add-in's static state and the active sheet, which the
 * assembly-wide setting keeps from running in parallel.
 */
using System.Collections.Generic;
using ExcelDna.Integration;
using Lantetix.Excel.Functions;
using MiriNia;
using Xunit;
using Excel = Microsoft.Office.Interop.Excel;

namespace MiriNia.Tests
{
	// The add-in's own rules that need no server, on the in-memory Excel as the add-in sees it.
	public class AddInRulesTests
	{
		static AddInRulesTests()
		{
			AddIn.Start();
		}

		/// <summary>
		/// Valid results get an "OK " prefix, so checks on normalised text and on error text can
		/// share one string.
		/// </summary>
		private static string Validate(string json, Constants.CacheItemCaller caller = Constants.CacheItemCaller.INFGET)
		{
			var result = new AdvancedParameters(json).ValidateAdvancedParameters(caller, false);
			return result.IsValid ? "OK " + result.Text : result.Text;
		}

		[Fact]
		public void AdvancedParametersAreCheckedAndNormalised()
		{
			// Each bad value has its own code: a word for backpadding gives 3030, a number for
			// property 3035, frequency Y 3034.
			Assert.StartsWith("#Err 3030", Validate("{\"backpadding\":\"two\"}"));
			Assert.StartsWith("#Err 3035", Validate("{\"property\":9}"));
			Assert.StartsWith("#Err 3034", Validate("{\"frequency\":\"Y\"}"));
			// Valid values come back rewritten: source FactSet becomes FDS, and 2024-03-01 becomes
			// 20240301.
			Assert.Contains("FDS", Validate("{\"source\":\"FactSet\"}"));
			Assert.Contains("20240301", Validate("{\"referencedate\":\"2024-03-01\"}"));
		}

		[Fact]
		public void InfGetAnswersFromTheCacheOnceAResultIsReceived()
		{
			var cache = FunctionsAddin.cacheInfGet;
			cache[CacheInfGet.GetKey("A1234BC", "PRICE", "{}")] = new CacheItem(Constants.CacheItemStatus.RECEIVED, new string[0], null, "42", Constants.CacheItemCaller.INFGET);
			// Both items carry a value, so only their status separates them: RECEIVED is served
			// and PENDING is not.
			cache[CacheInfGet.GetKey("B1234BC", "PRICE", "{}")] = new CacheItem(Constants.CacheItemStatus.PENDING, new string[0], null, "41", Constants.CacheItemCaller.INFGET);
			Assert.Equal("42", cache.GetInfGetValue("A1234BC", "PRICE", "{}", ""));
			Assert.NotEqual("41", cache.GetInfGetValue("B1234BC", "PRICE", "{}", ""));
		}

		[Fact]
		public void AnArrayLargerThanItsCallerIsReEnteredOverItsOwnSize()
		{
			var sheet = (Excel.Worksheet)FunctionsAddin.XLapp.ActiveWorkbook.Worksheets[1];
			// Manual calculation keeps Excel from recalculating D1 while the test sets formulas
			// and callers.
			FunctionsAddin.XLapp.Calculation = Excel.XlCalculation.xlCalculationManual;
			sheet.Range["D1"].Formula = "=MAKEARRAY()";
			var sheetId = ((ExcelReference)XlCall.Excel(XlCall.xlSheetId, "[" + FunctionsAddin.XLapp.ActiveWorkbook.Name + "]" + sheet.Name)).SheetId;
			// The caller is D1 alone (row 0, column 3), smaller than the 3x2 array, so Resize
			// returns the array unchanged and queues a macro that re-enters the formula over
			// D1:E3.
			XlCall.Caller = new ExcelReference(0, 0, 3, 3, sheetId);
			var array = new object[3, 2] { { 1.0, 2.0 }, { 3.0, 4.0 }, { 5.0, 6.0 } };
			Assert.Same(array, ArrayResizer.Resize(array));
			// Queued macros run only here, so the check below sees their effect.
			ExcelAsyncUtil.RunQueuedMacros();
			Assert.Equal("=MAKEARRAY()", sheet.Range["D1:E3"].FormulaArray);

			// Rows 0 to 2 and columns 3 to 4 are D1:E3, exactly the array's size.
			XlCall.Caller = new ExcelReference(0, 2, 3, 4, sheetId);   // already D1:E3
			ArrayResizer.Resize(array);
			sheet.Range["D1:E3"].ClearContents();
			// If a macro had been queued, it would refill the range just cleared, so an empty D1
			// proves none was.
			ExcelAsyncUtil.RunQueuedMacros();
			Assert.Null(sheet.Range["D1"].Value2);   // nothing was queued for a caller of the right size
			// Clearing Caller keeps later tests from seeing a stale caller.
			XlCall.Caller = null;
		}

		[Fact]
		public void ContributionTakesTheCellsOfARowRange()
		{
			var sheet = (Excel.Worksheet)FunctionsAddin.XLapp.ActiveWorkbook.Worksheets[1];
			sheet.Range["A8"].Value = "LAST";
			sheet.Range["B8"].Value = "BID";
			var sheetId = ((ExcelReference)XlCall.Excel(XlCall.xlSheetId, "[" + FunctionsAddin.XLapp.ActiveWorkbook.Name + "]" + sheet.Name)).SheetId;
			// Row index 7 is sheet row 8, and columns 0 to 1 are A and B, so the fields come out
			// in column order.
			var fields = Validator.getContributionList(new ExcelReference(7, 7, 0, 1, sheetId), false);
			Assert.Equal(new[] { "LAST", "BID" }, ((List<object>)fields).ConvertAll(f => f.ToString()));
		}

		[Fact]
		public void SymbolTypeTellsCompanyCodesAndRejectsNone()
		{
			Assert.Equal("CompanyCode", Functions.InfGetSymbolType("A1234BC", false));
			// With the second argument true, the answer is a code instead of a type name.
			Assert.Equal("1", Functions.InfGetSymbolType("A1234BC", true));
			Assert.Equal("#Err 3004 - Invalid code", Functions.InfGetSymbolType(null, false));
		}

		[Fact]
		public void MakeArrayAndResizeWithoutItsFormatSkipsTheHeaders()
		{
			var grid = new object[2, 2] { { "", "FY1" }, { "C1001EF", 4.5 } };
			// The first row and column are headers, so the 2x2 grid shrinks to the single value
			// 4.5.
			Assert.Equal(new object[1, 1] { { 4.5 } }, ResizeTestFunctions.MakeMixedArrayAndResize(2, 2, grid, ExcelMissing.Value));
		}

		[Fact]
		public void CurrentWeekStartIsTheMondayOfTheDatesWeek()
		{
			// 1 January 2024 is a Monday, and AddDays(6) gives the Sunday of that week, which maps
			// back to it.
			var monday = new System.DateTime(2024, 1, 1);
			Assert.Equal(monday, MiriNia.View.ViewController.GetDate("CWS", monday));
			Assert.Equal(monday, MiriNia.View.ViewController.GetDate("CWS", monday.AddDays(6)));
			Assert.Equal(monday.ToShortDateString(), MiriNia.View.ViewController.GetComposedDate("CWS", monday));
		}

		[Fact]
		public void AQuickReportWithoutItsFormatIsSentInTheDefaultLayout()
		{
			// A QR21 report (options in the refresh cell's comment) whose options name no format:
			// in the default layout its companies start three rows down, its fields one down and two right.
			Excel.Worksheet sheet = FunctionsAddin.ActiveWorksheet;
			sheet.Range["K2"].AddComment("Currency<EUR>");
			sheet.Range["K5"].Value2 = "C1001EF";
			sheet.Range["M3"].Value2 = "10021";
			// The method is static, so the target is null; reflection copies by-ref arguments back
			// into args, which is how args[3] is read after the call.
			var args = new object[] { sheet.Range["K2"], "QuickReport", "", null, 0 };
			var xml = (System.Xml.Linq.XElement)AddIn.Call(typeof(XmlCreator), null, "GetXml_QR", args);
			Assert.True((bool)args[3]);
			Assert.Contains("C1001EF", xml.ToString());
			Assert.Contains("10021", xml.ToString());
		}
	}
}
