// Stand-in for Excel-DNA (not served by any registry): namespaces that the add-in imports and uses
// nothing from, each with the one class it is known by, so that the imports resolve.
namespace ExcelDna.Integration.Rtd
{
	public abstract class ExcelRtdServer
	{
	}
}

namespace ExcelDna.IntelliSense
{
	public static class IntelliSenseServer
	{
	}
}
