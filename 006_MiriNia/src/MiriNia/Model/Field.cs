/*
 * Describes a data field read from JSON, with identity by id. Equals and GetHashCode both use
 * FieldId, ignoring case, so two fields with the same id but different names count as one. Matchs
 * accepts the name, the id or any alias, ignoring case.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Lantetix.Excel.Common.Business;
using Lantetix.Excel.Common.Utils;
using Newtonsoft.Json;
using Newtonsoft.Json.Converters;
using Newtonsoft.Json.Linq;

namespace MiriNia.Model
{
    public class Field
    {
        private string _fullName = null;

        [JsonProperty("id")]
        public string FieldId;

        [JsonProperty("name")]
        public string Name;

        [JsonProperty("category")]
        public string Category { get; set; }

        [JsonProperty("alias")]
        public List<string> Alias;

        [JsonProperty("type")]
        public string Type;

        [JsonProperty("format")]
        public string Format;

        [JsonProperty("unit")]
        public string Unit;

        [JsonProperty("scale")]
        public bool Scale;

        [JsonProperty("convert")]
        public bool Convert;

        [JsonProperty("services")]
        public List<int> Services;

        [JsonProperty("models")]
        public Dictionary<string, List<string>> Models;

        [JsonProperty("authorized")]
        public bool Authorized;

        public string FullName
        {
            get
            {
                // Until FullName is set, it falls back to Name, or to FieldId when Name is empty.
                if (_fullName == null)
                    return Name.IsNotEmpty() ? Name : FieldId;

                return _fullName;
            }
            set { _fullName = value; }
        }

        /// <summary>
        /// An empty FieldId is shown as a dash.
        /// </summary>
        public string Code => FieldId.IsEmpty() ? "-" : FieldId;

        public override string ToString()
        {
            return FullName;
        }

        public override bool Equals(object obj)
        {
            var f = obj as Field;
            return f != null && FieldId.EqualsIgnoreCase(f.FieldId);
        }

        public override int GetHashCode()
        {
            // Hashing ignores case like Equals, so equal fields land in the same hash bucket.
            return StringComparer.OrdinalIgnoreCase.GetHashCode(FieldId);
        }

        public bool Matchs(string text)
        {
            return this.Name.EqualsIgnoreCase(text) ||
                   this.FieldId.EqualsIgnoreCase(text) ||
                   (this.Alias != null && this.Alias.Any(a => a.EqualsIgnoreCase(text)));
        }
    }
}
