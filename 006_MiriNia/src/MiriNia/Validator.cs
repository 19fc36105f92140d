/*
 * Checks and normalizes worksheet-function arguments before data requests. It resolves field ids
 * or names against the field map and refuses fields that the calling function may not use. It
 * turns contribution ranges, arrays and literals into value lists and field-to-value dictionaries,
 * converts period, date and duration keywords into JSON parameter fragments, and checks feeds.
 * Failures come back as error values, either from Error.displayError or as literal "#Err" strings,
 * in place of the normal result, so callers must test the type or prefix of what they get.
 * ContributionArrayToJson and FormatCellValueToString serve getContributionList, and
 * CheckOrientationAndHeader writes shared static flags on Functions.
 */
using System;
using ExcelDna.Integration.CustomUI;
using System.Reflection;
using System.Collections.Generic;
using System.Linq;
using ExcelDna.Integration;
using MiriNia.Model;
using Lantetix.Excel.Common.Utils;
using Lantetix.Excel.Common.IDP;
using Excel = Microsoft.Office.Interop.Excel;
using Lantetix.Excel.Common.Model;
using Lantetix.Excel.Common;
using System.Globalization;
using log4net;
using static Lantetix.Excel.Functions.Constants;
using Lantetix.Excel.Functions;

namespace MiriNia
{
    public static class Validator
    {
        /// <summary>
        /// Logger named after Validator; only ValidateDates writes to it, recording the stack trace
        /// when its JSON parsing fails.
        /// </summary>
        private static readonly ILog Log = LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType);

        /// <summary>
        /// Function used when running through Excel.
        /// Validates that a field exists and and if the function should be able to retrieve that particular field.
        /// Returns either a Field object or an Error as string.
        /// </summary>        
        public static object ValidateField(string fieldId, CacheItemCaller callerId, string companyCode = null)
        {
            // The field map must be loaded before any lookup; when loading fails,
            // ServerService.ServerInMaintenance decides between the maintenance error and the
            // connection error.
            if (!FieldManager.LoadMap(false))
            {
                if (ServerService.ServerInMaintenance)
                {
                    return Error.displayError("#Err 1007 - Service Unavailable", true, true);
                }
                else
                {
                    return Error.displayError("#Err 1008 - Connection Error", true, true);
                }
            }
            // An empty id is rejected before any '#' handling or lookup takes place.
            if (fieldId.IsEmpty())
            {
                return Error.displayError("#Err 3010 - Invalid field_name", false, true);
            }
            Field Field;
            string fieldName = fieldId;
            // Ids containing '#' are custom or calculated fields: INFGET and INFGETNAME map them
            // to an underlying field name, INFGETHIST accepts only ids containing "REBASE", and
            // every other caller gets error 3013.
            if (fieldId.Contains("#"))
            {
                if (callerId == CacheItemCaller.INFGET || callerId == CacheItemCaller.INFGETNAME)
                {
                    fieldName = Lantetix.Excel.Functions.Constants.GetFieldByCustomField(fieldId.Trim());
                }
                else if (callerId == CacheItemCaller.INFGETHIST)
                {
                    if (fieldId.Contains("REBASE"))
                    {
                        fieldName = Lantetix.Excel.Functions.Constants.GetFieldByCustomField(fieldId.Trim());
                    }
                    else
                    {
                        return Error.displayError("#Err 3013 - Invalid field (name or type). Calculation fields are not handled.", false, true);
                    }
                }
                else
                {
                    return Error.displayError("#Err 3013 - Invalid field (name or type). Calculation fields are not handled.", false, true);
                }
            }
            // The lookup first treats the value as a field id and, failing that, as a display name
            // that is resolved to an id.
            Field = FieldManager.getFieldById(fieldName);
            // Is Field null ?
            if (Field == null)
            {
                //Try to find field by name
                string fieldId2 = FieldManager.GetFieldIdbyName(fieldName);
                // GetFieldIdbyName can return an empty string for an unknown name or an error
                // string; the error string is passed on with its own text instead of the generic
                // 3010.
                if (fieldId2.IsEmpty())
                {
                    return Error.displayError("#Err 3010 - Invalid field_name" + " [" + fieldName + "]", false, true);
                }
                else if (Error.IsAnError(fieldId2))
                {
                    return Error.displayError(fieldId2, false, false);
                }
                // The id found by name is looked up again, so a name whose id is missing from the
                // map still ends in 3010.
                Field = FieldManager.getFieldById(fieldId2);
                if (Field == null)
                {
                    return Error.displayError("#Err 3010 - Invalid field_name" + " [" + fieldName + "]", false, true);
                }
            }
            // Company-details and estimates-details fields count together as company fields for
            // the caller checks below.
            bool isCompanyField = FieldManager.isCompanyDetailsField(Field) || FieldManager.isEstimatesDetailsField(Field);
            bool isGlobalTimeseriesField = FieldManager.isGlobalTimeSeriesField(Field);
            // Refused when the field is unauthorized, when a company field comes from a caller
            // other than INFGETTABLE or INFGETNAME, when INFGETTABLE asks for a non-company field,
            // or when INFGETHIST asks for a field that is not a global time series. Because &&
            // binds tighter than ||, these are independent alternatives; e.g. INFGET with a
            // company field is refused, while INFGETTABLE with the same field passes.
            if (Field != null && (!Field.Authorized || ((callerId != CacheItemCaller.INFGETTABLE && callerId != CacheItemCaller.INFGETNAME) && (isCompanyField) || (callerId == CacheItemCaller.INFGETTABLE && !isCompanyField) || (callerId == CacheItemCaller.INFGETHIST && !isGlobalTimeseriesField))))
            {
                return Error.displayError($"{"#Err 3011 - Unauthorized field"}, Field:'{Field.FieldId}' for '{callerId}' function", false, true);
            }

            // On success the Field object itself is returned, so callers tell success from failure
            // by the result's type.
            return Field;

        }

