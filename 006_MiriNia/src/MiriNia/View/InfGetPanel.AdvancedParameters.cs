/*
 * Loads the panel's controls from the parsed formula arguments in Parameters and then builds the
 * result preview from what was loaded. Parameters[1] is resolved as the field. Parameters[2] holds
 * either a period or advanced parameters, and Parameters[3], when present, holds advanced
 * parameters. SetPeriod and SetAdvancedParameters read those arguments, write entries into
 * ListMainParameters and ListAdvParameters, and adjust combo boxes and validator flags.
 * DisplayResult reads both dictionaries back to compose the preview labels and call GetResult.
 * GetLastCaller runs ParseAdvancedParam, GetLast, FillCalcParam and FillAdvancedParam in that
 * order, so the advanced dictionary and ListAdvParameters are rebuilt before validators and
 * controls are filled from them.
 */
using System;
using System.Collections.Generic;
using System.Windows;
using System.Windows.Controls;
using Lantetix;
using Lantetix.Excel.Functions;
using Lantetix.Excel.Common.Utils;
using System.Linq;
using Lantetix.Excel.Common.Business;
using Newtonsoft.Json.Linq;
using Lantetix.Excel.Common;
using MiriNia.Model;
using System.Windows.Input;

namespace MiriNia.View
{
    public partial class InfGetPanel : UserControl
    {
        /// <summary>
        /// Restores the custom-calculation controls from the stored definition of customField,
        /// using _refCustom when no argument is given. A stored value of STAT_EST selects stats
        /// mode; any other calculation selects calculation mode. Any exception from the lookup or
        /// the control updates is logged and swallowed, so the controls can be left partly updated.
        /// </summary>
        private void SetComboCustoms(string customField = null)
        {
            if (customField == null)
            {
                customField = _refCustom;
            }

            // An empty custom field skips the lookup and hides every custom setting in the else
            // branch.
            if (customField.IsNotEmpty())
            {
                try
                {
                    var customParams = Constants.GetCustomDico(customField);
                    if (customParams != null)
                    {
                        // Each stored key is the base name followed by the upper-cased custom
                        // field, so a custom field "x1" is read from "calculationX1",
                        // "calculationDurationX1" and "calculationDurationPeriodX1".
                        var calculationTmp = customParams["calculation" + customField.ToUpper()];
                        var calculationDurationTmp = customParams["calculationDuration" + customField.ToUpper()];
                        var calculationDurationPeriodTmp =
                            customParams["calculationDurationPeriod" + customField.ToUpper()];
                        var field = FieldManager.GetField(customField);

                        if (calculationTmp.EqualsIgnoreCase("STAT_EST"))
                        {
                            // Stats mode is applied only while the panel is in estimate or
                            // forecast period mode. Otherwise the stats toggle and its combo are
                            // cleared, even though the stored calculation is STAT_EST.
                            if (isEstimatePeriod || isForecastPeriod)
                            {
                                btnStats.IsChecked = true;
                                btnCalculation.IsChecked = false;
                                // The flag passed last is whether the stats combo already shows
                                // the stored duration.
                                AddToListParameters("STAT_EST", calculationDurationTmp, ListMainParameters,
                                    cmbStats.Text.EqualsIgnoreCase(calculationDurationTmp));
                                // Sets the three calculation validator flags to true while stats
                                // mode replaces calculation mode.
                                SetValidators(new Dictionary<string, bool>
                                {
                                    {"calculation", true},
                                    {"calculationDuration", true},
                                    {"calculationDurationPeriod", true}
                                });

                                cmbStats.Text = calculationDurationTmp;
                                ShowCustomSettings(true, false, true, FieldManager.isCalculationField(field));
                            }
                            else
                            {
                                btnStats.IsChecked = false;
                                cmbStats.Text = string.Empty;
                                ShowCustomSettings(true, false, false, FieldManager.isCalculationField(field));
                            }
                        }
                        else
                        {
                            // The three item sources are reloaded for this field before their Text
                            // values are assigned further down, so the assigned text refers to the
                            // current lists.
                            cmbCalculation.ItemsSource = ViewController.GetCalculationFields(field);
                            cmbCalculationDurationIndex.ItemsSource = ViewController.GetCalculationDurationIndex();
                            cmbCalculationDurationPeriod.ItemsSource =
                                ViewController.GetCalculationDurationPeriod(FieldManager.isCalculationField(field));
                            btnCalculation.IsChecked = true;
                            btnStats.IsChecked = false;
                            AddToListParameters("calculation", calculationTmp, ListMainParameters,
                                cmbCalculation.Text.EqualsIgnoreCase(calculationTmp));
                            // A DATE calculation has no duration, so both duration entries are
                            // removed from the main list instead of being added.
                            if (calculationTmp.EqualsIgnoreCase("DATE"))
                            {
                                RemoveFromListParameters("calculationDuration", ListMainParameters, true);
                                RemoveFromListParameters("calculationDurationPeriod", ListMainParameters, true);
                            }
                            else
                            {
                                AddToListParameters("calculationDuration", calculationDurationTmp, ListMainParameters,
                                    cmbCalculationDurationIndex.Text.EqualsIgnoreCase(calculationDurationTmp));
                                AddToListParameters("calculationDurationPeriod", calculationDurationPeriodTmp,
                                    ListMainParameters,
                                    cmbCalculationDurationPeriod.Text.EqualsIgnoreCase(calculationDurationPeriodTmp));
                            }

                            // Sets the STAT_EST validator flag to true while calculation mode
                            // replaces stats mode.
                            SetValidators(new Dictionary<string, bool>
                            {
                                {"STAT_EST", true}
                            });

                            // A non-DATE calculation with no stored duration period defaults the
                            // period combo to "YEARS". A DATE calculation keeps the stored value,
                            // which may be empty.
                            cmbCalculationDurationPeriod.Text =
                                calculationTmp != "DATE" &&
                                calculationDurationPeriodTmp.IsEmpty()
                                    ? "YEARS"
                                    : calculationDurationPeriodTmp;
                            cmbCalculationDurationIndex.Text = calculationDurationTmp;
                            cmbCalculation.Text = calculationTmp;

                            ShowCustomSettings(false, true, FieldManager.isStatsField(field), true);
                        }

                        // The custom section is shown only when a stored definition was found; a
                        // null dictionary leaves its visibility unchanged.
                        CustomsFields.Visibility = Visibility.Visible;
                    }
                }
                catch (Exception e)
                {
                    Log.Error(nameof(SetComboCustoms), e);
                }
            }
            else
            {
                ShowCustomSettings(false, false, false, false);
            }
        }

