using ExcelDna.Integration;
using System;
using System.Collections.Generic;
using Excel = Microsoft.Office.Interop.Excel;
using Microsoft.Office.Interop.Excel;
using Newtonsoft.Json;
using MiriNia.Model;
using ExcelDna.IntelliSense;

namespace MiriNia
{
    /// <summary>
    /// Handler for Portfolio GETVALUE
    /// </summary>
    internal class HandlerPG : HandlerBase
    {

        public HandlerPG(string s, List<object> mylinesCol, HeaderCSV headerCsv) : base(s, mylinesCol, headerCsv) { }

        public override void Handler()
        {

            #region RangeFill 

            // Without an anchor cell there is nowhere to write, so nothing is cleared, filled or
            // formatted.
            if (ReportCellAnchor == null)
            {
                return;
            }
            GetInfosCSV();
            CornerRangeReset();
            SetReturnRange(Lineref: 2, NbLines, NbCols, false);
            // Contents and formats are both cleared before the fill so that no values or styling
            // left in the range remain beside the new data.
            rData.ClearContents();
            rData.ClearFormats();
            RangeFill(ReportCellAnchor, true);
            #endregion
            if (HeaderCsv.ResquestHasTitle)
            {
                if (HeaderCsv.TypeCsv == TypeCSV.PF)
                {
                    formatHeaderPortfolio();
                }
                else
                {
                    formatHeader();
                }
            }



        }

        private void formatHeader()
        {
            rData.Font.Name = "Calibri Light";
            rData.Font.Size = 10;
            Console.Write(rData.get_Address(Type.Missing, Type.Missing, XlReferenceStyle.xlA1, Type.Missing, Type.Missing));
            // The header is only the first row of rData, from column 1 to NbCols; with NbCols = 5
            // that is five cells.
            Range excelrange = rData.Parent.Range[rData.Cells[1, 1], rData.Cells[1, NbCols]];
            Console.Write(excelrange.get_Address(Type.Missing, Type.Missing, XlReferenceStyle.xlA1, Type.Missing, Type.Missing));
            excelrange.Font.Name = "Calibri Light";
            excelrange.Font.Size = 10;
            excelrange.Font.ColorIndex = XlColorIndex.xlColorIndexAutomatic;
            excelrange.Font.Bold = true;
          
            // ColumnWidth set through one cell applies to its whole sheet column, so these lines
            // size report columns 2 to 5 while column 1 keeps its width.
            excelrange.Cells[1, 2].ColumnWidth = 30;
            excelrange.Cells[1, 3].ColumnWidth = 15;
            excelrange.Cells[1, 4].ColumnWidth = 10;
            excelrange.Cells[1, 5].ColumnWidth = 10;
        

            excelrange.WrapText = true;
            excelrange.HorizontalAlignment = Constants.xlCenter;
            excelrange.VerticalAlignment = Constants.xlCenter;
            excelrange.Interior.Color = RGBtoInt(194, 230, 237);

            var border = excelrange.Borders;


            border[Excel.XlBordersIndex.xlEdgeTop].LineStyle = Excel.XlLineStyle.xlContinuous;
            border[Excel.XlBordersIndex.xlEdgeTop].Weight = -4138;//Excel.XlBorderWeight.xlMedium;
            border[Excel.XlBordersIndex.xlEdgeTop].Color = RGBtoInt(2, 115, 138);
        }

        private void formatHeaderPortfolio()
        {
            rData.Font.Name = "Calibri Light";
            rData.Font.Size = 10;
            Console.Write(rData.get_Address(Type.Missing, Type.Missing, XlReferenceStyle.xlA1, Type.Missing, Type.Missing));
            // The portfolio header covers the first three rows of rData, across all NbCols
            // columns.
            Range excelrange = rData.Parent.Range[rData.Cells[1, 1], rData.Cells[3, NbCols]];
            Console.Write(excelrange.get_Address(Type.Missing, Type.Missing, XlReferenceStyle.xlA1, Type.Missing, Type.Missing));
            excelrange.Font.Name = "Calibri Light";
            excelrange.Font.Size = 10;
            excelrange.Font.ColorIndex = XlColorIndex.xlColorIndexAutomatic;
            excelrange.Font.Bold = true;
            excelrange.Cells[1, 1].ColumnWidth = 20;
            excelrange.Cells[1, 2].ColumnWidth = 20;
            excelrange.Cells[1, 3].ColumnWidth = 15;
            excelrange.Cells[1, 4].ColumnWidth = 10;
            excelrange.Cells[1, 5].ColumnWidth = 10;
            // These per-cell settings for column 2 in rows 1 and 2 must come after the range-wide
            // bold and centering, which they override.
            excelrange.Cells[1, 2].Font.Bold = false;
            excelrange.Cells[2, 2].Font.Bold = false;
            excelrange.WrapText = true;
            excelrange.HorizontalAlignment = Constants.xlCenter;
            excelrange.VerticalAlignment = Constants.xlCenter;
            excelrange.Cells[1, 2].HorizontalAlignment = Constants.xlLeft;
            excelrange.Cells[2, 2].HorizontalAlignment = Constants.xlLeft;
            // In rows 1 and 2 only column 1 is shaded, while the loop below shades all of row 3.
            excelrange.Cells[1, 1].Interior.Color = RGBtoInt(194, 230, 237);
            excelrange.Cells[2, 1].Interior.Color = RGBtoInt(194, 230, 237);
            for (int i = 1; i <= NbCols; i++)
            {
                excelrange.Cells[3, i].Interior.Color = RGBtoInt(194, 230, 237);
            }
           

        }




    }
}
