using Excel = Microsoft.Office.Interop.Excel;
using Lantetix.Excel.Common.Utils;
using Lantetix.Excel.Common.Model;
using MiriNia.Model;
using MiriNia.View;
using ExcelDna.Integration;
using log4net;
using Newtonsoft.Json;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;
using static Lantetix.Excel.Functions.Constants;
using Range = Microsoft.Office.Interop.Excel.Range;

namespace MiriNia
{
    internal class AdvancedParameters
    {
        private static readonly ILog Log = LogManager.GetLogger(MethodBase.GetCurrentMethod().DeclaringType);

        private string _myAdvParamStr;
        public string myAdvParamStr
        {
            get
            {
                if (_myAdvParamStr.IsEmpty() && _advParamDictionary != null)
                {
                    _myAdvParamStr = JsonConvert.SerializeObject(advParamDictionary);
                }
                return _myAdvParamStr;
            }
            set { _myAdvParamStr = value; _advParamDictionary = null; }
        }

        private Dictionary<string, object> _advParamDictionary;
        public Dictionary<string, object> advParamDictionary
        {
            get { 
                if (_advParamDictionary == null && _myAdvParamStr.IsNotEmpty())
                {
                    _advParamDictionary = JsonConvert.DeserializeObject<Dictionary<string, object>>(myAdvParamStr).ToDictionary(k => k.Key.ToLower(), k => k.Value);
                }
                return _advParamDictionary; }
            set { _advParamDictionary = value; _myAdvParamStr = string.Empty; }
        }

        public AdvancedParameters(object advParam, bool ConvertDoubleToInt = true, int rounding = 4)
        {
            myAdvParamStr = string.Empty;
            advParamDictionary = null;

            if (advParam.IsNotA<ExcelMissing>() && advParam.IsNotA<ExcelError>())
            {
                try
                {
                    if (advParam is object[,])  //Array
                    {
                        myAdvParamStr = ParseAdvParametersFromRangeAddress(advParam, ConvertDoubleToInt, rounding);
                    }
                    else if (advParam is ExcelReference )
                    {
                        Excel.Range myRange = Functions.ReferenceToRange((ExcelReference)advParam);
                        myAdvParamStr = GetAdvParamFromRange(myRange, ConvertDoubleToInt, rounding);
                    }
                    else if (advParam is string && ((string)advParam).IsNotEmpty())
                    {
                        if (advParam.ToString().StartsWith("="))
                        {
                            try //using range to get value of a cell
                            {
                                Excel.Range myRange = FunctionsAddin.XLapp.Range[advParam, Type.Missing];
                                myAdvParamStr = GetAdvParamFromRange(myRange, ConvertDoubleToInt, rounding);
                            }
                            catch (Exception) //Maybe it's a reference using structure [val(3)] 
                            {
                                Excel.Range myRange = FunctionsAddin.GetRangeFromFormula(null, advParam.ToString());     //[val2(12)]
                                myAdvParamStr = GetAdvParamFromRange(myRange, ConvertDoubleToInt, rounding);
                            }
                        }
                        else
                            myAdvParamStr = advParam.ToString();
                    }
                }
                catch
                {
                    myAdvParamStr = advParam as string;
                }
            }
        }

        internal string GetAdvParamFromRange(Excel.Range myRange, bool ConvertDoubleToInt, int rounding)
        {
            if (myRange != null)
            {
                if (myRange.Count == 1)
                    return string.Format("{0}", myRange.Value);

                dynamic values = myRange.Value;
                return ParseAdvParametersFromRangeAddress(values, ConvertDoubleToInt, rounding);
            }

            return string.Empty;
        }

