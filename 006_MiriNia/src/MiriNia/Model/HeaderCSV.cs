/*
 * Defines enumerations for CSV type, output location, request type and report format, and
 * HeaderCSV, which parses one configuration string into settings. The string is split on its own
 * first character. Each known name, matched ignoring case, takes the next part as its value, and
 * the loop steps past that value. Empty and unknown parts are skipped one at a time. Defaults are
 * set before parsing; after parsing, the output location is forced to the active worksheet unless
 * newReport was true.
 */
using System;
using Lantetix.Excel.Common;
using Lantetix.Excel.Common.Utils;

namespace MiriNia.Model
{
    public enum TypeCSV
    {
        Unknown,
        TS,
        QR,
        ET,
        EQ,
        PG,
        GN,
        ER,
        CL,
        PF
    }

    public enum OutputLocation
    {
        Unknown,
        NewWorkbook,
        NewWorkSheet,
        ActiveWorkSheet
    }

    public enum TypeRequest
    {
        Unknown,
        QR20,
        QR21,
        TS20,
        TS21
    }

    /// <summary>
    /// The Description attributes hold display labels. The qrformat value is cast straight to this
    /// enum, so its numbers, including the jump to 100, must match the incoming integers.
    /// </summary>
    public enum FormatReport
    {
        [System.ComponentModel.Description("Unknown")]
        Unknown = 0,

        [System.ComponentModel.Description("Multi-company")]
        MultiCompany = 1,

        [System.ComponentModel.Description("Company table 1")]
        OnlyOneCompany = 2,

        [System.ComponentModel.Description("Multi-company - Transposed")]
        TransposedMultiCompany = 3,

        [System.ComponentModel.Description("Company table 2")]
        Four = 4,

        [System.ComponentModel.Description("Company table 3")]
        Five = 5,

        [System.ComponentModel.Description("Company table 4")]
        Six = 6,

        [System.ComponentModel.Description("Multi-company - QR20")]
        QR20MultiCompany = 100,
    }

    public class HeaderCSV
    {
        public TypeCSV TypeCsv { get; private set; }
        public string DirPath { get; private set; }
        public string FileName { get; private set; }
        public string SheetName { get; private set; }
        public string CellAddress { get; private set; }
        public FormatReport FormatReport { get; set; }
        public OutputLocation OutputLocation { get; private set; }
        public TypeRequest TypeRequest { get; private set; }
        public bool FormatOutput { get; private set; }
        public bool SwitchRtoF { get; private set; }
        public bool CalcModeAuto { get; private set; }
        public bool NewReport { get; private set; }
        public bool QRTranspose { get; private set; }
        public bool DisplayUpdate { get; private set; }
        public bool Sort { get; private set; }
        public bool RequestCancel { get; private set; }
        public string CancelMessage { get; private set; }
        public bool RequestFromEditQR { get; private set; }
        public bool ResquestHasTitle { get; private set; }

        /// <summary>
        /// Only these five flags get explicit defaults. The rest keep their type defaults, such as
        /// CalcModeAuto false and TypeCsv Unknown.
        /// </summary>
        void SetDefaultValues()
        {
            FormatOutput = false;
            NewReport = false;
            QRTranspose = false;
            DisplayUpdate = true;
            Sort = false;
        }