        /// <summary>
        /// Beta and volatility fields get a calculation-settings header titled with the field name.
        /// Index fields need no compared instrument, so that combo is disabled, its selection is
        /// cleared and its validator flag is set to true. For any other field, the beta combo is
        /// erased only if it is currently visible.
        /// </summary>
        private void EnableBetaCalculation(Field field)
        {
            if (FieldManager.isBetaOrVolatField(field))
            {
                CalcSettingsLbl.Visibility = Visibility.Visible;
                ShowCalcSettings(false);
                lblCalcParam.Text = $"Parameters for {field.Name}";
                if (field.Services.Contains((int) FieldCategories.INDEX))
                {
                    cmbComparedInstrument.IsEnabled = false;
                    cmbComparedInstrument.SelectedIndex = -1;
                    SetValidators(new Dictionary<string, bool>
                    {
                        {"comparedinstrument", true}
                    });
                }
                else
                {
                    cmbComparedInstrument.IsEnabled = true;
                }
            }
            else
            {
                if (cmbComparedInstrument.IsVisible)
                {
                    EreaseBetaComboBox();
                }
            }
        }

        /// <summary>
        /// The period normally comes from Parameters[2]. It is treated as absent when the third
        /// argument is missing or empty, or when it looks like advanced parameters: it contains
        /// both "=" and ":", or it contains "{" without "reference" or "duration". For example, a
        /// third argument of {currency:'usd'} removes the period entry and applies the field's
        /// default period.
        /// </summary>
        private void SetPeriod()
        {
            var indexOfPeriod = 2;
            Field field = null;
            if (Parameters == null || Parameters.Count < 3 || Parameters[2].IsEmpty() ||
                (
                    (Parameters[2].ContainsIgnoreCase("=") && Parameters[2].ContainsIgnoreCase(":")) ||
                    (Parameters[2].ContainsIgnoreCase("{") &&
                     !Parameters[2].ContainsIgnoreCase("reference") &&
                     !Parameters[2].ContainsIgnoreCase("duration")))
               )
            {
                RemoveFromListParameters("period", ListMainParameters, true);
                // When the field resolves, the default period is applied and the method stops. An
                // unknown field instead falls back to reading Parameters[1] as the period. With a
                // null or one-item Parameters, indexing in the try block throws, and the catch
                // flags a period error.
                if (Parameters != null && Parameters.Count > 1)
                {
                    field = FieldManager.GetField(Parameters[1]);
                    if (field != null)
                    {
                        SetDefaultPeriodValue(field, true);
                        return;
                    }

                    indexOfPeriod = 1;
                }
            }

            try
            {
                var periodLabel = string.Empty;

                // In new-field mode, the NEWFIELD placeholder clears the period combo and leaves
                // the label empty.
                if (newField && Parameters[indexOfPeriod].EqualsIgnoreCase("NEWFIELD"))
                {
                    cmbPeriod.SelectedIndex = -1;
                    cmbPeriod.Text = periodLabel;
                }
                else
                {
                    // The field and the period title are set up only when the period really comes
                    // from Parameters[2]. With the index 1 fallback, field stays null.
                    if (indexOfPeriod == 2)
                    {
                        field = FieldManager.GetField(Parameters[1]);

                        SetPeriodTitle(field);
                    }

                    // A cell reference is kept in _refPeriod and shown unchanged in the combo. The
                    // referenced cell's text is expanded by analyzeKeyWord, and when it expands to
                    // reference or duration JSON, the label shows the first value returned by
                    // GetJsonPeriod.
                    if (Parameters[indexOfPeriod].StartsWith("="))
                    {
                        _refPeriod = Parameters[indexOfPeriod];

                        cmbPeriod.Text = _refPeriod;

                        var cellFormula = FunctionsAddin.GetTextFromCellFormula(cmbPeriod.Text);
                        if (cellFormula.IsNotEmpty())
                        {
                            var val = Functions.analyzeKeyWord(cellFormula, field, false);

                            if (val.ContainsIgnoreCase("reference") || val.ContainsIgnoreCase("duration"))
                            {
                                periodLabel = ViewController.GetJsonPeriod(val).First().Value;
                            }
                        }
                    }
                    else
                    {
                        var period = Parameters[indexOfPeriod];
                        // JSON arguments are tried in this order: referenceperiod (only when the
                        // field is unknown or is not a time series), then duration, then
                        // referencedate. Surrounding whitespace and single quotes are stripped
                        // from the value, so 'CY' becomes CY. A time-series argument that holds
                        // only referenceperiod therefore ends in the error branch.
                        if (period.ContainsIgnoreCase("referenceperiod") &&
                            (field == null ||
                             (field != null && !field.Type.EqualsIgnoreCase("TIMESERIE"))))
                        {
                            periodLabel = JObject.Parse(period)["referenceperiod"].ToString().Trim()
                                .Replace("'", "");
                        }
                        else if (period.ContainsIgnoreCase("duration"))
                        {
                            periodLabel = JObject.Parse(period)["duration"].ToString().Trim().Replace("'", "");
                        }
                        else if (period.ContainsIgnoreCase("referencedate"))
                        {
                            periodLabel = JObject.Parse(period)["referencedate"].ToString().Trim().Replace("'", "");
                        }
                        else
                        {
                            // Unrecognised period text is shown raw and the combo is flagged as an
                            // error. The method returns before the preview label is updated.
                            cmbPeriod.SelectedIndex = -1;
                            cmbPeriod.Text = period;
                            errorPeriod.Text = "Error retrieving period";
                            cmbPeriod.SetError(true);

                            return;
                        }

                        cmbPeriod.SelectedIndex = -1;
                        cmbPeriod.Text = periodLabel;
                    }
                }

                // The label is written before the date check so a non-date period still appears.
                // Its colour follows the combo's error state.
                lblElementPeriod.Text = $"\"{periodLabel}\", ";
                lblElementPeriod.Foreground = cmbPeriod.IsError()
                    ? ContextView.TextErrorColor
                    : ContextView.TitleColor;
                // A label that parses as a date is copied into the date picker and normalised to
                // dd/MM/yyyy in the label. For a cell-reference period, the combo is set back to
                // the reference so it keeps showing the formula rather than the resolved date.
                if (DateTimeWrapper.ParseMultiFormat(periodLabel, out var refDate))
                {
                    dpRefDate.SelectedDate = refDate;
                    periodLabel = refDate.ToString("dd/MM/yyyy");
                    lblElementPeriod.Text = $"\"{periodLabel}\", ";

                    if (Parameters[2].StartsWith("="))
                    {
                        cmbPeriod.Text = _refPeriod;
                    }
                }
            }
            catch (Exception e)
            {
                // Any failure, including JSON parsing or a missing argument index, is logged and
                // shown as a period error instead of being rethrown.
                Log.Error(nameof(SetPeriod), e);
                errorPeriod.Text = "Error retrieving period";
                cmbPeriod.SetError(true);
            }
        }

