/*
 * Extension methods let a Range call the common library's address and comment helpers, or read an
 * offset cell, directly on the range.
 */
using Lantetix.Excel.Common.Utils;
using Microsoft.Office.Interop.Excel;

namespace MiriNia
{
    public static class RangeExtension
    {
        public static string RangeAddress(this Range range)
        {
            return ExcelWrapper.RangeAddress(range);
        }

        /// <summary>
        /// Both offsets default to zero, so a call with no arguments returns the range at its own
        /// place.
        /// </summary>
        public static Range getOffset(this Range range, int RowOffset = 0, int ColumnOffset = 0)
        {
            return range.Offset[RowOffset, ColumnOffset];
        }

        public static void SetComment(this Range range, string text)
        {
            ExcelWrapper.SetComment(range, text);
        }

        /// <summary>
        /// Makes the same ExcelWrapper call as SetComment.
        /// </summary>
        public static void setComment(this Range range, string text)
        {
            ExcelWrapper.SetComment(range, text);
        }
    }
}
