/*
 * Extension methods on string for emptiness checks, case-insensitive matching, capitalising,
 * removing text and cutting a string at a marker. The matching helpers compare with the invariant
 * culture and ignoring case. They return false when either string is null instead of throwing. The
 * text-changing helpers hand back null or whitespace-only input unchanged, except GetUntil, which
 * returns an empty string.
 */
using System;

namespace Lantetix.Excel.Common.Utils
{
    public static class StringExtension
    {
        /// <summary>
        /// Whitespace-only text counts as empty, so "  " gives false here and true from IsEmpty.
        /// </summary>
        public static bool IsNotEmpty(this string str) => !string.IsNullOrWhiteSpace(str);

        public static bool IsEmpty(this string str) => string.IsNullOrWhiteSpace(str);

        /// <summary>
        /// A null str gives false even when other is also null.
        /// </summary>
        public static bool EqualsIgnoreCase(this string str, string other)
        {
            if (str == null)
            {
                return false;
            }

            return str.Equals(other, StringComparison.InvariantCultureIgnoreCase);
        }

        public static bool ContainsIgnoreCase(this string str, string other)
        {
            if (str == null || other == null)
            {
                return false;
            }

            // An empty other gives true, because IndexOf finds an empty string at position 0.
            return (str.IndexOf(other, StringComparison.InvariantCultureIgnoreCase) > -1);
        }

        public static bool StartsWithIgnoreCase(this string str, string other)
        {
            if (str == null || other == null)
            {
                return false;
            }

            return str.StartsWith(other, StringComparison.InvariantCultureIgnoreCase);
        }

        /// <summary>
        /// Matches at the start or right after a space: "Royal Dutch" with "dut" is true, but
        /// "Anglo-Dutch" is false because a hyphen is not a word break.
        /// </summary>
        public static bool AnyWordStartsWith(this string str, string other)
        {
            if (str == null || other == null)
            {
                return false;
            }

            return (str.StartsWith(other, StringComparison.InvariantCultureIgnoreCase) || (str.IndexOf(" " + other, StringComparison.InvariantCultureIgnoreCase) > -1));
        }

        /// <summary>
        /// The rest of the string is lowercased: "hELLO" becomes "Hello", while a single character
        /// is just uppercased.
        /// </summary>
        public static string FirstCharToUpper(this string input)
        {
            if (input.IsEmpty())
            {
                return input;
            }


            if (input.Length < 2)
            {
                return input.ToUpper();
            }

            string asLowerCaseString = input.ToLower();

            string startingLetter = asLowerCaseString.Substring(0, 1).ToUpper();

            return (startingLetter + asLowerCaseString.Substring(1));
        }

        public static string RemoveAll(this string input, string strToRemove)
        {
            if (input.IsEmpty())
            {
                return input;
            }

            // String.Replace throws if strToRemove is null or empty.
            return input.Replace(strToRemove, "");
        }

        /// <summary>
        /// Returns the text before the first stopAt: "EUR/USD" with "/" gives "EUR". If stopAt is
        /// missing or at position 0, as in "/USD", the result is an empty string.
        /// </summary>
        public static string GetUntil(this string input, 
                                      string stopAt,
                                      StringComparison strCompar = StringComparison.CurrentCulture)
        {
            if (input.IsNotEmpty())
            {
                var charLocation = input.IndexOf(stopAt, strCompar);

                if (charLocation > 0)
                {
                    return input.Substring(0, charLocation);
                }
            }

            return string.Empty;
        }
    }
}