        /// <summary>
        /// Configures the period combo, its sample text and the reference controls for the kind of
        /// field. DisplayDateEnd is reset first so a time-series cap of today does not carry over
        /// to the next field. In comparison-info mode, a known field only disables the advanced
        /// settings and the period combo; none of the per-kind settings are applied.
        /// </summary>
        private void SetPeriodTitle(Field field = null)
        {
            dpRefDate.DisplayDateEnd = DateTime.MaxValue;

            if (field != null)
            {
                AdvancedSettings.IsEnabled = !isCompInfo;
                
                cmbPeriod.IsEnabled = !isCompInfo;
                if (!isCompInfo)
                {
                    // Time-series, EV and EV/ fields use reference dates. Only time series disable
                    // the reference-period combo and cap the date picker at today.
                    if (field.Type.EqualsIgnoreCase("TIMESERIE") ||
                        field.FieldId.EqualsIgnoreCase("EV") ||
                        field.FieldId.StartsWithIgnoreCase("EV/"))
                    {
                        periodTitle.Text = "Reference Date";
                        cmbPeriod.ItemsSource = ViewController.GetReferenceDates();
                        // The sample uses the last day of the year before the current one.
                        periodSample.Text = $"Ex: 31/12/{DateTime.Now.Year - 1}, Today, CMS+1";
                        cmbRefPeriod.IsEnabled = !field.Type.EqualsIgnoreCase("TIMESERIE");
                        cmbReferenceDate.IsEnabled = true;
                        dpRefDate.Visibility = Visibility.Visible;

                        if (field.Type.EqualsIgnoreCase("TIMESERIE"))
                            dpRefDate.DisplayDateEnd = DateTime.Today;
                    }
                    else if (FieldManager.isBetaOrVolatField(field))
                    {
                        periodTitle.Text = "Duration";
                        cmbPeriod.ItemsSource = ViewController.GetDuration();
                        periodSample.Text = "Ex: 3-months, 1-year, 4-years";
                        cmbRefPeriod.IsEnabled = false;
                        cmbReferenceDate.IsEnabled = true;
                        dpRefDate.Visibility = Visibility.Visible;
                    }
                    else
                    {
                        periodTitle.Text = "Period";
                        cmbPeriod.ItemsSource = ViewController.GetRefencePeriods(false, false);
                        periodSample.Text = $"Ex: {DateTime.Now.Year - 2}, LASTY-2, CY";
                        cmbReferenceDate.IsEnabled = true;
                        cmbRefPeriod.IsEnabled = true;
                        dpRefDate.Visibility = Visibility.Collapsed;
                    }
                }
            }
            else
            {
                // With no field known, the list offers both periods and reference dates, and every
                // related control stays enabled.
                periodTitle.Text = "Period or Reference Date";
                cmbPeriod.ItemsSource = ViewController.GetPeriods(false, false);
                periodSample.Text = $"Ex: {DateTime.Now.Year - 2}, 31/12/{DateTime.Now.Year - 3}, LASTY-2";
                cmbRefPeriod.IsEnabled = true;
                cmbReferenceDate.IsEnabled = true;
                dpRefDate.Visibility = Visibility.Visible;
            }
        }

