/**
    * IDPUtils
    * Given a instrument type id, returns the instrument text as defined in the IDP interface
    */
namespace Lantetix.Excel.Common.Business
{
    using System;
    using System.Collections.Generic;
    using System.Text.RegularExpressions;
    using System.Net.NetworkInformation;
    using log4net;
    using Lantetix.Excel.Common.Utils;

    /// <summary>
    /// GetLantetixTypeName and GetLantetixTypeId convert between type codes and display names,
    /// IsLantetixCode, IsSymbologyValid and IsGalsatoCode classify code strings by their ':' and
    /// '.' separators, and IsValidIsin checks an ISIN's check digit.
    /// </summary>
    public static class IDPUtils
    {
        public enum IDPserverMode
        {
            STOPPED,
            ONPLAY,
            ONPAUSE
        }

        /// <summary>
        /// Maps one exact type code to its display text, and several option-like codes (US, euro,
        /// plain option and combo) all give "Option". A code with no case, such as IDS_TYPE_NEWS
        /// (2) or a combined value like 0x11, returns the empty string.
        /// </summary>
        public static string GetLantetixTypeName(int type)
        {
            String instrumentTypeString = "";
            switch (type)
            {
                case (int)LantetixSymbolType.IDS_TYPE_NONE: instrumentTypeString = "None"; break;
                case (int)LantetixSymbolType.IDS_TYPE_STOCK: instrumentTypeString = "Stock"; break;
                case (int)LantetixSymbolType.IDS_TYPE_BOND: instrumentTypeString = "Bond"; break;
                case (int)LantetixSymbolType.IDS_TYPE_FUTURES: instrumentTypeString = "Future"; break;
                case (int)LantetixSymbolType.IDS_TYPE_COMMODITY: instrumentTypeString = "Commodity"; break;
                case (int)LantetixSymbolType.IDS_TYPE_INDEX: instrumentTypeString = "Index"; break;
                case (int)LantetixSymbolType.IDS_TYPE_FOREX: instrumentTypeString = "Forex"; break;
                case (int)LantetixSymbolType.IDS_TYPE_US_OPTION:
                case (int)LantetixSymbolType.IDS_TYPE_OPTION:
                case (int)LantetixSymbolType.IDS_TYPE_COMBO:
                case (int)LantetixSymbolType.IDS_TYPE_EURO_OPTION: instrumentTypeString = "Option"; break;
                case (int)LantetixSymbolType.IDS_TYPE_FUNDS: instrumentTypeString = "Fund"; break;
                case (int)LantetixSymbolType.IDS_TYPE_CFD: instrumentTypeString = "CFD"; break;
                case (int)LantetixSymbolType.IDS_TYPE_CERTIFICATE: instrumentTypeString = "Certificate"; break;
                case (int)LantetixSymbolType.IDS_TYPE_INDICATOR: instrumentTypeString = "Indicator"; break;
                case (int)LantetixSymbolType.IDS_TYPE_UNKNOWN: instrumentTypeString = "Unknown"; break;
            }
            return instrumentTypeString;
        }

        public enum LantetixSymbolType
        {
            IDS_TYPE_NONE = 0x00,
            IDS_TYPE_STOCK = 0x01,
            IDS_TYPE_NEWS = 0x02,
            IDS_TYPE_BOND = 0x04,
            IDS_TYPE_EURO_OPTION = 0x08,
            IDS_TYPE_FUTURES = 0x10,
            IDS_TYPE_COMMODITY = 0x20,
            IDS_TYPE_INDEX = 0x40,
            IDS_TYPE_FOREX = 0x80,
            IDS_TYPE_US_OPTION = 0x0100,
            IDS_TYPE_FUNDS = 0x0200,
            IDS_TYPE_OPTION = 0x0400,
            IDS_TYPE_COMBO = 0x0800,
            IDS_TYPE_CFD = 0x1000,
            IDS_TYPE_CERTIFICATE = 0x2000,
            IDS_TYPE_INDICATOR = 0x4000,
            IDS_TYPE_UNKNOWN = 0xff
        }


