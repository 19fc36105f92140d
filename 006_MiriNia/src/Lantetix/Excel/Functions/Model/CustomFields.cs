using Lantetix.Excel.Common.Utils;
using Newtonsoft.Json;
using System;
using System.Collections.Generic;
using System.IO;

namespace Lantetix.Excel.Functions.Model
{
    /// <summary>
    /// Loads the custom formula formats from an embedded resource and indexes them by id.
    /// </summary>
    public class CustomFields
    {
        private List<CustomFormat> customFields { get; set; }

        public Dictionary<string, CustomFormat> dicoCustomFields { get; set; }


        public CustomFields()
        {
            string fileName = "CustomFunctionsFormulaDictionary";
            // This path is computed but never used; the content comes from the resource name only.
            string executablepath = System.IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Resources", fileName);
            customFields = parseJson(fileName);
            dicoCustomFields = getDictionnary(customFields);
        }

        private static List<CustomFormat> parseJson(string fileName)
        {
            List<CustomFormat> listCustomFields = new List<CustomFormat>();

            string customFieldsJson = BitmapExtension.getResourcesFile(fileName);
            TextReader tr = new StringReader(customFieldsJson);
            string allText = tr.ReadToEnd();
            // Deserialisation may return null for an empty document, which getDictionnary
            // tolerates.
            listCustomFields = JsonConvert.DeserializeObject<List<CustomFormat>>(allText);
            return listCustomFields;
        }

        /// <summary>
        /// Builds the id lookup plus one extra entry whose regex matches any text containing "#"
        /// followed by a known id.
        /// </summary>
        private static Dictionary<string, CustomFormat> getDictionnary(List<CustomFormat> customFields)
        {
            Dictionary<string, CustomFormat> dicoCustomFields = new Dictionary<string, CustomFormat>();

            string allCode = string.Empty;
         
            if (customFields != null)
            {
                int i = 0;
                foreach (CustomFormat cf in customFields)
                {

                    // Add throws on a duplicate id, so ids in the resource must be unique.
                    dicoCustomFields.Add(cf.id, cf);
                    // Ids are joined with "|", e.g. A, B and C give "A|B|C" and the pattern
                    // "^(?:.*)(#(A|B|C){1})(?:.*)$". Ids go in unescaped, so regex characters in
                    // them change the pattern.
                    allCode += i > 0 ? "|" + cf.id : cf.id;
                    i++;
                }             
            }

            // With no ids the combined entry is omitted, so callers must not assume ALL_CUSTOM_IDS
            // exists.
            if (allCode.IsNotEmpty())
            {
                string regAllCustomFields = "^(?:.*)(#(" + allCode + "){1})(?:.*)$";
                CustomFormat cfAll = new CustomFormat();
                cfAll.id = "ALL_CUSTOM_IDS";
                cfAll.regex = regAllCustomFields;
                dicoCustomFields.Add(cfAll.id, cfAll);
            }


            return dicoCustomFields;
        }
        

    }

    public class CustomFormat
    {
        public string id { get; set; }
        public string usage { get; set; }
        public int args { get; set; }
        public string regex { get; set; }
        public List<int> services { get; set; }

        public CustomFormat(string id, string usage, int args, string regex, List<string> services) 
        {
            this.id = id;
            this.usage = usage;
            this.args = args;
            this.regex = regex;
            this.services = convertToInt(services);
        }

        public CustomFormat()
        {

        }

        /// <summary>
        /// Entries that are not whole numbers are silently dropped; a null list throws.
        /// </summary>
        private static List<int>convertToInt(List<string> servicesString)
        {
            List<int> listIntServices = new List<int>();
            foreach (string s in servicesString)
            {
                int service;
                if (int.TryParse(s, out service))
                {
                    listIntServices.Add(service);
                }
            }
            return listIntServices;
        }

    }

    
}