        /// <summary>
        /// Decides which argument holds the advanced parameters. With fewer than three arguments
        /// there is nothing to parse, so the preview is rendered directly. With more than three,
        /// the fourth argument is used. With exactly three, the third argument may be a period or
        /// advanced parameters. Exceptions are logged and rethrown, unlike the other methods here.
        /// </summary>
        private void SetAdvancedParameters()
        {
            try
            {
                if (Parameters == null || Parameters.Count < 3)
                {
                    DisplayResult();
                    return;
                }

                if (Parameters.Count > 3)
                {
                    GetLastCaller(3);
                    return;
                }

                if (Parameters.Count == 3)
                {
                    // Only JSON text or a cell reference can carry advanced parameters. Plain
                    // period text falls through without any parsing.
                    if (Parameters[2].StartsWith("{") || Parameters[2].StartsWith("="))
                    {
                        var param = string.Empty;
                        string val = null;

                        // For a cell reference, the resolved string from AdvancedParameters is
                        // examined instead of the reference text.
                        if (Parameters[2].StartsWith("="))
                            param = new AdvancedParameters(Parameters[2], true, 4).myAdvParamStr;
                        else
                            param = Parameters[2];

                        if (param.IsNotEmpty())
                        {
                            // A lone keyword (no "reference" and no comma) is expanded. If it
                            // expands to reference or duration JSON, val takes the first key from
                            // GetJsonPeriod.
                            if (!param.Contains("reference") && !param.Contains(","))
                            {
                                var field = FieldManager.GetField(Parameters[1]);
                                var subval = Functions.analyzeKeyWord(param, field, false);
                                if (subval.ContainsIgnoreCase("reference") || subval.ContainsIgnoreCase("duration"))
                                {
                                    val = ViewController.GetJsonPeriod(subval).First().Key;
                                }
                            }

                            // An argument that is only a period (it mentions reference, or expands
                            // to reference or duration) and has no comma is left to SetPeriod. For
                            // example, {referenceperiod:'CY'} returns here, while
                            // {referenceperiod:'CY',currency:'usd'} is parsed as advanced
                            // parameters from index 2.
                            if (param.Contains("reference") ||
                                (val != null && (val.Contains("reference") || val.ContainsIgnoreCase("duration"))))
                                if (!param.Contains(","))
                                    return;

                            GetLastCaller(2);
                        }
                    }
                }
            }
            catch (Exception e)
            {
                Log.Error(nameof(SetAdvancedParameters), e);
                throw;
            }
        }