        /// <summary>
        /// This is the reverse of GetLantetixTypeName. Names are tested by case-insensitive
        /// substring and the first match in the chain wins, so "Index Future" yields FUTURES (0x10)
        /// because "future" is tested before "index". Option names give four codes, other matches
        /// give one, and a name matching nothing gives a single 0 (IDS_TYPE_NONE).
        /// </summary>
        public static List<int> GetLantetixTypeId(String typeName)
        {
            List<int> list = new System.Collections.Generic.List<int>();
            int id = 0;

            if (typeName.ContainsIgnoreCase("bond")) { id = (int)LantetixSymbolType.IDS_TYPE_BOND; }
            else if (typeName.ContainsIgnoreCase("certificate")) { id = (int)LantetixSymbolType.IDS_TYPE_CERTIFICATE; }
            else if (typeName.ContainsIgnoreCase("cfd")) { id = (int)LantetixSymbolType.IDS_TYPE_CFD; }
            else if (typeName.ContainsIgnoreCase("commodity")) { id = (int)LantetixSymbolType.IDS_TYPE_COMMODITY; }
            else if (typeName.ContainsIgnoreCase("forex")) { id = (int)LantetixSymbolType.IDS_TYPE_FOREX; }
            else if (typeName.ContainsIgnoreCase("fund")) { id = (int)LantetixSymbolType.IDS_TYPE_FUNDS; }
            else if (typeName.ContainsIgnoreCase("future")) { id = (int)LantetixSymbolType.IDS_TYPE_FUTURES; }
            else if (typeName.ContainsIgnoreCase("index")) { id = (int)LantetixSymbolType.IDS_TYPE_INDEX; }
            else if (typeName.ContainsIgnoreCase("indicator")) { id = (int)LantetixSymbolType.IDS_TYPE_INDICATOR; }
            else if (typeName.ContainsIgnoreCase("stock")) { id = (int)LantetixSymbolType.IDS_TYPE_STOCK; }
            else if (typeName.ContainsIgnoreCase("option"))
            {
                // "Option" expands to every code that GetLantetixTypeName maps to "Option",
                // keeping the two methods symmetric.
                list.Add((int)LantetixSymbolType.IDS_TYPE_OPTION);
                list.Add((int)LantetixSymbolType.IDS_TYPE_US_OPTION);
                list.Add((int)LantetixSymbolType.IDS_TYPE_COMBO);
                list.Add((int)LantetixSymbolType.IDS_TYPE_EURO_OPTION);
                return list;
            }
            list.Add(id);

            return list;
        }


        //Precondition: the string contains :
        public static bool IsLantetixCode(String myCode)
        {
            // Accepts prefix:rest when rest is non-empty and the prefix is non-numeric or a
            // positive integer. "7:ABC" is true, "0:ABC" and "-3:ABC" are false, "X:ABC" is true,
            // and "7:" and "ABC" are false. Only the first two segments are examined, so "7:A:B"
            // is true.
            String[] codeSplitResult = myCode.Split(':');
            if (codeSplitResult.Length < 2) { return false; }
            else
            {
                if (codeSplitResult[1] == "") { return false; }
                int instrTypeID;

                // A prefix that does not parse as an Int32, including the empty one in ":ABC", is
                // accepted, so only numeric prefixes are range-checked.
                if (!Int32.TryParse(codeSplitResult[0], out instrTypeID)) { return true; }                //NaN

                else if (instrTypeID <= 0) { return false; }                    //EMPTY&&NONE

                return true;

            }

        }

        /// <summary>
        /// Matches runs of uppercase letters or digits, each optionally followed by '.', '|' or '-'
        /// ('|' is literal inside the brackets). "SAN.MC" and "AB-1|X" match, and so does "AB.",
        /// but lowercase text, spaces or a leading ".A" do not.
        /// </summary>
        public static Regex contributionRegex = new Regex("^(([A-Z0-9])+([.|-])*)+$");

