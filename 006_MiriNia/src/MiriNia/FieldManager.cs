/*
 * Keeps a shared map of Field definitions keyed by field id and answers lookups against it.
 * LoadMap fills the map once, from the JSON file at DICO_PATH when that constant is set or else
 * from ServerService, and each lookup calls it first. Fields are then found by id, by name or
 * alias, grouped by category, or classed by the numeric codes in their Services list. GetField
 * chains these lookups for a raw formula argument.
 */
using MiriNia.Model;
using Lantetix.Excel.Common.Utils;
using Lantetix.Excel.Functions;
using log4net;
using Newtonsoft.Json;
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using static Lantetix.Excel.Functions.Constants;

namespace MiriNia
{
    public class FieldManager{

    private static readonly ILog log = LogManager.GetLogger(MethodBase.GetCurrentMethod().DeclaringType);
        /// <summary>
        /// Null until the first LoadMap. Keys are FieldId as the JSON gives it, while lookups
        /// upper-case their key.
        /// </summary>
        private static Dictionary<string, Field> dictionary;


        /// <summary>
        /// A non-empty map is reused unless forceLoad is set. The map is replaced before reading,
        /// so a load that fails midway keeps the fields added so far, and later calls then treat
        /// that non-empty map as loaded.
        /// </summary>
        internal static bool LoadMap(bool forceLoad = false) {
            if ((dictionary != null && dictionary.Any()) && !forceLoad)
            {
                return true;
            }

            try
            {
                dictionary = new Dictionary<string, Field>();

                String json = string.Empty;
                // When DICO_PATH is set, the file is the only source; a missing file leaves json
                // empty and the load fails.
                if (!String.IsNullOrEmpty(DICO_PATH))
                {
                    if (System.IO.File.Exists(DICO_PATH))
                    {
                        json = System.IO.File.ReadAllText(DICO_PATH);
                    }
                }
                else
                {
                    try
                    {
                        var serverService = new ServerService();
                        json = serverService.GetJsonFields().Result;
                    }
                    catch (AggregateException e)
                    {
                        log.Error("LoadMap->GetJsonFields()", e);
                        return false;
                    }
                }
                // Any "#Err" marker in the text, or no text at all, means a failed load.
                if (json.ContainsIgnoreCase("#Err") || json.IsEmpty())
                {
                    return false;
                }

                using (var reader = new JsonTextReader(new StringReader(json)))
                {
                    // Each StartObject token is deserialized as one Field, which consumes that
                    // whole object, so both concatenated objects and the objects of a top-level
                    // array load.
                    reader.SupportMultipleContent = true;
                    var serializer = new JsonSerializer();
                    while (reader.Read())
                    {
                        if (reader.TokenType == JsonToken.StartObject)
                        {
                            var fiel = serializer.Deserialize<Field>(reader);
                            // A repeated FieldId makes Add throw; the outer catch logs it, sends a
                            // crash report and returns false.
                            dictionary.Add(fiel.FieldId, fiel);
                        }
                    }
                }
                return true;
            }
            catch (Exception e)
            {
                log.Error("LoadMap", e);
                ServerService.sendCrashReport(e);
                return false;
            }
        }

        /// <summary>
        /// Returns the first match in map order on Name or on a non-empty alias, ignoring case. The
        /// id comes back upper-cased, and the result is null when nothing matches.
        /// </summary>
        internal static string GetFieldIdbyName(String input)
        {
            if(!LoadMap())
                return "#Err 1008 - Connection Error";

            foreach (var f in dictionary.Values)
            {
                if (f.Name.EqualsIgnoreCase(input)) { return f.FieldId.ToUpper(); }
                foreach (string name in f.Alias)
                {
                    if (!name.EqualsIgnoreCase("") && name.EqualsIgnoreCase(input))
                    {
                        return f.FieldId.ToUpper();
                    }
                }
            }
            return null;
        }


        /// <summary>
        /// Upper-cases the id, so "abc" finds the key "ABC"; a null id or an unknown key gives
        /// null. The LoadMap result is not checked.
        /// </summary>
        public static Field getFieldById(String fieldId)
        {
            LoadMap();
            if(fieldId != null) {
            Field fiel;
            dictionary.TryGetValue(fieldId.ToUpper(), out fiel);
            return fiel;
            }
            return null;
        }


        /// <summary>
        /// Keeps authorized fields only, grouped by Category, with each list sorted by Name;
        /// returns null if loading fails.
        /// </summary>
        public static Dictionary<string, List<Field>> GetMapCategoryFieldList()
        {
            if (!LoadMap())
                return null;

            return dictionary.Values
                   .Where(f => f.Authorized)
                   .GroupBy(f => f.Category)
                   .ToDictionary(g => g.Key,
                 g => g.OrderBy(f => f.Name)
                        .ToList());
        }

        /// <summary>
        /// These predicates test whether any Services code is in a fixed set. The sets overlap, so
        /// code 22 makes a field both a stats field and a global time series field.
        /// </summary>
        public static bool isCalculationField( Field myField)
        {
            return myField.Services.Any(s => s == 1 || s == 2);
        }
        public static bool isBetaOrVolatField(Field field)
        {
            return field.Services.Any(s => s == 17 || s == 16);
        }
        public static bool isStatsField(Field myField)
        {
            return myField.Services.Any(s => s == 4 || s == 3 || s==22);
        }
        public static bool isQuotesField(Field myField)
        {
            return myField.Services.Any(s => s == 6);
        }
        public static bool isTimeSeriesField(Field myField)
        {
            // 6 : Quotes , 5 : Price, 14 : Target Price, 20 : Latest Price , 21 : Calendar Current , 18:Simple historical prices
            return myField.Services.Any(s => s == 6 || s == 5 || s == 14 || s == 20 || s == 21 || s == 18);
        }
        public static bool isCompanyDetailsField(Field myField)
        {
            return myField.Services.Any(s => s == 23 || s == 24 || s == 28);
        }
        public static bool isEstimatesDetailsField(Field myField)
        {
            return myField.Services.Any(s => s == 27);
        }

        public static bool isGlobalTimeSeriesField(Field field)
        {
            return isTimeSeriesField(field) || field.Services.Contains(22)
                || field.Services.Contains(25) || field.Services.Contains(26);
        }

        /// <summary>
        /// Text starting with "=" and longer than two characters is evaluated in Excel to its
        /// trimmed text, so "=A1" becomes that cell's text while "=1" stays as typed. A leading "#"
        /// goes through GetFieldByCustomField. The result is tried as an id, then as a name, and
        /// any exception returns what was found so far.
        /// </summary>
        public static Field GetField(String parameter)
        {

            string stringWithoutCell;
            Field fi = null;
            try {
                if (parameter != null)
                {
                    if (parameter.StartsWith("=") && parameter.Length > 2) // A cell ? We evaluate
                        stringWithoutCell = FunctionsAddin.XLapp.Evaluate(parameter).Text.Trim();
                    else
                        stringWithoutCell = parameter;

                    if (stringWithoutCell.StartsWith("#"))
                        stringWithoutCell = stringWithoutCell.GetFieldByCustomField();

                    fi = FieldManager.getFieldById(stringWithoutCell);

                    // ff field not found, it can be fieldname
                    if (fi == null)
                    {
                        fi = FieldManager.getFieldById(GetFieldIdbyName(stringWithoutCell));
                    }
                }
            }catch { return fi;
            }
            return fi;
        }

    }
}