        /// <summary>
        /// Parses the argument at the given index, then sets validators, fills the calculation
        /// parameters and fills the advanced controls, in that order. The final flag tells
        /// FillAdvancedParam whether the argument was a cell reference. A null or empty result
        /// leaves everything unchanged. Validation errors thrown by ParseAdvancedParam propagate to
        /// the caller.
        /// </summary>
        private void GetLastCaller(int numParameters)
        {
            var advParameters = ParseAdvancedParam(Parameters[numParameters]);

            if (advParameters != null && advParameters.Count != 0)
            {
                GetLast(advParameters);
                FillCalcParam(advParameters);
                FillAdvancedParam(advParameters, Parameters[numParameters].StartsWith("="));
            }
        }

        /// <summary>
        /// For each recognised key with a non-empty value, sets its validator flag to false. Keys
        /// are matched case-sensitively, so only the lowercase spellings listed here are recorded.
        /// Empty values and unknown keys are skipped. The source keys are unique dictionary keys,
        /// so Add never meets a duplicate.
        /// </summary>
        private void GetLast(Dictionary<string, object> advParameters)
        {
            var validList = new Dictionary<string, bool>();
            foreach (var item in advParameters)
            {
                if (item.Value.ToString().IsNotEmpty())
                {
                    switch (item.Key)
                    {
                        case "duration":
                            validList.Add("duration", false);
                            break;
                        case "comparedinstrument":
                            validList.Add("comparedinstrument", false);
                            break;
                        case "frequency":
                            validList.Add("frequency", false);
                            break;
                        case "referenceperiod":
                            validList.Add("referenceperiod", false);
                            break;
                        case "referencedate":
                            validList.Add("referencedate", false);
                            break;
                        case "source":
                            validList.Add("source", false);
                            break;
                        case "currency":
                            validList.Add("currency", false);
                            break;
                        case "datasettype":
                            validList.Add("datasettype", false);
                            break;
                        case "scalefactor":
                            validList.Add("scalefactor", false);
                            break;
                        case "backpadding":
                            validList.Add("backpadding", false);
                            break;
                        case "roundingdecimals":
                            validList.Add("roundingdecimals", false);
                            break;
                    }
                }
            }

            SetValidators(validList);
        }

        private Dictionary<string, object> ParseAdvancedParam(string advParam)
        {
            // A cell reference is stored without its leading "=", shown in the reference label,
            // and the advanced controls are disabled because their values come from the cell.
            if (advParam.StartsWith("="))
            {
                _refAdvancedParam = advParam.Substring(1);

                lblAdvRef.Visibility = Visibility.Visible;
                advReference.Text = _refAdvancedParam;
                DisableAdvancedParameters();
            }

            // The text is parsed and checked through the INFGET cache entry. An invalid result
            // throws with its message, which stops GetLastCaller before any control is filled.
            var adParam = new AdvancedParameters(advParam, true, 4);
            var adv = adParam.GetAdvParamFromCache(Constants.CacheItemCaller.INFGET, false, null, true);

            if (adv.IsNotValid)
            {
                throw new Exception(adv.Text);
            }

            // ListAdvParameters is rebuilt from scratch with only the non-empty values. The
            // returned dictionary still contains the empty ones, which is why GetLast filters
            // empties again.
            ListAdvParameters.Clear();
            foreach (var item in adParam.advParamDictionary)
            {
                if (item.Value.ToString().IsNotEmpty())
                    AddToListParameters(item.Key, item.Value.ToString(), ListAdvParameters, true);
            }

            return adParam.advParamDictionary;
        }

