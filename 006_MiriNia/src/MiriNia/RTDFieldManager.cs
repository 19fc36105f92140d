using System;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;
using Lantetix.Excel.Common.Utils;
using log4net;
using MiriNia.Model;
using Newtonsoft.Json;
using Microsoft.Office.Interop.Excel;

namespace MiriNia
{
    /// <summary>
    /// The realtime fields (the RTD panel's, and those INFCONTRIBUTE and the IDP manager publish),
    /// read from the common library's resource Lantetix_rtd_fields, a JSON list of RTDFields.
    /// </summary>
    public static class RTDFieldManager
    {
        private static readonly ILog log = LogManager.GetLogger(MethodBase.GetCurrentMethod().DeclaringType);
        private static Dictionary<string, RTDFields> dictionary;

        public static bool LoadMap(bool forceLoad = false)
        {
            if (dictionary != null && dictionary.Any() && !forceLoad)
            {
                return true;
            }
            try
            {
                string json = BitmapExtension.getResourcesFile("Lantetix_rtd_fields");
                if (json.IsEmpty())
                {
                    return false;
                }
                dictionary = JsonConvert.DeserializeObject<List<RTDFields>>(json).ToDictionary(f => f.rtd_field_id.ToUpper());
                return dictionary.Any();
            }
            catch (Exception e)
            {
                log.Error("LoadMap", e);
                return false;
            }
        }

        public static RTDFields getFieldById(string fieldId)
        {
            if (fieldId == null || !LoadMap())
            {
                return null;
            }
            dictionary.TryGetValue(fieldId.ToUpper(), out RTDFields field);
            return field;
        }

        /// <summary>
        /// The field named by its id, name or alias; a reference such as "=A1" is read from the sheet.
        /// </summary>
        public static RTDFields GetField(string parameter, Application app)
        {
            if (parameter == null || !LoadMap())
            {
                return null;
            }
            string text = parameter.StartsWith("=") && parameter.Length > 2 ? app.Evaluate(parameter).Text.Trim() : parameter.Trim();
            return getFieldById(text) ?? dictionary.Values.FirstOrDefault(f => f.Matchs(text));
        }

        public static Dictionary<string, List<RTDFields>> GetMapCategoryFieldList()
        {
            if (!LoadMap())
            {
                return null;
            }
            return dictionary.Values
                   .GroupBy(f => f.category)
                   .ToDictionary(g => g.Key, g => g.OrderBy(f => f.name).ToList());
        }
    }
}