        public string ParseAdvParametersFromRangeAddress(object myObjectRange, bool ConvertDoubleToInt, int rounding)
        {
            var advParameters = new Dictionary<string, object>(StringComparer.OrdinalIgnoreCase);
            if (myObjectRange == null)
                return "{}";

            Type t = myObjectRange.GetType();
            if (t.Name.Equals("Object[,]"))
            {
                var array = ((System.Array)myObjectRange);
                if (array.GetUpperBound(1) != array.GetLowerBound(1) + 1)
                {
                    return "#Err 3033 - AdvParam : Expecting 2 columns array";
                }

                int lowInd = array.GetLowerBound(1);
                for (int i = array.GetLowerBound(0); i <= array.GetUpperBound(0); ++i)
                {
                    if (array.GetValue(i, lowInd + 1) == null)
                    {
                        continue;
                    }

                    var cellValue = array.GetValue(i, lowInd + 1);
                    string val = Validator.FormatCellValueToString(cellValue, ConvertDoubleToInt, rounding);
                        
                    try
                    {
                        if (val.IsNotEmpty())
                        {
                            advParameters.Add(array.GetValue(i, lowInd).ToString().ToLower(), val);
                        }
                    }
                    catch (Exception ex)
                    {
                        return "#Err 3030 - AdvParam : Invalid parameter. " + ex.Message;
                    }
                }
                return JsonConvert.SerializeObject(advParameters);
            }
            else if (t.Name.Equals("String"))
                return myObjectRange.ToString();
            else
                return "#Err 3031 - AdvParam : Invalid Json";
        }

        public ResultValidation ValidateAllParameters(string inputCode, string period, Field field, CacheItemCaller? callerId = null, string custom_field = null, List<string> periodsList = null, bool fromPanel = false)
        {
            bool fromListings = callerId == CacheItemCaller.INFINSTRUMENTSEARCH || callerId == CacheItemCaller.INFALLLISTINGS || callerId == CacheItemCaller.INFCONTRIBUTE;
            bool fromCompanyDetailsTable = !fromListings && FieldManager.isCompanyDetailsField(field);
            if (!fromListings && !Instrument.IsValidCode(inputCode) && !IndexManager.isValidIndex(inputCode))
            {
                return CacheAdvParamValidation.SetValidationCache(inputCode, ResultValidation.GetInvalidResult("#Err 3001 - Invalid Company Code"));
            }

            string key = null;
            if (callerId == CacheItemCaller.INFGETHIST && periodsList != null)
            {
                key = CacheInfArrays.GetKey(inputCode, field.FieldId, myAdvParamStr, periodsList, true);
            }
            if (callerId == CacheItemCaller.INFGETHIST && custom_field != null && custom_field.IsNotEmpty()
                && (_advParamDictionary != null || _myAdvParamStr.IsEmpty() || JsonWrapper.IsValidJson(_myAdvParamStr)))
            {
                if (this.advParamDictionary == null || !this.advParamDictionary.ContainsKey("currency"))
                {
                    if (this.advParamDictionary == null)
                    {
                        this.advParamDictionary = new Dictionary<string, object>();
                    }
                    this.advParamDictionary.Add("currency", "USD");
                }
            }

            myAdvParamStr = GetAdvParamFromCache(callerId, fromCompanyDetailsTable, key, fromPanel).Text;
            if (myAdvParamStr.IsNotEmpty() && Error.IsAnError(myAdvParamStr))
            {
                return ResultValidation.GetInvalidResult(myAdvParamStr);
            }

            if (!fromListings && callerId != CacheItemCaller.INFGETTABLE)
            {
                var result = Validator.validatePeriod(period, field, myAdvParamStr, fromPanel);
                if (result.IsNotValid)
                {
                    return result;
                }
                myAdvParamStr = result.Text;
            }

            _myAdvParamStr = PrepareADSQuery(inputCode, callerId, field, custom_field, periodsList).Text;
            if (myAdvParamStr.IsNotEmpty() && Error.IsAnError(myAdvParamStr))
            {
                return ResultValidation.GetInvalidResult(myAdvParamStr);
            }
            return ResultValidation.GetValidResult(myAdvParamStr);
        }