        /// <summary> 
        /// Function used when running through Excel with ContributeTo function.
        /// validate that each Field-Value pair is valid, 
        /// and consolidates them into a dictionnary.
        /// Return a dictionnary Field-Value or an Error string.
        /// </summary>        
        public static object ValidateContribution(List<object> fields, List<object> data)
        {
            // Fields and values are paired by index, so both lists must have the same length; two
            // empty lists pass here and are caught by the count check after the loop.
            if (fields.Count != data.Count)
            {
                return Error.displayError("#Err 2004 - Contribution fields and value are not coherent", displayExcelNA: true);
            }

            Dictionary<string, dynamic> correctedData = new Dictionary<string, dynamic>();

            // Loads the RTD field map before the loop so that each GetField call can resolve
            // names.
            RTDFieldManager.LoadMap(false);
            for (int i = 0; i < fields.Count; ++i)
            {
                // Each name is resolved through the RTD map; the first unknown name stops
                // validation and returns 3010 naming it.
                RTDFields RtdField = RTDFieldManager.GetField(fields[i].ToString(), FunctionsAddin.XLapp);
                if (RtdField == null)
                {
                    return Error.displayError("#Err 3010 - Invalid field_name" + string.Format(" [{0}]", fields[i]), displayExcelNA: true);
                }
                object correctedValue = data[i];
                // Is value correct type
                if (correctedValue.IsNotA<System.Double>() && correctedValue.IsNotA<System.Int64>() && correctedValue.IsNotA<int>() && correctedValue.IsNotA<string>())
                {
                    return Error.displayError("#Err 2002 - Invalid contribution value" + string.Format(" [{0}]", correctedValue), displayExcelNA: true);
                }

                // Keys are RTD field ids rather than the names the user typed; a field given twice
                // makes Dictionary.Add throw ArgumentException.
                correctedData.Add(RtdField.rtd_field_id, correctedValue);
            }
            // Reached only with empty input lists, since every pass through the loop either
            // returns or adds an entry.
            if (correctedData.Count < 1)
            {
                return Error.displayError("#Err 2007 - no data to contribute", displayExcelNA: true);
            }
            return correctedData;
        }

