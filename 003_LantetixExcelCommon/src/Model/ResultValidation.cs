namespace Lantetix.Excel.Common.Model
{
    /// <summary>
    /// The outcome of a check or a server call: valid or not, the text to show, and an error code.
    /// A new one is valid until a check finds otherwise.
    /// </summary>
    public class ResultValidation
    {
        public bool IsValid { get; set; } = true;

        public bool IsNotValid { get { return !IsValid; } }

        public string Text { get; set; }

        public int ErrorCode { get; set; }

        public static ResultValidation GetInvalidResult(string text, int errorCode = 0)
        {
            return new ResultValidation { IsValid = false, Text = text, ErrorCode = errorCode };
        }

        public static ResultValidation GetValidResult(string text)
        {
            return new ResultValidation { IsValid = true, Text = text };
        }
    }
}