        public ResultValidation GetAdvParamFromCache(CacheItemCaller? callerId = null, bool fromCompanyDetailsTable = false, string key = null, bool fromPanel = false)
        {
            var _key = key != null ? key : _myAdvParamStr;
            if (fromCompanyDetailsTable)
            {
                _key += fromCompanyDetailsTable ? "companydetails" : "estimatesdetails";
            }
            if (_myAdvParamStr.IsEmpty())
            {
                return ResultValidation.GetValidResult(ApplyUserSettings(callerId, fromCompanyDetailsTable));
            }
            else if (myAdvParamStr.StartsWith("#Err"))
            {
                return CacheAdvParamValidation.SetValidationCache(_key, ResultValidation.GetInvalidResult(myAdvParamStr, Error.GetErrorCode(myAdvParamStr)));
            }
            else if (CacheAdvParamValidation.Contains(_key))
            {
                return CacheAdvParamValidation.GetValidationCache(_key);
            }
            else
            {
                try
                {
                    if (!JsonWrapper.IsValidJson(myAdvParamStr))
                    {
                        return CacheAdvParamValidation.SetValidationCache(_key, ResultValidation.GetInvalidResult("#Err 3031 - AdvParam : Invalid Json", Error.GetErrorCode("#Err 3031 - AdvParam : Invalid Json")));
                    }

                    var availableParams = FunctionsAddin.GetAdvancedParamItems(callerId, fromCompanyDetailsTable);
                    foreach (var pName in advParamDictionary.Keys)
                    {
                        if (!Validator.IsValidParam(pName.ToLower(), availableParams))
                        {
                            return CacheAdvParamValidation.SetValidationCache(_key, ResultValidation.GetInvalidResult("#Err 3030 - AdvParam : Invalid parameter [" + pName + "]", Error.GetErrorCode("#Err 3030 - AdvParam : Invalid parameter")));
                        }
                    }

                    ResultValidation resultValidation = ValidateAdvancedParameters(callerId, fromCompanyDetailsTable, fromPanel);
                    if (resultValidation.IsNotValid)
                    {
                        return CacheAdvParamValidation.SetValidationCache(_key, ResultValidation.GetInvalidResult(resultValidation.Text, Error.GetErrorCode(resultValidation.Text)));
                    }

                    return CacheAdvParamValidation.SetValidationCache(_key, ResultValidation.GetValidResult(resultValidation.Text));
                }
                catch (Exception e)
                {
                    Log.Error("GetAdvParamFromCache", e);
                    ServerService.sendCrashReport(e);
                    return CacheAdvParamValidation.SetValidationCache(_key, ResultValidation.GetInvalidResult("#Err 3031 - AdvParam : Invalid Json", Error.GetErrorCode("#Err 3031 - AdvParam : Invalid Json")));
                }
            }
        }

