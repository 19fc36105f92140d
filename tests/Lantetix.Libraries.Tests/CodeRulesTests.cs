/*
 * Checks the instrument-code rules of IDPUtils and LantetixInstrument, the string extension
 * helpers and the key-value reading of CommentWrapper, each against fixed inputs with known
 * expected results.
 */
using Lantetix.Excel.Common.Business;
using Lantetix.Excel.Common.IDP;
using Lantetix.Excel.Common.Utils;
using Xunit;

namespace Lantetix.Libraries.Tests
{
	public class CodeRulesTests
	{
		[Fact]
		public void InstrumentInputIsReadAsGalsatoOrCompanyCode()
		{
			// A code with one dot is read as a Galsato key: status 1, with the key kept as given.
			var galsato = new LantetixInstrument("300814653.1");
			Assert.Equal(1, galsato.status);
			Assert.Equal("300814653.1", galsato.galsato_key);
			Assert.False(galsato.isValid()); // valid only once a feed is known

			// A company code is valid at once with status 3; its code ticker is the input and its
			// id ticker stays empty.
			var company = new LantetixInstrument("C1001");
			Assert.True(company.isValid());
			Assert.Equal(3, company.status);
			Assert.Equal("C1001", company.GetCodeTicker());
			Assert.Equal("", company.GetIdTicker());
		}

		[Theory]
		[InlineData("XETRA:SAP", true)]
		[InlineData("214:SAP", true)]
		[InlineData("0:SAP", false)]
		[InlineData("XETRA:", false)]
		[InlineData("SAP", false)]
		public void LantetixCodesNeedAFeedAndATicker(string code, bool expected)
		{
			// Before the colon, either a feed name or a numeric feed id passes, but feed id 0
			// fails, as do an empty ticker and text with no colon.
			Assert.Equal(expected, IDPUtils.IsLantetixCode(code));
		}

		[Theory]
		[InlineData("300814653.1", true)]
		[InlineData("DE.+IBEX.7", true)]
		[InlineData("a.b.c.d", false)]
		[InlineData("XETRA:SAP.DE", false)]
		public void GalsatoCodesHaveOneOrTwoDotsAndNoFeed(string code, bool expected)
		{
			// One dot (300814653.1) or two (DE.+IBEX.7) pass; three dots fail, and so does a feed
			// prefix with a colon.
			Assert.Equal(expected, IDPUtils.IsGalsatoCode(code));
		}

		[Theory]
		[InlineData("CONTRIB:MY.SYMBOL-1", true)]
		[InlineData("CONTRIB:lower", false)]
		[InlineData("A:B:C", false)]
		[InlineData("CONTRIB:ABCDEFGHIJKLMNOPQRSTUVWXYZ01234", false)]
		public void ContributionSymbolsAreUpperCaseAndShort(string code, bool expected)
		{
			// The symbol after the colon must be upper case and within a length limit: lower case
			// fails, a second colon fails, and the 31-character symbol is too long.
			Assert.Equal(expected, IDPUtils.IsSymbologyValid(code));
		}

		[Theory]
		[InlineData("US0378331005", true)]
		[InlineData("DE0007164600", true)]
		[InlineData("US0378331006", false)]
		[InlineData("US037833100A", false)]
		[InlineData("", false)]
		public void IsinCheckDigitFollowsLuhn(string isin, bool expected)
		{
			// The last character is a Luhn check digit, so changing it from 5 to 6 fails, a letter
			// in its place fails, and empty text fails.
			Assert.Equal(expected, IDPUtils.IsValidIsin(isin));
		}

		[Fact]
		public void TypeNamesMapToTypeIdsAndOptionsToAllOptionKinds()
		{
			// A known type name maps to a one-element list of its id, Option maps to four ids, and
			// an unknown name maps to the single id 0 rather than to an empty list.
			Assert.Equal(new[] { (int)IDPUtils.LantetixSymbolType.IDS_TYPE_FUTURES }, IDPUtils.GetLantetixTypeId("Futures Index"));
			Assert.Equal(4, IDPUtils.GetLantetixTypeId("Option").Count);
			Assert.Equal(new[] { 0 }, IDPUtils.GetLantetixTypeId("unknown"));
		}

		[Fact]
		public void StringHelpersCompareWithoutCaseAndCutText()
		{
			// Word starts count after a space but not after a dash, so Bank-Paris has no word
			// starting with par.
			Assert.True("Bank of Paris".AnyWordStartsWith("par"));
			Assert.False("Bank-Paris".AnyWordStartsWith("par"));
			// Two nulls are not treated as equal.
			Assert.False(((string)null).EqualsIgnoreCase(null));
			Assert.Equal("Hello world", "hELLO wORLD".FirstCharToUpper());
			Assert.Equal("EUR", "EUR/USD".GetUntil("/"));
			// GetUntil returns empty text when the text starts with the separator; RemoveAll drops
			// every occurrence, not just the first.
			Assert.Equal("", "/USD".GetUntil("/"));
			Assert.Equal("ab", "a-b-".RemoveAll("-"));
		}

		[Fact]
		public void CommentValuesAreReadByKeyAndTheLastRepeatWins()
		{
			// ROWS is written twice with a hand-written lower-case cols between them; reading
			// takes the last ROWS (5), finds cols under COLS regardless of case, and returns null
			// for an absent key.
			string comment = CommentWrapper.GetKeyPairString("ROWS", "3") + "cols : <7>" + CommentWrapper.GetKeyPairString("ROWS", "5");
			Assert.Equal(5, CommentWrapper.GetInt32Value(comment, "ROWS"));
			Assert.Equal("7", CommentWrapper.GetStringValue(comment, "COLS"));
			Assert.Null(CommentWrapper.GetInt32Value(comment, "MISSING"));
		}
	}
}
