using System;
using Lantetix.Excel.Common.Utils;
using Newtonsoft.Json;

namespace MiriNia.Model
{
    /// <summary>
    /// A realtime field: its RTD keyword, its name, alias and category, and its IDS field id in hex
    /// (the Realtime.Defs value it is published under); static data goes through the static
    /// contribution.
    /// </summary>
    public class RTDFields
    {
        public string rtd_field_id { get; set; }

        public string name { get; set; }

        public string alias { get; set; }

        public string category { get; set; }

        public string ids_hex { get; set; }

        [JsonProperty("static")]
        public bool is_static { get; set; }

        [JsonIgnore]
        public string FullName { get; set; }

        public int ids_hex_int => Convert.ToInt32(ids_hex, 16);

        public bool isStatic()
        {
            return is_static;
        }

        /// <summary>
        /// True when the text is the id, the name or the alias, ignoring case.
        /// </summary>
        public bool Matchs(string text)
        {
            return rtd_field_id.EqualsIgnoreCase(text) || name.EqualsIgnoreCase(text) || (alias != null && alias.EqualsIgnoreCase(text));
        }

        public override string ToString()
        {
            return FullName ?? name;
        }
    }
}