        /// <summary>
        /// Convert a range of parameter values given by user to a list.
        /// Return this list.
        /// </summary>
        public static object getContributionList(object param, bool convertDoubleToInt, int rounding = 4)
        {
            List<object> _ret = new List<object>();
            Excel.Range range = null;
            // An ExcelReference is converted to an interop Range and handled by the range branch
            // further down.
            if (param is ExcelReference)
            {
                range = Functions.ReferenceToRange(param as ExcelReference);
            }
            else if (param is object[,])
            {
                // A literal array is flattened to JSON of the form {"param":[...]} and read back
                // as a list; an error string from ContributionArrayToJson is not JSON, so
                // JObject.Parse throws and the catch returns that error.
                string result = Validator.ContributionArrayToJson(param, convertDoubleToInt, rounding);
                try
                {
                    Newtonsoft.Json.Linq.JToken rng;
                    if (Newtonsoft.Json.Linq.JObject.Parse(result.ToString()).TryGetValue("param", out rng))
                    {
                        _ret = Newtonsoft.Json.JsonConvert.DeserializeObject<List<dynamic>>(rng.ToString());
                    }
                    else if (result.StartsWith("#"))
                    {
                        return result;
                    }
                }
                catch (Exception)
                {
                    if (result.StartsWith("#"))
                    {
                        return result;
                    }
                }
            }
            else if (param is string && ((string)param).IsNotEmpty() && param.ToString().StartsWith("="))
            {
                // Formula text starting with '=' is evaluated to a Range; if Evaluate throws,
                // GetRangeFromFormula resolves it instead. If neither yields a range, the formula
                // text falls through to the literal-string branch below.
                try
                {
                    //this one works when we are in contribution : it avoids bringing the range as JSON, and using parsers
                    range = (FunctionsAddin.XLapp as Excel.Application)?.Evaluate(param);
                }
                catch (Exception)
                    {
                    //and in this case, we are still in the EW, and in the contribution case : Cell parameter doesn't work, but a range doesn't work
                    range = FunctionsAddin.GetRangeFromFormula(null, param.ToString());
                }
            }
            if (range != null)
            {
                // A single cell yields one formatted string; ContributionArrayToJson would reject
                // a lone non-string value, so this case is handled first.
                if (range.Count == 1)
                {
                    _ret.Add(string.Format("{0}", range.get_Value(System.Type.Missing)));
                }
                else
                {
                    // Multi-cell ranges must be a single row or a single column; otherwise
                    // ContributionArrayToJson returns 2005, which comes back through the catch.
                    string result = Validator.ContributionArrayToJson(range, convertDoubleToInt, rounding);
                    try
                    {
                        Newtonsoft.Json.Linq.JToken rng;
                        if (Newtonsoft.Json.Linq.JObject.Parse(result.ToString()).TryGetValue("param", out rng))
                        {
                            _ret = Newtonsoft.Json.JsonConvert.DeserializeObject<List<dynamic>>(rng.ToString());
                        }
                        else if (result.StartsWith("#"))
                        {
                            return result;
                        }
                    }
                    catch (Exception)
                    {
                        if (result.StartsWith("#"))
                        {
                            return result;
                        }
                    }
                }
            }
            else if (param is string && ((string)param).IsNotEmpty())
            {
                // Plain text is read as a bracketed or bare comma list: "[a, b]" becomes "a" and
                // "b", and "x" becomes one item.
                var paramSingle = ((string)param).RemoveAll("[").RemoveAll("]");
                if (paramSingle.Contains(","))
                {
                    var aUx = paramSingle.Split(',');
                    foreach (var rr in aUx)
                    {
                        _ret.Add(rr.ToString().Trim());
                    }
                }
                else
                {
                    _ret.Add(paramSingle.ToString().Trim()); ;
                }
            }
            else if (param is double || param is int || param is long) //for Contribution or when a literal is passed
            {
                _ret.Add(param);
            }
            // An empty list yields 2007, as does input of any other type such as a bool or null.
            return (_ret != null && _ret.Count > 0) ? (object)_ret : "#Err 2007 - no data to contribute";
        }

