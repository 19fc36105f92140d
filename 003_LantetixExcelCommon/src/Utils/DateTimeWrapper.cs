using System;
using System.Globalization;

namespace Lantetix.Excel.Common.Utils
{
    public static class DateTimeWrapper
    {
        /// <summary>
        /// The forms the add-in writes and shows: the formulas' yyyyMMdd, ISO dates and the panels'
        /// day/month/year.
        /// </summary>
        private static readonly string[] Formats = { "yyyyMMdd", "yyyy-MM-dd", "d/M/yyyy" };

        /// <summary>
        /// Reads text in one of Formats, or else in the user's short date form (what
        /// DateTime.ToShortDateString writes). Keywords such as TODAY and bare numbers such as an
        /// Excel date serial are not dates here.
        /// </summary>
        public static bool ParseMultiFormat(string text, out DateTime date)
        {
            return DateTime.TryParseExact(text, Formats, CultureInfo.InvariantCulture, DateTimeStyles.AllowWhiteSpaces, out date)
                || DateTime.TryParseExact(text, "d", CultureInfo.CurrentCulture, DateTimeStyles.AllowWhiteSpaces, out date);
        }
    }
}