        /// <summary>
        /// Validates only the text after the colon: it must be non-empty, at most 30 characters and
        /// fully matched by contributionRegex. The part before the colon is not inspected, so
        /// "anything:ABC" is valid.
        /// </summary>
        public static bool IsSymbologyValid(String inputContribSymbol)
        {
            String[] codeSplitResult = inputContribSymbol.Split(':');
            // Exactly one ':' is required, unlike IsLantetixCode, which accepts more.
            if (codeSplitResult.Length < 2 || codeSplitResult.Length > 2) { return false; }
            if (codeSplitResult[1] == "") { return false; }
            if (codeSplitResult[1].Length > 30) { return false; }
            MatchCollection matches = IDPUtils.contributionRegex.Matches(codeSplitResult[1]);
            if (matches.Count == 0) { return false; }
            return true;
        }

        //300814653.1  valid
        public static bool IsGalsatoCode(String myCode)
        {
            // Anything that is a Lantetix code is never treated as this format, so this check
            // depends on IsLantetixCode running first.
            if (!IsLantetixCode(myCode))
            {
                // Counts dot-separated segments: "300814653.1" gives 2 and "DE.+IBEX,7.+" gives 3,
                // so both pass. Text with no dot, or with three or more dots, fails. A colon
                // string rejected by IsLantetixCode, such as "0:AB.CD", still reaches this split
                // and passes.
                String[] codeSplitResult = myCode.Split('.');

                //DE.+IBEX,7.+
                if (codeSplitResult.Length == 2 || codeSplitResult.Length == 3) { return true; }
                else return false;

            }
            return false;
        }



        /// <summary>
        /// The pattern is not anchored, so IsMatch succeeds if the pattern appears anywhere in the
        /// string. The method then reads positions 0 to 11 directly.
        /// </summary>
        private static readonly Regex Pattern = new Regex(@"[A-Z]{2}([A-Z0-9]){10}", RegexOptions.Compiled);

        /// <summary>
        /// Expands the first 11 characters into digits and takes a Luhn-style sum. The twelfth
        /// character must equal the digit that raises that sum to a multiple of ten.
        /// </summary>
        public static bool IsValidIsin(string isin)
        {
            if (string.IsNullOrEmpty(isin)) { return false; }
            if (!Pattern.IsMatch(isin)) { return false; }
            // Each of the 11 characters expands to at most two digits, so 22 slots are enough.
            // index2 ends as the number of slots actually used.
            int[] step2 = new int[22];
            int index2 = 0;

            //Step 1)                
            //convertToNumbers
            for (int i2 = 0; i2 < 11; i2++)
            {
                char c2 = isin[i2];
                // A lowercase letter or a symbol in the first 11 positions (possible when the
                // pattern matched later in the string) returns false.
                if (c2 >= '0' && c2 <= '9')
                    step2[index2++] = (int)(c2 - '0');
                else if (c2 >= 'A' && c2 <= 'Z')
                {
                    // 'A' becomes 10 and 'Z' becomes 35, with the tens digit stored first. For
                    // example, 'U' gives 30, stored as 3 then 0.
                    int val = c2 - 'A' + 10;
                    int hi = val / 10;
                    if (hi != 0)
                        step2[index2++] = hi;
                    step2[index2++] = val % 10;
                }
                else { return false; }
            }

            //Step 2 )
            int total = 0;
            for (int i2 = 0; i2 < index2; i2++)
            {
                // Walks the digits from the rightmost one and doubles positions 0, 2, 4… counted
                // from the right. Each product adds its digit sum, so 7 doubled is 14 and
                // contributes 1 + 4 = 5.
                int x2 = step2[index2 - 1 - i2];
                if ((i2 % 2) == 0) x2 *= 2;
                total += x2 / 10;
                total += x2 % 10;
            }
            //Step 3 )
            int checkDigit = isin[11] - '0';
            if (checkDigit < 0 || checkDigit > 9)
            {
                return false;
            }
            int xx = total % 10;
            // This is the distance from total up to the next multiple of ten. A total of 45 gives
            // (4 + 1) * 10 - 45 = 5, and a total of 40 gives 0 through the xx == 0 branch.
            int yy = xx == 0 ? 0 : ((total / 10) + 1) * 10 - total;

            return checkDigit == yy;
        }

    }





}
