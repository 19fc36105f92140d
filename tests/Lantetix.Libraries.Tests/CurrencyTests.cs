using System.Linq;
using Lantetix.Excel.Common.Business;
using Lantetix.Excel.Common.Utils;
using Xunit;

namespace Lantetix.Libraries.Tests
{
	// CurrencyItem holds a WPF BitmapImage, so under Mono only the catalogue behind it (Currency) and
	// the resources it reads can run.
	public class CurrencyTests
	{
		[Fact]
		public void CatalogueStartsWithTheAliasesAndHoldsEachCodeOnce()
		{
			Currency.CreateListCurrency();
			var codes = Currency.currencies.Select(c => c.code).ToList();
			Assert.Equal(new[] { "REF", "LOC" }, codes.Take(2));
			Assert.Equal(codes.Count, codes.Distinct().Count());
			Assert.All(codes, c => Assert.Equal(c.ToUpper(), c));
			Assert.Equal("Australian Dollar", Currency.currencies.Single(c => c.code == "AUD").name);
		}

		[Fact]
		public void FormulaDictionaryIsReadFromTheResources()
		{
			Assert.Equal("[]", BitmapExtension.getResourcesFile("CustomFunctionsFormulaDictionary"));
		}
	}
}