        /// <summary>
        /// Convert someting in Excel to a JSON array.
        /// Return this array as string
        /// </summary>
        public static string ContributionArrayToJson(object InputArray, bool ConvertDoubleToInt, int rounding)
        {
            // Keys compare case-insensitively; "param" is the only key ever added.
            Dictionary<String, dynamic> retObj = new Dictionary<String, dynamic>(System.StringComparer.OrdinalIgnoreCase);
            List<dynamic> retList = new List<dynamic>() { };

            if (InputArray == null)
            {
                return "#Err 2007 - no data to contribute";
            }

            dynamic inputObject = null;
            // For a Range, the type tested is that of its value: object[,] for several cells or a
            // scalar for one cell. When that value is null, the Range's own type is kept, and that
            // type leads to 2005.
            Type oType = InputArray.GetType();
            if (InputArray is Excel.Range)
            {
                inputObject = ((Excel.Range)InputArray).get_Value(System.Type.Missing);
                oType = ((object)inputObject)?.GetType() ?? oType;
            }
            else
            {
                inputObject = InputArray;
            }

            // The match is by type name, so only object[,] qualifies; typed arrays such as
            // double[,] fall into the error branch.
            if (oType.Name.Equals("Object[,]"))
            {
                // Input is a two dimensional array
                Array twoDimensionalArray = (Array)inputObject;

                int lowerBound = twoDimensionalArray.GetLowerBound(1);
                int firstUpperBound = twoDimensionalArray.GetUpperBound(0);
                int secondUpperBound = twoDimensionalArray.GetUpperBound(1);

                // Equal upper bounds mean a square block, including a single cell, and such a
                // block is refused.
                if (firstUpperBound == secondUpperBound) { return "#Err 2005 - Contribution : Invalid Array"; }
                // vertical is true when there are more columns than rows. With Excel's 1-based
                // arrays, a 1x3 row has upper bounds 1 and 3, so it is read along dimension 1; a
                // 3x1 column has upper bounds 3 and 1 and is read along dimension 0.
                bool vertical = secondUpperBound > firstUpperBound;
                int upperBound = vertical ? secondUpperBound : firstUpperBound;

                // The short side must be exactly one cell: a 2x3 block has a first upper bound of
                // 2, which is above its lower bound of 1, so it returns 2005.
                if (vertical && firstUpperBound > twoDimensionalArray.GetLowerBound(0)) { return "#Err 2005 - Contribution : Invalid Array"; }
                if (!vertical && secondUpperBound > lowerBound) { return "#Err 2005 - Contribution : Invalid Array"; }

                // lowerBound, taken from dimension 1, also serves as the fixed row index in the
                // vertical case, so both dimensions must start at the same index.
                for (int i = twoDimensionalArray.GetLowerBound(vertical ? 1 : 0); i <= upperBound; ++i)
                {
                    if (vertical)
                    {
                        retList.Add(FormatCellValueToString(twoDimensionalArray.GetValue(lowerBound, i), ConvertDoubleToInt, rounding));
                    }
                    else
                    {
                        retList.Add(FormatCellValueToString(twoDimensionalArray.GetValue(i, lowerBound), ConvertDoubleToInt, rounding));
                    }
                }
            }
            else if (oType.Name.Equals("String"))
            {
                // Input is a single string
                retList.Add(inputObject.ToString().Trim());
            }
            else
            {
                // Unknown input
                return "#Err 2005 - Contribution : Invalid Array";
            }
            // Output looks like {"param":["a","1.5"]}, where every item is already a string
            // produced by FormatCellValueToString or by trimming.
            if (retList.Count > 0)
            {
                retObj.Add("param", retList);
                return Newtonsoft.Json.JsonConvert.SerializeObject(retObj);
            }
            else
            {
                return "#Err 2007 - no data to contribute";
            }
        }

        
        /// <summary>
        /// Formats one cell for contribution JSON. With ConvertDoubleToInt, Convert.ToInt32 rounds
        /// ties to even (2.5 gives "2", 3.5 gives "4") and throws OverflowException outside the
        /// Int32 range. Otherwise rounding is clamped to 0..15, the range Math.Round accepts, and
        /// the number is printed in invariant culture, so 3.14159 at 4 gives "3.1416". Dates become
        /// eight digits (year, month, day), empty and error cells become empty strings, and
        /// anything else becomes trimmed text.
        /// </summary>
        public static string FormatCellValueToString(object cell, bool ConvertDoubleToInt, int rounding)
        {
            if (cell is Double)
            {
                if (ConvertDoubleToInt)
                {
                    return Convert.ToInt32(cell).ToString();
                }
                else
                {
                    if (rounding > 15) { rounding = 15; }
                    if (rounding < 0) { rounding = 0; }
                    return Convert.ToDouble(Math.Round((double)cell, rounding)).ToString(CultureInfo.InvariantCulture);
                }
            }
            else if (cell is DateTime) { return ((DateTime)cell).ToString("yyyyMMdd"); }
            else if (cell is ExcelEmpty || cell is ExcelError) { return string.Empty; }
            else if (cell != null) { return cell.ToString().Trim(); }
            return string.Empty;
        }        

