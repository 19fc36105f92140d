/*
 * Models a server error with a code, a status and a message. Static helpers parse errors from JSON
 * or from text shaped "#Err <code> - <message>", test strings for errors, and choose what a cell
 * shows. Reading an error from JSON also sets ServerService.StockInCache: false for codes 300 to
 * 399, true otherwise. Code 19 clears any stored token.
 */
using System;
using Lantetix.Excel.Common.Business;
using Lantetix.Excel.Common.Utils;
using Lantetix.Excel.Functions;

namespace MiriNia.Model
{
    public class Error
    {
        private string message;

        public string Message
        {
            // Example: message "Not found" with ErrorCode 404 reads back as "#Err 404 - Not
            // found"; a message already starting with "#Err" is returned unchanged.
            get { return message.StartsWith("#Err") ? message : "#Err " + this.ErrorCode + " - " + message; }
            set { this.message = value; }
        }

        public int ErrorCode { get; set; }
        public int Status { get; set; }

        public static string GetErrorFromJson(string responseString, bool forceDisplay = false)
        {
            var error = JsonWrapper.ReadJsonTextObject<Error>(responseString);

            var returningValue = GetErrorMessage(error);

            if (error.ErrorCode >= 300 && error.ErrorCode < 400)
                ServerService.StockInCache = false;
            else
                ServerService.StockInCache = true;

            // The message goes through displayError, so the NA display setting can replace it with
            // "#N/A" unless forceDisplay is set.
            return (string) displayError(returningValue, forceDisplay);
        }

        public static Error SetError(int statutsCode, string errorType, int errorCode)
        {
            // GetMessage strips any "#Err code -" prefix from errorType, so the stored code always
            // comes from errorCode.
            return new Error() {Status = statutsCode, ErrorCode = errorCode, Message = GetMessage(errorType)};
        }

        private static string GetErrorMessage(Error error)
        {
            if (error.ErrorCode == 19)
            {
                if (FunctionsAddin.myAuthenticate.Token != null)
                    FunctionsAddin.myAuthenticate.ClearToken();
                return "#Err 1001 - Session timeout : please refresh";
            }

            return error.Message;
        }

        public static int GetErrorCode(string input)
        {
            try
            {
                if (input.StartsWith("#Err"))
                    return Convert.ToInt32(input.RemoveAll("#Err").Split('-')[0]);

                return JsonWrapper.ReadJsonTextObject<Error>(input).ErrorCode;
            }
            catch (Exception ex)
            {
                return -1;
            }
        }

        public static string GetMessage(string error)
        {
            try
            {
                if (error.StartsWith("#Err"))
                    return error.Split('-')[1].Trim();

                return error;
            }
            catch (Exception e)
            {
                return string.Empty;
            }
        }

        public static bool IsAnError(string input)
        {
            return input.StartsWith("#Err") || input.ContainsIgnoreCase("#Err");
        }

        public static bool IsAnExcelError(string input)
        {
            var code = GetErrorCode(input);
            // Codes 1001 to 3040 inclusive count as Excel errors; the -1 from a failed parse never
            // does.
            return code >= 1001 && code <= 3040;
        }

        public static bool IsDefaultNAValue()
        {
            return RegEfFull.GetDefaultDisplayError().Equals("NA");
        }

        public static object displayError(object error, bool forceDisplay = false, bool displayExcelNA = false)
        {
            if (IsDefaultNAValue() && !forceDisplay)
            {
                if (displayExcelNA)
                    return ExcelDna.Integration.ExcelError.ExcelErrorNA;
                else
                    return "#N/A";
            }

            // An Error object yields its prefixed Message. A JSON string is parsed as an error
            // through GetErrorFromJson, which calls back here with forceDisplay false.
            if (error.GetType().Equals(typeof(Error)))
                return ((Error) error).Message;

            if (JsonWrapper.IsValidJson(error as string))
                return GetErrorFromJson(error as string);

            return error;
        }
    }
}