        /// <summary>
        /// Passing true leaves the reference-period, reference-date and advanced date-picker
        /// controls as they are, so state set by SetPeriodTitle survives. The remaining advanced
        /// controls are always disabled.
        /// </summary>
        private void DisableAdvancedParameters(bool FromHideAdvancedSettings = false)
        {
            AdvancedSettings.IsEnabled = false;
            if (!FromHideAdvancedSettings)
            {
                cmbRefPeriod.IsEnabled = false;
                cmbReferenceDate.IsEnabled = false;
                dpRefDateAdvParam.IsEnabled = false;
            }

            cmbSource.IsEnabled = false;
            cmbCurrency.IsEnabled = false;
            cmbDataSetType.IsEnabled = false;
            cmbScaleFactor.IsEnabled = false;
            txtBackPadding.IsEnabled = false;
            txtRounding.IsEnabled = false;
        }

        /// <summary>
        /// Re-enables the same controls as DisableAdvancedParameters, except the reference-period,
        /// reference-date and advanced date-picker controls, which are left unchanged.
        /// </summary>
        private void EnableAdvancedParameters()
        {
            AdvancedSettings.IsEnabled = true;
            cmbSource.IsEnabled = true;
            cmbCurrency.IsEnabled = true;
            cmbDataSetType.IsEnabled = true;
            cmbScaleFactor.IsEnabled = true;
            txtBackPadding.IsEnabled = true;
            txtRounding.IsEnabled = true;
        }