        /// <summary>
        /// Determines If the parameter is empty or within a predifined set of accepted value(s)
        /// </summary>
        public static bool IsValidParam(object myParam, List<string> acceptedSet)
        {
            // Null or empty parameters are rejected; a non-empty value must match an entry
            // exactly, since List.Contains compares case-sensitively.
            if (myParam == null) { return false; }
            var param = myParam.ToString();
            if (string.IsNullOrEmpty(param)) { return false; }
            return (acceptedSet.Contains(param));
        }

        /// <summary>
        /// Checks the validity of the orientation for the output and header parameter with a 
        /// predifined set of accepted values and Applies the change of Orientation or Header if the values are valid
        /// </summary>
        public static void CheckOrientationAndHeader(Dictionary<String, object> advParam)
        {
            // Any orientation other than "Horizontal" (case-insensitive) selects vertical output.
            // These are shared static fields on Functions, so the setting stays in effect for
            // later calls until it is changed.
            if (advParam.ContainsKey("orientation"))
            {
                if (advParam["orientation"].ToString().EqualsIgnoreCase("Horizontal"))
                {
                    Functions.vertical = false;
                }
                else
                {
                    Functions.vertical = true;
                }
            }
            if (advParam.ContainsKey("header"))
            {
                // The header value must be a string; any other type makes this cast throw
                // InvalidCastException.
                var header = (string)advParam["header"];

                // "Header" turns on the header only, "Header & dates" turns on both, "Dates" turns
                // on dates only, and "None" turns off both; any other text leaves both flags
                // unchanged.
                if (header.EqualsIgnoreCase("Header") || header.EqualsIgnoreCase("Header & dates"))
                {
                    Functions.withHeader = true;
                    Functions.withDates = (header.EqualsIgnoreCase("Header & dates")) ? true : false;

                }
                else if (header.EqualsIgnoreCase("Dates") || header.EqualsIgnoreCase("None"))
                {
                    Functions.withHeader = false;
                    Functions.withDates = (header.EqualsIgnoreCase("Dates")) ? true : false;

                }
            }
        }

