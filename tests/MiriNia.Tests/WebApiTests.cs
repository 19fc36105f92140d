using System;
using System.Collections.Generic;
using System.Linq;
using ExcelDna.Integration;
using Lantetix.Excel.Functions;
using MiriNia.Model;
using Xunit;
using static Lantetix.Excel.Functions.Constants;

namespace MiriNia.Tests
{
	// The worksheet functions against the web API stand-in, each through the add-in's own request
	// and parsing code. Companies are given by instrument code (LSE:LTX is C1001EF, PAR:AUR is
	// C1003EF): a plain code is converted only after asking IndexManager whether it names an
	// index, and IndexManager's Index holds a WPF image, which cannot load under Mono.
	[Collection("web API")]
	public class WorksheetFunctionTests
	{
		[Fact]
		public void InfGetGivesEachCompanysValueAndErrForAnUnknownField()
		{
			Assert.Equal(5090000000.0, AddIn.Await(() => Functions.InfGet("LSE:LTX", "SALES", "LASTY", ExcelMissing.Value)));
			Assert.Equal(13700000000.0, AddIn.Await(() => Functions.InfGet("PAR:AUR", "SALES", "LASTY", ExcelMissing.Value)));
			Assert.Equal("#Err 3010 - Invalid field_name [NOSUCH]", Functions.InfGet("LSE:LTX", "NOSUCH", "LASTY", ExcelMissing.Value));
		}

		[Fact]
		public void InfGetHistGivesADatedGridForARange()
		{
			// The worker asks IndexManager for a time series' URL: its request, with the body that
			// INFGETHIST validates, is made here and the answer put in the cache for INFGETHIST.
			Field price = FieldManager.getFieldById("PRICE");
			List<string> dates = Validator.ValidateDates("20240102", "20240110", false);
			string body = new AdvancedParameters(ExcelMissing.Value).ValidateAllParameters("PAR:AUR", dates[0], price, CacheItemCaller.INFGETHIST, "", dates).Text;
			string stream = ServerService.GetResultFromData(ServerService.DownloadData(ServerService.GetURLFromField(price, "") + "range", body), "INFGETHIST");
			FunctionsAddin.cacheInfArrays[CacheInfArrays.GetKey("PAR:AUR", "PRICE", body, dates)] = new CacheItem(CacheItemStatus.TERMINATED, null, null, stream, CacheItemCaller.INFGETHIST);

			var grid = (object[,])Functions.InfGetHist("PAR:AUR", "PRICE", "20240102", "20240110", ExcelMissing.Value);
			Assert.Equal(8, grid.GetLength(0));
			Assert.Equal(new object[] { "DATES", "PRICE", new DateTime(2024, 1, 2), 82.15, new DateTime(2024, 1, 10), 83.34 },
				new[] { grid[0, 0], grid[0, 1], grid[1, 0], grid[1, 1], grid[7, 0], grid[7, 1] });
		}

		[Fact]
		public void InfGetTableListsTheOfficersByRank()
		{
			var table = (object[,])AddIn.Await(() => Functions.InfGetTable("LSE:LTX", "OFFICERS", ExcelMissing.Value));
			Assert.Equal(new object[,] { { "Title", "Name" }, { "Chief Executive Officer", "Helen Marsh" }, { "Chief Financial Officer", "David Okafor" }, { "Chair", "Priya Raman" } }, table);
			table = (object[,])AddIn.Await(() => Functions.InfGetTable("LSE:LTX", "OFFICERS", "{\"orientation\":\"Horizontal\"}"));
			Assert.Equal(new object[,] { { "Title", "Chief Executive Officer", "Chief Financial Officer", "Chair" }, { "Name", "Helen Marsh", "David Okafor", "Priya Raman" } }, table);
		}

		[Fact]
		public void InfGetNameNamesAFieldByIdOrNameAndTheIndexListIsRead()
		{
			Assert.Equal("Net Sales", Functions.InfFieldName("SALES"));
			Assert.Equal("Net Sales", Functions.InfFieldName("Revenue"));
			// INFGETINDEXES lists IndexManager's indexes (WPF): the request that loads them.
			Assert.Equal(new[] { "LTXUK4 GB", "EUROTOP EU" }, new ServerService().GetListOfIndexList().Select(i => i.Name + " " + i.CountryCode));
		}
	}

	// The rules that the functions rest on.
	[Collection("web API")]
	public class RuleTests
	{
		private readonly WebApi web;

		public RuleTests(WebApi web)
		{
			this.web = web;
		}

		[Fact]
		public void AValueInMillionsIsRoundedToOneDecimal()
		{
			// FY0 net income of C1001EF: the mean of the estimates 590, 602 and 585 millions.
			Assert.Equal(592.3, AddIn.Await(() => Functions.InfGet("LSE:LTX", "NETINCOME", "FY0", "{\"scalefactor\":\"M\"}")));
		}

		[Fact]
		public void AnExplicitPeriodWinsOverTheDefaultOneAndABadOneIsRefused()
		{
			// The default period setting (HISTORICAL) adds LASTY, 2025.
			Assert.Equal(4820000000.0, AddIn.Await(() => Functions.InfGet("LSE:LTX", "SALES", "2024", ExcelMissing.Value)));
			Assert.Equal("#Err 3021 - Period : Invalid keyword 'NOPE'", Functions.InfGet("LSE:LTX", "SALES", "nope", ExcelMissing.Value));
		}

		[Fact]
		public void AnErrorReplyShowsAsErrNOrAsNAByTheUsersSetting()
		{
			Assert.Equal("#Err 3030 - AdvParam : Invalid parameter [scalefactor]", AddIn.Await(() => Functions.InfGet("LSE:LTX", "SALES", "LASTY", "{\"scalefactor\":\"X\"}")));
			web.Set("FmDisplayError", "NA");
			try
			{
				Assert.Equal(ExcelError.ExcelErrorNA, AddIn.Await(() => Functions.InfGet("LSE:LTX", "SALES", "LASTY", "{\"scalefactor\":\"Y\"}")));
			}
			finally
			{
				web.Set("FmDisplayError", "ERROR");
			}
		}

		[Fact]
		public void AnExpiredSessionShowsErr1001AndTheSavedLoginSignsInAgain()
		{
			Authenticate login = FunctionsAddin.myAuthenticate;
			bool SavedLogin() => (bool)AddIn.Call(typeof(Authenticate), login, "CheckSavedLogin", new object[] { null });
			string root = ROOT_URL;
			bool signedIn;
			try
			{
				// The second stand-in did not issue the add-in's token: it answers as for an expired one.
				string reply = ServerService.DownloadData(WebApi.Other + "/api/v1/company/", "{\"instrument\":\"C1001EF\",\"id\":\"SALES\",\"referenceperiod\":\"LASTY\"}");
				Assert.Equal("#Err 1001 - Session timeout : please refresh", ServerService.GetResultFromData(reply));
				Assert.True(login.IsNullToken());
				// A token with less than 30 s left counts as expired (the second stand-in's last 5 s).
				ROOT_URL = WebApi.Other;
				Assert.True(SavedLogin());
				Assert.False(login.CheckTokenLifeTime());
			}
			finally
			{
				// A new token comes from RequestToken, which cannot load (it names a WPF message
				// box): from its step that signs in again with the saved login.
				ROOT_URL = root;
				signedIn = SavedLogin();
			}
			Assert.True(signedIn && login.CheckTokenLifeTime());
		}
	}
}
