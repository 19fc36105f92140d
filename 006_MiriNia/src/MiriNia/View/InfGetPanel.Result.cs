/*
 * Turns a server value into the panel's result preview and keeps the panel's parameter state in
 * step with its controls. GetResult fetches one value synchronously and classifies it as a date,
 * text, percent, multiple or plain number. It sets both the shared format field and the
 * resultDetails text, then passes the raw value to DisplayResultErrorParamater for colouring. The
 * Fill methods copy parsed formula parameters into the combos and into ListAdvParameters through
 * AddToListParameters, which also updates validators. SetDefaultPeriodValue fills period-related
 * combos from the chosen field and the toggle buttons, and SetCustomDefinition builds the
 * description line for custom fields from the same main parameters.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Text.RegularExpressions;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media;
using ExcelDna.Integration;
using MiriNia.Model;
using MiriNia.View;
using Newtonsoft.Json;
using Lantetix.Excel.Common.Business;
using Lantetix.Excel.Common.Utils;
using Lantetix.Excel.Functions;
using static Lantetix.Excel.Functions.Constants;
using Microsoft.Win32;

namespace MiriNia.View
{
    public partial class InfGetPanel
    {

        /// <summary>
        /// Fetches the value for one company and field and works out two things: the text shown in
        /// resultDetails and the format string stored in the shared format field. Most branches
        /// fall through to the common ending at the bottom. Early returns skip the scale and
        /// currency suffixes and only set text, tooltip and styling.
        /// </summary>
        public void GetResult(string companyCode, Field myField, string advParam, string customField)
        {
            var server = new ServerService();
            // This is a blocking server call, so the panel waits for the value before anything
            // else is decided.
            var result = server.RequestDataSync(companyCode, myField, advParam, customField);
            var isDefaultNAValue = Error.IsDefaultNAValue();
            // The "#GETTINGDATA" placeholder counts as an error, so a value that is still loading
            // never enters number formatting.
            var isAnError = Error.IsAnError(result) || result.EqualsIgnoreCase("#GETTINGDATA");
            var NAResult = result.EqualsIgnoreCase("#N/A");
            // scale and sCurr start empty. Any branch that returns before they are filled shows
            // "=value" followed by two trailing spaces.
            var scale = string.Empty;
            var sCurr = string.Empty;
            var factor = 0;
            var val = 0.0;
            var isPerf = false;
            var isMultiple = false;
            // format is a field, not a local, so it is reset on each call; otherwise the previous
            // result's format would carry over to this one.
            format = string.Empty;
            var NOoption = false;
            var force = false;
            if (myField != null)
            {
                // Fields whose service list contains 7 or 12 skip all numeric processing below.
                force = myField.Services.Any(s => s == 7 || s == 12);
            }

            // In the forced branch the value is only tested for being a date: a date gets the
            // current culture's short date pattern and anything else is treated as text.
            if (force)
            {
                DateTime dateResult;
                var isDate = DateTime.TryParse(result, out dateResult);
                if (isDate)
                {
                    format = CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern;
                }
                else
                {
                    format = "string";
                }

                // && binds tighter than ||, so this reads (isAnError && isDefaultNAValue) ||
                // NAResult. The tooltip below always keeps the raw value, even when the text shows
                // "#N/A".
                this.resultDetails.Text = isAnError && isDefaultNAValue || NAResult ? "#N/A" : "=" + result + " " + scale + " " + sCurr;
                this.resultDetails.ToolTip = "=" + result + " " + scale + " " + sCurr;
                DisplayResultErrorParamater(result);
                return;
            }
            else if (!isAnError && !isCompInfo && !NAResult)
            {
                // The percent test comes first, so a multiples field whose custom name contains
                // GROWTH, CAGR, RELSTDDEV or PERF is still treated as a percent.
                if ((myField != null && myField.Format.EqualsIgnoreCase("percent")) || customField.ContainsIgnoreCase("GROWTH") || customField.ContainsIgnoreCase("CAGR") || customField.ContainsIgnoreCase("RELSTDDEV") || customField.ContainsIgnoreCase("PERF"))
                {
                    isPerf = true;
                }
                else if (myField != null && myField.Format.EqualsIgnoreCase("multiples"))
                {
                    isMultiple = true;
                }
                else if (myField != null && myField.FieldId.EqualsIgnoreCase("CONSRECO"))
                {
                    format = "string";
                    this.resultDetails.Text = "=" + result + " " + scale + " " + sCurr;
                    this.resultDetails.ToolTip = this.resultDetails.Text;
                    DisplayResultErrorParamater(result);
                    return;
                }

                try
                {
                    // The value is parsed with the invariant culture, so the server's "." is the
                    // decimal point whatever the user's locale. Any parse failure jumps to the
                    // catch below.
                    val = Convert.ToDouble(result, CultureInfo.InvariantCulture);
                    // The raw string's length is captured before result is overwritten. It is used
                    // later to recover how many decimals the server sent.
                    var strlenresult = result.Length;

                    // Percent values are scaled for display, e.g. 0.125 becomes 12.5 and is later
                    // shown as "12.50%".
                    if (isPerf)
                        val = val * 100;

                    // Only plain numbers are rounded here; percents and multiples get their
                    // decimals in the scale block further down.
                    if (!isPerf && !(isMultiple))
                    {
                        string nbDecimals;

                        // With no rounding chosen, up to nine decimals are allowed. Otherwise the
                        // stored parameter is used, and NOoption records that the user chose an
                        // explicit count.
                        if (!ListAdvParameters.ContainsKey("roundingdecimals") && txtRounding.Text.IsEmpty())
                        {
                            nbDecimals = "9";
                        }
                        else
                        {
                            nbDecimals = ListAdvParameters["roundingdecimals"];
                            NOoption = true;
                        }

                        // A "." in the raw value means the server sent a fractional number; values
                        // without one take the integer branch below.
                        if (result.Contains("."))
                        {
                            val = Functions.roundingDecimals(val, nbDecimals);

                            if (val != 0)
                            {
                                // Counts the digits of the integer part so that integer plus
                                // decimal digits stay within eight. For 12345.6789: five digits
                                // leave three places, so factor = min(3, 9) = 3 and val rounds to
                                // 12345.679.
                                var strlenDecimals = Math.Abs(Math.Truncate(val)).ToString().Length;
                                var nbRemainingPlaceToComplete = Math.Max(8 - strlenDecimals, 0);

                                factor = int.Parse(nbDecimals);
                                factor = Math.Min(nbRemainingPlaceToComplete, factor);

                                val = Math.Round(val, factor, MidpointRounding.AwayFromZero);
                                // Shrinks factor when the rounded value has fewer decimals than
                                // allowed. For example, 2.5 with factor 7 prints as "2.5", giving
                                // 3 − 2 = 1 decimal.
                                factor = Math.Min(Math.Abs(val.ToString().Length - (strlenDecimals + 1)), factor);

                                // The "N" format uses the current culture's group and decimal
                                // separators, so 12345.679 with N3 shows as "12,345.679" in an
                                // English locale.
                                result = val.ToString("N" + factor);
                                format = "#,##0";

                                // Only the format string is affected here: it is widened to the
                                // decimal count of the raw server string. With raw "12345.6789"
                                // that is 10 − 6 = 4, so the format becomes "#,##0.0000" while the
                                // text keeps three decimals.
                                if (strlenresult - (strlenDecimals + 1) > factor)
                                    factor = strlenresult - (strlenDecimals + 1);

                                // An explicit rounding choice overrides both the eight-digit limit
                                // and the raw decimal count for the format.
                                if (NOoption)
                                    factor = int.Parse(nbDecimals);

                                if (factor > 0)
                                {
                                    format = GetNumberFormat(format + ".", factor);
                                }
                            }
                            else
                            {
                                result = val.ToString();
                            }
                        }
                        else
                        {
                            // Integer values from the server show no decimals in the text. The
                            // format gets decimals only when the user chose a rounding count.
                            format = "#,##0";

                            if (NOoption)
                            {
                                factor = int.Parse(nbDecimals);

                                if (factor > 0)
                                {
                                    format = GetNumberFormat(format + ".", factor);
                                }
                            }
                            result = val.ToString("N" + (0).ToString());

                            // NUMEST custom fields return here with the plain count, so no scale
                            // or currency suffix is added.
                            if (customField.ContainsIgnoreCase("NUMEST"))//NUMESTUP
                            {
                                this.resultDetails.Text = "=" + result + " " + scale + " " + sCurr;
                                this.resultDetails.ToolTip = this.resultDetails.Text;
                                DisplayResultErrorParamater(result);
                                return;
                            }
                        }
                    }
                }
                catch (Exception exc)
                {
                    // A value that is not a number may still be a date. In that case it is shown
                    // as is with the short date format, and the method returns.
                    DateTime dateResult;
                    var isDate = DateTime.TryParse(result, out dateResult);
                    if (isDate)
                    {
                        format = CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern;
                        this.resultDetails.Text = "=" + result + " " + scale + " " + sCurr;
                        this.resultDetails.ToolTip = this.resultDetails.Text;
                        DisplayResultErrorParamater(result);
                        return;
                    }
                    else
                    {
                        // Any other unparsable value is treated as text and logged, and execution
                        // continues to the scale and currency steps below.
                        format = "string";
                    }

                    Log.Error("GetResult", exc);
                }

                // Scale handling applies to fields flagged for scaling, and to all percents and
                // multiples so that they receive their sign and decimals.
                if (myField != null && (myField.Scale || isPerf || isMultiple))
                {
                    if (ListAdvParameters.ContainsKey("scalefactor"))
                    {
                        scale = ListAdvParameters["scalefactor"];
                    }
                    else
                    {
                        scale = DefaultValues.ScaleFactor;
                    }

                    // "unit" and all percents and multiples carry no scale word in the displayed
                    // text.
                    if (scale.EqualsIgnoreCase("unit") || isPerf || isMultiple)
                        scale = "";

                    if (isPerf || isMultiple)
                    {
                        var sign = isMultiple ? "x" : "%";
                        // Both the stored parameter and a non-empty rounding box are required. A
                        // count of zero leaves format unchanged while the text is still built with
                        // "N0".
                        if (ListAdvParameters.ContainsKey("roundingdecimals") && txtRounding.Text.IsNotEmpty())
                        {
                            factor = int.Parse(ListAdvParameters["roundingdecimals"]);
                            if (factor > 0)
                            {
                                format = GetNumberFormat("0.", factor) + sign;
                            }
                        }
                        else
                        {
                            // Without an explicit rounding, percents and multiples show two
                            // decimals, e.g. 12.5 becomes "12.50%" with format "0.00%".
                            factor = 2;
                            format = "0.00" + sign;
                        }

                        result = val.ToString("N" + factor) + sign;
                    }
                    else
                    {
                        // Decimals follow the scale: U gives 4, thousands 2 and millions 1. Any
                        // other scale keeps the factor computed earlier. Only format is rebuilt
                        // here; the text already built keeps its own decimals.
                        if (ListAdvParameters.ContainsKey("roundingdecimals") && txtRounding.Text.IsNotEmpty())
                        {
                            factor = int.Parse(ListAdvParameters["roundingdecimals"]);
                        }
                        else if (scale.EqualsIgnoreCase("U") || scale.EqualsIgnoreCase("unit"))
                        {
                            factor = 4;
                        }
                        else if (scale.EqualsIgnoreCase("K") || scale.EqualsIgnoreCase("thousands"))
                        {
                            factor = 2;
                        }
                        else if (scale.EqualsIgnoreCase("M") || scale.EqualsIgnoreCase("millions"))
                        {
                            factor = 1;
                        }

                        format = "#,##0";
                        if (factor > 0)
                        {
                            // GetNumberFormat pads the decimal part, e.g. "#,##0." with factor 2
                            // becomes "#,##0.00".
                            format = GetNumberFormat(format + ".", factor);
                        }
                    }
                }

                // The currency suffix applies only to convertible fields. Percents, multiples and
                // standard deviations are never given a currency.
                if (myField != null && myField.Convert && !isPerf && !isMultiple && !customField.ContainsIgnoreCase("STDDEV")) //ne pas transformer les multiples
                {
                    if (ListAdvParameters.ContainsKey("currency"))
                    {
                        sCurr = ListAdvParameters["currency"];
                    }
                    else
                    {
                        // Without an explicit currency, the user's default currency is passed
                        // through CurrencyItem.transformLocalCurrencies and lowercased before the
                        // name lookup below.
                        sCurr = CurrencyItem.transformLocalCurrencies(DefaultValues.Currency, true).ToLower();
                    }

                    // "reference" or "REF" means the company's own currency, fetched in a second
                    // synchronous call. Global time-series fields ask for QUOTECURRENCY and all
                    // others ask for CURRENCY.
                    if (sCurr.EqualsIgnoreCase("reference") || sCurr.EqualsIgnoreCase("REF"))
                    {
                        Field cField = FieldManager.isGlobalTimeSeriesField(myField) ? FieldManager.getFieldById("QUOTECURRENCY") : FieldManager.getFieldById("CURRENCY");
                         
                        sCurr = server.RequestDataSync(companyCode, cField, "");
                        // Error strings, the session-timeout message and server maintenance all
                        // clear the currency, so no suffix is shown.
                        if (sCurr.StartsWith("#") || sCurr.ContainsIgnoreCase("#Err 1001 - Session timeout : please refresh") || ServerService.ServerInMaintenance)
                        {
                            sCurr = string.Empty;
                        }
                    }
                }
            }
            else
            {
                format = "string";
            }

            var currName = string.Empty;

            // The suffix is the currency's display name, not its code. A code with no matching
            // CurrencyItem shows no suffix at all.
            if (sCurr.IsNotEmpty() && CurrencyItem.getCurrencyItemBycode(sCurr) != null)
            {
                currName = CurrencyItem.getCurrencyItemBycode(sCurr).Name;
            }

            // Same N/A rule as in the forced branch above. The styling call receives the original
            // result string, not the "#N/A" text shown.
            this.resultDetails.Text = isAnError && isDefaultNAValue || NAResult ? "#N/A" : "=" + result + " " + scale + " " + currName;
            this.resultDetails.ToolTip = "=" + result + " " + scale + " " + currName;
            DisplayResultErrorParamater(result, isDefaultNAValue);
        }

        /// <summary>
        /// Fills the custom-definition line (field label plus a description) for the current custom
        /// field and hides the line when the description comes back empty. Statistic, duration and
        /// period are computed only when a custom field is set.
        /// </summary>
        private void SetCustomDefinition(string fieldId)
        {
            var server = new ServerService();
            Field field = FieldManager.getFieldById(fieldId);
            // A field id that is not found is described with the literal word "field".
            var fieldName = field != null ? field.Name : "field";

            var statname = string.Empty;
            var calcduration = string.Empty;
            var period = string.Empty;

            if (_customField.IsNotEmpty())
            {
                customDefinition.Visibility = System.Windows.Visibility.Visible;
                // A statistics selection uses the stats combo text directly. A calculation
                // selection also needs a reference date, which is derived from the chosen period
                // below.
                if (ListMainParameters.ContainsKey("STAT_EST"))
                {
                    statname = cmbStats.Text;
                }
                else if (ListMainParameters.ContainsKey("calculation"))
                {
                    statname = cmbCalculation.Text;
                    var refDate = DateTime.Today;

                    if (ListMainParameters.ContainsKey("period"))
                    {
                        var durationIndex = ListMainParameters.ContainsKey("calculationDuration") ? ListMainParameters["calculationDuration"] : string.Empty;
                        var durationType = cmbCalculationDurationPeriod.Text;
                        var refPeriod = ListMainParameters["period"];
                        period = refPeriod;

                        // A bare four-digit year keeps today's month and day in that year. For
                        // 2019 on a 15 March, refDate becomes 15 March 2019. A 29 February landing
                        // in a non-leap year throws, and the exception is logged by the catch.
                        var isRefPeriodYear = Regex.IsMatch(refPeriod, @"^[0-9]{4}$");
                        Boolean IsPeriodCouldDate = true;
                        try
                        {
                            if (isRefPeriodYear)
                            {
                                refDate = new DateTime(Convert.ToInt32(refPeriod), refDate.Month, refDate.Day);
                            }
                            else if (refPeriod.ContainsIgnoreCase("LASTY") || refPeriod.EqualsIgnoreCase("FY-1") || refPeriod.EqualsIgnoreCase("FY0") || refPeriod.EqualsIgnoreCase("FY1") || refPeriod.EqualsIgnoreCase("FY2") || refPeriod.EqualsIgnoreCase("FY3"))
                            {
                                Field fieldReference = FieldManager.getFieldById("FYE");
                                period = server.RequestDataSync(this.ListMainParameters["company"], fieldReference, @"{""referencePeriod"":""" + ListMainParameters["period"] + @"""}");

                                if (period.StartsWith("#") || MiriNia.Model.Error.IsAnError(period))
                                {
                                    period = string.Empty;
                                }
                                else
                                {
                                    // The server's date string is parsed with the current culture.
                                    refDate = Convert.ToDateTime(period);
                                }
                            }
                            else if (refPeriod.ContainsIgnoreCase("CMS") || refPeriod.EqualsIgnoreCase("CWS") || refPeriod.EqualsIgnoreCase("CYS") || refPeriod.EqualsIgnoreCase("YESTERDAY") || refPeriod.EqualsIgnoreCase("TODAY"))
                            {
                                // Relative day keywords are resolved by ViewController.GetDate
                                // against today.
                                refDate = ViewController.GetDate(refPeriod, refDate);
                            }
                            else
                            {
                                DateTime parsedDate;
                                if (DateTimeWrapper.ParseMultiFormat(refPeriod, out parsedDate))
                                {
                                    refDate = parsedDate;
                                }
                                else
                                {
                                    // A period that cannot be read as a date is shown as typed,
                                    // and GetYearFromComposedDuration is told so through
                                    // IsPeriodCouldDate.
                                    IsPeriodCouldDate = false;
                                }
                            }
                            
                            calcduration = ViewController.GetYearFromComposedDuration(durationIndex, durationType, refDate, IsPeriodCouldDate);
                            // A period that could be read as a date is shown as a short date in
                            // the current culture; otherwise the raw period text is kept.
                            period = IsPeriodCouldDate ? refDate.ToShortDateString() : refPeriod; 
                        }
                        catch (Exception exc)
                        {
                            Log.Error("SetCustomDefinition", exc);
                        }
                    }
                }
            }

            var valueCustomDefinition = ViewController.GetCustomDefinition(statname, fieldName, calcduration, period, true);
            definitionDetails.Text = _customField + " : " ;
            customDetails.Text = valueCustomDefinition;
            // An empty description hides the whole line, even when it was made visible above.
            if(valueCustomDefinition.IsEmpty())
            {
                customDefinition.Visibility = Visibility.Hidden;
            }
        }

        /// <summary>
        /// Appends one "0" per decimal, e.g. ("0.", 3) gives "0.000". Zero or a negative count
        /// returns the input unchanged, trailing point included.
        /// </summary>
        private string GetNumberFormat(string format, int nbDecimals)
        {
            for (var i = 0; i < nbDecimals; i++)
            {
                format += "0";
            }
            return format;
        }

        /// <summary>
        /// Styles resultDetails from the raw result. "#Err 5 - Not Available" is styled like N/A
        /// rather than as an error; any other "#Err" value turns red and marks the parameter it
        /// names. Only the first keyword found, in the order company, field, period, is
        /// highlighted.
        /// </summary>
        private void DisplayResultErrorParamater(string result, bool displayNA = false)
        {
            result = result.Trim();
            if (result.EqualsIgnoreCase("#Err 5 - Not Available") || !result.StartsWith("#Err"))
            {
                if (result.StartsWith("#N/A") || result.EqualsIgnoreCase("#Err 5 - Not Available"))
                {
                    // N/A results get the lighter font and keep their current foreground colour.
                    this.resultDetails.SetValue(TextBlock.FontFamilyProperty, new FontFamily("Calibri Light"));
                }
                else
                {
                    this.resultDetails.Foreground = ContextView.ResultColor;
                    this.resultDetails.SetValue(TextBlock.FontFamilyProperty, new FontFamily("Calibri"));
                }
            }
            else
            {
                this.resultDetails.Foreground = ContextView.TextErrorColor;
                this.resultDetails.SetValue(TextBlock.FontFamilyProperty, new FontFamily("Calibri Light"));
                if (result.ContainsIgnoreCase("company"))
                {
                    this.lblElementCompany.Foreground = ContextView.TextErrorColor;
                    // myPanel is notified as well, so that it can flag the offending parameter
                    // outside this view.
                    this.myPanel.setResultError("company");
                }
                else if (result.ContainsIgnoreCase("field"))
                {
                    this.lblElementField.Foreground = ContextView.TextErrorColor;
                    this.myPanel.setResultError("field");
                }
                else if (result.ContainsIgnoreCase("period"))
                {
                    this.lblElementPeriod.Foreground = ContextView.TextErrorColor;
                    this.myPanel.setResultError("period");
                }
            }
        }

        /// <summary>
        /// Inserts or overwrites one parameter. Validators update only when the dictionary is one
        /// of the panel's own two lists; SortedDictionary does not override Equals, so these checks
        /// compare references.
        /// </summary>
        private void AddToListParameters(string parameter, string text, SortedDictionary<string, string> listParameters, bool isDisplayResultOk = true)
        {
            if (listParameters.ContainsKey(parameter))
            {
                listParameters[parameter] = text;
            }
            else
            {
                listParameters.Add(parameter, text);
            }

            if (listParameters.Equals(ListMainParameters) || listParameters.Equals(ListAdvParameters))
            {
                // isDisplayResultOk becomes the validator state for this one parameter.
                SetValidators(new Dictionary<string, bool>()
                {
                    {parameter, isDisplayResultOk}
                });
            }
        }

        /// <summary>
        /// Removing a missing key is a no-op, but the validator is still set, and it defaults to
        /// false.
        /// </summary>
        private void RemoveFromListParameters(string parameter, SortedDictionary<string, string> listParameters, bool isDisplayResultOk = false)
        {
            if (listParameters.ContainsKey(parameter))
            {
                listParameters.Remove(parameter);
            }

            if (listParameters.Equals(ListMainParameters) || listParameters.Equals(ListAdvParameters))
            {
                SetValidators(new Dictionary<string, bool>()
                {
                    {parameter, isDisplayResultOk}
                });
            }
        }

        /// <summary>
        /// Renders the parameters as JSON with single quotes and keys in sorted order, e.g.
        /// {'currency':'EUR'}. An empty list gives an empty string rather than "{}".
        /// </summary>
        private string DisplayAdvancedParameters(SortedDictionary<string, string> listParameters)
        {
            if (listParameters.Count != 0)
            {
                return JsonConvert.SerializeObject(listParameters).Replace("\"", "'");
            }
            return string.Empty;
        }


        /// <summary>
        /// Copies parsed advanced parameters from a formula into the combos and into
        /// ListAdvParameters without marking them for display. The advanced section opens only when
        /// at least one known key was found.
        /// </summary>
        private void FillAdvancedParam(Dictionary<string, object> advParameters, bool fullMode = false)
        {
            var isAdvSettingsVisible = false;

            if (advParameters.ContainsKey("source"))
            {
                cmbSource.Text = advParameters["source"].ToString().Trim();
                // Known source codes are replaced by their display names in both the combo and the
                // list. An unknown code stays in the combo but is never added to the list.
                if (cmbSource.Text.EqualsIgnoreCase("INQ"))
                {
                    AddToListParameters("source", "Lantetix", ListAdvParameters, false);
                    cmbSource.Text = "Lantetix";
                }
                else if (cmbSource.Text.EqualsIgnoreCase("CTY"))
                {
                    AddToListParameters("source", "Clarity", ListAdvParameters, false);
                    cmbSource.Text = "Clarity";
                }
                else if (cmbSource.Text.EqualsIgnoreCase("SNP"))
                {
                    AddToListParameters("source", "S&P", ListAdvParameters, false);
                    cmbSource.Text = "S&P";
                }
                else if (cmbSource.Text.EqualsIgnoreCase("MRS"))
                {
                    AddToListParameters("source", "MorningStar", ListAdvParameters, false);
                    cmbSource.Text = "MorningStar";
                }

                isAdvSettingsVisible = true;
            }

            // These keys are skipped when their value is empty, whereas roundingdecimals and
            // backpadding below are stored even when empty.
            if (advParameters.ContainsKey("referencedate") && advParameters["referencedate"].ToString().IsNotEmpty())
            {
                AddToListParameters("referencedate", advParameters["referencedate"].ToString().Trim(), ListAdvParameters, false);
                cmbReferenceDate.Text = ListAdvParameters["referencedate"];
                isAdvSettingsVisible = true;
            }

            if (advParameters.ContainsKey("referenceperiod") && advParameters["referenceperiod"].ToString().IsNotEmpty())
            {
                AddToListParameters("referenceperiod", advParameters["referenceperiod"].ToString().Trim(), ListAdvParameters, false);
                cmbRefPeriod.Text = ListAdvParameters["referenceperiod"];
                isAdvSettingsVisible = true;
            }

            if (advParameters.ContainsKey("datasettype") && advParameters["datasettype"].ToString().IsNotEmpty())
            {
                AddToListParameters("datasettype", advParameters["datasettype"].ToString().Trim(), ListAdvParameters, false);
                cmbDataSetType.Text = ListAdvParameters["datasettype"];
                isAdvSettingsVisible = true;
            }

            if (advParameters.ContainsKey("currency") && advParameters["currency"].ToString().IsNotEmpty())
            {
                var currency = advParameters["currency"].ToString().Trim();
                AddToListParameters("currency", currency, ListAdvParameters, false);
                cmbCurrency.Text = currency;
                isAdvSettingsVisible = true;
            }

            if (advParameters.ContainsKey("scalefactor") && advParameters["scalefactor"].ToString().IsNotEmpty())
            {
                // The scale value is first mapped to a combo item. If the combo ends up empty, the
                // raw value is stored instead and the result is refreshed at once.
                SetScaleFactorDefault(advParameters["scalefactor"].ToString().Trim());

                if (cmbScaleFactor.Text.IsEmpty())
                {
                    AddToListParameters("scalefactor", advParameters["scalefactor"].ToString().Trim(), ListAdvParameters, true);
                    DisplayResult();
                }
                else
                {
                    // The combo's display text is stored, so "1000" or "K" is saved as the combo's
                    // item text. An unrecognised value leaves any earlier selection in place, and
                    // that earlier text is what gets stored.
                    AddToListParameters("scalefactor", cmbScaleFactor.Text, ListAdvParameters, true);
                }
                isAdvSettingsVisible = true;
            }

            if (advParameters.ContainsKey("roundingdecimals"))
            {
                AddToListParameters("roundingdecimals", advParameters["roundingdecimals"].ToString().Trim(), ListAdvParameters, false);
                txtRounding.Text = ListAdvParameters["roundingdecimals"];
                isAdvSettingsVisible = true;
            }


            if (advParameters.ContainsKey("backpadding"))
            {
                AddToListParameters("backpadding", advParameters["backpadding"].ToString().Trim(), ListAdvParameters, false);
                txtBackPadding.Text = ListAdvParameters["backpadding"];
                isAdvSettingsVisible = true;
            }


            // The label is rebuilt whenever any key was passed, including keys this method does
            // not recognise.
            if (advParameters.Count > 0)
            {
                lblElementAdvParameters.Text = DisplayAdvancedParameters(ListAdvParameters);
            }

            if (isAdvSettingsVisible)
            {
                ShowAdvancedSettings(fullMode);
            }
        }

        /// <summary>
        /// Loads duration, compared instrument and frequency only for beta or volatility fields.
        /// For any other field those validators are cleared and the calculation label is hidden.
        /// </summary>
        private void FillCalcParam(Dictionary<string, object> advParameters)
        {
            Field field = null;
            if (this.ListMainParameters.ContainsKey("field"))
            {
                field = FieldManager.GetField(this.ListMainParameters["field"]);
            }
            var isCalcSettingsVisible = false;
            if (field != null && FieldManager.isBetaOrVolatField(field))
            {
                if (advParameters.ContainsKey("duration"))
                {
                    // The validator is true only when the combo already shows the incoming value,
                    // so a changed value is flagged.
                    var isDisplayResultOk = cmbDuration.Text.Equals(advParameters["duration"].ToString().Trim()) ? true : false;
                    AddToListParameters("duration", advParameters["duration"].ToString().Trim(), ListAdvParameters, isDisplayResultOk);
                    cmbDuration.Text = ListAdvParameters["duration"];
                    isCalcSettingsVisible = true;
                }

                if (advParameters.ContainsKey("comparedinstrument"))
                {
                    var isDisplayResultOk = cmbComparedInstrument.Text.Equals(advParameters["comparedinstrument"].ToString().Trim()) ? true : false;
                    AddToListParameters("comparedinstrument", advParameters["comparedinstrument"].ToString().Trim(), ListAdvParameters, isDisplayResultOk);
                    cmbComparedInstrument.Text = ListAdvParameters["comparedinstrument"];
                    isCalcSettingsVisible = true;
                }

                if (advParameters.ContainsKey("frequency"))
                {
                    var isDisplayResultOk = cmbFrequency.Text.Equals(advParameters["frequency"].ToString().Trim()) ? true : false;
                    AddToListParameters("frequency", advParameters["frequency"].ToString().Trim(), ListAdvParameters, isDisplayResultOk);
                    cmbFrequency.Text = ListAdvParameters["frequency"];
                    isCalcSettingsVisible = true;
                }
                // The result is refreshed once after all three values have been applied.
                DisplayResult();
                if (advParameters.Count > 0)
                {
                    lblElementAdvParameters.Text = DisplayAdvancedParameters(ListAdvParameters);
                }

                // The settings section opens only when something was loaded and its label is
                // visible; otherwise the three validators are reset to true.
                if (isCalcSettingsVisible && CalcSettingsLbl.IsVisible)
                {
                    ShowCalcSettings(true);
                }

                else
                {
                    SetValidators(new Dictionary<string, bool>()
                {
                    {"comparedinstrument", true},
                    {"frequency", true},
                    {"duration", true}
                });
                }
            }
            else
            {
                SetValidators(new Dictionary<string, bool>()
                {
                    {"comparedinstrument", true},
                    {"frequency", true},
                    {"duration", true}
                });

                CalcSettingsLbl.Visibility = Visibility.Hidden;
            }
        }

        /// <summary>
        /// Maps a scale given as a number (1, 1000, 1000000, 1000000000) or as a letter or word to
        /// a combo item. The number is parsed in the current culture. Any other value selects
        /// nothing.
        /// </summary>
        private void SetScaleFactorDefault(string factorValue)
        {
            double fvDouble;
            if (double.TryParse(factorValue, out fvDouble))
            {
                if (fvDouble == 1d)
                {
                    SetScaleFactor("unit");
                }
                else if (fvDouble == 1000d)
                {
                    SetScaleFactor("thousands");
                }
                else if (fvDouble == 1000000d)
                {
                    SetScaleFactor("millions");
                }
                else if (fvDouble == 1000000000d)
                {
                    SetScaleFactor("billions");
                }
            }
            else
            {
                if (factorValue.EqualsIgnoreCase("U") || factorValue.EqualsIgnoreCase("unit"))
                {
                    SetScaleFactor("unit");
                }
                else if (factorValue.EqualsIgnoreCase("K") || factorValue.EqualsIgnoreCase("thousands"))
                {
                    SetScaleFactor("thousands");
                }
                else if (factorValue.EqualsIgnoreCase("M") || factorValue.EqualsIgnoreCase("millions"))
                {
                    SetScaleFactor("millions");
                }
                else if (factorValue.EqualsIgnoreCase("B") || factorValue.EqualsIgnoreCase("billions"))
                {
                    SetScaleFactor("billions");
                }
            }
        }

        /// <summary>
        /// Selects the item and then stores the combo's resulting text, not the argument itself.
        /// </summary>
        private void SetScaleFactor(string factor)
        {
            SetSelectedIndex(this.cmbScaleFactor, factor);
            AddToListParameters("scalefactor", cmbScaleFactor.Text, ListAdvParameters, true);
        }

        private void SetFormatOutput(string formatOutput)
        {
            SetSelectedIndex(cmbFormatOutput, formatOutput);
        }

        /// <summary>
        /// Works out defaults for period, duration, frequency, compared instrument and calculation
        /// duration from the field and the toggle buttons, then applies them to the combos. Nothing
        /// happens in company-info mode or without a field id.
        /// </summary>
        private void SetDefaultPeriodValue(Field field = null, bool forceUpdate = false)
        {
            var periodDefault = string.Empty;
            var durationDefault = string.Empty;
            var frequencyDefault = string.Empty;
            var comparInstDefault = string.Empty;
            var calcDurationIndexDefault = string.Empty;
            var calcDurationPeriodDefault = string.Empty;
            if (field == null)
            {
                field = cmbField.SelectedItem as Field;
            }


            if (field != null && field.FieldId.IsNotEmpty() && !isCompInfo)
            {
                // When editing a formula, defaults are computed only if there is no custom
                // reference or the field is beta or volatility.
                if ((editFormula && ((this._refCustom == null || FieldManager.isBetaOrVolatField(field))))
                    || !editFormula)
                {
                    if (field.Services.Contains((int)Service.SERVICECode.BETA70column))
                    {
                        // When editing, a default applies only to a combo that is still empty.
                        // Each validator below is true only when no default was supplied for it.
                        periodDefault = (editFormula && cmbPeriod.Text.IsEmpty()) || !editFormula ? "3-months" : string.Empty; 
                        durationDefault = periodDefault;
                        frequencyDefault = (editFormula && cmbFrequency.Text.IsEmpty()) || !editFormula ? "Daily" : string.Empty;

                        SetValidators(new Dictionary<string, bool>()
                        {
                            {"frequency", !frequencyDefault.IsNotEmpty()},
                            {"duration", !durationDefault.IsNotEmpty()}
                        });
                    }
                    else if (field.Services.Contains((int)Service.SERVICECode.BETALOCALCUR))
                    {
                        periodDefault = (editFormula && cmbPeriod.Text.IsEmpty()) || !editFormula ? "1-year" : string.Empty;
                        durationDefault = periodDefault;
                        frequencyDefault = (editFormula && cmbFrequency.Text.IsEmpty()) || !editFormula ? "Weekly" : string.Empty;
                        comparInstDefault = (editFormula && cmbComparedInstrument.Text.IsEmpty()) || !editFormula ? "Country" : string.Empty;

                        SetValidators(new Dictionary<string, bool>()
                        {
                            {"frequency", !frequencyDefault.IsNotEmpty()},
                            {"comparedinstrument", !comparInstDefault.IsNotEmpty()},
                            {"duration", !durationDefault.IsNotEmpty()}
                        });
                    }
                    else
                    {
                        // Estimates keep a fiscal-year period already chosen. Otherwise consensus
                        // fields default to TODAY and all other estimates default to FY0.
                        if (field.Category.EqualsIgnoreCase("ESTIMATES SPECIFIC") || btnStats.IsChecked == true)
                        {
                            if (cmbPeriod.Text.ContainsIgnoreCase("FY-1") || cmbPeriod.Text.ContainsIgnoreCase("FY0") || cmbPeriod.Text.ContainsIgnoreCase("FY1") || cmbPeriod.Text.ContainsIgnoreCase("FY2") || cmbPeriod.Text.ContainsIgnoreCase("FY3"))
                            {
                                periodDefault = cmbPeriod.Text;
                            }
                            else
                            {
                                periodDefault = field.Services.Any(s => s == (int)Service.SERVICECode.CONSRECO || s == (int)Service.SERVICECode.CONSEST) ? "TODAY" : "FY0";
                            }
                        }
                        else if (btnCalculation.IsChecked == true)
                        {
                            // Calculation mode defaults to LASTY for calculation fields and TODAY
                            // for the rest, with a three-year duration. The duration validators
                            // are true only if the combos already show 3 and YEARS.
                            if(FieldManager.isCalculationField(field))
                            {
                                periodDefault = "LASTY";
                            }
                            else
                            {
                                 periodDefault = "TODAY";
                            }

                            calcDurationIndexDefault = "3";
                            calcDurationPeriodDefault = "YEARS";

                            SetValidators(new Dictionary<string, bool>()
                        {
                            {"calculationDuration", this.cmbCalculationDurationIndex.Text.EqualsIgnoreCase("3")},
                            {"calculationDurationPeriod", this.cmbCalculationDurationPeriod.Text.EqualsIgnoreCase("YEARS")}
                        }); 

                        }
                        else
                        {
                            // Time series and EV fields default to TODAY and all others to the
                            // user's reference period. Both apply only outside edit mode or when
                            // forceUpdate is set.
                            if (
                             (!editFormula || forceUpdate)
                                && (field.Category.EqualsIgnoreCase("TIMESERIES") || field.Type.EqualsIgnoreCase("TIMESERIE") || field.FieldId.EqualsIgnoreCase("EV") || field.FieldId.StartsWithIgnoreCase("EV/")))
                            {
                                periodDefault = "TODAY";
                            }
                            else if (!editFormula || forceUpdate)
                            {
                                periodDefault = DefaultValues.ReferencePeriod;
                            }
                        }
                    }

                    // Set default validation for empty period field
                    if (cmbPeriod.Text.IsEmpty() && periodDefault.IsNotEmpty())
                    {
                        SetValidators(new Dictionary<string, bool>()
                        {
                             {"period", !periodDefault.IsNotEmpty()}
                        });
                    }
                }

                // An existing period always wins over the default, so a period the user has
                // already chosen is never replaced. This line also runs when defaults were skipped
                // above.
                periodDefault = cmbPeriod.Text.IsNotEmpty() ? cmbPeriod.Text : periodDefault;


                SetSelectedIndex(cmbPeriod, periodDefault);

                if (comparInstDefault.IsNotEmpty())
                {
                    SetSelectedIndex(cmbComparedInstrument, comparInstDefault);
                }

                if (calcDurationIndexDefault.IsNotEmpty())
                {
                    SetSelectedIndex(cmbCalculationDurationIndex, calcDurationIndexDefault);
                }

                if (calcDurationPeriodDefault.IsNotEmpty())
                {
                    SetSelectedIndex(cmbCalculationDurationPeriod, calcDurationPeriodDefault);
                }

                if (frequencyDefault.IsNotEmpty())
                {
                    SetSelectedIndex(cmbFrequency, frequencyDefault);
                }

                if (durationDefault.IsNotEmpty())
                {
                    SetSelectedIndex(cmbDuration, durationDefault);
                }
            }
        }
        /// <summary>
        /// Shows the user's stored defaults for the INFGET caller next to each advanced setting. If
        /// the lookup returns null, the labels are left unchanged.
        /// </summary>
        private void SetDefaultValues()
        {
            var retData = DefaultValues.getDefaultValues(CacheItemCaller.INFGET);
            if (retData != null)
            {
                this.lblCurrency.Text = "Default : " + retData["currency"];
                this.lblScaleFactor.Text = "Default : " + retData["scalefactor"];
                this.lblRounding.Text = "Default : " + retData["roundingdecimals"];
                this.lblBackPadding.Text = "Default : " + retData["backpadding"];
                this.lblSource.Text = "Default : " + retData["source"];
            }
        }
    }
}