        /// <summary>
        /// Expands a period keyword into a JSON fragment and merges it into the advanced-parameter
        /// JSON. The returned ResultValidation is either valid, carrying the merged JSON, or
        /// invalid, carrying an error text and code.
        /// </summary>
        public static ResultValidation validatePeriod(String period, Field field , String myAdvParamStr ,bool fromPanel = false){
		    String period_json = null;
		
            if(period.IsNotEmpty()){
			    // A period given as JSON is refused, so only keywords that analyzeKeyWord can
			    // expand are accepted.
			    if(JsonWrapper.IsValidJson(period)){
				    return ResultValidation.GetInvalidResult("#Err 3021 - Period : Invalid keyword '" + period.ToUpper() + "'", Error.GetErrorCode("#Err 3021 - Period : Invalid keyword"));
			    }
			    // The keyword is upper-cased before expansion, so keywords are case-insensitive;
			    // an empty expansion means the keyword is unknown.
			    period_json = Functions.analyzeKeyWord(period.ToUpper(), field);
                if (string.IsNullOrWhiteSpace(period_json))
                {
                    return ResultValidation.GetInvalidResult("#Err 3021 - Period : Invalid keyword '" + period.ToUpper() + "'", Error.GetErrorCode("#Err 3021 - Period : Invalid keyword"));
                }
                // Beta and volatility fields cannot take a reference period, and time-series
                // fields need a reference date; either mismatch gives 3022 with the field id and
                // the period as typed.
                if ((FieldManager.isBetaOrVolatField(field) && period_json.ContainsIgnoreCase("referenceperiod")) || (FieldManager.isTimeSeriesField(field) && !period_json.ContainsIgnoreCase("referencedate"))) {
				    return ResultValidation.GetInvalidResult("#Err 3022 - The field #%field%# doesn't support periods #%period%#, but expects a reference date"
						    .Replace("#%period%#", "'"+period+"'")
						    .Replace("#%field%#","'" + field.FieldId + "'")
						    ,Error.GetErrorCode("#Err 3022 - The field #%field%# doesn't support periods #%period%#, but expects a reference date"));
		            }
		
		            // For beta or volatility fields, a duration from the keyword overrides the one
		            // in the advanced parameters, but only when those parameters already contain a
		            // duration key; the JSON is then serialized again.
		            if(FieldManager.isBetaOrVolatField(field) && period_json.ContainsIgnoreCase("duration")){
			            var periodParam = Newtonsoft.Json.Linq.JObject.Parse(myAdvParamStr);
			            var periodParamToChange = Newtonsoft.Json.Linq.JObject.Parse(period_json);
			            Newtonsoft.Json.Linq.JToken periodValue;
			            if(periodParam.TryGetValue("duration", out periodValue)){
			                periodParam["duration"] = periodParamToChange.GetValue("duration");
			            }
			        myAdvParamStr = Newtonsoft.Json.JsonConvert.SerializeObject(periodParam);
		            }
		    
			        // A missing advanced-parameter string is reported as an invalid keyword.
			        if(myAdvParamStr == null)
			            return ResultValidation.GetInvalidResult("#Err 3021 - Period : Invalid keyword '" + period.ToUpper() +"'",Error.GetErrorCode("#Err 3021 - Period : Invalid keyword"));
		        }else if(!String.IsNullOrWhiteSpace(DefaultValues.ReferencePeriod)){//if the parameter is missing and we have a default value
			        	// When no period is given, the configured default reference period is
			        	// expanded in its place.
			        	period_json = Functions.analyzeKeyWord(DefaultValues.ReferencePeriod.ToUpper(), field);
		        }else if(!field.Services.Any(s => s==(int)LantetixService.DataService)){
		            // Without a period or a default, only fields offered by the data service may
		            // continue without period JSON; all other fields get 3020.
		            return ResultValidation.GetInvalidResult("#Err 3020 - Period : Missing parameter",Error.GetErrorCode("#Err 3020 - Period : Missing parameter"));
		        }
		    

            // For a data-service field with no period, period_json is still null here when it goes
            // into the merge; a null merge result is reported as 3021.
            var myAdvParamJSON = JsonWrapper.MergeJson(myAdvParamStr, period_json, fromPanel);
            return (myAdvParamJSON != null) ? ResultValidation.GetValidResult(myAdvParamJSON) : ResultValidation.GetInvalidResult("#Err 3021 - Period : Invalid keyword '" + period.ToUpper() + "'", Error.GetErrorCode("#Err 3021 - Period : Invalid keyword"));
        }

        /// <summary>
        /// On success, returns two items: the start reference date, then the end reference date or
        /// duration. It returns a one-item list holding an error text when a bound is missing or a
        /// custom field has an end date. It returns null when the JSON cannot be read or the end
        /// has neither key.
        /// </summary>
        internal static List<string> ValidateDates(string fromDate, string toDate, bool customField)
        {
            var from = Functions.analyzeKeyWord(fromDate);
            // Unlike the start, the end is expanded with the third argument set, so it can yield
            // either a reference date or a duration.
            var to = Functions.analyzeKeyWord(toDate, null, true);
            if (from.IsEmpty() || to.IsEmpty())
            {
                return new List<string> { (from.IsEmpty() ? "#Err 3024 - Invalid or missing start date" : "#Err 3025 - Invalid or missing end date or duration") };
            }
            try
            {
                var _ret = new List<string>() { };
                var jsonFrom = Newtonsoft.Json.Linq.JObject.Parse(from);
                // If the start expansion has no "referencedate", GetValue returns null and the
                // resulting NullReferenceException lands in the catch, which leads to null.
                _ret.Add(jsonFrom.GetValue("referencedate").ToString());
                jsonFrom = Newtonsoft.Json.Linq.JObject.Parse(to);
                Newtonsoft.Json.Linq.JToken jToken;
                if (jsonFrom.TryGetValue("referencedate", out jToken))
                {
                    // Custom fields need a duration as the end; an end date replaces the whole
                    // result with the single 3026 error.
                    if (customField)
                    {
                        _ret.Clear();
                        _ret.Add("#Err 3026 - Invalid or missing duration parameter"); ;
                    }
                    else
                        _ret.Add((string)jToken);
                }
                else if (jsonFrom.TryGetValue("duration", out jToken))
                {
                    _ret.Add((string)jToken);
                }
                else return null;
                return _ret;
            }
            catch (Exception e)
            {
                // Only the stack trace is logged, and the caller receives null.
                Validator.Log.Error("CheckDates : " + e.StackTrace);
            }
            return null;
        }

