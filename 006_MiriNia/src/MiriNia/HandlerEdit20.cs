using Lantetix.Excel.Common.Utils;
using MiriNia.Model;
using System.Collections.Generic;
using System.IO;
using Microsoft.Office.Interop.Excel;

namespace MiriNia
{
    /// <summary>
    /// Class that handles edit20 requests
    /// </summary>
    internal class HandlerEdit20 : HandlerBase
    {
        private string ShorFileName;

        /// <summary>
        /// Constructor
        /// </summary>
        /// <param name="s"> File path of the CSV waiting </param>
        /// <param name="mylinesCol"> List that contains the lines in the CSV waiting to be written in the cell </param>
        public HandlerEdit20(string s, List<object> mylinesCol, HeaderCSV headerCsv) : base(s, mylinesCol, headerCsv)
        {
            ShorFileName = Path.GetFileName(s);
        }
        /// <summary>
        /// Writes the CSV body as a cell comment and flags the report as needing a refresh; without
        /// an anchor nothing happens.
        /// </summary>
        public override void Handler()
        {
            if (ReportCellAnchor == null)
                return;

            string newComment = string.Empty;
            // Starts at 1 so the first line is skipped; blank lines are dropped and the rest are
            // trimmed and joined with newlines.
            for (int i = 1; i < linesCol.Count; i++)
            {
                string tmpString = linesCol[i] as string;
                if (tmpString.IsNotEmpty())
                    newComment += tmpString.Trim() + "\n";
            }

            if (HeaderCsv.TypeRequest == TypeRequest.TS20)
            {
                // For TS20 the comment goes three rows below the anchor and the prompt one row
                // below; the prompt cell's old comments are cleared first.
                ReportCellAnchor.getOffset(RowOffset: 3).setComment(newComment);
                Range refreshRange = ReportCellAnchor.getOffset(RowOffset: 1);
                refreshRange.ClearComments();
                refreshRange.set_Value(System.Type.Missing, "Click on Refresh!");
                refreshRange.Font.Bold = true;
                refreshRange.Font.Color = XmlCreator.COLOR_UPDATING;
            }
            else if (HeaderCsv.TypeRequest == TypeRequest.QR20)
            {
                // For QR20 both the comment and the prompt go two rows below the anchor; any other
                // request type changes nothing.
                Range currentRange = ReportCellAnchor.getOffset(RowOffset: 2);
                currentRange.setComment(newComment);
                currentRange.set_Value(System.Type.Missing, "Click on Refresh!");
                currentRange.Font.Bold = true;
                currentRange.Font.Color = XmlCreator.COLOR_UPDATING;
            }
        }
    }
}