        public ResultValidation ValidateAdvancedParameters(CacheItemCaller? callerId, bool fromCompanyDetailsTable, bool fromPanel = false)
        {
            bool called_from_infget = (callerId.HasValue && callerId == CacheItemCaller.INFGET) ? true : false;
            bool called_from_transparency = (callerId.HasValue && callerId == CacheItemCaller.TRANSPARENCY) ? true : false;

            if (advParamDictionary == null)
            {
                advParamDictionary = new Dictionary<string, object>();
            }
            Dictionary<string, object> _advParamDictionary = advParamDictionary == null ? new Dictionary<string, object>() : advParamDictionary.ToDictionary(k => k.Key.ToLower(), k => k.Value);
            foreach (var advParam in _advParamDictionary)
            {
                switch (advParam.Key)
                {
                    case "backpadding":
                    case "throttling":
                    case "decimaldigit":
                        int number;
                        if (!int.TryParse(advParam.Value.ToString(), out number))
                        {
                            return ResultValidation.GetInvalidResult("#Err 3030 - AdvParam : Invalid parameter [" + advParam.Key + "]", Error.GetErrorCode("#Err 3030 - AdvParam : Invalid parameter"));
                        }
                        break;
                    case "interim":
                        if (!advParam.Value.ToString().EqualsIgnoreCase("TRUE") &&
                            !advParam.Value.ToString().EqualsIgnoreCase("FALSE"))
                        {
                            return ResultValidation.GetInvalidResult("#Err 3030 - AdvParam : Invalid parameter [" + advParam.Key + "]", Error.GetErrorCode("#Err 3030 - AdvParam : Invalid parameter"));
                        }
                        break;
                    case "referencedate":
                        DateTime referefenceDate;
                        string advParamValue = advParam.Value.ToString();
                        if ((DateTimeWrapper.ParseMultiFormat(advParamValue, out referefenceDate) ||
                            DateTime.TryParse(advParamValue, out referefenceDate)))
                        {
                            advParamDictionary["referencedate"] = referefenceDate.ToString("yyyyMMdd");
                        }
                        else if (advParamValue.Length == 5 && !advParamValue.EqualsIgnoreCase("TODAY"))
                        {
                            try
                            {
                                advParamDictionary["referencedate"] = DateTime.FromOADate(double.Parse(advParamValue)).ToString("yyyyMMdd");
                            }
                            catch (Exception)
                            { }
                        }
                        else
                        {
                            advParamDictionary["referencedate"] = advParamValue;
                        }
                        break;
                    case "frequency":
                        string frequencyValue = advParam.Value.ToString().ToUpper();
                        var frequencies = Lantetix.Excel.Functions.Constants.FREQUENCIES;
                        if (frequencies.ContainsKey(frequencyValue))
                        {
                            frequencyValue = frequencies[frequencyValue];
                            if ((called_from_infget && frequencyValue.EqualsIgnoreCase("Yearly")) || frequencyValue.EqualsIgnoreCase("Y"))
                            {
                                return ResultValidation.GetInvalidResult(string.Format("{0} [{1}]", "#Err 3034 - Invalid frequency parameter", advParam.Value), Error.GetErrorCode("#Err 3034 - Invalid frequency parameter"));
                            }
                        }
                        else
                        {
                            return ResultValidation.GetInvalidResult(string.Format("{0} [{1}]", "#Err 3034 - Invalid frequency parameter", advParam.Value), Error.GetErrorCode("#Err 3034 - Invalid frequency parameter"));
                        }
                        advParamDictionary["frequency"] = frequencyValue;
                        break;
                    case "currency":
                        string currencyCode = advParam.Value.ToString();
                        if (currencyCode.EqualsIgnoreCase("local") || currencyCode.EqualsIgnoreCase("reference"))
                        {
                            currencyCode = "REF";
                        }
                        var currencyItem = Lantetix.Excel.Common.Business.CurrencyItem.getCurrencyItemBycode(currencyCode);
                        if (currencyItem == null)
                        {
                            return ResultValidation.GetInvalidResult(string.Format("{0} [{1}]", "#Err 3032 - Currency : Invalid currency code or name", advParam.Value), Error.GetErrorCode("#Err 3032 - Currency : Invalid currency code or name"));
                        }
                        if (currencyCode.EqualsIgnoreCase("local") || currencyCode.EqualsIgnoreCase("REF"))
                        {
                            advParamDictionary["currency"] = "reference";
                        }

                        break;
                    case "statistics":
                    case "statattribute":
                    case "valuename":
                    case "stat_est":
                        string statKey = advParam.Key;
                        string statStrValue = (string)advParamDictionary[statKey];
                        if (!statStrValue.EqualsIgnoreCase("HIGH") &&
                            !statStrValue.EqualsIgnoreCase("LOW") &&
                            !statStrValue.EqualsIgnoreCase("MEAN") &&
                            !statStrValue.EqualsIgnoreCase("MEDIAN"))
                        {
                            return ResultValidation.GetInvalidResult("#Err 3030 - AdvParam : Invalid parameter [" + advParam.Key + "], the values available are : 'Mean', 'Median', 'High', 'Low'.", Error.GetErrorCode("#Err 3030 - AdvParam : Invalid parameter"));
                        }
                        advParamDictionary.Remove(statKey);
                        advParamDictionary.Add("valuename", statStrValue.ToUpper());
                        break;
                    case "source":
                        if (advParam.Value.ToString().EqualsIgnoreCase("FactSet"))
                        {
                            advParamDictionary["source"] = "FDS";
                        }
                        else if (advParam.Value.ToString().EqualsIgnoreCase("Lantetix"))
                        {
                            advParamDictionary["source"] = "INQ";
                        }
                        else if (advParam.Value.ToString().EqualsIgnoreCase("S&P"))
                        {
                            advParamDictionary["source"] = "SNP";
                        }
                        else if (advParam.Value.ToString().EqualsIgnoreCase("MorningStar"))
                        {
                            advParamDictionary["source"] = "MRS";
                        }
                        break;
                    case "duration":
                        string durationStr = advParam.Value.ToString();
                        if (Validator.ValidateDuration(durationStr) != null)
                        {
                            var durations = ViewController.GetDuration().ToList();
                            var newDur = new Period { Id = durationStr, Description = "" };
                            if (called_from_infget && !durations.Contains(newDur))
                            {
                                return ResultValidation.GetInvalidResult(string.Format("{0} [{1}]", "#Err 3026 - Invalid or missing duration parameter", advParam.Value), Error.GetErrorCode("#Err 3026 - Invalid or missing duration parameter"));
                            }
                        }
                        else
                        {
                            return ResultValidation.GetInvalidResult(string.Format("{0} [{1}]", "#Err 3026 - Invalid or missing duration parameter", advParam.Value), Error.GetErrorCode("#Err 3026 - Invalid or missing duration parameter"));
                        }
                        break;
                    case "property":
                        int id = 0;
                        if (!int.TryParse(advParam.Value.ToString(), out id) || id < 0 || id > 8)
                        {
                            return ResultValidation.GetInvalidResult("#Err 3035 - Invalid property parameter: no more than 8 columns. [" + advParam.Key + "]", Error.GetErrorCode("#Err 3035 - Invalid property parameter: no more than 8 columns."));
                        }
                        break;
                    case "rank":
                        int numberRank = 0;
                        if (!int.TryParse(advParam.Value.ToString(), out numberRank) || numberRank < 0 || numberRank > 10)
                        {
                            return ResultValidation.GetInvalidResult("#Err 3037 - Invalid rank parameter: no more than 10 rows. [" + advParam.Key + "]", Error.GetErrorCode("#Err 3037 - Invalid rank parameter: no more than 10 rows."));
                        }
                        break;
                }
            }

            if (!advParamDictionary.ContainsKey("source") && (called_from_transparency || called_from_infget)
                && Lantetix.Excel.Common.Business.RegEfFull.isLantetixIPT())
            {
                advParamDictionary.Add("source", "INQ");
            }

            _myAdvParamStr = ApplyUserSettings(callerId, fromCompanyDetailsTable, fromPanel);
            return ResultValidation.GetValidResult(_myAdvParamStr);
        }