        public static object checkPermissioned(string inputFeed)
        {
            // Returns an error string for a missing feed; otherwise returns a bool telling whether
            // the feed is known.
            if (inputFeed == null || inputFeed.IsEmpty())
            {
                return "#Err 3005 - Invalid feed";
            }
            // Feeds are fetched lazily whenever either lookup map is empty.
            if (LantetixIDP.MapIdFeed.Count == 0 || LantetixIDP.MapCodeFeed.Count == 0)
            {
                LantetixIDP.GetFeeds();
            }
            int feed;
            // Numeric input such as "12" is looked up as a feed id; any other text, such as a feed
            // code, is looked up in the code map.
            if (int.TryParse(inputFeed, out feed))
            {
                return (LantetixIDP.MapIdFeed.ContainsKey(feed) ? true : false);
            }
            else
            {
                return (LantetixIDP.MapCodeFeed.ContainsKey(inputFeed) ? true : false);
            }
        }

        /// <summary>
        /// Used for AddinInfo function.
        /// Returns 2D object array with versions by Package
        /// </summary>
        /// <returns></returns>
        public static object checkAddinVersion()
        {
            // Versions arrive as package-to-version pairs; the table gets a header row plus one
            // row per package, two columns wide.
            var OSInfo = (Dictionary<String, object>)MiriNia.Activity.GetVersions(true);
            int _colCount = 2;
            object[,] _ret = new object[OSInfo.Count + 1, _colCount];
            int _i = 0;
            foreach (KeyValuePair<string, object> kv in OSInfo)
            {
                // The header is written on the first pass of the loop, so with no packages the
                // single row stays empty.
                if (_i == 0)
                {
                    _ret[_i, 0] = "Package";
                    _ret[_i, 1] = "Version";
                }

                // Data rows are shifted down by one so they sit below the header.
                _ret[_i + 1, 0] = kv.Key;
                _ret[_i + 1, 1] = kv.Value;
                _i++;
            }

            return _ret;
        }

        /// <summary>
        /// transform the compact of parameters of duration into a json
        /// it doesn't purports to verify the integrity of metrics, it just passes these values to the webservice
        ///ex : 1Y
        /// </summary>        
        public static string ValidateDuration(string param)
        {
            // Empty input returns an empty string, while input that ParseComposedDuration cannot
            // split returns null, so callers can tell an absent value from an invalid one.
            string _ret = string.Empty;

            if (param.IsNotEmpty())
            {
                int i = 0;
                string s = string.Empty;

                var aux = Lantetix.Excel.Functions.Constants.ParseComposedDuration(param);
                if (aux != null)
                {
                    try
                    {
                        // The count goes through Int32, so a count of "01" with unit "Y" comes out
                        // as "1Y". If conversion throws before s is set, the result is the number
                        // alone, or "0" if the count itself failed.
                        i = Convert.ToInt32(aux[0]);
                        s = aux[1];
                    }
                    catch
                    {
                        //swallow error - s is invalid and will raise an invalid metric
                    }
                    _ret = i.ToString() + s;
                }
                else return null;
            }

            return _ret;
        }

        /// <summary>
        /// Reads an integer "property" or "rank" from the advanced-parameter JSON. A missing key,
        /// an unconvertible value or any other name returns 0, the same as a real zero. Malformed
        /// JSON makes JObject.Parse throw.
        /// </summary>
        public static int getParam(string listParameters, string param)
        {
            var jAdvParam = Newtonsoft.Json.Linq.JObject.Parse(listParameters);
            Newtonsoft.Json.Linq.JToken jToken;
            switch (param)
            {
                case "property":
                    Int32 _TRval;
                    if (jAdvParam.TryGetValue("property", out jToken) && jToken.TryConvertValue<int>(out _TRval, 0))
                        return _TRval;
                    break;
                case "rank":
                    Int32 _NKval;
                    if (jAdvParam.TryGetValue("rank", out jToken) && jToken.TryConvertValue<int>(out _NKval, 0))
                        return _NKval;
                    break;
            }

            return 0;
        }



    }
}