        /// <summary>
        /// Builds the preview: the company, field, period and advanced-parameter labels, then the
        /// result itself when everything validates. Any exception is logged and sent as a crash
        /// report, not rethrown.
        /// </summary>
        private void DisplayResult()
        {
            try
            {
                // Without both company and field there is no preview. A field the user is not
                // authorised for shows an authorisation error. Otherwise the result area is
                // hidden, unless it currently shows the multiple-cell-selection error.
                if (ListMainParameters.Count < 2 || !ListMainParameters.ContainsKey("company") || !ListMainParameters.ContainsKey("field"))
                {
                    if (fieldNotAuthorized)
                    {
                        searchResult.Visibility = Visibility.Visible;

                        var field = FieldManager.GetField(cmbField.Text);
                        if (field != null)
                        {
                            var sError = $"#Err: You are not autorized to retrieve the field '{field.FullName}'";
                            resultDetails.Text = sError;
                            DisplayResultErrorParamater(sError, false);
                        }
                    }
                    else if (!resultDetails.Text.ContainsIgnoreCase("#Err 3040 - Multiple cells selection : you can only select one cell"))
                    {
                        searchResult.Visibility = Visibility.Collapsed;
                    }

                    customDefinition.Visibility = Visibility.Collapsed;

                    return;
                }

                if (ListMainParameters.ContainsKey("company") && ListMainParameters.ContainsKey("field"))
                {
                    resultDetails.Foreground = ContextView.TitleColor;
                    var company = "";
                    var advancedDico = string.Empty;
                    var customFieldLabel = string.Empty;

                    // A sorted copy is used so that defaults and derived period entries added for
                    // the request do not change ListAdvParameters, which the advanced label shows
                    // further down.
                    var dicoTmpAdv = new SortedDictionary<string, string>(ListAdvParameters);
                    var field = FieldManager.getFieldById(ListMainParameters["field"]);
                    //In case we have a formula in period or we haven't period we have to display period or reference date
                    if (cmbPeriod.Text.IsEmpty() || (cmbPeriod.Text.StartsWith("=") && !ListMainParameters.ContainsKey("period")))
                    {
                        // With no usable period, a non-empty stored period is blanked first.
                        // Otherwise the label shows the first value that applies: referencedate
                        // for a time series, then referenceperiod for other fields, then duration
                        // for beta fields. The matching validator flags are set to true because
                        // that advanced value stands in for the period.
                        if (ListMainParameters.ContainsKey("period") && ListMainParameters["period"].IsNotEmpty())
                        {
                            ListMainParameters["period"] = "";
                        }
                        else if (dicoTmpAdv.ContainsKey("referencedate") && field.Type.EqualsIgnoreCase("TIMESERIE") && ListAdvParameters["referencedate"].IsNotEmpty())
                        {
                            lblElementPeriod.Text = $"\"{ListAdvParameters["referencedate"]}\", ";

                            SetValidators(new Dictionary<string, bool>
                            {
                                {"period", true},
                                {"referenceperiod", true}
                            });
                        }
                        else if (dicoTmpAdv.ContainsKey("referenceperiod") && !field.Type.EqualsIgnoreCase("TIMESERIE") && ListAdvParameters["referenceperiod"].IsNotEmpty())
                        {
                            lblElementPeriod.Text = $"\"{ListAdvParameters["referenceperiod"]}\", ";

                            SetValidators(new Dictionary<string, bool>
                            {
                                {"period", true}
                            });
                        }
                        else if (dicoTmpAdv.ContainsKey("duration") && field.Services.Contains((int)FieldCategories.BETA) &&
                            ListAdvParameters["duration"].IsNotEmpty())
                        {
                            lblElementPeriod.Text = $"\"{ListAdvParameters["duration"]}\", ";

                            SetValidators(new Dictionary<string, bool>
                            {
                                {"period", true}
                            });
                        }
                        else if (!isCompInfo)
                        {
                            lblElementPeriod.Text = $"period, ";
                        }
                        else
                        {
                            lblElementPeriod.Text = string.Empty;
                        }
                    }
                    else
                    {
                        // A period that expands to reference or duration JSON is also added to the
                        // copy, using the first key and value from GetJsonPeriod, so the request
                        // carries it as an advanced parameter.
                        if (ListMainParameters.ContainsKey("period") && ListMainParameters["period"].IsNotEmpty())
                        {
                            var subval = Functions.analyzeKeyWord(ListMainParameters["period"], field, false);
                            if (subval.ContainsIgnoreCase("reference") || subval.ContainsIgnoreCase("duration"))
                            {
                                var jsonDic = ViewController.GetJsonPeriod(subval);
                                AddToListParameters(jsonDic.First().Key, jsonDic.First().Value, dicoTmpAdv, true);
                                SetValidators(new Dictionary<string, bool>
                                {
                                    {"referenceperiod", true}
                                });
                            }
                        }
                        else  if (!ListMainParameters.ContainsKey("period") && dicoTmpAdv.ContainsKey("referencedate")
                               && FieldManager.isGlobalTimeSeriesField(field)
                               && Functions.analyzeKeyWord(dicoTmpAdv["referencedate"], field, false).ContainsIgnoreCase("referencedate"))
                        {
                            SetValidators(new Dictionary<string, bool>
                            {
                                {"referenceperiod", true},
                                {"period", true}
                            });
                        }

                        // In duration mode, if the period combo's text matches a listed duration
                        // item (compared through Period equality on a new Period with that Id),
                        // duration is removed from both dictionaries because the period combo
                        // already carries it.
                        if (cmbDuration.IsEnabled && periodTitle.Text.EqualsIgnoreCase("duration"))
                        {
                            if (cmbPeriod.Items.Contains(new Period() { Id = cmbPeriod.Text, Description = "" }))
                            {
                                RemoveFromListParameters("duration", dicoTmpAdv, _validators["duration"]);
                                RemoveFromListParameters("duration", ListAdvParameters, _validators["duration"]);
                            }
                        }
                    }

                    // Outside comparison mode, rounding, scale factor and currency defaults are
                    // added to the copy only when the key is absent and the matching control is
                    // empty. Rounding defaults to "9" and currency to the lower-cased default
                    // currency.
                    if (!isCompInfo)
                    {
                        if (!dicoTmpAdv.ContainsKey("roundingdecimals") && txtRounding.Text.IsEmpty())
                            AddToListParameters("roundingdecimals", "9", dicoTmpAdv, true);
                        if (!dicoTmpAdv.ContainsKey("scalefactor") && cmbScaleFactor.Text.IsEmpty())
                            AddToListParameters("scalefactor", DefaultValues.ScaleFactor, dicoTmpAdv, true);
                        if (!dicoTmpAdv.ContainsKey("currency") && cmbCurrency.Text.IsEmpty()) 
                            AddToListParameters("currency", CurrencyItem.transformLocalCurrencies(DefaultValues.Currency, true).ToLower(), dicoTmpAdv, true);
                    }

                    // The request string is built from the copy, including defaults. The label set
                    // after validation uses ListAdvParameters, which has no defaults.
                    advancedDico = DisplayAdvancedParameters(dicoTmpAdv);
                    // The loop runs over a sorted snapshot, so removing calculationDurationPeriod
                    // from ListMainParameters inside it does not disturb the enumeration.
                    foreach (var item in new SortedDictionary<string, string>(ListMainParameters))
                    {
                        switch (item.Key)
                        {
                            case "company":
                                company = item.Value;
                                lblElementCompany.Foreground = ContextView.TitleColor;
                                break;
                            // Any calculation key marks the request as a custom field, labelled
                            // with _customField.
                            case "STAT_EST":
                            case "calculation":
                            case "calculationDuration":
                                customFieldLabel = _customField;
                                break;
                            case "calculationDurationPeriod":
                                // For calculation fields, the duration period is dropped from the
                                // main parameters; other fields keep it.
                                if (!FieldManager.isCalculationField(field) || !ListMainParameters.ContainsKey("calculationDurationPeriod"))
                                {
                                    break;
                                }
                                RemoveFromListParameters("calculationDurationPeriod", ListMainParameters, true);
                                break;
                            case "field":
                                lblElementField.Foreground = ContextView.TitleColor;
                                break;
                            case "period":
                                // An empty or literal "period" value takes its label from the
                                // advanced referencedate (time series) or referenceperiod (other
                                // fields), checked by substring search in the request string. If
                                // neither applies, the label falls back to the "period, "
                                // placeholder.
                                if (item.Value.IsEmpty() || item.Value.EqualsIgnoreCase("period"))
                                {
                                    if (advancedDico.Contains("referencedate") && field.Type.EqualsIgnoreCase("TIMESERIE") && !ListAdvParameters["referencedate"].IsEmpty())
                                    {
                                        lblElementPeriod.Text = $"\"{ListAdvParameters["referencedate"]}\", ";
                                        lblElementPeriod.Foreground = ContextView.TitleColor;
                                    }
                                    else if (advancedDico.Contains("referenceperiod") && !field.Type.EqualsIgnoreCase("TIMESERIE") && !ListAdvParameters["referenceperiod"].IsEmpty())
                                    {
                                        lblElementPeriod.Text = $"\"{ListAdvParameters["referenceperiod"]}\", ";
                                        lblElementPeriod.Foreground = ContextView.TitleColor;
                                    }
                                    else
                                    {
                                        lblElementPeriod.Text = "period, ";

                                    }
                                }

                                // A date period is shown as yyyyMMdd here, while SetPeriod writes
                                // dd/MM/yyyy.
                                if (DateTimeWrapper.ParseMultiFormat(item.Value, out var dt))
                                {
                                    lblElementPeriod.Text = $"\"{dt.ToString("yyyyMMdd")}\", ";
                                }

                                // The label turns to the error colour only while a period error is
                                // visible and the message does not mention "replaced".
                                if (errorPeriod.IsVisible && !errorPeriod.Text.ContainsIgnoreCase("replaced"))
                                    lblElementPeriod.Foreground = ContextView.TextErrorColor;
                                else
                                    lblElementPeriod.Foreground = ContextView.TitleColor;
                                break;
                        }
                    }

                    // The result is fetched only when the display is valid, no index or currency
                    // error is shown, and ValidateParameters succeeds. Otherwise any existing
                    // message is shown again as an error, without its first character.
                    if (DisplayIsValid())
                    {
                        searchResult.Visibility = Visibility.Visible;
                        if (!resultDetails.Text.ContainsIgnoreCase("#Err 3003 - Invalid Index code or name")
                            && !resultDetails.Text.ContainsIgnoreCase(
                                "#Err 3032 - Currency : Invalid currency code or name") &&
                            ValidateParameters().IsValid)
                        {
                            GetResult(company, field, advancedDico, customFieldLabel);
                        }
                        else
                        {
                            if (resultDetails.Text.IsNotEmpty())
                                DisplayResultErrorParamater(resultDetails.Text.Remove(0, 1), false);
                        }
                    }

                    // The advanced label reflects ListAdvParameters, so the defaults added to the
                    // copy do not appear in it.
                    lblElementAdvParameters.Text = DisplayAdvancedParameters(ListAdvParameters);

                    // The custom definition is shown only when a calculation key was found in the
                    // main parameters.
                    if (customFieldLabel.IsNotEmpty())
                    {
                        SetCustomDefinition(field.FieldId);
                    }
                }
            }
            catch (Exception e)
            {
                Log.Error(nameof(DisplayResult), e);
                ServerService.sendCrashReport(e, null);
            }
        }
    }
}