        public ResultValidation PrepareADSQuery(string companyCode, CacheItemCaller? callerId, Field field = null, string custom_field = null, List<string> periodsList = null)
        {
            string companyCodeConverted;
            if (callerId == CacheItemCaller.INFINSTRUMENTSEARCH || callerId == CacheItemCaller.INFALLLISTINGS || callerId == CacheItemCaller.INFCONTRIBUTE)
            {
                return ResultValidation.GetValidResult(myAdvParamStr);
            }

            companyCodeConverted = ServerService.ConvertToCompanyCode(companyCode);
            if (Error.IsAnError(companyCodeConverted))
            {
                return ResultValidation.GetInvalidResult(companyCodeConverted, Error.GetErrorCode(companyCodeConverted));
            }

            companyCode = companyCodeConverted;

            if (_advParamDictionary == null)
            {
                _advParamDictionary = JsonConvert.DeserializeObject<Dictionary<string, object>>(myAdvParamStr).ToDictionary(k => k.Key.ToLower(), k => k.Value);
            }
            _myAdvParamStr = string.Empty;
            _advParamDictionary.Add("instrument", companyCode);
            _advParamDictionary.Add("id", field.FieldId);

            if (callerId.HasValue)
            {
                switch (callerId)
                {
                    case CacheItemCaller.INFGET:
                        //If it's a ads key or a formula, then it overrides field.FieldId
                        if (custom_field.IsNotEmpty() && custom_field.StartsWith("#"))
                        {
                            _advParamDictionary["id"] = custom_field;
                        }
                        break;
                    case CacheItemCaller.INFGETTABLE:
                        if (FieldManager.isEstimatesDetailsField(field))
                        {
                            _advParamDictionary.Add("formatAsTable", "true");
                        }
                        else if (!_advParamDictionary.ContainsKey("source"))
                        {
                            _advParamDictionary.Add("source", "SNP");
                        }
                        Validator.CheckOrientationAndHeader(_advParamDictionary);

                        break;
                    case CacheItemCaller.INFGETHIST:
                        if (custom_field.IsNotEmpty() && custom_field.StartsWith("#"))
                        {
                            _advParamDictionary["id"] = custom_field;
                        }
                        Validator.CheckOrientationAndHeader(_advParamDictionary);
                        //Check startdate, enddate and duration
                        if (periodsList != null)
                        {
                            string duration = null;
                            if (Lantetix.Excel.Functions.Constants.ParseReferenceDate(periodsList.Last()) == null)
                            {
                                duration = Validator.ValidateDuration(periodsList.Last());
                            }
                            if (duration == null)
                            {
                                _advParamDictionary.Add("startdate", periodsList.First());
                                _advParamDictionary.Add("enddate", periodsList.Last());
                                if (_advParamDictionary.ContainsKey("referencedate"))
                                {
                                    _advParamDictionary.Remove("referencedate");
                                }
                                if (_advParamDictionary.ContainsKey("duration"))
                                {
                                    _advParamDictionary.Remove("duration");
                                }
                            }
                            else
                            {
                                if(_advParamDictionary.ContainsKey("referencedate"))
                                {
                                    _advParamDictionary["referencedate"] = periodsList.First();
                                }
                                else
                                {
                                    _advParamDictionary.Add("referencedate", periodsList.First());
                                }
                                if (_advParamDictionary.ContainsKey("duration"))
                                {
                                    _advParamDictionary["duration"] = duration;
                                }
                                else
                                {
                                    _advParamDictionary.Add("duration", duration);
                                }
                            }
                            bool needCheckFrequency = field.FieldId.ContainsIgnoreCase("TARGETPRICE") || field.FieldId.ContainsIgnoreCase("CONSRECO");
                            if (!_advParamDictionary.ContainsKey("frequency") & needCheckFrequency)
                            {
                                _advParamDictionary.Add("frequency", "Weekly");
                            }
                        }
                        else
                        {
                            return ResultValidation.GetInvalidResult("#Err 3023 - Invalid or missing dates range (start date, end date or duration)", Error.GetErrorCode("#Err 3023 - Invalid or missing dates range (start date, end date or duration)"));
                        }
                        break;
                }
            }

            return ResultValidation.GetValidResult(myAdvParamStr);
        }