        public HeaderCSV(string strConfigParam)
        {
            SetDefaultValues();
            // This cut is unconditional, so for these versions the input must be longer than four
            // characters or Substring throws.
            if (FunctionsAddin.ExcelVersion < 11) // non utf8 BOM
            {
                strConfigParam = strConfigParam.Substring(4);
            }
            // This runs after the version check and removes a fixed four-character prefix, so both
            // cuts can apply to the same string.
            if (strConfigParam.Length > 4 && strConfigParam.Substring(0, 4) == "Ï»¿#")
                strConfigParam = strConfigParam.Substring(4);

            // The first character is the delimiter, so Config[0] is always empty. Example:
            // "|type|TS|sheet|Data" splits into "", "type", "TS", "sheet", "Data".
            string Delimiter = strConfigParam.Substring(0, 1);
            string[] Config = strConfigParam.Split(char.Parse(Delimiter));

            // The bound stops one short of the part count, so a name in the last part has no value
            // and is never read. Trace for the example: index 1 "type" reads Config[2], and
            // continue moves to index 3 "sheet", which reads Config[4]. Index 5 then ends the
            // loop.
            for (int index = 0, length = Config.Length - 1; index < length; index++)
            {
                if (Config[index].IsEmpty()) continue;

                if (Config[index].EqualsIgnoreCase("type"))
                {
                    TypeCsv = GetTypeCsv(Config[++index]);
                    continue;
                }
                if (Config[index].EqualsIgnoreCase("path"))
                {
                    DirPath = Config[++index];
                    continue;
                }
                if (Config[index].EqualsIgnoreCase("file"))
                {
                    FileName = Config[++index];
                    continue;
                }
                if (Config[index].EqualsIgnoreCase("sheet"))
                {
                    SheetName = Config[++index];
                    continue;
                }
                if (Config[index].EqualsIgnoreCase("cell"))
                {
                    CellAddress = Config[++index];
                    continue;
                }
                if (Config[index].EqualsIgnoreCase("qrformat"))
                {
                    // int.Parse throws on text that is not a number. Any integer casts to the
                    // enum, even one with no named member.
                    FormatReport = (FormatReport) int.Parse(Config[++index]);
                    continue;
                }
                if (Config[index].EqualsIgnoreCase("display"))
                {
                    OutputLocation = (OutputLocation) int.Parse(Config[++index]);
                    continue;
                }
                if (Config[index].EqualsIgnoreCase("typeRequest"))
                {
                    TypeRequest = GetTypeRequest(Config[++index]);
                    continue;
                }
                if (Config[index].EqualsIgnoreCase("formatoutput"))
                {
                    FormatOutput = GetBoolean(Config[++index]);
                    continue;
                }
                if (Config[index].EqualsIgnoreCase("SWITCHRTOF"))
                {
                    SwitchRtoF = GetBoolean(Config[++index]);                    
                    continue;
                }
                if (Config[index].EqualsIgnoreCase("calcmode"))
                {
                    // Any value other than "manual", ignoring case, turns automatic calculation
                    // on; with no calcmode pair it stays false.
                    CalcModeAuto = !Config[++index].EqualsIgnoreCase("manual");
                    continue;
                }
                if (Config[index].EqualsIgnoreCase("newReport"))
                {
                    NewReport = GetBoolean(Config[++index]);
                    continue;
                }
                if (Config[index].EqualsIgnoreCase("transpose"))
                {
                    QRTranspose = GetBoolean(Config[++index]);
                    continue;
                }
                if (Config[index].EqualsIgnoreCase("DisplayUpdate"))
                {
                    DisplayUpdate = GetBoolean(Config[++index]);
                    continue;
                }
                if (Config[index].EqualsIgnoreCase("CANCEL"))
                {
                    RequestCancel = GetBoolean(Config[++index]);
                    continue;
                }
                if (Config[index].EqualsIgnoreCase("CANCELMSG"))
                {
                    CancelMessage = Config[++index];
                    continue;
                }
                if (Config[index].EqualsIgnoreCase("FROMEDITQR"))
                {
                    RequestFromEditQR = GetBoolean(Config[++index]);
                    continue;
                }
                if (Config[index].EqualsIgnoreCase("SETTILE"))
                {
                    ResquestHasTitle = GetBoolean(Config[++index]);
                    continue;
                }
                if (Config[index].EqualsIgnoreCase("sort"))
                {
                    Sort = GetBoolean(Config[++index]);
                    continue;
                }
            }
            // This runs after the loop, so a display value takes effect only when newReport is
            // true, whatever order the pairs come in.
            if (!NewReport)
                OutputLocation = OutputLocation.ActiveWorkSheet;
        }

        public static bool GetBoolean(string strValue)
        {
            strValue = strValue.Trim();
            // Only the first character after trimming counts: "Yes", "y", "TRUE" and "t" give
            // true, while "No", "1" and empty give false.
            if (strValue.StartsWith("Y", StringComparison.InvariantCultureIgnoreCase) ||
                strValue.StartsWith("T", StringComparison.InvariantCultureIgnoreCase))
                return true;

            return false;
        }

        /// <summary>
        /// Request names match ignoring case; any other text gives Unknown.
        /// </summary>
        public static TypeRequest GetTypeRequest(string strValue)
        {
            if(strValue.EqualsIgnoreCase("TS20"))
                return TypeRequest.TS20;

            if (strValue.EqualsIgnoreCase("TS21"))
                return TypeRequest.TS21;

            if (strValue.EqualsIgnoreCase("QR20"))
                return TypeRequest.QR20;

            if (strValue.EqualsIgnoreCase("QR21"))
                return TypeRequest.QR21;

            return TypeRequest.Unknown;
        }

        public static TypeCSV GetTypeCsv(string strValue)
        {
            // Enum.TryParse here is case-sensitive and also accepts numeric text, so "TS" parses,
            // "ts" gives Unknown and "3" gives ET.
            return Enum.TryParse(strValue, out TypeCSV tipo) ? tipo : TypeCSV.Unknown;
        }
    }

}
