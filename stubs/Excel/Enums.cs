// Stand-in for Microsoft Excel's interop types (Microsoft.Office.Interop.Excel): the enumerations and
// constants that the suite's code names, with Excel's values.
namespace Microsoft.Office.Interop.Excel
{
	public enum XlCalculation
	{
		xlCalculationAutomatic = -4105,
		xlCalculationManual = -4135
	}

	public enum XlDirection
	{
		xlDown = -4121,
		xlToLeft = -4159,
		xlToRight = -4161,
		xlUp = -4162
	}

	/// <summary>
	/// Only the four outer edges are here; Excel's XlBordersIndex also has diagonals and inside
	/// lines (5, 6, 11, 12).
	/// </summary>
	public enum XlBordersIndex
	{
		xlEdgeLeft = 7,
		xlEdgeTop = 8,
		xlEdgeBottom = 9,
		xlEdgeRight = 10
	}

	public enum XlLineStyle
	{
		xlContinuous = 1
	}

	public enum XlBorderWeight
	{
		xlMedium = -4138
	}

	public enum XlColorIndex
	{
		xlColorIndexAutomatic = -4105,
		xlColorIndexNone = -4142
	}

	public enum XlRgbColor
	{
		rgbRed = 255,
		rgbWhite = 16777215
	}

	public enum XlReferenceStyle
	{
		xlA1 = 1
	}

	public enum XlFormControl
	{
		xlButtonControl = 0
	}

	public enum XlSaveAsAccessMode
	{
		xlNoChange = 1
	}

	public enum XlApplicationInternational
	{
		xlDecimalSeparator = 3,
		xlThousandsSeparator = 4,
		xlDateSeparator = 17,
		xlDateOrder = 32
	}

	public enum Constants
	{
		xlBoth = 1,
		xlCenter = -4108,
		xlLeft = -4131,
		xlNone = -4142
	}
}