        public string ApplyUserSettings(CacheItemCaller? callerId = null, bool fromCompanyDetailsTable = false, bool fromPanel = false)
        {
            if (_advParamDictionary == null)
            {
                _advParamDictionary = new Dictionary<string, object>();
            }
            if (fromCompanyDetailsTable || fromPanel || (callerId.HasValue && (callerId == CacheItemCaller.INFINSTRUMENTSEARCH ||
                                                                                callerId == CacheItemCaller.INFALLLISTINGS ||
                                                                                callerId == CacheItemCaller.INFCOMMAND ||
                                                                                callerId == CacheItemCaller.INFCONTRIBUTE
                                                                                )))
            {
                return JsonConvert.SerializeObject(_advParamDictionary);
            }

            if (!_advParamDictionary.ContainsKey("currency") && DefaultValues.Currency.IsNotEmpty())
            {
                if (DefaultValues.Currency.EqualsIgnoreCase("REF"))
                {
                    _advParamDictionary.Add("currency", "reference");
                }
                else
                {
                    _advParamDictionary.Add("currency", DefaultValues.Currency);
                }
            }
            if (!_advParamDictionary.ContainsKey("scalefactor") && DefaultValues.ScaleFactor.IsNotEmpty())
            {
                _advParamDictionary.Add("scalefactor", DefaultValues.ScaleFactor);
            }
            if (!_advParamDictionary.ContainsKey("roundingdecimals") && DefaultValues.RoundingDecimals.IsNotEmpty())
            {
                _advParamDictionary.Add("roundingdecimals", DefaultValues.RoundingDecimals);
            }
            if (callerId.HasValue && callerId == CacheItemCaller.INFGET)
            {
                if (!_advParamDictionary.ContainsKey("source") && Lantetix.Excel.Common.Business.RegEfFull.isLantetixIPT())
                {
                    _advParamDictionary.Add("source", "INQ");
                }
            }
            if (callerId.HasValue && callerId == CacheItemCaller.INFGET)
            {
                if (!_advParamDictionary.ContainsKey("referenceperiod") && DefaultValues.ReferencePeriod.IsNotEmpty())
                {
                    _advParamDictionary.Add("referenceperiod", DefaultValues.ReferencePeriod);
                }
            }
            return JsonConvert.SerializeObject(_advParamDictionary);
        }
    }
}
