using System;
using System.Text.RegularExpressions;
using log4net;
using Lantetix.Excel.Common.Utils;
using System.Reflection;

namespace Lantetix.Excel.Common.Utils
{
    public static class CommentWrapper
    {
        public static string GetStringValue(string optionString, string key)
        {
            //"(?<=[ \t]*KEY[ \t]*[:]?[ \t]*<).*?(?=>)"
            Regex regex = new Regex(@"(?<=[ \t]*" + key + @"[ \t]*[:]?[ \t]*<).*?(?=>)", RegexOptions.IgnoreCase);

            MatchCollection matches = regex.Matches(optionString);

            try
            {
                if (matches.Count == 0)
                    return null;

                return matches[matches.Count - 1].Value; //if multiple keys repeat the least should be used
            }
            catch (Exception ex)
            {
                Log.Warn("GetCommentString", ex);
                return null;
            }
        }

        public static int? GetInt32Value(string optionString, string key)
        {
             //"(?<=[ \t]*KEY[ \t]*[:]?[ \t]*<).*?(?=>)"

            string scanValue = CommentWrapper.GetStringValue(optionString, key);
            int res;
            if (int.TryParse(scanValue, out res))
                return res;

            else
                 return null;

        }

        public static string GetKeyPairString(string key, string value)
        {
            return key + ":" + "<" + value + ">" + Environment.NewLine;
        }

        private static readonly ILog Log = LogManager.GetLogger(MethodBase.GetCurrentMethod().DeclaringType);
    }
}
