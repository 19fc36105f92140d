/*
 * Pastes the parsed lines into the sheet as a seven-column block starting one column right of the
 * report anchor, and does nothing when there is no anchor.
 */
using System.Collections.Generic;
using ExcelDna.Integration;
using Microsoft.Office.Interop.Excel;


namespace MiriNia
{
    internal class HandlerGN : HandlerBase
    {
        public HandlerGN(string s, List<object> mylinesCol, Model.HeaderCSV headerCsv) : base(s, mylinesCol, headerCsv) {}

        public override void Handler()
        {
            if (this.ReportCellAnchor == null)
                return;

            GetInfosCSV();
            NbCols = 7;
            // The row count is one less than the list size, so five entries give four rows.
            NbLines = linesCol.Count - 1;

            SetReturnRange(2, NbLines, NbCols, false);

            this.RangeFill(this.ReportCellAnchor.Offset[0, 1], true);
        }
    }
}
