/*
 * Contract for a handler holding a file name, a parsed CSV header and a target worksheet.
 */
using Microsoft.Office.Interop.Excel;

namespace MiriNia
{
    public interface IHandler
    {
        void Handler();

        string FullFileName { get; set; }

        Model.HeaderCSV HeaderCsv { get; set; }

        Worksheet GetSheet();
    }
}
