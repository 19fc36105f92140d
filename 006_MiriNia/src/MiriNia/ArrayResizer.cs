using System;
using ExcelDna.Integration;
using log4net;
using Microsoft.Office.Interop.Excel;

namespace MiriNia
{
    /// <summary>
    /// Before dynamic arrays, a function's array shows only in the cells its formula was entered
    /// on: the formula is entered again, as an array formula over as many cells as the array has.
    /// </summary>
    public static class ArrayResizer
    {
        private static readonly ILog Log = LogManager.GetLogger(typeof(ArrayResizer));

        /// <summary>
        /// Returns the array; when the calling cells do not have its size, a macro re-enters the
        /// caller's formula over the right number of rows and columns once the calculation is over
        /// (Excel lets no function write to the sheet).
        /// </summary>
        public static object Resize(object[,] array)
        {
            ExcelReference caller = XlCall.Excel(XlCall.xlfCaller) as ExcelReference;
            if (caller == null)
            {
                return array;
            }
            int rows = array.GetLength(0);
            int columns = array.GetLength(1);
            if (caller.RowLast - caller.RowFirst + 1 == rows && caller.ColumnLast - caller.ColumnFirst + 1 == columns)
            {
                return array;
            }
            Range callerRange = Functions.ReferenceToRange(caller);
            if (callerRange != null)
            {
                ExcelAsyncUtil.QueueAsMacro(() => EnterArrayFormula(callerRange, rows, columns));
            }
            return array;
        }

        private static void EnterArrayFormula(Range callerRange, int rows, int columns)
        {
            try
            {
                using (new ExcelEchoOffHelper())
                using (new ExcelCalculationManualHelper())
                {
                    string formula = (string)callerRange.FormulaArray;
                    callerRange.ClearContents();
                    callerRange.Resize[rows, columns].FormulaArray = formula;
                }
            }
            catch (Exception e)
            {
                Log.Error("ArrayResizer", e);
            }
        }
    }
}
