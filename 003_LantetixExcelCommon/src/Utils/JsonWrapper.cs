using System;
using System.Text.RegularExpressions;
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;

namespace Lantetix.Excel.Common.Utils
{
    public static class JsonWrapper
    {
        /// <summary>
        /// True for a JSON object or array; plain values such as "FY0" or "2020" are not JSON here.
        /// </summary>
        public static bool IsValidJson(this string json)
        {
            return ParseToken(json) is JContainer;
        }

        /// <summary>
        /// Merges the second object into the first (keys compared without regard to case): the
        /// second's values win, as an explicit period wins over the defaults, or the panel's
        /// parameters over the linked cell's. An empty side gives the other side unchanged; a side
        /// that is not a JSON object gives null. fromPanel does not change the merge.
        /// </summary>
        public static string MergeJson(string json, string other, bool fromPanel = false)
        {
            if (other.IsEmpty())
                return json;
            if (json.IsEmpty())
                return other;

            JObject merged = ParseToken(json) as JObject;
            JObject added = ParseToken(other) as JObject;
            if (merged == null || added == null)
                return null;

            foreach (JProperty property in added.Properties())
            {
                merged.Property(property.Name, StringComparison.OrdinalIgnoreCase)?.Remove();
                merged.Add(property.Name, property.Value);
            }
            return merged.ToString(Formatting.None);
        }

        public static T ReadJsonTextObject<T>(string json)
        {
            return JsonConvert.DeserializeObject<T>(json);
        }

        /// <summary>
        /// One repair pass over a job file that did not parse: text around the outer braces is
        /// dropped, and a backslash that starts no JSON escape (as in a Windows path) is doubled.
        /// </summary>
        public static string TryCorrectJson(string json)
        {
            int start = json.IndexOf('{');
            int end = json.LastIndexOf('}');
            if (start >= 0 && end > start)
                json = json.Substring(start, end - start + 1);
            // A valid escape is matched as a pair, so an escaped backslash is not doubled again.
            return Regex.Replace(json, @"\\([""\\/bfnrtu]?)", m => m.Groups[1].Length > 0 ? m.Value : @"\\");
        }

        private static JToken ParseToken(string json)
        {
            if (json.IsEmpty())
                return null;
            try
            {
                return JToken.Parse(json);
            }
            catch (JsonReaderException)
            {
                return null;
            }
        }
    }
}
