using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Text;
using MiriNia.Model;
using Xunit;
using Excel = Microsoft.Office.Interop.Excel;

namespace MiriNia.Tests
{
	// The engine's answers read into the sheet. The macro GetNewCsv (HandlerBase.GetNewCsv) names a
	// WPF message box and cannot load: the handler it dispatches a file's type to is called here
	// as it calls it.
	public class EngineAnswerTests
	{
		static EngineAnswerTests()
		{
			AddIn.Start();
		}

		[Fact]
		public void GeneratedCodesAreWrittenBesideTheCellThatAskedForThem()
		{
			Excel.Workbook book = FunctionsAddin.XLapp.ActiveWorkbook;
			Excel.Worksheet sheet = FunctionsAddin.ActiveWorksheet;
			// As FenraLin's ClsGenerateEfCode.OutputWriteGN writes it.
			string csv = Path.Combine(Path.GetTempPath(), "GN" + XmlCreator.GetRootMiddleName() + "00001.csv");
			File.WriteAllText(csv, "#type#GN#path#" + book.Path + "#file#" + book.Name + "#sheet#" + sheet.Name + "#cell#$F$2#SETTILE#YES#\r\n"
				+ "EfCode@Name@ISIN@\r\n\"C1001EF\"@\"Lantetix Holdings plc\"@\"GB00LTX00017\"\r\n", Encoding.UTF8);
			var lines = (List<object>)AddIn.Call(typeof(HandlerBase), null, "ReadReturnTable", csv);
			File.Delete(csv);
			var header = new HeaderCSV((string)lines[0]);
			Assert.Equal(TypeCSV.GN, header.TypeCsv);

			new HandlerGN(csv, lines, header).Handler();
			Assert.Equal(new object[] { "EfCode", "Name", "ISIN", "C1001EF", "Lantetix Holdings plc", "GB00LTX00017" }, ((Array)sheet.Range["G2:I3"].Value2).Cast<object>());
		}
	}
}
