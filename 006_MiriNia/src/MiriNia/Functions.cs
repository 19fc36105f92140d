namespace MiriNia {
    using System;
    using System.Collections.Generic;
    using System.Globalization;
    using System.IO;
    using System.Linq;
    using ExcelDna.Integration;
    using Newtonsoft.Json;
    using Newtonsoft.Json.Linq;
    using WelnoFen;
    using log4net;
    using Lantetix.Excel.Common.Business;
    using Lantetix.Excel.Common.Model;
    using Lantetix.Excel.Common.Utils;
    using Lantetix.Excel.Common.IDP;
    using Lantetix.Excel.Functions;
    using static Lantetix.Excel.Functions.Constants;
    using MiriNia.Model;
    using MiriNia.View;
    using MiriNia.Query;
    using System.Reflection;
    using ExcelDna.Integration.CustomUI;
    using ExcelDna.Integration.Rtd;
    using System.Runtime.InteropServices;
    using Microsoft.CSharp.RuntimeBinder;
    using XLParser;
    using Binder = Microsoft.CSharp.RuntimeBinder.Binder;
    using ExcelAsyncUtil = ExcelDna.Integration.ExcelAsyncUtil;
    using System.Windows.Forms;

    /// <summary>
    /// Exposes client functions on the ExcelDNA interface
    /// </summary>
    public class Functions {
        /// <summary>
        /// Logger named after this class; failures in the Task and perform methods are written
        /// here, and several of them are also sent on through ServerService.sendCrashReport.
        /// </summary>
        private static readonly ILog Log = LogManager.GetLogger(MethodBase.GetCurrentMethod().DeclaringType);

        public static string matrixFormula = string.Empty;

        /// <summary>
        /// Argument help text shown in Excel's function wizard, reused for the company_code
        /// arguments and for the search_string argument of INFINSTRUMENTSEARCH.
        /// </summary>
        private const string COMPANY_DESCRIPTION = "Lantetix Analytics company identifier. Example: 00378EF (Company Code for Danone)";
        private const string INSTRUMENT_DESCRIPTION = "Instrument Code or ISIN";

        // Lantetix Analytics Functions

        /// <summary>
        /// The Excel INFGET function which uses MiriNia.
        /// </summary>
        /// <param name="companyCode"></param>
        /// <param name="fieldId"></param>
        /// <param name="period"></param>
        /// <param name="advParam"></param>
        /// <returns></returns>
        [ExcelFunction(Description =
                       "Lantetix Analytics Function - Retrieve one fundamental, estimates data or time serie point " +
                       "from a combination of a companyCode, a field and a defined period. Can handle extra parameters set as a 2-dimensional array.",
                       IsVolatile = false, Name = "INFGET", IsHidden = false, IsThreadSafe = true, IsMacroType = true,
                       HelpTopic = "https://helpcenter.example/excel-add-in/latest/?contentKey=111")]
        public static object InfGet(
            [ExcelArgument(Name = "company_code", Description = COMPANY_DESCRIPTION)]
            string companyCode,
            [ExcelArgument(Name = "field_name", Description = FIELD_DESCRIPTION)]
            string fieldId,
            [ExcelArgument(Name = "period", Description = PERIOD_DESCRIPTION)]
            string period,
            [ExcelArgument(Name = "advanced_parameter", Description = ADVANCED_PARAM_DESCRIPTION,AllowReference=false)]
            object advParam)
        {
            // Runs first in every entry point, ahead of the login checks and cache reads that use
            // FunctionsAddin's static members.
            FunctionsAddin addin = new FunctionsAddin();
            addin.InitializeTasks();
            string custom_field = string.Empty;
            // When the login failed, only the maintenance case and the missing-token case stop the
            // call here; a failed login that still has a token falls through to the normal path
            // below.
            if (FunctionsAddin.LoginFailed) {
                if (ServerService.ServerInMaintenance) {
                    return Error.displayError("#Err 1007 - Service Unavailable", false, true);
                }

                if (FunctionsAddin.myAuthenticate.Token == null) {
                    return Error.displayError("#Err 1008 - Connection Error", false, true);
                }
            }

            // An empty field while the static newField flag is on, or a period of NEWFIELD in any
            // letter case, returns an empty cell without validating or querying anything.
            if ((newField && fieldId.IsEmpty())
                || (period.IsNotEmpty() && period.EqualsIgnoreCase("NEWFIELD")))
                return string.Empty;

            // ValidateField returns either a Field or a value to show in the cell; a string
            // message or ExcelErrorNA is passed back unchanged, and only a Field goes on.
            object validation = Validator.ValidateField(fieldId, CacheItemCaller.INFGET, companyCode);
            if (validation.GetType().Equals(typeof(string)) || validation.Equals(ExcelError.ExcelErrorNA)) {
                return validation;
            }

            Field field = (Field)validation;

            // A field id containing '#' is treated as a custom expression; its raw text is kept
            // and used in place of the plain field id in the cache key and in the choice of
            // format.
            if (fieldId.Contains("#")) custom_field = fieldId;

            if (custom_field.IsNotEmpty()) {
                // The base field that the custom expression names may differ from the id the
                // validator resolved; in that case every occurrence of the base name in the
                // upper-cased expression is replaced with the resolved id, so the expression
                // carries the canonical field.
                string real_field = Constants.GetFieldByCustomField(fieldId.Trim());
                if (!real_field.EqualsIgnoreCase(field.FieldId)) {
                    custom_field = custom_field.ToUpper().Replace(real_field, field.FieldId);
                }
            }
            // The advanced parameter range is parsed and validated against the trimmed company,
            // period and field; myAdvParamStr is the JSON text that becomes part of the cache key
            // and is parsed again by getRoundingDecimals.
            AdvancedParameters myAdvParam = new AdvancedParameters(advParam, ConvertDoubleToInt : true);
            ResultValidation myParamValidation = myAdvParam.ValidateAllParameters(companyCode.Trim(), period.Trim(), field, CacheItemCaller.INFGET, custom_field);
            if (myParamValidation.IsNotValid) {
                return Error.displayError(myParamValidation.Text);
            }
            
            // The company code is trimmed here and upper-cased for the cache lookup inside
            // TaskInfGet.
            return TaskInfGet(companyCode.Trim(), field, myAdvParam.myAdvParamStr, custom_field);
        }

        /// <summary>
        /// Reads one INFGET value from cacheInfGet and turns it into a cell value. An empty string
        /// shows ExcelErrorGettingData; otherwise the cache item's status is advanced and the text
        /// is mapped to Excel's #N/A, a displayed error message, or a value formatted by
        /// GetFormatedResult.
        /// </summary>
        private static object TaskInfGet(string companyCode, Field field, string myAdvParamStr, string custom_field) {
            // The field id is upper-cased for the lookup; a null field gives a null id here rather
            // than an exception.
            string fieldID = field != null ? field.FieldId.ToUpper() : null;
            string mystr = FunctionsAddin.cacheInfGet.GetInfGetValue(companyCode.ToUpper(), fieldID, myAdvParamStr, custom_field);
            try {
                if (string.IsNullOrEmpty(mystr))
                    return ExcelError.ExcelErrorGettingData;

                // Custom-field values are keyed by the custom expression, so the key must be
                // rebuilt with it to find the same item the lookup used.
                fieldID = custom_field.IsNotEmpty() ? custom_field : fieldID;

                string searchKey = CacheInfGet.GetKey(companyCode, fieldID, myAdvParamStr);
                // Each call moves the item one status step; see ChangeItemStatus.
                ChangeItemStatus(FunctionsAddin.cacheInfGet[searchKey]);

                // Checked before the '#' test below because '#N/A' also starts with '#'; this
                // order returns Excel's native #N/A error instead of a formatted message. The text
                // NAN, in any case, is treated the same.
                if (mystr.ContainsIgnoreCase("#N/A") || mystr.EqualsIgnoreCase("NAN"))
                    return ExcelError.ExcelErrorNA;

                // Any other text starting with '#' or containing '#Err' is a server message and is
                // formatted by Error.displayError.
                if (mystr.Contains("#Err") || mystr.StartsWith("#")) {
                    return Error.displayError(mystr);
                }

                return GetFormatedResult(field, myAdvParamStr, mystr, custom_field);

            }

            catch (Exception ex) {
                // On an unexpected exception the raw cached text is returned, so the cell still
                // shows what was received, after logging and sending a crash report.
                Log.Error("TaskInfGet", ex);
                ServerService.sendCrashReport(ex, null);
                return mystr;
            }
        }

        /// <summary>
        /// Converts cached text into a cell value by format. Custom expressions containing GROWTH,
        /// CAGR, RELSTDDEV or PERF count as percent, ones containing DATE as dates, and anything
        /// else uses the field's Format. Number and empty formats are parsed with the invariant
        /// culture and may be rounded; percent and multiples are parsed unrounded; dates are parsed
        /// as round-trip text; whatever fails to parse comes back as the original text.
        /// </summary>
        private static object GetFormatedResult(Field field, string myAdvParamStr, string mystr, string custom_field=null) {
            string fieldID = field != null ? field.FieldId : "field_empty";
            CultureInfo ci = CultureInfo.CurrentCulture;
            // Formats handled for MiriNia fields : Number, Percent, Multiples and date (GROWTH is a custom field)
            string format;
            // The percent test comes first, so a custom expression containing both GROWTH and DATE
            // is formatted as a percent.
            if (custom_field!= null && (custom_field.ContainsIgnoreCase("GROWTH") || custom_field.ContainsIgnoreCase("CAGR") ||
                                        custom_field.ContainsIgnoreCase("RELSTDDEV") || custom_field.ContainsIgnoreCase("PERF")))
                format = "percent";
            else if (custom_field != null && custom_field.ContainsIgnoreCase("DATE")){
                format = "date";
            }
            else
                format = field.Format;

            // CONSRECO skips the number path entirely; it then misses the percent and date tests
            // and reaches the final return with its text unchanged.
            if (format.EqualsIgnoreCase("") || format.EqualsIgnoreCase("number")) {
                if (!field.FieldId.EqualsIgnoreCase("CONSRECO")) { // Cannot Convert To Double => BUY: The Consensus Mean Rating is 100%
                    try {
                        // InvariantCulture makes '1234.5' read the same under any user locale;
                        // with no advanced parameters the parsed number is returned unrounded.
                        double myResult = Convert.ToDouble(mystr, CultureInfo.InvariantCulture);
                        if (string.IsNullOrEmpty(myAdvParamStr))
                            return myResult;
                        else {
                            JObject jobjParams = JObject.Parse(myAdvParamStr);

                            string scaleFactor = string.Empty;
                            // Rounding applies only to fields flagged Scale; for others
                            // scaleFactor stays empty and the number is returned as parsed.
                            // Example: scalefactor 'M' gives '1', so 1234.5678 becomes 1234.6.
                            if(field != null && field.Scale)
                                scaleFactor = getRoundingDecimals(myAdvParamStr);
                            
                            if (scaleFactor.IsEmpty()) {
                                return myResult;
                            }
                            // A zero result is returned as the original text rather than going
                            // through roundingDecimals.
                            if (myResult != 0)
                                return roundingDecimals(myResult, scaleFactor);
                            else
                                return mystr;
                        }
                    }
                    catch (System.Exception ex) {
                        Log.Error("TaskInfGet->Convert.ToDouble", ex);
                        string msg = "GetFormatedResult error on Field id : " + fieldID + ", with value : " + mystr + " - ";
                        ServerService.sendCrashReport(ex, msg);
                        return mystr;
                    }
                }
            }
            // Percent and multiples are returned as parsed doubles, with no rounding and no scale
            // factor applied.
            if (format.EqualsIgnoreCase("percent") || format.EqualsIgnoreCase("multiples")) {
                try {
                    double myResult = Convert.ToDouble(mystr, CultureInfo.InvariantCulture);
                    return myResult;
                }
                catch (System.Exception ex) {
                    Log.Error("TaskInfGet->Convert.ToDouble", ex);
                    string msg = "GetFormatedResult error on Field id : " + fieldID + ", with value : " + mystr + " - ";
                    ServerService.sendCrashReport(ex, msg);
                    return mystr;
                }
            } else if (format.EqualsIgnoreCase("date")) {
                try {
                    // RoundtripKind keeps the kind given by an offset or a trailing Z; a parse
                    // failure is logged only at debug level and the raw text is returned.
                    System.DateTime myDatePart = DateTime.Parse(mystr, null, DateTimeStyles.RoundtripKind);
                    return myDatePart;
                }
                catch (System.Exception ex) {
                    Log.Debug(ex);
                    return mystr;
                }
            }

            // Formats other than number, percent, multiples and date, and the CONSRECO case, end
            // here with the text unchanged.
            return mystr;
        }

        /// <summary>
        /// Returns, as text, the decimal count that roundingDecimals uses. For matrices it reads
        /// roundingdecimals or defaults to '4'. For single values scalefactor wins: millions or M
        /// gives '1', thousands or K gives '2', unit or U gives '4', and any other value falls back
        /// to roundingdecimals, which is null when that key is absent. advParameters is parsed
        /// first, so it must be valid JSON.
        /// </summary>
        public static string getRoundingDecimals(string advParameters, bool fromMatrix = false) {
            JObject jobjParams = JObject.Parse(advParameters);

            string scaleFactor;

            if (fromMatrix) {
                if (advParameters != null && jobjParams.ContainsKey("roundingdecimals")) {
                    scaleFactor = (string)jobjParams.GetValue("roundingdecimals", StringComparison.CurrentCultureIgnoreCase);
                } else // Default value for rounding in matrices
                    scaleFactor = "4";
            } else {
                string scaling = (string) jobjParams.GetValue("scalefactor", StringComparison.CurrentCultureIgnoreCase);

                if (scaling.EqualsIgnoreCase("millions") || scaling.EqualsIgnoreCase("M")) {
                    scaleFactor = "1";
                } else if (scaling.EqualsIgnoreCase("thousands") || scaling.EqualsIgnoreCase("K")) {
                    scaleFactor = "2";
                } else if (scaling.EqualsIgnoreCase("unit") || scaling.EqualsIgnoreCase("U")) {
                    scaleFactor = "4";
                } else {
                    scaleFactor = (string) jobjParams.GetValue("roundingdecimals", StringComparison.CurrentCultureIgnoreCase);
                }
            }

            return scaleFactor;
        }

        /// <summary>
        /// Returns the valuename entry of the advanced parameters, or null when it is absent;
        /// TaskInfGetTable passes it to getResultTableArray to choose which value of each table
        /// cell is shown.
        /// </summary>
        public static string getEstimatesParameter(string advParameters) {
            JObject jobjParams = JObject.Parse(advParameters);
            string valueName = null;

            if (advParameters != null && jobjParams.ContainsKey("valuename")) {
                valueName = (string)jobjParams.GetValue("valuename");
            } 

            return valueName;
        }

        /// <summary>
        /// Setting the error and resize the array accordingly.
        /// </summary>
        /// <param name="errorMsg"></param>
        /// <param name="resize"></param>
        /// <returns></returns>
        public static object setErrorResponse(object errorMsg, bool resize = true) {
            // Setting the error
            var errorResponse = new object [1, 1];
            errorResponse[0, 0] = errorMsg;
            // The message is wrapped in a 1x1 array so array formulas get an array back. On Excel
            // 365 that array is returned unchanged; elsewhere DoResize is applied unless resize is
            // false.
            if (ExcelWrapper.isExcel365()) {
                return errorResponse;
            }
            // With resize false both paths return the object[,] itself, which is why
            // getResultArray and the other builders can cast the result to object[,].
            if (resize) {
                return ResizeTestFunctions.DoResize(errorResponse);
            }

            return errorResponse;
        }

        /// <summary>
        /// Checks whether Excel supports the Dynamic Array calculation engine.
        /// </summary>
        [ExcelFunction(IsHidden = true)]
        public static bool SupportsDynamicArrays() {
            // Probes Excel once and caches the answer in _supportsDynamicArrays; any exception
            // from the probe counts as no support. Later calls return the cached value without
            // calling Excel again.
            if (_supportsDynamicArrays == null) {
                try {
                    XlCall.Excel(614, new object[] { 1 }, new object[] { true });
                    _supportsDynamicArrays = true;
                }
                catch (Exception) {
                    _supportsDynamicArrays = false;
                }
            }

            return (bool) _supportsDynamicArrays;
        }

        /// <summary>
        /// Null until SupportsDynamicArrays first runs; after that it holds its answer for the rest
        /// of the process.
        /// </summary>
        private static bool? _supportsDynamicArrays;

        private const string FROM_DATE_DESCRIPTION =
            "The desired start date to retrieve the data, specified in YYYYMMDD mode.";

        private const string TO_DATE_DESCRIPTION = "The desired end date to retrieve the data, specified in YYYYMMDD mode. " +
                                                   "Can also be the duration parameter ('3weeks','1year'...)";

        private const string FIELD_INFGETHIST_DESCRIPTION =
            "The name of the field to retrieve. Example: CLOSE, HIGH, LOW...";

        /// <summary>
        /// Lantetix Analytics Function inspired from the bloomberg display. It will take a company code and retrieve data from the MiriNia between the specified dates.
        /// </summary>
        /// <returns></returns>
        [ExcelFunction(Description =
                       "Lantetix Analytics Function - Displays a history of time series points for a given company on a given period of time.",
                       IsVolatile = false, Name = "INFGETHIST", IsHidden = false, IsThreadSafe = true, IsMacroType = true,
                       HelpTopic = "https://helpcenter.example/excel-add-in/latest/?contentKey=120")]
        public static object InfGetHist(
            [ExcelArgument(Name = "company_code", Description = COMPANY_DESCRIPTION)]
            string companyCode,
            [ExcelArgument(Name = "fields_name_Range", Description = FIELD_INFGETHIST_DESCRIPTION, AllowReference = false)]
            string fieldId,
            [ExcelArgument(Name = "from_Date", Description = FROM_DATE_DESCRIPTION)]
            string fromDate,
            [ExcelArgument(Name = "to_Date", Description = TO_DATE_DESCRIPTION)]
            string toDate,
            [ExcelArgument(Name = "advanced_parameter", Description = ADVANCED_PARAM_DESCRIPTION,AllowReference=false)]
            object advParam)
        {
            // Same start-up as INFGET, except that a failed FieldManager.LoadMap also enters the
            // error branch, and messages are wrapped by setErrorResponse because this function
            // returns an array.
            FunctionsAddin addin = new FunctionsAddin();
            addin.InitializeTasks();
            if (FunctionsAddin.LoginFailed || !FieldManager.LoadMap(false)) {
                if (ServerService.ServerInMaintenance) {
                    return setErrorResponse(Error.displayError("#Err 1007 - Service Unavailable"));
                }

                if (FunctionsAddin.myAuthenticate.Token == null) {
                    return setErrorResponse(Error.displayError("#Err 1008 - Connection Error"));
                }
            }

            // These static flags shape getResultArray: a header row, the date in the first column,
            // and one row per date. They are set on every call because other entry points change
            // them.
            withHeader = true;
            vertical = true;
            withDates = true;

            string custom_field = string.Empty;

            object validation = Validator.ValidateField(fieldId, CacheItemCaller.INFGETHIST, companyCode);
            if (validation.GetType().Equals(typeof(string)) || validation.Equals(ExcelError.ExcelErrorNA)) {
                return validation;
            }

            Field field = (Field)validation;
            
            if (fieldId.Contains("#")) custom_field = fieldId;

            // ValidateDates returns null for an unusable range, a one-element list holding an
            // error message, or the list of periods; the first element serves as the period for
            // ValidateAllParameters and the whole list goes into the cache key.
            var datesList = Validator.ValidateDates(fromDate, toDate, custom_field.IsNotEmpty());
            if (datesList == null){
                return setErrorResponse(Error.displayError("#Err 3023 - Invalid or missing dates range (start date, end date or duration)"));
            }

            if (datesList.Count == 1) {
                return setErrorResponse(Error.displayError(datesList[0]));
            }

            // Unlike INFGET, the base name is replaced only when the custom expression does not
            // already contain the resolved field id.
            if (custom_field.IsNotEmpty() && !custom_field.ContainsIgnoreCase(field.FieldId)) {
                string real_field = Constants.GetFieldByCustomField(fieldId.Trim());
                custom_field = custom_field.ToUpper().Replace(real_field, field.FieldId);
            }

            AdvancedParameters myAdvParam = new AdvancedParameters(advParam, ConvertDoubleToInt: true);
            ResultValidation myParamValidation = myAdvParam.ValidateAllParameters(companyCode.Trim(), datesList.First().Trim(), field, CacheItemCaller.INFGETHIST,
                                                                                  custom_field, datesList);
            if (myParamValidation.IsNotValid) {
                return Error.displayError(myParamValidation.Text);
            }

            // The trimmed company code is passed on; TaskInfGetRange upper-cases it for both the
            // lookup and the key.
            return TaskInfGetRange(myAdvParam.myAdvParamStr, companyCode.Trim(), field, datesList, custom_field);
        }

        /// <summary>
        /// Reads an INFGETHIST result from cacheInfArrays. The first time the result is JSON text:
        /// it becomes a date-keyed dictionary, is laid out by getResultArray, and the array is
        /// stored back into the cache item, so on later reads the result is already an object[,]
        /// and is returned directly.
        /// </summary>
        private static object TaskInfGetRange(string listParameters, string companyCode, Field field, List<string> periods, string custom_field) {
            object result = FunctionsAddin.cacheInfArrays.GetInfGetMatrixValue(companyCode.ToUpper(), field.FieldId, listParameters, periods, custom_field);
            try {
                Dictionary<string, Dictionary<string, object>> dicoResult = new Dictionary<string, Dictionary<string, object>>();
                if (result == null)
                    return ExcelError.ExcelErrorGettingData;

                string fieldID = custom_field.IsNotEmpty() ? custom_field : field.FieldId;

                // The key is built from the same upper-cased code, field or custom expression,
                // parameters and periods, then upper-cased again to index InfGetMatrixCacheValues.
                string searchKey = CacheInfArrays.GetKey(companyCode.ToUpper(),
                                                         fieldID, listParameters, periods);
                CacheItem item1 = FunctionsAddin.cacheInfArrays.InfGetMatrixCacheValues[searchKey.ToUpper()];

                // '[]' is an empty answer; it and '#N/A' both become a 1x1 #N/A. The status is
                // advanced before each early return, just as on the success path.
                if (result.Equals("[]") || result.Equals("#N/A")) {
                    ChangeItemStatus(item1);
                    return setErrorResponse(ExcelError.ExcelErrorNA);
                }

                if (result.ToString().StartsWith("#Err")) {
                    ChangeItemStatus(item1);
                    return setErrorResponse(Error.displayError(result));
                }

                // The text may hold several JSON values one after another; SupportMultipleContent
                // lets the reader carry on past the first, and each object it meets is
                // deserialised and dispatched on its integer entity field.
                if (result.GetType().Equals(typeof(string))) {
                    string item = result.ToString();
                    // property selects a column in the dividend, target price and consensus
                    // tables; getDicoValue receives it, and values above each table's column count
                    // are rejected before conversion.
                    int property = Validator.getParam(listParameters, "property");
                    using (JsonTextReader reader = new JsonTextReader(new StringReader(item))) {
                        JsonSerializer serializer = new JsonSerializer();
                        reader.SupportMultipleContent = true;
                        while (reader.Read()) {
                            if (reader.TokenType == JsonToken.StartObject) {
                                JObject obj = serializer.Deserialize<JObject>(reader);
                                int typeVal = (int)obj.GetValue("entity");
                                switch (typeVal) {
                                    // An Error entity ends the whole response and shows its
                                    // message, even when earlier objects were already collected.
                                    case (int)Supported.Error:
                                        return setErrorResponse(Error.displayError((Transparency.CreateGenericItem<ErrorItemDto>(obj)).Message)); ;
                                    case (int)Supported.OHLC:
                                    case (int)Supported.OHLCV:
                                    case (int)Supported.OHLC_EP:
                                    // All price-like entities share the time point DTO. Rows are
                                    // keyed by ValueDate, so a later object for the same date
                                    // replaces the earlier one.
                                    case (int)Supported.TimePoint:
                                        TimePointDto timePoint = Transparency.CreateGenericItem<TimePointDto>(obj);
                                        if (timePoint != null) {
                                            if (dicoResult.Count > 0 && dicoResult.ContainsKey(timePoint.ValueDate)) {
                                                Dictionary<string, object> createDico = dicoResult[timePoint.ValueDate];
                                                dicoResult[timePoint.ValueDate] = timePoint.getDicoValue();
                                            } else {
                                                Dictionary<string, object> createDico = new Dictionary<string, object>();
                                                dicoResult.Add(timePoint.ValueDate, timePoint.getDicoValue());
                                            }
                                        } else Log.Debug("TaskInfGetRange : error conversion into TimePointDto");
                                        break;
                                    case (int)Supported.Dividends:
                                        // Dividends are keyed by ExecutionDate rather than
                                        // ValueDate; the property check runs before the null
                                        // check, so a bad property is reported even when
                                        // conversion fails.
                                        DividendsDto divItem = Transparency.CreateGenericItem<DividendsDto>(obj);
                                        if (property > 3)
                                            return setErrorResponse(Error.displayError("#Err 3036 - Invalid property parameter:  Dividends table has only 3 columns."));
                                        if (divItem != null) {
                                            if (dicoResult.Count > 0 && dicoResult.ContainsKey(divItem.ExecutionDate)) {
                                                Dictionary<string, object> createDico = dicoResult[divItem.ExecutionDate];
                                                dicoResult[divItem.ExecutionDate] = divItem.getDicoValue(property);
                                            } else {
                                                Dictionary<string, object> createDico = new Dictionary<string, object>();
                                                dicoResult.Add(divItem.ExecutionDate, divItem.getDicoValue(property));
                                            }
                                        } else Log.Debug("TaskInfGetRange : error conversion into DividendsDto");
                                        break;
                                    case (int)Supported.TargetPrice:
                                        // Target prices follow the dividend pattern, keyed by
                                        // ValueDate, with property limited to 8.
                                        TargetPriceMatrixDto targetPriceItem = Transparency.CreateGenericItem<TargetPriceMatrixDto>(obj);
                                        if (property > 8)
                                            return setErrorResponse(Error.displayError("#Err 3036 - Invalid property parameter:  TargetPrice table has only 8 columns."));
                                        if (targetPriceItem != null) {
                                            if (dicoResult.Count > 0 && dicoResult.ContainsKey(targetPriceItem.ValueDate)) {
                                                Dictionary<string, object> createDico = dicoResult[targetPriceItem.ValueDate];
                                                dicoResult[targetPriceItem.ValueDate] = targetPriceItem.getDicoValue(property);
                                            } else {
                                                Dictionary<string, object> createDico = new Dictionary<string, object>();
                                                dicoResult.Add(targetPriceItem.ValueDate, targetPriceItem.getDicoValue(property));
                                            }
                                        } else Log.Debug("TaskInfGetRange : error conversion into TargetPriceMatrixDto");
                                        break;
                                    case (int)Supported.ConsensusReco:
                                        // Consensus recommendations follow the same pattern, keyed
                                        // by ValueDate, with property limited to 7.
                                        ConsensusRecoDto consenRecoItem = Transparency.CreateGenericItem<ConsensusRecoDto>(obj);
                                        if (property > 7)
                                            return setErrorResponse(Error.displayError("#Err 3036 - Invalid property parameter:  ConsensusReco table has only 7 columns."));
                                        if (consenRecoItem != null) {
                                            if (dicoResult.Count > 0 && dicoResult.ContainsKey(consenRecoItem.ValueDate)) {
                                                Dictionary<string, object> createDico = dicoResult[consenRecoItem.ValueDate];
                                                dicoResult[consenRecoItem.ValueDate] = consenRecoItem.getDicoValue(property);
                                            } else {
                                                Dictionary<string, object> createDico = new Dictionary<string, object>();
                                                dicoResult.Add(consenRecoItem.ValueDate, consenRecoItem.getDicoValue(property));
                                            }
                                        } else Log.Debug("TaskInfGetRange : error conversion into ConsensusRecoDto");
                                        break;
                                    default:
                                        // Objects with any other entity code are logged and
                                        // skipped, and reading continues with the rest of the
                                        // stream.
                                        string entityType = ((object)obj).ToString();
                                        Log.Debug("TaskInfGetRange : entityType unknown - " + entityType);
                                        break;
                                }
                            }
                        }
                    }
                } else {
                    // A non-string result is an array built and cached by an earlier call; it is
                    // returned as is on Excel 365 and resized elsewhere.
                    if (ExcelWrapper.isExcel365()) {
                        return result;
                    }
                    return (ResizeTestFunctions.DoResize((object[,]) result));
                }

                // Matrices use roundingdecimals or a default of 4 decimals; scalefactor is not
                // read on this path.
                string myDecimals = getRoundingDecimals(listParameters, true);
                object[,] resultArray = getResultArray(dicoResult, vertical, myDecimals);

                result = resultArray;

                // Update the cacheItem
                item1.Result = result;
                // Storing the finished array is what sends later calls into the non-string branch
                // above instead of parsing the JSON again.
                FunctionsAddin.cacheInfArrays[searchKey] = item1;
                // The status is advanced only after the array is stored.
                ChangeItemStatus(item1);

                if (ExcelWrapper.isExcel365()) {
                    return resultArray;
                }

                return ResizeTestFunctions.DoResize(resultArray);
            }
            catch (System.Exception e) {
                // Any exception while parsing or laying out ends in the generic '#Err 2000'
                // message, wrapped as a 1x1 array.
                Log.Error("TaskInfGetRange : " + e.Message);
                return setErrorResponse(Error.displayError("#Err 2000 - Error Getting Data"));
            }
        }

        /// <summary>
        /// Lays out date-keyed rows as a 2-D array. Width is the first date's value count, plus one
        /// when withDates is on; height is the date count, plus one when withHeader is on. Example,
        /// vertical with header and dates: 3 dates each holding CLOSE and HIGH give a 4x3 array,
        /// with row 0 'DATES','CLOSE','HIGH' and then one row per date. Horizontal mode swaps the
        /// dimensions, putting dates across row 0 and field names down column 0.
        /// </summary>
        internal static object[,] getResultArray(Dictionary<string, Dictionary<string, object>> dicoResult, bool vertical, string myDecimals) {
            int nbrDico = dicoResult.Count == 0 ? 0 : dicoResult.ElementAt(0).Value.Count;
            if(withDates) nbrDico++;
            int nbrResult = dicoResult.Count;
            if(withHeader) nbrResult++;
            object[,] arrayResult = vertical ? new object[nbrResult, nbrDico] : new object[nbrDico, nbrResult];

            // The array is allocated before this check, but an empty dictionary returns a 1x1 #N/A
            // instead; with resize false the cast to object[,] holds.
            if (dicoResult.Count == 0) {
                return (object[,])setErrorResponse("#N/A", false);
            }

            for (int i = 0; i < dicoResult.Count; i++) {
                Dictionary<string, object> item = dicoResult.ElementAt(i).Value;
                if (vertical) {
                    // h skips the header row. The inner loop runs one step past item.Count because
                    // j = 0 is the date column and j > 0 stands for value j - 1.
                    int h = withHeader ? i + 1 : i;
                    for (int j = 0; j <= item.Count; j++) {
                        // l is the target column: with dates, value j - 1 goes in column j;
                        // without dates, column j - 1.
                        int l = withDates ? j : j - 1;
                        if (i == 0 && j == 0 && withHeader) {
                            arrayResult[0, 0] = "DATES";
                        }
                        if(withDates && j == 0){
                            try {
                                DateTime datePart;
                                // Keys that parse as dates are written as DateTime; keys that do
                                // not are written as their text.
                                if (DateTime.TryParse(dicoResult.ElementAt(i).Key, null,
                                    DateTimeStyles.RoundtripKind, out datePart)) {
                                    arrayResult[h, 0] = datePart;
                                } else {
                                    arrayResult[h, 0] = dicoResult.ElementAt(i).Key;
                                }
                            }
                            catch (System.Exception) {
                                arrayResult[h, 0] = "#N/A";
                            }
                        }
                        if (j > 0) {
                            // Header names come from the first date only, so later dates must hold
                            // the same keys in the same order for their values to line up under
                            // them.
                            if (i == 0 && withHeader) {
                                arrayResult[0, l] = item.ElementAt(j - 1).Key;
                            }
                            try {
                                // Doubles are rounded with myDecimals; ints and strings are
                                // copied; any other type, including null, becomes the text '#N/A'.
                                if (item.ElementAt(j - 1).Value is double) {
                                    double roundResult = roundingDecimals((double)item.ElementAt(j - 1).Value,
                                        myDecimals);
                                    arrayResult[h, l] = roundResult;
                                } else if (item.ElementAt(j - 1).Value is int) {
                                    arrayResult[h, l] = (int)item.ElementAt(j - 1).Value;
                                } else if (item.ElementAt(j - 1).Value is string) {
                                    arrayResult[h, l] = (string)item.ElementAt(j - 1).Value;
                                } else {
                                    arrayResult[h, l] = "#N/A";
                                }
                            }
                            catch (System.Exception) {
                                arrayResult[h, l] = "#N/A";
                            }
                        }
                    }
                } else {
                    // Horizontal: k is the column for this date and l the row for value j, each
                    // shifted by one to leave row 0 for dates and column 0 for names.
                    for (int j = 0; j < item.Count; j++) {
                        int k = withHeader ? i + 1 : i;
                        int l = withDates ? j + 1 : j;
                        if (i == 0 && j == 0 && withHeader) {
                            arrayResult[0, 0] = "DATES";
                        }
                        if (withDates && j == 0) {
                            try {
                                DateTime datePart;
                                if (DateTime.TryParse(dicoResult.ElementAt(i).Key, null,
                                    DateTimeStyles.RoundtripKind, out datePart)) {
                                    arrayResult[0, k] = datePart;
                                } else {
                                    arrayResult[0, k] = dicoResult.ElementAt(i).Key;
                                }
                            }
                            catch (System.Exception) {
                                arrayResult[0, k] = "#N/A";
                            }
                        }
                        // Field names are written once, while the first date is laid out.
                        if (i == 0 & withHeader) {
                            arrayResult[l, 0] = item.ElementAt(j).Key;
                        }
                        try {
                            if (item.ElementAt(j).Value is double) {

                                double roundResult = roundingDecimals((double)item.ElementAt(j).Value, myDecimals);
                                arrayResult[l, k] = roundResult;
                            } else if (item.ElementAt(j).Value is int) {
                                arrayResult[l, k] = (int)item.ElementAt(j).Value;
                            } else if (item.ElementAt(j).Value is string) {
                                arrayResult[l, k] = (string)item.ElementAt(j).Value;
                            } else {
                                arrayResult[l, k]= "#N/A";
                            }
                        }
                        catch (System.Exception) {
                            arrayResult[l, k] = "#N/A";
                        }
                    }
                }
            }

            return arrayResult;
        }

    /// <summary>
        /// Lantetix Analytics Function - Displays the list of all instruments linked with a given name or feed.
        /// </summary>
        /// <returns></returns>
        [ExcelFunction(Description = "Lantetix Analytics Function - Displays the list of all instruments linked with a given name or feed.", Name = "INFINSTRUMENTSEARCH", IsVolatile = false, IsHidden = false, IsThreadSafe = true, IsMacroType = true, HelpTopic = "https://helpcenter.example/excel-add-in/latest/?contentKey=123")]
        public static object InfInstrumentSearch(
            [ExcelArgument(Name = "search_string", Description = COMPANY_DESCRIPTION)]
            string search_string,
            [ExcelArgument(Name = "advanced_parameter", Description = ADVANCED_PARAM_DESCRIPTION,AllowReference=false)]
            object advParam)
        {
            // Searching requires one of the two RegEfFull entitlement checks to pass; otherwise a
            // 1x1 error is returned before any connection is attempted.
            FunctionsAddin addin = new FunctionsAddin();
            addin.InitializeTasks();
            if (!RegEfFull.isLantetixPartner() && !RegEfFull.isLantetixIPT()) {
                return setErrorResponse(Error.displayError("#Err 3015 - Feature not available - Upgrade to Lantetix Professional Terminal"));
            }
            // The socket client is created by the first function that needs it, unless
            // RegEfFull.DisableIDPManager is set; the IDP login check below runs either way.
            if (FunctionsAddin.socketClient == null && !RegEfFull.DisableIDPManager()) {
                FunctionsAddin.socketClient = new SocketClient();
            }
            if (!LantetixIDP.IDPLoggedIn()) {
                return setErrorResponse(Error.displayError("#Err 1010 - IDP Communication Error - Wait, Retry or check your credentials."));
            }

            AdvancedParameters myAdvParam = new AdvancedParameters(advParam, ConvertDoubleToInt : true);
            // A search has no period or field, so an empty period and a null field are passed to
            // validation.
            ResultValidation myParamValidation = myAdvParam.ValidateAllParameters(search_string.Trim(), string.Empty, null, CacheItemCaller.INFINSTRUMENTSEARCH);
            if (myParamValidation.IsNotValid) {
                return Error.displayError(myParamValidation.Text);
            }
            
            return performInstrumentSearch(search_string.Trim(),myAdvParam.myAdvParamStr);
        }

        [ExcelFunction(Description = "Lantetix Analytics Function - Displays the list of a given instrument or ISIN in all market places.", Name = "INFALLLISTINGS", IsVolatile = false, IsHidden = false, IsThreadSafe = true, IsMacroType = true, HelpTopic = "https://helpcenter.example/excel-add-in/latest/?contentKey=123")]
        public static object InfAllListings(
            [ExcelArgument(Name = "Input", Description = INSTRUMENT_DESCRIPTION)] //Type LantetixCode or Isin
            string input_code,
            [ExcelArgument(Name = "advanced_parameter", Description = ADVANCED_PARAM_DESCRIPTION, AllowReference = false)]
            object advParam) {
            FunctionsAddin addin = new FunctionsAddin();
            addin.InitializeTasks();
            if (!RegEfFull.isLantetixPartner() && !RegEfFull.isLantetixIPT()) {
                return setErrorResponse(Error.displayError("#Err 3015 - Feature not available - Upgrade to Lantetix Professional Terminal"));
            }
            // The input must look like an instrument code or an ISIN before any connection or
            // validation is attempted.
            if (!IDPUtils.IsLantetixCode(input_code) && !IDPUtils.IsValidIsin(input_code)) {
                return setErrorResponse(Error.displayError("Not valid Instrument Code or ISIN", false, false));
            }
            if (FunctionsAddin.socketClient == null && !RegEfFull.DisableIDPManager()) {
                FunctionsAddin.socketClient = new SocketClient();
            }
            if (!LantetixIDP.IDPLoggedIn()) {
                return setErrorResponse(Error.displayError("#Err 1010 - IDP Communication Error - Wait, Retry or check your credentials."));
            }

            AdvancedParameters myAdvParam = new AdvancedParameters(advParam, ConvertDoubleToInt: true);
            ResultValidation myParamValidation = myAdvParam.ValidateAllParameters(input_code.Trim(), string.Empty, null, CacheItemCaller.INFALLLISTINGS);
            if (myParamValidation.IsNotValid) {
                return Error.displayError(myParamValidation.Text);
            }

            // true selects the all-listings caller kind for the cache and the ISIN and type
            // filters in transformObjectToArray.
            return performInstrumentSearch(input_code.Trim(), myAdvParam.myAdvParamStr,true);
        }

        /// <summary>
        /// Shared body of INFINSTRUMENTSEARCH and INFALLLISTINGS. The cache key depends on the
        /// caller kind, so the same string searched both ways gives two separate entries. A result
        /// that is not yet an array is a LantetixItemsDto, which is converted once and stored back
        /// as an array.
        /// </summary>
        private static object performInstrumentSearch(string search_string, string parameters, bool all_listings = false) {
            // The lookup and the key below use the same caller kind; the key is then built from
            // the upper-cased search string and the parameters and upper-cased again for
            // InfGetMatrixCacheValues.
            object result = FunctionsAddin.cacheInfArrays.GetCacheMatrixSearchItem(search_string, parameters, all_listings ? CacheItemCaller.INFALLLISTINGS : CacheItemCaller.INFINSTRUMENTSEARCH);
            try {
                if (result == null)
                    return ExcelError.ExcelErrorGettingData;

                string searchKey = CacheInfArrays.CreateCacheKey(all_listings ? CacheItemCaller.INFALLLISTINGS : CacheItemCaller.INFINSTRUMENTSEARCH,
                                                                 search_string.ToUpper(), parameters, string.Empty);
                CacheItem item1 = FunctionsAddin.cacheInfArrays.InfGetMatrixCacheValues[searchKey.ToUpper()];

                if (result.Equals("[]") || result.Equals("#N/A")) {
                    ChangeItemStatus(item1);
                    return setErrorResponse(ExcelError.ExcelErrorNA);
                }

                if (result.ToString().StartsWith("#Err")) {
                    ChangeItemStatus(item1);
                    return setErrorResponse(Error.displayError(result));
                }

                if (!result.GetType().Equals(typeof(object[,]))) {
                    LantetixItemsDto results = (LantetixItemsDto)result;
                    // Searches always include a header row; the parameters carry the layout and
                    // instrument type filters.
                    object[,] result_array = transformObjectToArray(results, parameters, search_string, true, all_listings);

                    // Update the cacheItem
                    item1.Result = result_array;
                    FunctionsAddin.cacheInfArrays[searchKey] = item1;
                    ChangeItemStatus(item1);

                    if (ExcelWrapper.isExcel365()) {
                        return result_array;
                    }
                    return (ResizeTestFunctions.DoResize(result_array));
                }

                if (ExcelWrapper.isExcel365()) {
                    return result;
                }
                return (ResizeTestFunctions.DoResize((object[,])result));
            }
            catch (System.Exception e) {
                Log.Error("performInstrumentSearch : " + e.Message);
                return setErrorResponse(Error.displayError("#Err 2000 - Error Getting Data"));
            }
        }

        [ExcelFunction(Description = "Lantetix Analytics Function - Allow to contribute values on specific instruments and feed. Needs to be persmissioned to use it."
                        , Name = "INFCONTRIBUTE", IsVolatile = false, IsHidden = false, IsThreadSafe = true, IsMacroType = true, HelpTopic = "https://helpcenter.example/excel-add-in/latest/?contentKey=125")]
        public static object InfContribute(
            [ExcelArgument(Name = "Instrument Code", Description = INSTRUMENT_DESCRIPTION)] //Type LantetixCode only
            string instrument_code,
            [ExcelArgument(Name = "field", Description = CONTRIBUTION_FIELD_DESCRIPTION, AllowReference = false)]
            object field,
            [ExcelArgument(Name = "contribution", Description = CONTRIBUTION_DATA_DESCRIPTION, AllowReference = false)]
            object data,
            [ExcelArgument(Name = "settings", Description = CONTRIBUTION_SETTINGS_DESCRIPTION, AllowReference = false)]
            object settings) {

            // Contributions need the entitlement check and RegEfFull.EnableContribution, and the
            // code must be an instrument code with valid symbology; these run in that order,
            // before any connection.
            FunctionsAddin addin = new FunctionsAddin();
            addin.InitializeTasks();
            if (!RegEfFull.isLantetixPartner() && !RegEfFull.isLantetixIPT()) {
                return setErrorResponse(Error.displayError("#Err 3015 - Feature not available - Upgrade to Lantetix Professional Terminal"));
            }
            if (!RegEfFull.EnableContribution()) {
                return setErrorResponse(Error.displayError("#Err 3016 - Feature not available - You need a specific package to use it"));
            }
            if (!IDPUtils.IsLantetixCode(instrument_code)) {
                return setErrorResponse(Error.displayError("Not InstrumentCode", false, false));
            }
            if (!IDPUtils.IsSymbologyValid(instrument_code)) {
                return setErrorResponse(Error.displayError("Wrong symbology for instrument '" + instrument_code + "'", false, false));
            }
            if (FunctionsAddin.socketClient == null && !RegEfFull.DisableIDPManager()) {
                FunctionsAddin.socketClient = new SocketClient();
            }
            if (!LantetixIDP.IDPLoggedIn()) {
                return setErrorResponse(Error.displayError("#Err 1010 - IDP Communication Error - Wait, Retry or check your credentials."));
            }

            // The settings range plays the role of advanced parameters for contributions.
            AdvancedParameters myAdvParam = new AdvancedParameters(settings, ConvertDoubleToInt: true);
            ResultValidation myParamValidation = myAdvParam.ValidateAllParameters(instrument_code.Trim(), string.Empty, null, CacheItemCaller.INFCONTRIBUTE);
            if (myParamValidation.IsNotValid) {
                return setErrorResponse(Error.displayError(myParamValidation.Text));
            }

            // Four decimals by default; a decimaldigit setting replaces it, and a value that does
            // not parse sets it to 0 because int.TryParse writes 0 on failure.
            int myDecimals = 4;
            if (myAdvParam.advParamDictionary.ContainsKey("decimaldigit")) {
                int.TryParse(myAdvParam.advParamDictionary["decimaldigit"].ToString(), out myDecimals);
            }

            // The field and value ranges are each turned into a list; a string or #N/A from the
            // validator is a message and is shown as a 1x1 error.
            var fields = Validator.getContributionList(field,false, myDecimals);
            if (fields.GetType().Equals(typeof(string)) || fields.Equals(ExcelError.ExcelErrorNA)) {
                return setErrorResponse(Error.displayError(fields));
            }
            List<object> contribFields = (List<object>)fields;

            var datas = Validator.getContributionList(data,false, myDecimals);
            if (datas.GetType().Equals(typeof(string)) || datas.Equals(ExcelError.ExcelErrorNA)) {
                return setErrorResponse(Error.displayError(datas));
            }
            List<object> contribDatas = (List<object>)datas;

            // ValidateContribution pairs fields with values in a dictionary; that dictionary is
            // serialised to JSON and becomes part of the cache key, so the same fields and values
            // with the same settings map to the same key.
            object contribList = Validator.ValidateContribution(contribFields, contribDatas);
            if (contribList.GetType().Equals(typeof(string)) || contribList.Equals(ExcelError.ExcelErrorNA)) {
                return contribList;
            }

            string jsonList = JsonConvert.SerializeObject((Dictionary<string,object>)contribList);
            return performInstrumentContribution(instrument_code.Trim(), jsonList, myAdvParam.myAdvParamStr);
        }

        /// <summary>
        /// Returns '#SENDING_DATA' while no result is cached. When the cached item holds a
        /// ContributionItemDto, empty results remove the item and show its contribution_time;
        /// otherwise its results are shown. Unlike the other readers, this one never changes the
        /// item's status.
        /// </summary>
        private static object performInstrumentContribution(string instrumentCode, string contribution, string parameters) {
            object result = FunctionsAddin.cacheInfArrays.GetCacheMatrixContributionItem(instrumentCode, contribution, parameters, CacheItemCaller.INFCONTRIBUTE);
            try {
                if (result == null)
                    return "#SENDING_DATA";

                if (result.Equals("[]") || result.Equals("#N/A")) {
                    return setErrorResponse(ExcelError.ExcelErrorNA);
                }

                if (result.ToString().StartsWith("#Err")) {
                    return setErrorResponse(Error.displayError(result));
                }

                string searchKey = CacheInfArrays.CreateCacheKey(CacheItemCaller.INFCONTRIBUTE, instrumentCode.ToUpper(), contribution, parameters);
                CacheItem item1 = FunctionsAddin.cacheInfArrays.InfGetMatrixCacheValues[searchKey.ToUpper()];

                if (item1.Result.GetType().Equals(typeof(ContributionItemDto))) {
                    ContributionItemDto contributionResult = (ContributionItemDto)item1.Result;
                    // To know if the result is from a previous contribution, or if the result is empty (due to an error)
                    if (contributionResult.results.ToString().IsEmpty()) {
                        // Once removed, the next lookup with the same key no longer finds this
                        // item.
                        FunctionsAddin.cacheInfArrays.InfGetMatrixCacheValues.Remove(searchKey.ToUpper());
                        return contributionResult.contribution_time; // To message "Sending contribution...
                    }
                    return contributionResult.results;
                }

                return "#SENDING_DATA";
            }
            catch (System.Exception e) {
                Log.Error("performInstrumentContribution : " + e.Message);
                return setErrorResponse(Error.displayError("#Err 2000 - Error Getting Data"));
            }
        }

        /// <summary>
        /// Calls all the available indexes at the moment.
        /// </summary>
        /// <returns></returns>
        [ExcelFunction(Description = "Lantetix Analytics Function - Displays the last updated list of indexes.",
                       Name = "INFGETINDEXES", IsVolatile = false, IsHidden = false, IsThreadSafe = true, IsMacroType = true,
                       HelpTopic = "https://helpcenter.example/excel-add-in/latest/?contentKey=110")]
        public static object InfGetIndexes() {
            // Builds two columns, index names and their country codes, in the order of
            // IndexManager's dictionary values.
            FunctionsAddin addin = new FunctionsAddin();
            addin.InitializeTasks();
            Dictionary<string, Index> indexList = IndexManager.getIndexes();
            Dictionary<string, List<object>> dicoResult = new Dictionary<string, List<object>>();
            List<object> listOfIndexes = new List<object>();
            List<object> listOfCountries = new List<object>();

            if (indexList != null) {
                foreach (Index item in indexList.Values.ToList()) {
                    listOfIndexes.Add(item.IndexName);
                    listOfCountries.Add(item.IndexCountry);
                }
                dicoResult.Add("Index Name", listOfIndexes);
                dicoResult.Add("Country Codes", listOfCountries);

                // With withHeader false the 'Index Name' and 'Country Codes' keys are not written,
                // so the array has one row per index. No decimals are passed, so any doubles stay
                // unrounded.
                withHeader = false;
                vertical = true;

                return getResultDetailsArray(dicoResult, vertical, null);
            } else {
                // A null index list gives a resized 1x1 #N/A.
                return setErrorResponse("#N/A", true);
            }

        }
        
        /// <summary>
        /// Lantetix Analytics Function
        /// </summary>
        /// <returns></returns>
        [ExcelFunction(Description = "Lantetix Analytics Function", Name = "INFGETDETAILS", IsVolatile = false, IsHidden = true, IsThreadSafe = true,
                        IsMacroType = true, HelpTopic = "https://helpcenter.example/excel-add-in/latest/?contentKey=122")]
        public static object InfGetDetails(
            [ExcelArgument(Name = "company_code", Description = COMPANY_DESCRIPTION)]
            string companyCode,
            [ExcelArgument(Name = "field_name", Description = FIELD_DESCRIPTION)]
            string fieldId,
            [ExcelArgument(Name = "advanced_parameter", Description = ADVANCED_PARAM_DESCRIPTION,AllowReference=false)]
            object advParam)
        {
            // Kept under its old name only to tell users to switch to INFGETTABLE; no data is
            // fetched.
            return (setErrorResponse("This function's name has changed. Please use INFGETTABLE instead", true));
        }

        /// <summary>
        /// Writes one column per dictionary key in vertical mode, or one row per key in horizontal
        /// mode. The key is the header, first in its column or row, and the list values follow it,
        /// below it or beside it. The size comes from the first list, so longer lists in later keys
        /// go out of range, and the catch writes "#N/A" at an index that is already out of range.
        /// </summary>
        internal static object[,] getResultDetailsArray(Dictionary<string, List<object>> dicoResult, bool vertical, string myDecimals) {
            int nbrResult = dicoResult.Count;
            int nbrDico = dicoResult.Count == 0 ? dicoResult.Count : dicoResult.ElementAt(0).Value.Count;

            if(withHeader) nbrDico++;
            object[,] arrayResult = vertical ? new object[nbrDico, nbrResult] : new object[nbrResult, nbrDico];

            if (dicoResult.Count == 0) {
                return (object[,])setErrorResponse("#N/A", false);
            }

            for (int i = 0; i < dicoResult.Count; i++) {
                List<object> item = dicoResult.ElementAt(i).Value;
                if (vertical) {
                    if(withHeader) arrayResult[0, i] = dicoResult.ElementAt(i).Key;
                    for (int j = 0; j < item.Count; j++) {
                        int l = withHeader ? j + 1 : j;
                        try {
                            // Doubles are rounded with myDecimals; ints, longs and strings are
                            // copied; any other value becomes '#N/A'.
                            if (item.ElementAt(j) is double) {
                                double roundResult = roundingDecimals((double) item.ElementAt(j), myDecimals);
                                arrayResult[l, i] = roundResult;
                            }
                            else if (item.ElementAt(j) is int) {
                                arrayResult[l, i] = (int) item.ElementAt(j);
                            }
                            else if (item.ElementAt(j) is long) {
                                arrayResult[l, i] = (long) item.ElementAt(j);
                            }
                            else if (item.ElementAt(j) is string) {
                                arrayResult[l, i] = (string) item.ElementAt(j);
                            }
                            else {
                                arrayResult[l, i] = "#N/A";
                            }
                        }
                        catch (System.Exception) {
                            arrayResult[l, i] = "#N/A";
                        }
                    }
                } else {
                    if (withHeader) arrayResult[i, 0] = dicoResult.ElementAt(i).Key;
                    for (int j = 0; j < item.Count; j++) {
                        int l = withHeader ? j + 1 : j;
                        try {
                            // Horizontal mode writes key i along row i, with its values starting
                            // in column 1 when there is a header.
                            if (item.ElementAt(j) is double) {
                                double roundResult = roundingDecimals((double)item.ElementAt(j), myDecimals);
                                arrayResult[i, l] = roundResult;
                            }
                            else if (item.ElementAt(j) is int) {
                                arrayResult[i, l] = (int)item.ElementAt(j);
                            }
                            else if (item.ElementAt(j) is string) {
                                arrayResult[i, l] = (string)item.ElementAt(j);
                            }
                            else {
                                arrayResult[i, l] = "#N/A";
                            }
                        }
                        catch (System.Exception) {
                            arrayResult[i, l] = "#N/A";
                        }
                    }
                }
            }

            return arrayResult;
        }

        /// <summary>
        /// Lantetix Analytics Function - Displays a range of company details like the list of Officers, Shareholders or last Upcoming events.
        /// Estimates details are also available using the EstimatesAsReported field id.
        /// </summary>
        /// <returns></returns>
        [ExcelFunction(Description = "Lantetix Analytics Function - Displays a range of company details like the list of Officers, Shareholders or last Upcoming events. " +
                                     "Estimates details are also available using the EstimatesAsReported field id.", Name = "INFGETTABLE", IsVolatile = false, IsHidden = false,
                        IsThreadSafe = true, IsMacroType = true, HelpTopic = "https://helpcenter.example/excel-add-in/latest/?contentKey=122")]
        public static object InfGetTable(
            [ExcelArgument(Name = "company_code", Description = COMPANY_DESCRIPTION)]
            string companyCode,
            [ExcelArgument(Name = "table_name", Description = TABLE_NAME_DESCRIPTION)]
            string fieldId,
            [ExcelArgument(Name = "advanced_parameter", Description = ADVANCED_PARAM_DESCRIPTION,AllowReference=false)]
            object advParam)
        {
            FunctionsAddin addin = new FunctionsAddin();
            addin.InitializeTasks();
            if (FunctionsAddin.LoginFailed) {
                if (ServerService.ServerInMaintenance) {
                    return setErrorResponse(Error.displayError("#Err 1007 - Service Unavailable"));
                }

                if (FunctionsAddin.myAuthenticate.Token == null) {
                    return setErrorResponse(Error.displayError("#Err 1008 - Connection Error"));
                }
            }
            
            // Header on and vertical layout for both the company details and the table matrix
            // results.
            withHeader = true;
            vertical = true;

            object validation = Validator.ValidateField(fieldId, CacheItemCaller.INFGETTABLE, companyCode);
            if (validation.GetType().Equals(typeof(string)) || validation.Equals(ExcelError.ExcelErrorNA)) {
                return validation;
            }

            Field field = (Field)validation;

            AdvancedParameters myAdvParam = new AdvancedParameters(advParam, ConvertDoubleToInt: true);
            // Tables take no period, so an empty one is passed.
            ResultValidation myParamValidation = myAdvParam.ValidateAllParameters(companyCode.Trim(), string.Empty, field, CacheItemCaller.INFGETTABLE);
            if (myParamValidation.IsNotValid) {
                return Error.displayError(myParamValidation.Text);
            }

            return TaskInfGetTable(companyCode.Trim(), field, myAdvParam.myAdvParamStr);
        }

        /// <summary>
        /// Reads an INFGETTABLE result. The JSON stream yields one of two shapes: company details
        /// become a key-to-list dictionary through getListProperties, and a table matrix is kept as
        /// TableMatrixDto. The field decides which builder lays it out, and the array is stored
        /// back into the cache item as in INFGETHIST.
        /// </summary>
        private static object TaskInfGetTable(string companyCode, Field field, string parameters) {
            object result = FunctionsAddin.cacheInfArrays.GetInfGetOtherMatrixValue(companyCode.ToUpper(), field.FieldId, parameters, CacheItemCaller.INFGETTABLE);

            try {
                Dictionary<string, List<object>> dicoResult = new Dictionary<string, List<object>>();
                TableMatrixDto<TableMatrixValueDto> estimatesResult = null;

                if (result == null)
                    return ExcelError.ExcelErrorGettingData;
                // Tables use a null period list in the key.
                string searchKey = CacheInfArrays.GetKey(companyCode.ToUpper(),
                                                        field.FieldId, parameters, null);
                CacheItem item1 = FunctionsAddin.cacheInfArrays.InfGetMatrixCacheValues[searchKey.ToUpper()];

                if (result.Equals("[]") || result.Equals("#N/A")) {
                    ChangeItemStatus(item1);
                    return setErrorResponse(ExcelError.ExcelErrorNA);
                }

                if (result.ToString().StartsWith("#Err")) {
                    ChangeItemStatus(item1);
                    return setErrorResponse(Error.displayError(result));
                }

                if (result.GetType().Equals(typeof(string))) {
                    string item = result.ToString();
                    // property and rank are read from the parameters and handed to
                    // getListProperties for the company details.
                    int property = Validator.getParam(parameters, "property");
                    int rank = Validator.getParam(parameters, "rank");
                    using (JsonTextReader reader = new JsonTextReader(new StringReader(item))) {
                        JsonSerializer serializer = new JsonSerializer();
                        reader.SupportMultipleContent = true;
                        while (reader.Read()) {
                            if (reader.TokenType == JsonToken.StartObject) {
                                JObject obj = serializer.Deserialize<JObject>(reader);
                                int typeVal = (int)obj.GetValue("entity");
                                switch (typeVal) {
                                    case (int)Supported.Error:
                                        return setErrorResponse(Error.displayError((Transparency.CreateGenericItem<ErrorItemDto>(obj)).Message));
                                    case (int)Supported.CompanyDetails:
                                        CompanyDetailsDto<DetailsDto> detailsItem = Transparency.CreateGenericItem<CompanyDetailsDto<DetailsDto>>(obj);   //CompanyDetailsDto
                                        if (detailsItem != null) {
                                            // Each CompanyDetails object replaces dicoResult, so
                                            // when several arrive only the last is kept.
                                            dicoResult = detailsItem.getListProperties(property, rank);
                                        } else Log.Debug("TaskInfGetRange : error conversion into CompanyDetailsDto");
                                        break;
                                    case (int)Supported.TableMatrix:
                                        // Likewise a later TableMatrix object replaces an earlier
                                        // one.
                                        estimatesResult = Transparency.CreateGenericItem<TableMatrixDto<TableMatrixValueDto>>(obj);
                                        if (estimatesResult == null) {
                                            Log.Debug("TaskInfGetEstimates : error conversion into TableMatrixDto");
                                        }
                                        break;
                                    default:
                                        string entityType = ((object)obj).ToString();
                                        Log.Debug("TaskInfGetEstimates : entityType unknown - " + entityType);
                                        break;
                                }
                            }
                        }
                    }
                }
                else {
                    if (ExcelWrapper.isExcel365()) {
                        return result;
                    }
                    return (ResizeTestFunctions.DoResize((object[,])result));
                }

                // Decimals default to 4 unless roundingdecimals is set; valueName is null when
                // valuename is absent.
                string myDecimals = getRoundingDecimals(parameters, true);
                string valueName = getEstimatesParameter(parameters);
                object[,] resultArray;
                // If the expected shape never arrived, the builder gets an empty dictionary or a
                // null matrix and returns a 1x1 #N/A.
                if (FieldManager.isCompanyDetailsField(field)) {
                    resultArray = getResultDetailsArray(dicoResult, vertical, myDecimals);
                } else {
                    resultArray = getResultTableArray(estimatesResult, vertical, myDecimals, valueName);
                }

                result = resultArray;

                // Update the cacheItem
                item1.Result = result;
                FunctionsAddin.cacheInfArrays[searchKey] = item1;
                ChangeItemStatus(item1);
                if (ExcelWrapper.isExcel365()) {
                    return resultArray;
                }

                return ResizeTestFunctions.DoResize(resultArray);
            }
            catch (System.Exception e) {
                Log.Error("TaskInfGetTable : " + e.Message);
                return setErrorResponse(Error.displayError("#Err 2000 - Error Getting Data"));
            }
        }

        /// <summary>
        /// Advances a cache item one step per call: PENDING to RECEIVED, then RECEIVED to
        /// TERMINATED, which also calls OnCompleted on the item's observer. A null item and a
        /// TERMINATED item are left alone.
        /// </summary>
        private static void ChangeItemStatus(CacheItem cacheItem) {
            if (cacheItem != null) {
                if (cacheItem.Status == CacheItemStatus.PENDING) {
                    cacheItem.Status = CacheItemStatus.RECEIVED;
                } else if (cacheItem.Status == CacheItemStatus.RECEIVED) {
                    cacheItem.Status = CacheItemStatus.TERMINATED;
                    cacheItem.Observer.OnCompleted();
                }
            }
        }

        /// <summary>
        /// Lays out a TableMatrixDto with an extra first column for row names. Vertical with
        /// header, 2 columns and 3 rows gives a 4x3 array: row 0 holds '' and the two column names,
        /// and each later row holds the row name followed by its values. Horizontal mode swaps rows
        /// and columns, so row names run across row 0 and column names down column 0.
        /// </summary>
        internal static object[,] getResultTableArray(TableMatrixDto<TableMatrixValueDto> DetailsItem, bool vertical, string myDecimals, string valueName) {

            if (DetailsItem == null || DetailsItem.Columns.Count == 0 || DetailsItem.Rows.Count == 0) {
                return (object[,])setErrorResponse("#N/A", false);
            }

            object[,] arrayResult;
            int nbrColumns = DetailsItem.Columns.Count + 1;
            int nbrRows = DetailsItem.Rows.Count;

            if (withHeader) nbrRows++;

            arrayResult = vertical ? new object[nbrRows, nbrColumns] : new object[nbrColumns, nbrRows];
            // The corner cell is blank because it sits above the row names and beside the column
            // names.
            arrayResult[0, 0] = string.Empty;
            int j = 1;
            if (withHeader) {
                foreach (TableMatrixColumnsData t3 in DetailsItem.Columns) {
                    if (vertical) {
                        arrayResult[0, j] = t3.Name;
                    } else arrayResult[j, 0] = t3.Name;
                    j++;
                }
            }

            int k = 0;
            j = 0;
            // Vertical: each row moves k down one and restarts j at 0. Horizontal: each row moves
            // j right one and restarts k at 0. The value loop steps j or k before writing, so the
            // first value lands next to the row name.
            foreach (TableMatrixRowsData<TableMatrixValueDto> row in DetailsItem.Rows) {
                if (vertical) {
                    j = 0;
                    k = withHeader ? k + 1 : k;
                } else {
                    j = withHeader ? j + 1 : j;
                    k = 0;
                }
                arrayResult[k, j] = row.Name;
                foreach (TableMatrixValueDto r in row.Values) {
                    try {
                        if (vertical) {
                            j++;
                        } else {
                            k++;
                        }
                        // Only numeric-with-date entries produce numbers; any other entity becomes
                        // '#N/A'.
                        if (r.Entity == (int)Supported.NumericWithDate) {
                            double valueDouble;
                            // With valuename set, getData picks that value; if any cell lacks it,
                            // the whole result collapses to a single #N/A cell.
                            if (valueName != null) {
                                double? value = r.getData(valueName);
                                if (value == null) {
                                    arrayResult = new object[1, 1];
                                    arrayResult[0, 0] = "#N/A";
                                    return arrayResult;

                                }
                                valueDouble = (double)value;
                            } else {
                                valueDouble = r.getValue();
                            }
                            var getResult = roundingDecimals(valueDouble, myDecimals);
                            arrayResult[k, j] = getResult;
                        } else arrayResult[k, j] = "#N/A";
                    }
                    catch (System.Exception) {
                        arrayResult[k, j] = "#N/A";
                    }

                }
            }

            return arrayResult;
        }

        /// <summary>
        /// Filters search results and lays them out as a table. The withHeader parameter hides the
        /// static field of the same name, so headers are chosen per call here. outputlayout 'code'
        /// or 1 gives one code column, 'name' or 2 adds the name, and anything else gives nine
        /// columns.
        /// </summary>
        internal static object[,] transformObjectToArray(LantetixItemsDto lantetixItemsDto, string parameters, string search_string, bool withHeader = true, bool all_listings = false) {
            object[,] arrayResult;
            string outputLayout = string.Empty;
            int transposedLayout = 0;
            if (lantetixItemsDto == null || lantetixItemsDto.results.Count == 0) {
                return (object[,])setErrorResponse("#N/A", false);
            }

            List<LantetixItemDto> resultList = lantetixItemsDto.results;
            List<LantetixItemDto> newResultList = new List<LantetixItemDto>();

            // Retrieving the filters
            var objParams = JObject.Parse(parameters);
            // Keys are looked up in lower case, since TryGetValue with no comparison matches the
            // name exactly.
            if (objParams.TryGetValue("OutputLayout".ToLower(), out JToken jTokenOuput)) {
                outputLayout = jTokenOuput.ToString();
            }
            // A missing type or 'All' keeps every result. A type name that maps to one id keeps
            // matches of that id; one that maps to several ids concatenates the matches id by id,
            // regrouping results by type; one that maps to no id leaves the list unfiltered.
            if (objParams.TryGetValue("InstrumentType".ToLower(), out JToken jToken) && jToken != null && !(jToken.ToString()).EqualsIgnoreCase("All")) {
                List<int> typeId;
                if ((typeId = IDPUtils.GetLantetixTypeId(jToken.ToString())).Count == 1) {
                    int myVal = typeId.First();
                    resultList = resultList.Where(x => x.type == myVal).ToList();
                } else if (typeId.Count > 1) {
                    foreach (int typeid in typeId) {
                        List<LantetixItemDto> filterResult = new List<LantetixItemDto>();
                        int myVal = typeid;
                        filterResult = resultList.Where(x => x.type == myVal).ToList();
                        newResultList.AddRange(filterResult);
                    }
                    resultList = newResultList;
                }
            }
            if (all_listings) { // All_listings is different because you want all instruments linked to the same instrument
               // remove instruments with a null isin
               resultList = resultList.Where(x => x.isin != null).ToList();

               // keep only the instruments with the same isin
               resultList = resultList.Where(x => x.isin.EqualsIgnoreCase(resultList.First().isin)).ToList();

               // keep only the instruments of the same type as the one we are looking for
               LantetixItemDto comparisonItem = resultList.Find(x => x.InstrumentCode.EqualsIgnoreCase(search_string));
                // The ISIN kept is that of the first result left after the null filter, so result
                // order decides the group. If no result has exactly the searched code, the type
                // filter is skipped and every listing sharing that ISIN stays.
                if (comparisonItem != null) {
                    resultList = resultList.Where(x => x.type == comparisonItem.type).ToList();
                }
            }
            // A non-numeric layout leaves transposedLayout at 0, so only 'code' and 'name' as
            // text, or 1 and 2 as numbers, pick the narrow layouts.
            int.TryParse(outputLayout, out transposedLayout);
            if (!string.IsNullOrWhiteSpace(outputLayout) && (outputLayout.EqualsIgnoreCase(Constants.outputLayout.code.ToString()) || transposedLayout == 1)) {
                int nbrColumns = 1;
                int nbrRows = resultList.Count;
                if (withHeader) nbrRows++;
                int j = 0;
                arrayResult = new object[nbrRows, nbrColumns];
                if (withHeader) {
                    arrayResult[0, 0] = "Instrument Code";
                }
                foreach (var lantetixItem in resultList) {
                    // j starts at 0 and, with a header, is bumped before each write, so the first
                    // item lands in row 1 under the titles.
                    j = withHeader ? j + 1 : j;
                    arrayResult[j, 0] = lantetixItem.InstrumentCode;
                }
            } else if (!string.IsNullOrWhiteSpace(outputLayout) && (outputLayout.EqualsIgnoreCase(Constants.outputLayout.name.ToString()) || transposedLayout == 2)) {
                int nbrColumns = 2;
                int nbrRows = resultList.Count;
                if (withHeader) nbrRows++;
                int j = 0;
                arrayResult = new object[nbrRows, nbrColumns];
                if (withHeader) {
                    arrayResult[0, 0] = "Instrument Code";
                    arrayResult[0, 1] = "Name";
                }
                foreach (var lantetixItem in resultList) {
                    j = withHeader ? j + 1 : j;
                    arrayResult[j, 0] = lantetixItem.InstrumentCode;
                    arrayResult[j, 1] = lantetixItem.fullname;
                }
            } else {
                // Default layout of nine columns; null text fields become empty strings and the
                // currency code is expanded by CurrencyItem into name and code.
                int nbrColumns = 9;
                int nbrRows = resultList.Count;
                if (withHeader) nbrRows++;
                int j = 0;
                arrayResult = new object[nbrRows, nbrColumns];
                if (withHeader) {
                    arrayResult[0, 0] = "Instrument Code";
                    arrayResult[0, 1] = "Name";
                    arrayResult[0, 2] = "Isin";
                    arrayResult[0, 3] = "Type";
                    arrayResult[0, 4] = "Feed Name";
                    arrayResult[0, 5] = "Company Code";
                    arrayResult[0, 6] = "Currency";
                    arrayResult[0, 7] = "Bloomberg Ticker";
                    arrayResult[0, 8] = "GALSATO Key";
                }
                foreach (var lantetixItem in resultList) {
                    j = withHeader ? j + 1 : j;
                    arrayResult[j, 0] = lantetixItem.InstrumentCode;
                    arrayResult[j, 1] = lantetixItem.fullname;
                    arrayResult[j, 2] = lantetixItem.isin != null ? lantetixItem.isin : string.Empty;
                    arrayResult[j, 3] = IDPUtils.GetLantetixTypeName(lantetixItem.type);
                    arrayResult[j, 4] = lantetixItem.feed_description;
                    arrayResult[j, 5] = lantetixItem.company_id != null ? lantetixItem.company_id : string.Empty;
                    arrayResult[j, 6] = lantetixItem.currency != null ? CurrencyItem.getCurrencyNameAndCode(lantetixItem.currency) : string.Empty;
                    arrayResult[j, 7] = lantetixItem.bloomberg_ticker != null ? lantetixItem.bloomberg_ticker : string.Empty;
                    arrayResult[j, 8] = lantetixItem.galsato_key != null ? lantetixItem.galsato_key : string.Empty;
                }
            }

            return arrayResult;
        }

        // Helpers

        internal const string REF_DATE = "{\"referencedate\":\"";
        /// <summary>
        /// REF_DATE, this prefix and DURATION open one-key JSON objects; analyzeKeyWord appends the
        /// keyword plus a closing quote and brace, so '2018' becomes {"referenceperiod":"2018"}.
        /// </summary>
        internal const string REF_PERIOD = "{\"referenceperiod\":\"";
        internal const string DURATION = "{\"duration\":\"";
        /// <summary>
        /// Any keyword containing this prefix is wrapped by analyzeKeyWord as a reference date.
        /// </summary>
        internal const string REF_FYE = "#FYE(";
        internal const string FIELD_DESCRIPTION = "The name of the field to retrieve. Example: NETSALES, EBITDA, EPSRECURR...";
        internal const string PERIOD_DESCRIPTION = "The desired period for the data. Example: 2018, LASTY, LASTINT, LTM...";
        internal const string ADVANCED_PARAM_DESCRIPTION = "Range of settings as a 2-dimensional array with a set of keyword-value pair. " +
                                                "Used to specify additional information on the request. " +
                                                "Example: \"{'datasettype':'historical', 'source':'WVB'}\"";

        /// <summary>
        /// When true, INFGET returns an empty string for an empty field id instead of validating
        /// it.
        /// </summary>
        public static bool newField = false;

        private const string CONTRIBUTION_FIELD_DESCRIPTION = "Range of values in array with a set of fields. " +
                                                "Example: \"[ask,bid]\"";

        private const string CONTRIBUTION_DATA_DESCRIPTION = "Range of values in array with a set of values. " +
                                                "Example: \"[21.5,21.3]\"";

        private const string CONTRIBUTION_SETTINGS_DESCRIPTION = "Range of settings as a 2-dimensional array with a set of keyword-value pair. " +
                                                "Used to specify additional information on the request. " +
                                                "Example: \"throttling\":\"100\", \"decimalDigit\":\"2\"";

        private const string TABLE_NAME_DESCRIPTION = "The name of the table values to retrieve. Example: ESTIMATESASREPORTED, OFFICERS, SHAREHOLDERS, UPCOMINGEVENTS";
        
        /// <summary>
        /// Layout flags shared by the functions of this class: INFGETHIST, INFGETTABLE and
        /// INFGETINDEXES set them before building, and getResultArray, getResultDetailsArray and
        /// getResultTableArray read them. withDates is set only by INFGETHIST, to true.
        /// </summary>
        public static bool withHeader = false;
        public static bool vertical = false;
        public static bool withDates = false;

        private const string ConvertDescription = "Converts a type of code to another type of code. By default, converts an Instrument Code to a Company Code " +
                                                    "Supported types: Company Code(keyword = Company), Instrument Code(keyword = Instrument), ISIN(keyword = ISIN).";
        private const string CodeDescription = "The code to convert\n" +
                                                "Example: LSE:VOD, GB00BH4HKS39";
        private const string FromDescription = "The type of the code to convert\n" +
                                                 "Example: 'Company' (for Company Code), 'Instrument' (for Instrument Code), 'ISIN'";
        private const string ToDescription = "Defines the output code\n" +
                                                         "Example: Company (for Company Code), ISIN";
        private const string SymbolDescription = "The code to convert\n" +
                                                 "Example: LSE:VOD, GB00BH4HKS39";
        private const string SymbolTypeDescription = "Find the typology of the symbol.";
        private const string InfoDescription = "Function to retrieve Add-In version or to test if you have the right permissions for one Feed.";
        private const string EntryDescription = "The value you want to retrieve\n" +
                                                "Example: FeedPermission, AddinVersion";
        private const string FeedDescription = "The feed to test\n" +
                                               "Example: LSE, 19";

        [ExcelFunction(Description = "Lantetix Analytics Function - Allows to convert one instrument code, ISIN or Bloomberg code into company code or vice versa. " +
                       "By default, converts an Instrument Code to a Company Code",
                       IsVolatile = false, Name = "INFCODECONVERT", IsHidden = false, HelpTopic = "https://helpcenter.example/excel-add-in/latest/?contentKey=112")]
        public static object InfCodeConvert(
            [ExcelArgument(Name = "Code", Description = CodeDescription)]
            string inputCode,
            [ExcelArgument(Name = "From", Description = FromDescription)]
            string fromSource,
            [ExcelArgument(Name = "To", Description = ToDescription)]
            string toSource)
        {
            // Every call is counted through the activity tracker before the input is checked.
            FunctionsAddin addin = new FunctionsAddin();
            addin.InitializeTasks();
            FunctionsAddin.activity.AddCodeConvertCall();
            // An empty code shows the getting-data error rather than a message.
            if (inputCode.IsEmpty())
            {
                return ExcelError.ExcelErrorGettingData;
            }

            if (fromSource.IsEmpty())
            {
                fromSource = "instrument"; // Default from type
            }
            if (toSource.IsEmpty())
            {
                toSource = "company";       // Default to type
            }

            return AsyncTaskInfCodeConvert(inputCode.Trim(), fromSource.Trim(), toSource.Trim());
        }

        /// <summary>
        /// Same cache-and-status pattern as TaskInfGet, with the status step written inline: an
        /// empty result shows the getting-data error, text containing #N/A becomes Excel's #N/A,
        /// any other text with '#' is shown as a message, and anything else is returned as the
        /// converted code.
        /// </summary>
        private static object AsyncTaskInfCodeConvert(string inputCode, string fromSource, string toSource) {
   
            string result = FunctionsAddin.cacheCodeConvert.GetConvertedCode(fromSource, toSource, inputCode);

            if (string.IsNullOrEmpty(result))
            {
                return ExcelError.ExcelErrorGettingData;
            }

            // The key uses the trimmed from, to and code values, the same ones passed to the
            // lookup.
            string searchKey = CacheCodeConvert.GetKey(fromSource, toSource, inputCode);
            CacheItem item1 = FunctionsAddin.cacheCodeConvert[searchKey];

            if (item1 != null)
            {
                if (item1.Status == CacheItemStatus.PENDING)
                {
                    item1.Status = CacheItemStatus.RECEIVED;
                }
                else if (item1.Status == CacheItemStatus.RECEIVED)
                {
                    item1.Status = CacheItemStatus.TERMINATED;
                    item1.Observer.OnCompleted();
                }
            }

            // Tested before the broader '#' check so that #N/A comes back as Excel's own error
            // value.
            if (result.Contains("#N/A")) {
                return ExcelError.ExcelErrorNA;
            }

            if (result.Contains("#")) {
                return Error.displayError(result);
            }

            return result;
        }



        [ExcelFunction(Description = "Lantetix Analytics Function - Displays the typology of the symbol. In text or in code.",
                       IsVolatile = false, Name = "INFGETSYMBOLTYPE", IsHidden = false, HelpTopic = "https://helpcenter.example/excel-add-in/latest/?contentKey=110")]
        public static object InfGetSymbolType(
            [ExcelArgument(Name = "Code", Description = SymbolDescription)]
            string inputCode,
            [ExcelArgument(Name = "ReturnCode", Description = FromDescription)]
            bool formCode)
        {
            // Returns a type name, or with ReturnCode true the matching digit as text; an
            // unmatched code gives '0' or the 3004 message.
            FunctionsAddin addin = new FunctionsAddin();
            addin.InitializeTasks();
            if (inputCode == null && inputCode.IsEmpty())
            {
                if(formCode) {
                    return "0";
                } else {
                    return "#Err 3004 - Invalid code";
                }
            }
            // The checks run in this order and the first match wins: company code 1, index 2,
            // instrument code 3, GALSATO code 9, and none 0. A code that fits more than one pattern
            // gets the earlier type.
            if (Instrument.IsValidEfCode(inputCode))
            {
                if (formCode) {
                    return "1";
                }
                return "CompanyCode";
            }
            else if (IndexManager.isValidIndex(inputCode))
            {
                if (formCode) {
                    return "2";
                }
                return "Index";
            }
            else if (IDPUtils.IsLantetixCode(inputCode))
            {
                if (formCode) {
                    return "3";
                }
                return "InstrumentCode";
            }
            else if (IDPUtils.IsGalsatoCode(inputCode)) {
                if (formCode) {
                    return "9";
                }
                return "GALSATOInstrumentCode";
            }
            if (formCode) {
                return "0";
            } else {
                return "#Err 3004 - Invalid code";
            }
        }

        [ExcelFunction(Description = "Lantetix Analytics Function - Retrieve the current Add-In version or test the right permissioning for one Feed.",
                       IsVolatile = false, Name = "INFINFO", IsHidden = false, HelpTopic = "https://helpcenter.example/excel-add-in/latest/?contentKey=110")]
        public static object InfInfo(
            [ExcelArgument(Name = "Entry", Description = EntryDescription)]
            string inputEntry,
            [ExcelArgument(Name = "Code", Description = FeedDescription)] //"FeedPermission"
            string inputFeed
            )
         {
            FunctionsAddin addin = new FunctionsAddin();
            addin.InitializeTasks();
            // The entry name is matched ignoring case; only addinversion and feedpermission are
            // known, and the feed argument is used only by the latter.
            switch (inputEntry.ToLower()) {
                case "addinversion":
                    return Validator.checkAddinVersion();
                case "feedpermission":
                    return Validator.checkPermissioned(inputFeed);
                default:
                    return "#Err 2007 - entry not defined";
            }
        }

        /// <summary>
        /// Rounds data to a decimal count given as text. Null or blank text, or text that is not an
        /// integer and not '0', leaves data unrounded; counts above 15 are capped because
        /// Math.Round accepts at most 15 digits. Examples: (3.14159, '2') gives 3.14, (3.14159,
        /// 'x') gives 3.14159, (3.14159, '0') gives 3.
        /// </summary>
        public static double roundingDecimals(double data, string decimalPlaces) {
            if (string.IsNullOrWhiteSpace(decimalPlaces)) {
                return data;
            }
            int dec;
            int.TryParse(decimalPlaces, out dec);
            if (dec == 0 && !decimalPlaces.Equals("0")) { //the full value with no rounding
                return data;
            }
            if (dec > 15) {
                dec = 15; //the maximum number of rounding decimals possible
            }
            return Math.Round(data, dec);
        }

        /// <summary>
        /// Analyzes a specific keyword to check if it belongs to the new lantetixSQLs
        /// </summary>
        /// <param name="keyword"></param>
        /// <returns></returns>
        internal static string analyzeKeyWord(string keyword, Field field=null, bool fromMatrix=false) {
            // Maps a period keyword to the JSON fragment sent as its reference, returns it
            // untouched, or returns null when no form matches. Checks run in order and the first
            // match wins; empty text and text already holding a reference or a currency pass
            // through, and testing 'currency' here keeps it away from the 'CY' test below, since
            // it contains those letters.
            if (keyword.IsEmpty() || 
                keyword.ContainsIgnoreCase(REF_DATE) || keyword.ContainsIgnoreCase(REF_PERIOD) || keyword.ContainsIgnoreCase(DURATION)
                || keyword.ContainsIgnoreCase("currency")) {
                return keyword;
            }

            // Fiscal-year-end expressions are wrapped whole as reference dates.
            if (keyword.ContainsIgnoreCase(REF_FYE)) {
                return REF_DATE + keyword + "\"" + "}";
            }

            // Other '#' keywords pass through unchanged, except #FPED ones, which are wrapped as
            // reference dates.
            if (keyword.StartsWith("#")) {
                if (keyword.ContainsIgnoreCase("#FPED")) {
                    return REF_DATE + keyword + "\"" + "}";
                }
                return keyword;
            }

            // A colon marks a period expression unless the text contains INFGET.
            if (keyword.Contains(":") && !keyword.Contains("INFGET")) {
                return REF_PERIOD + keyword + "\"" + "}";
            }

            // These words are tested before the period words, so 'CYS' becomes a reference date
            // even though it also contains 'CY'.
            if (keyword.ContainsIgnoreCase("CWS") || keyword.ContainsIgnoreCase("CMS") || keyword.ContainsIgnoreCase("CYS")
                || keyword.ContainsIgnoreCase("TODAY") || keyword.ContainsIgnoreCase("YESTERDAY")) {
                return REF_DATE + keyword + "\"" + "}";
            }
            // NTM and LTM must match whole; the rest match as substrings of the keyword. Single
            // quotes are removed before wrapping.
            if (keyword.ContainsIgnoreCase("LASTY") || keyword.ContainsIgnoreCase("LASTINT") 
                                                    || keyword.EqualsIgnoreCase("NTM") || keyword.EqualsIgnoreCase("LTM")
                                                    || keyword.ContainsIgnoreCase("CY") || keyword.ContainsIgnoreCase("FY-1") 
                                                    || keyword.ContainsIgnoreCase("FY0") || keyword.ContainsIgnoreCase("FY1") 
                                                    || keyword.ContainsIgnoreCase("FY2") || keyword.ContainsIgnoreCase("FY3")) {
                keyword = keyword.RemoveAll("'");
                return REF_PERIOD + keyword + "\"" + "}";
            }

            // Free-form durations are accepted only for matrices and only when
            // ParseComposedDuration understands them; the fixed list below applies to every
            // caller.
            if (fromMatrix && Constants.ParseComposedDuration(keyword) != null) {
                return DURATION + keyword + "\"" + "}";
            }

            if (keyword.ContainsIgnoreCase("30-days") || keyword.ContainsIgnoreCase("60-days") || keyword.ContainsIgnoreCase("90-days")
                                                    || keyword.ContainsIgnoreCase("1-month") || keyword.ContainsIgnoreCase("2-months")
                                                    || keyword.ContainsIgnoreCase("3-months") || keyword.ContainsIgnoreCase("6-months") 
                                                    || keyword.ContainsIgnoreCase("9-months") || keyword.ContainsIgnoreCase("1-year") 
                                                    || keyword.ContainsIgnoreCase("2-years") || keyword.ContainsIgnoreCase("3-years") 
                                                    || keyword.ContainsIgnoreCase("4-years") || keyword.ContainsIgnoreCase("5-years")) {
                return DURATION + keyword + "\"" + "}";
            }

            // Remaining keywords of these lengths are treated as years or dates. Four digits, such
            // as '2018', become a reference period.
            if (keyword.Length == 4 || keyword.Length == 5 || keyword.Length == 6 || keyword.Length == 8 || keyword.Length == 9 || keyword.Length == 10) {
                if (keyword.Length == 4) {
                    if (int.TryParse(keyword, out int numeralPeriod)) {
                        return REF_PERIOD + keyword + "\"" + "}";
                    }
                    
                } else if (keyword.Length == 5) { 
                    // A five-character number is taken as an Excel date serial and turned into
                    // date text; anything double.Parse or FromOADate rejects is left as it was.
                    if (!keyword.EqualsIgnoreCase("LASTY")) {
                        try {
                            DateTime oaPeriod = DateTime.FromOADate(double.Parse(keyword));
                            keyword = oaPeriod.ToString();
                        } catch {
                        }
                    }
                }
                // Text that DateTime.TryParse accepts under the current culture is normalised to
                // yyyyMMdd; other all-digit text of these lengths is sent as written.
                if (DateTime.TryParse(keyword, out DateTime myDate)) {
                    return REF_DATE + myDate.ToString("yyyyMMdd") + "\"" + "}";
                }
                if (int.TryParse(keyword, out int numeral)) {
                    return REF_DATE + keyword + "\"" + "}";
                }
            }
            // Null tells the caller that the keyword matches none of the known period forms.
            return null;
        }

        [ExcelFunction(Description = "Lantetix Analytics Function - Retrieve the full name of a field from it's field id.",
                       Name = "INFGETNAME", IsHidden = false,
                        IsThreadSafe = true, IsMacroType = true, HelpTopic = "https://helpcenter.example/excel-add-in/latest/?contentKey=114")]
        public static object InfFieldName(
            [ExcelArgument(Name = "field_id", Description = FIELD_DESCRIPTION)]
            string fieldId)
        {
            FunctionsAddin addin = new FunctionsAddin();
            addin.InitializeTasks();
            // Same login checks as INFGET, with the messages returned as plain cells rather than
            // arrays.
            if (FunctionsAddin.LoginFailed) {
                if (ServerService.ServerInMaintenance) {
                    return Error.displayError("#Err 1007 - Service Unavailable");
                }

                if (FunctionsAddin.myAuthenticate.Token == null) {
                    return Error.displayError("#Err 1008 - Connection Error");
                }

            }

            object validation = Validator.ValidateField(fieldId, CacheItemCaller.INFGETNAME, null);
            if (validation.GetType().Equals(typeof(string)) || validation.Equals(ExcelError.ExcelErrorNA)) {
                return validation;
            }

            Field field = (Field)validation;

            string fieldFullName;
            // Custom '#' fields take their description from the custom dictionary: the calculation
            // entry for the upper-cased id, or for stat_est the calculationDuration entry, which
            // GetCustomDefinition combines with the field name.
            if (fieldId.StartsWith("#")) {
                Dictionary<string, string> customInfo = Constants.GetCustomDico(fieldId);

                string footic_description;

                if (customInfo != null) {
                    footic_description = customInfo["calculation" + fieldId.ToUpper()];
                    if(footic_description.EqualsIgnoreCase("stat_est")) {
                        footic_description = customInfo["calculationDuration" + fieldId.ToUpper()];
                    }
                } else {
                    return Error.displayError("#Err 3011 - Unauthorized field [" + fieldId + "]");
                }
                fieldFullName = ViewController.GetCustomDefinition(footic_description,field.Name, null, null, false);
            } else {
                // Plain fields return the validated field's FullName directly.
                fieldFullName = field.FullName;
            }
            return fieldFullName;
        }

        /// <summary>
        /// Turns an Excel-DNA reference into an interop Range by asking Excel for its A1-style text
        /// through xlfReftext and indexing the application's Range with it. Returns null when that
        /// text is not a string or when any call throws; the exception is logged only at debug
        /// level.
        /// </summary>
        internal static Microsoft.Office.Interop.Excel.Range ReferenceToRange(ExcelReference xlref)
        {
            try
            {
                if((XlCall.Excel(XlCall.xlfReftext, xlref, true)).GetType().Equals(typeof(string))){
                    string rangeRef = (string)XlCall.Excel(XlCall.xlfReftext, xlref, true);
                    Microsoft.Office.Interop.Excel.Range selection = (Microsoft.Office.Interop.Excel.Range)
                                                             FunctionsAddin.XLapp.Range[rangeRef];
                    return selection;
                }
                return null;
            }
            catch(System.Exception ex)
            {
                Log.Debug(ex);
                return null;
            }
        }
    }

}
