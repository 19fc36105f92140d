/*
 * Writes an error message in red beside the report anchor, taking the text from the second entry
 * of the parsed lines. It does nothing when there is no anchor or when the source file's name
 * starts with an excluded two-letter prefix.
 */
using System;
using System.Collections.Generic;
using ExcelDna.Integration;
using Microsoft.Office.Interop.Excel;
using System.IO;


namespace MiriNia
{
    // Handles error responses by writing the message in red next to the report anchor
    internal class HandlerER : HandlerBase
    {
        private string ShorFileName;
        public HandlerER(string s, List<object> mylinesCol, Model.HeaderCSV headerCsv) : base(s, mylinesCol, headerCsv)
        {
            ShorFileName = Path.GetFileName(s);
        }
        public override void Handler()
        {
            if (ReportCellAnchor == null)
                return;

            string[] exc = new string[3] { "TS", "QR", "WB" };

            // Only the first two characters of the file name are compared, case-sensitively,
            // against each excluded prefix.
            for (var i = 0; i < exc.Length; ++i)
                if (ShorFileName.Substring(0, 2) == exc[i]) return;

            // Cells[1, 0] is relative to the anchor, so column 0 lands one column to its left.
            Range ReportAnchor = ReportCellAnchor.Cells[1, 0];
            ReportAnchor.Value = (string)linesCol[1];
            ReportAnchor.Font.Color = RGBtoInt(245, 75, 75);
        }
    }
}
