/*
 * Builds INFGET worksheet formulas from a WPF task-pane form and searches the instruments the form
 * can use. GenerateFormula first validates the form through ValidateParameters, which checks the
 * period through isValidPeriod. It then turns company, field and period into quoted values or cell
 * references and hands them to SetFormula. SetFormula writes either one INFGET formula whose
 * advanced parameters are a JSON-like string, or a table or array through SetTableInfGet with a
 * parameter map. The cell-picking helpers write a chosen address into the active control or into
 * the advanced-parameter reference. The methods share panel state such as _companyCode,
 * _customField, _refAdvancedParam, the applyNewField and newField flags, onLoad, isEstimatePeriod
 * and ListMainParameters.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text.RegularExpressions;
using System.Threading;
using System.Threading.Tasks;
using System.Windows;
using System.Windows.Input;
using System.Windows.Media.Animation;
using ExcelDna.Integration;
using Lantetix.Excel.Common.Business;
using Lantetix.Excel.Common.Model;
using Lantetix.Excel.Common.Utils;
using Lantetix.Excel.Common.View.Notification;
using Lantetix.Excel.Functions;
using static Lantetix.Excel.Functions.Constants;
using Lantetix.Excel.Functions.Utils;
using MiriNia.Model;
using Microsoft.Win32;
using Newtonsoft.Json;
using Application = Microsoft.Office.Interop.Excel.Application;
using Button = System.Windows.Controls.Button;
using CheckBox = System.Windows.Controls.CheckBox;
using ComboBox = System.Windows.Controls.ComboBox;
using ComboBoxItem = System.Windows.Controls.ComboBoxItem;
using Control = System.Windows.Controls.Control;
using Expander = System.Windows.Controls.Expander;
using ListView = System.Windows.Controls.ListView;
using TextBox = System.Windows.Controls.TextBox;
using UserControl = System.Windows.Controls.UserControl;
using Clipboard = System.Windows.Clipboard;
using Range = Microsoft.Office.Interop.Excel.Range;

namespace MiriNia.View
{
    /// <summary>
    /// Interaction logic for InfGetPanel.xaml
    /// </summary>
    public partial class InfGetPanel : UserControl
    {
        /// <summary>
        /// Clears the selection first, so a value with no match leaves the box unselected. It then
        /// compares each item case-insensitively, using the Content text for ComboBoxItem entries
        /// and ToString for anything else, and selects the first match. For example, with items
        /// "Annual" and "Quarterly", the value "quarterly" selects index 1.
        /// </summary>
        private void SetSelectedIndex(ComboBox comboBox, string selectedValue)
        {
            comboBox.SelectedIndex = -1;
            foreach (var item in comboBox.Items)
            {
                var currentItem = item as ComboBoxItem;
                if ((currentItem != null ? currentItem.Content.ToString() : item.ToString()).EqualsIgnoreCase(selectedValue))
                {
                    comboBox.SelectedIndex = comboBox.Items.IndexOf(item);
                    return;
                }
            }
        }

        /// <summary>
        /// Shows the picked cell in txtCellAddress, then writes the normalized address into the
        /// active control, if one exists. The combo box selection is cleared before Text is set, so
        /// a list item does not stay selected next to a typed reference. For the field box,
        /// Field_TextChanged is called directly with a null event argument.
        /// </summary>
        private void SetCellAddress(string cellName)
        {
            txtCellAddress.Text = cellName;
            var control = myPanel.getActiveControl();
            if (control == null)
                return;
            
            var comboBox = control as ComboBox;
            if (comboBox != null)
            {
                comboBox.SelectedIndex = -1;
                comboBox.Text = GetValidCellAdress(cellName);
                if (control.Name == cmbField.Name)
                    this.Field_TextChanged(cmbField, null);
            }
            else
            {
                var textBox = control as TextBox;
                if (textBox != null)
                    textBox.Text = GetValidCellAdress(cellName);
            }
        }

        /// <summary>
        /// The company search is awaited first and the index search then runs synchronously. Both
        /// results are joined only when both are non-null. When no index matches, the company
        /// results come back alone. When the company lookup returns null, the result is null even
        /// if indexes matched.
        /// </summary>
        private static async Task<IEnumerable<ListCompanyViewModel>> LoadInstrument(string inputText, CancellationToken cancellation)
        {
            var searchCompaniesResult = await SearchCompanies(inputText, cancellation);
            var searchIndexResult = SearchIndex(inputText);
            return searchIndexResult != null && searchCompaniesResult != null ? searchCompaniesResult.Concat(searchIndexResult) : searchCompaniesResult;
        }

        /// <summary>
        /// A null lookup result yields null through the ?. operator. Otherwise each hit is mapped
        /// lazily to a view model tagged with the instrument-type enum name, so the mapping runs
        /// only when the sequence is enumerated.
        /// </summary>
        internal static async Task<IEnumerable<ListCompanyViewModel>> SearchCompanies(string inputText, CancellationToken cancellation)
        {
            var companyResult = await CompanyLookUp.lookupItems(inputText, cancellation, false, 20);
            return companyResult?.results.Select(item => new ListCompanyViewModel {
                Name = item.name,
                Code = item.id,
                Country = item.country_code,
                InstrumentType = Enum.GetName(typeof(InstrumentType), InstrumentType.LANTETIX_INSTRUMENT)
            });
        }

        /// <summary>
        /// Matches index keys by prefix against the upper-cased input. StartsWith here is
        /// case-sensitive, so only keys stored in upper case can match. For example, input "ib"
        /// becomes "IB" and matches a key "IBEX35". Returns null, never an empty sequence, when the
        /// index list is missing or nothing matched.
        /// </summary>
        internal static IEnumerable<ListCompanyViewModel> SearchIndex(string inputText)
        {
            var lookupIndexResult = new List<Instrument>();
            var indexList = FunctionsAddin._indexes;
            if (indexList != null)
            {
                foreach (var index in indexList)
                {
                    // A failure on one entry is logged and reported, and the loop continues with
                    // the remaining indexes.
                    try
                    {
                        if (index.Key.StartsWith(inputText.ToUpper()))
                        {
                            // Only name, id and country are filled. The type is stored as an int
                            // here and turned back into its enum name when the view models are
                            // built below.
                            var instrument = new Instrument(index.Value.IndexName, index.Value.IndexId, index.Value.IndexCountry, string.Empty, string.Empty, string.Empty, string.Empty, string.Empty, string.Empty, string.Empty, string.Empty, string.Empty, string.Empty, (int)InstrumentType.INDEX);
                            lookupIndexResult.Add(instrument);
                        }
                    }
                    catch (Exception e)
                    {
                        Log.Error("SearchIndex",e);
                        ServerService.sendCrashReport(e);
                    }
                }
                return lookupIndexResult.Count != 0 ? lookupIndexResult.Select(item =>
                    new ListCompanyViewModel
                    {
                        Name = item.Name,
                        Code = item.Code,
                        Country = item.Country,
                        InstrumentType = Enum.GetName(typeof(InstrumentType), item.InstrumentType)
                    }) : null;
            }
            return null;
        }

        /// <summary>
        /// Main path of the panel. If ReadyToCalcule fails, the method returns at once. The finally
        /// block still resets the cursor, both on that early return and after any exception.
        /// </summary>
        private void GenerateFormula()
        {
            try
            {
                if (!ReadyToCalcule())
                    return;
                myPanel.RefreshPanel(false);
                Mouse.OverrideCursor = Cursors.Wait;
                if (ValidateParameters().IsValid)
                {
                    // A field name typed without choosing it from the list is looked up, as the
                    // validation does.
                    var objField = cmbField.SelectedIndex != -1 || cmbField.Text.StartsWith("=") ? cmbField.SelectedItem as Field : FieldManager.GetField(cmbField.Text.Trim());
                    // The period stays an empty string for fields whose Services contain 8 or 7,
                    // so the formula gets no period value for them.
                    string period = string.Empty;
                    var cmbPeriodText = cmbPeriod.Text.Trim();
                    // A cell reference is handled by GetReferenceValue, so it becomes an address
                    // or the cell text depending on the output format.
                    if (cmbPeriodText.StartsWith("="))
                    {
                        period = GetReferenceValue(cmbPeriodText);
                    } else if (objField == null || !objField.Services.Any(s => s == 8 || s == 7))
                    {
                        if (cmbPeriod.SelectedIndex >= 0)
                        {
                            period = ((Period)cmbPeriod.SelectedItem).Id;
                        }
                        else
                        {
                            period = cmbPeriodText;
                        }
                        DateTime periodDate;
                        // Dates typed in any accepted format are normalized before quoting. For
                        // example, a parsed "31/12/2020" becomes "\"20201231\"", while a list Id
                        // such as FY1 passes through as "\"FY1\"".
                        if (DateTimeWrapper.ParseMultiFormat(period, out periodDate))
                        {
                            period = periodDate.ToString("yyyyMMdd");
                        }
                        period = $"\"{period}\"";
                    }
                    // In the reference form, _companyCode is also overwritten with the referenced
                    // value, so later code sees the cell address or cell text instead of the
                    // previously chosen code.
                    var company = txtCompanyName.Text.StartsWith("=") ? _companyCode = GetReferenceValue(txtCompanyName.Text) : $"\"{_companyCode}\"";
                    // The non-reference branch reads objField.FieldId and relies on validation
                    // having resolved a field. Any exception here lands in the catch block below.
                    var field = cmbField.Text.StartsWith("=") ? GetReferenceValue(cmbField.Text) : $"\"{objField.FieldId}\"";
                    var excelCellField = string.Empty;
                    
                    // User click the text field and configured a custom field
                    if (cmbField.Text.StartsWith("=") && field.EqualsIgnoreCase(cmbField.Text.Substring(1)))
                        excelCellField = ((Application) FunctionsAddin.XLapp).Range[field].Text.Trim();
                    // If the referenced cell's text equals the stored custom field, the reference
                    // itself is kept as the field argument. Otherwise the custom field is quoted,
                    // which yields "\"\"" rather than an empty string when it is empty or null.
                    var customField = excelCellField.EqualsIgnoreCase(_customField) ? field : $"\"{_customField}\"";
                    SetFormula(objField, period, company, field, customField);
                    // In new-field modes the flags are reset before the new-field editor is
                    // reopened, so the next run behaves normally. In every other case the task
                    // pane closes.
                    if (applyNewField || newField)
                    {
                        applyNewField = false;
                        newField = false;
                        Ribbon.InfGetNewFieldEdit();
                        ShowAddNewFieldSettings();
                    }
                    else
                    {
                        Ribbon.CloseTaskPane();
                    }
                }
            }
            catch (Exception ex)
            {
                Log.Error("GenerateFormula",ex);
                ServerService.sendCrashReport(ex);
            }
            finally
            {
                Mouse.OverrideCursor = null;
            }
        }

        /// <summary>
        /// Maps cmbFormatOutput indexes as follows: 0 is a single INFGET formula, 1 is a table with
        /// neither array nor transpose, 2 is a transposed table, 3 is an array and 4 is a
        /// transposed array. applyNewField forces 3 and newField forces 1. When both flags are set,
        /// newField wins because it is applied second.
        /// </summary>
        private void SetFormula(Field field, string period, string companyCode, string fieldId, string customField)
        {
            var isArray = false;
            var isTranspose = false;
            // Any non-empty customField replaces the field id passed in.
            if (!string.Empty.Equals(customField))
                fieldId = customField;

            if (applyNewField) cmbFormatOutput.SelectedIndex = 3;
            if (newField) cmbFormatOutput.SelectedIndex = 1;

            switch (cmbFormatOutput.SelectedIndex)
            {
                // Example: company "\"C\"", field "\"F\"", period "\"FY1\"" and no advanced
                // parameters produce =INFGET("C","F","FY1",).
                case 0:
                    // format default
                    var formula = "=INFGET(" + companyCode + "," + fieldId + "," + period + ","
                                  + GetAdvancedParameter(field) + ")";
                    FunctionsAddin.SetFormulaInfGet(formula, format, false);
                    break;
                default:
                    if (cmbFormatOutput.SelectedIndex == 2)
                    {
                        // Vector TRANSPOSE
                        isTranspose = true;
                    }
                    else if (cmbFormatOutput.SelectedIndex > 2)
                    {
                        isArray = true;
                        isTranspose = false;
                        if (cmbFormatOutput.SelectedIndex == 4)
                            isTranspose = true;
                    }
                    // newFormat is computed here, before the flags are reset back in
                    // GenerateFormula.
                    var newFormat = applyNewField || newField;
                    // A stored advanced-parameter reference takes priority. Its range is parsed
                    // into a map. Otherwise the map is built from the form controls.
                    if (_refAdvancedParam.IsNotEmpty())
                        FunctionsAddin.SetTableInfGet(companyCode, fieldId, period, ParseAdvancedParam("=" + _refAdvancedParam), isArray, isTranspose, format, newFormat);
                    else FunctionsAddin.SetTableInfGet(companyCode, fieldId, period, GetMapAdvancedParameters(), isArray, isTranspose, format, newFormat);
                    break;
            }
        }

        private string GetReferenceValue(string input)
        {
            // Output index 0, or no selection at all, keeps the reference as an address by
            // dropping "=", so the formula stays linked to the cell. Table outputs read the cell
            // text now and use "" when the lookup returns null. For example, "=A1" gives "A1" in
            // default mode and the text of A1 otherwise.
            return cmbFormatOutput.SelectedIndex <= 0 ? input.Substring(1) : (FunctionsAddin.GetTextFromCellAdress(input) ?? "");
        }

        /// <summary>
        /// Builds a ResultValidation whose Text collects " - Company", " - Field" and period
        /// labels, and marks the failing controls with SetError. While onLoad is set, a missing
        /// company code or unknown typed field is not reported as an error.
        /// </summary>
        private ResultValidation ValidateParameters()
        {
            var result = new ResultValidation();
            //Validation Company
            if ((!txtCompanyName.Text.StartsWith("=") && !Instrument.IsValidCode(_companyCode) && !IndexManager.isValidIndex(_companyCode) && !onLoad)) {
                result.IsValid = false;
                result.Text += " - Company";
                errorCompany.Text = "Missing or invalid Company";
                txtCompanyName.SetError(true);
            }
            else if (txtCompanyName.Text.StartsWith("=") && txtCompanyName.Text.ContainsIgnoreCase(":"))
            {
                result.IsValid = false;
                result.Text += " - Company";
                errorCompany.Text = "Missing or invalid Company";
                txtCompanyName.SetError(true);
            }
            else
                txtCompanyName.SetError(false);
            //Validation Field
            if (!cmbField.Text.StartsWith("="))
            {
                // A typed name that was not picked from the list is resolved through FieldManager,
                // the same way GenerateFormula resolves it.
                var fld = cmbField.SelectedIndex != -1 ? cmbField.SelectedItem as Field : FieldManager.GetField(cmbField.Text.Trim());
                if (fld == null || fld.FieldId.IsEmpty())
                {
                    if (!onLoad)
                    {
                        result.IsValid = false;
                        result.Text += " - Field";
                        errorField.Text = "Missing or invalid Field";
                        cmbField.SetError(true);
                    }
                    else
                    {
                        result.IsValid = true;
                        result.Text = result.Text ?? "";
                    }
                }
                else
                {
                    //Validate parameters, no reference
                    if (cmbPeriod.Text.IsEmpty())
                    {
                        // Not require period
                        if (fld.Services.All(s => s != 8 && s != 7))
                        {
                            // Time-series fields and EV-based ids need a reference date.
                            // Upper-casing first means an id such as "ev/ebitda" also matches
                            // "EV/".
                            if (fld.Type.EqualsIgnoreCase("TIMESERIE") || fld.FieldId.EqualsIgnoreCase("EV") || fld.FieldId.ToUpper().StartsWithIgnoreCase("EV/"))
                            {
                                if (cmbReferenceDate.Text.IsEmpty())
                                {
                                    result.IsValid = false;
                                    result.Text += " - Reference Date";
                                    errorPeriod.Text = "The field '" + fld.FieldId + "' requires the date parameter";
                                }
                                else
                                {
                                    // A company error found above keeps the result invalid.
                                    result.IsValid = result.Text.IsEmpty();
                                    // The period title is appended even when the result is valid.
                                    // The final isAPeriodError check then sees it and clears the
                                    // period box error.
                                    result.Text += " - " + periodTitle.Text;
                                }
                            }
                            else if (cmbDuration.Text.IsEmpty() && periodTitle.Text.EqualsIgnoreCase("duration"))
                            {
                                // User turned on advanced parameter and did not enter duration
                                result.IsValid = false;
                                result.Text += " - Duration";
                                errorPeriod.Text = "The field '" + fld.FieldId + "' requires the duration parameter";
                            }
                            else if (cmbRefPeriod.Text.IsEmpty())
                            {
                                // User turned on advanced parameter and did not enter ref period
                                result.IsValid = false;
                                result.Text += " - Reference Period";
                                errorPeriod.Text = "The field '" + fld.FieldId + "' requires the period parameter";
                            }
                            else
                            {
                                // Valid only if nothing such as a company error was appended
                                // earlier.
                                result.IsValid = result.Text.IsEmpty();
                                result.Text += " - " + periodTitle.Text;
                            }
                        }
                    }
                    else
                    {
                        if (cmbPeriod.Text.IsNotEmpty())
                        {
                            if (fld.Services.All(s => s != 8 && s != 7))
                            {
                                var periodSelected = string.Empty;
                                if (!cmbPeriod.Text.StartsWith("="))
                                {
                                    periodSelected = cmbPeriod.Text;
                                }
                                else
                                {
                                    // For a referenced period, the text behind the formula is
                                    // validated instead of the "=..." string.
                                    periodSelected = FunctionsAddin.GetTextFromCellFormula(cmbPeriod.Text);
                                }

                                // isValidPeriod updates and returns the same result object inside
                                // a single-entry dictionary. Only that value is used here, and the
                                // normalized period key is ignored.
                                result = isValidPeriod(periodSelected, fld.FieldId, result).First().Value;
                                // The period box is flagged only when the failure carries a
                                // period-type label, so a company or field error alone leaves it
                                // unmarked.
                                cmbPeriod.SetError(!result.IsValid && isAPeriodError(result.Text));
                            }
                        }
                    }
                }
            }
            else
            {
                var fld = FieldManager.GetField(cmbField.Text.Trim());
                // A referenced field is accepted only when FieldManager resolves it and it is
                // Authorized. Otherwise the same field error as above is raised.
                if (fld != null && fld.Authorized)
                {
                    if(cmbPeriod.Text.IsEmpty() || cmbPeriod.Text.StartsWith("="))
                    {
                        if (fld.Services.All(s => s != 8 && s != 7))
                        {
                            var periodSelected = string.Empty;
                            if (cmbPeriod.Text.IsNotEmpty())
                            {
                                if (!cmbPeriod.Text.StartsWith("="))
                                {
                                    return result;
                                }
                                else
                                {
                                    periodSelected = FunctionsAddin.GetTextFromCellFormula(cmbPeriod.Text);
                                }
                            }

                            // With an empty period, periodSelected stays "" and isValidPeriod
                            // decides on its own. It can pass through isCompInfo, a keyword match
                            // or a matching advanced parameter.
                            result = isValidPeriod(periodSelected, fld.FieldId, result).First().Value;
                            cmbPeriod.SetError(!result.IsValid && isAPeriodError(result.Text));
                        }
                    }
                }
                else
                {
                    result.IsValid = false;
                    result.Text += " - Field";
                    errorField.Text = "Missing or invalid Field";
                    cmbField.SetError(true);
                }
            }
            // Final sync of the period box: any result whose Text carries a period-type label sets
            // the box error to the opposite of IsValid, which clears the error when the result is
            // valid.
            if (result.Text.IsNotEmpty() && isAPeriodError(result.Text))
                cmbPeriod.SetError(!result.IsValid);
            return result;
        }

        /// <summary>
        /// Normalizes the period text, decides whether it is acceptable for the field and records
        /// it. It resets isEstimatePeriod, sets the "period" entry in ListMainParameters and
        /// updates the lblElementPeriod preview. It returns one dictionary entry mapping the final
        /// period value, which may be empty, to the same result object passed in.
        /// </summary>
        internal Dictionary<string,ResultValidation> isValidPeriod(string periodValue, string fieldId, ResultValidation result)
        {
            var findPeriod = false;
            isEstimatePeriod = false;
            periodValue = periodValue?.Trim() ?? string.Empty;
            var dict = new Dictionary<string, ResultValidation>();
            var field = FieldManager.GetField(fieldId?.Trim());

            if (periodValue.Contains("/"))
            {
                // When the value holds a slash, the combo box text, not the passed value, is
                // converted. For example, "31/12/2020" becomes "31.12.2020".
                periodValue = cmbPeriod.Text.ToString().Replace("/", ".").Trim();
            }
            // verifica se o campo da formula foi passado
            if (periodValue.StartsWith("=") && periodValue.Length > 2)
            {
                string furtherSearch = FunctionsAddin.GetTextFromCellAdress(cmbPeriod.Text);
                if (furtherSearch != null && furtherSearch.Contains("/"))
                {
                    periodValue = furtherSearch.Replace("/", ".").Trim();
                }
                else
                {
                    periodValue = FunctionsAddin.GetTextFromCellFormula(cmbPeriod.Text);
                }

            }

            // Whether the text is a composed period is checked once here. It is used both for
            // partial list matches and for the keyword fallback.
            var periodValueComposed = periodValue.IsNotEmpty() && Constants.ParseComposedPeriod(periodValue);

            // List lookup runs only when nothing is selected or the box holds a reference. A
            // selection from the list counts as found without further checks.
            if (cmbPeriod.SelectedIndex == -1 || cmbPeriod.Text.StartsWith("="))
            {
                if (periodValue.IsNotEmpty())
                {
                    foreach (Period p in this.cmbPeriod.ItemsSource)
                    {
                        // A match in either direction is a candidate. An exact case-insensitive
                        // match adopts the list Id's casing, for example "fy1" becomes "FY1". A
                        // partial match counts only for composed periods.
                        if ((periodValue.ContainsIgnoreCase(p.Id) || p.Id.ContainsIgnoreCase(periodValue)))
                        {
                            if (p.Id.EqualsIgnoreCase(periodValue))
                            {
                                periodValue = p.Id;
                                findPeriod = true;
                            }
                            else if (periodValueComposed)
                            {
                                findPeriod = true;
                            }
                            if (findPeriod) break;
                        }
                    }
                }
            }
            else if (cmbPeriod.SelectedIndex != -1)
            {
                findPeriod = true;
            }
            if (findPeriod)
            {
                // The estimate flag is set for FY-1 through FY3, or whenever the field's Services
                // contain 22. That second case applies only when the period was already found.
                if (periodValue.EqualsIgnoreCase("FY-1") || periodValue.EqualsIgnoreCase("FY0") || periodValue.EqualsIgnoreCase("FY1") || periodValue.EqualsIgnoreCase("FY2") || periodValue.EqualsIgnoreCase("FY3")
                    || (field != null && field.Services.Contains(22))) {
                    isEstimatePeriod = true;
                }
            }

            // Fallback for known fields whose period did not match the list. With isCompInfo set,
            // any value is accepted. Otherwise the keyword analysis must yield a reference or
            // duration description, and only the first pair from GetJsonPeriod is used.
            if (field != null && !findPeriod)
            {
                if (isCompInfo)
                {
                    // CompInfo do not accept period
                    findPeriod = true;
                }
                else
                {
                    var keyWordDescription = Functions.analyzeKeyWord(periodValue, field);
                    if (keyWordDescription != null)
                    {
                        if (keyWordDescription.ContainsIgnoreCase("reference") || keyWordDescription.ContainsIgnoreCase("duration"))
                        {
                            var periodJson = ViewController.GetJsonPeriod(keyWordDescription);
                            if (periodJson.Count > 0)
                            {
                                keyWordDescription = periodJson.First().Key;
                                periodValue = periodJson.First().Value;
                                if (!findPeriod)
                                {
                                    // Date keys need a digit and more than 4 characters. A parsed
                                    // date becomes yyyyMMdd and counts as found. For a global
                                    // time-series field, a date after today still counts as found
                                    // but marks the result invalid with its own message, so the
                                    // generic failure below does not add a second label.
                                    if ((keyWordDescription.Contains("date") && Regex.IsMatch(periodValue, @"\d")
                                         && periodValue.Length > 4))
                                    {
                                        DateTime arvDate;
                                        if (DateTimeWrapper.ParseMultiFormat(periodValue, out arvDate))
                                        {
                                            periodValue = arvDate.ToString("yyyyMMdd");
                                            findPeriod = true;
                                            // Validate date of reference for a field of timeSerie
                                            if (FieldManager.isGlobalTimeSeriesField(field) && arvDate > DateTime.Today)
                                            {
                                                result.IsValid = false;
                                                result.Text += " - " + periodTitle.Text;
                                                errorPeriod.Text = "The Reference Date for '" + field.FieldId + "' cannot be set in the future.";
                                                resultDetails.Text = string.Empty;
                                            }
                                        }
                                        else if (!periodValue.ContainsIgnoreCase("#FPED")) { }
                                        else {
                                            findPeriod = true;
                                        }
                                    }
                                    else if (keyWordDescription.ContainsIgnoreCase("period")
                                              && Regex.IsMatch(periodValue, @"\d") && (periodValue.Length <= 4 || periodValueComposed))
                                    {
                                        findPeriod = true;
                                    }
                                }
                            }
                        }
                    }
                }
            }

            // A failed period can still pass when a matching advanced parameter exists. For
            // example, the title "Reference Period" lower-cases and strips "reference" down to
            // "period", so the key "referenceperiod" is looked up. The title "Duration" looks up
            // "duration".
            if (!findPeriod)
            {
                result.IsValid = false;
                result.Text += " - " + periodTitle.Text;
                //Check if there's advanced parameter  = default INFGET
                var other = periodTitle.Text.ToLower().RemoveAll("reference").Trim();
                if (ListAdvParameters.ContainsKey("reference" + other) || (other.EqualsIgnoreCase("duration") && ListAdvParameters.ContainsKey("duration")))
                {
                    result.IsValid = true;
                    // The title is appended again on the passing path, so the label stays visible
                    // to isAPeriodError.
                    result.Text += " - " + periodTitle.Text;
                }
                else if (field != null)
                    errorPeriod.Text = "The field '" + field.FieldId + "' requires the " + other + " parameter";
            }
            else
                result.Text = result.Text ?? "";
            // The normalized value, for example "FY1", goes into the main parameter list through
            // the "period" validator, and the preview shows "\"FY1\", ". An empty value removes
            // the entry and shows the placeholder "period, ".
            if (periodValue.IsNotEmpty())
            {
                AddToListParameters("period", periodValue, ListMainParameters, _validators["period"]);
                lblElementPeriod.Text = "\"" + periodValue + "\", ";
            }
            else {
                RemoveFromListParameters("period", ListMainParameters);
                lblElementPeriod.Text = "period, ";
                periodValue = string.Empty;
            }
            dict.Add(periodValue, result);
            return dict;
        }

        /// <summary>
        /// Recognizes the labels appended by period validation, case-insensitively. " - Company"
        /// and " - Field" do not match.
        /// </summary>
        internal bool isAPeriodError(string resultText) {
            return resultText.ContainsIgnoreCase("reference") || resultText.ContainsIgnoreCase("period") || resultText.ContainsIgnoreCase("duration");
        }

        /// <summary>
        /// Returns the advanced-parameter argument for the single-cell formula. A stored reference
        /// is returned as-is, without quotes, so the formula reads that range.
        /// </summary>
        private string GetAdvancedParameter(Field field)
        {
            if (_refAdvancedParam.IsNotEmpty())
                return _refAdvancedParam;

            var parameterString = string.Empty;

            // && binds tighter than ||. Parameters are dropped either for a non-null field whose
            // Services contain 8 or 7, or when both the advanced and calculation panels are not
            // visible.
            if (field != null && field.Services.Any(s => s == 8 || s == 7) ||
                AdvancedSettings.Visibility != Visibility.Visible && CalcSettings.Visibility != Visibility.Visible)
                return parameterString;

            try
            {
                var parameters = GetMapAdvancedParameters();
                if (parameters.Any())
                {
                    // The map is serialized, double quotes are turned into single quotes, a space
                    // is added after each comma, and the whole string is wrapped in double quotes.
                    // For example, {"currency":"USD","source":"S"} becomes "{'currency':'USD',
                    // 'source':'S'}".
                    parameterString = JsonConvert.SerializeObject(parameters);
                    parameterString = parameterString.Replace("\"", "'");
                    parameterString = parameterString.Replace(",",", ");
                    parameterString = "\"" + parameterString + "\"";
                }
            }
            catch (Exception e)
            {
                Log.Error("GetAdvancedParameter",e);
                Notifier.ShowError("An error occurred retrieving data from Advanced Parameters.\nCheck the log file!", 3000);
                ServerService.sendCrashReport(e);
            }
            return parameterString;
        }

        
        /// <returns>Dictionary keys with valid parameters</returns>
        private Dictionary<string, object> GetMapAdvancedParameters()
        {
            var parameters = new Dictionary<string, object>();
            if (cmbRefPeriod.Text.StartsWith("="))
            {
                parameters["referenceperiod"] = ExtractValue(cmbRefPeriod.Text);
            }
            else if (cmbRefPeriod.Text.IsNotEmpty())
            {
                parameters["referenceperiod"] = cmbRefPeriod.Text;
            }

            if (cmbReferenceDate.Text.StartsWith("="))
            {
                parameters["referencedate"] = ExtractValue(cmbReferenceDate.Text);
            }
            else if (cmbReferenceDate.Text.IsNotEmpty())
            {
                // validation of date have already been made
                DateTime referenceDate;
                // A parsable reference date is stored as yyyyMMdd. Unparsable text is passed
                // through unchanged.
                if (DateTimeWrapper.ParseMultiFormat(cmbReferenceDate.Text, out referenceDate))
                {
                    parameters["referencedate"] = referenceDate.ToString("yyyyMMdd");
                }
                else
                {
                    parameters["referencedate"] = cmbReferenceDate.Text;
                }
            }

            if (cmbSource.Text.StartsWith("="))
            {
                parameters["source"] = ExtractValue(cmbSource.Text);
            }
            else if (cmbSource.Text.IsNotEmpty())
            {
                parameters["source"] = cmbSource.Text;
            }

            if (cmbDataSetType.Text.StartsWith("="))
            {
                parameters["datasettype"] = ExtractValue(cmbDataSetType.Text);
            }
            else if (cmbDataSetType.Text.IsNotEmpty())
            {
                parameters["datasettype"] = cmbDataSetType.Text;
            }

            if (cmbCurrency.Text.StartsWith("="))
            {
                parameters["currency"] = ExtractValue(cmbCurrency.Text);
            }
            else if (cmbCurrency.Text.IsNotEmpty())
            {
                // Typed currencies pass through CurrencyItem.transformLocalCurrencies, while
                // referenced ones use the raw cell text.
                parameters["currency"] = CurrencyItem.transformLocalCurrencies(cmbCurrency.Text, true);
            }

            if (cmbScaleFactor.Text.StartsWith("="))
            {
                parameters["scalefactor"] = ExtractValue(cmbScaleFactor.Text);
            }
            else if (cmbScaleFactor.Text.IsNotEmpty())
            {
                parameters["scalefactor"] = cmbScaleFactor.Text;
            }

            if (txtRounding.Text.StartsWith("="))
            {
                parameters["roundingdecimals"] = ExtractValue(txtRounding.Text);
            }
            else if (txtRounding.Text.IsNotEmpty())
            {
                parameters["roundingdecimals"] = txtRounding.Text;
            }

            if (txtBackPadding.Text.StartsWith("="))
            {
                parameters["backpadding"] = ExtractValue(txtBackPadding.Text);
            }
            else if (txtBackPadding.Text.IsNotEmpty())
            {
                parameters["backpadding"] = txtBackPadding.Text;
            }

            if (cmbComparedInstrument.Text.StartsWith("="))
            {
                parameters["comparedinstrument"] = ExtractValue(cmbComparedInstrument.Text);
            }
            else if (cmbComparedInstrument.Text.IsNotEmpty())
            {
                parameters["comparedinstrument"] = cmbComparedInstrument.Text;
            }

            if (cmbFrequency.Text.StartsWith("="))
            {
                parameters["frequency"] = ExtractValue(cmbFrequency.Text);
            }
            else if (cmbFrequency.Text.IsNotEmpty())
            {
                parameters["frequency"] = cmbFrequency.Text;
            }

            if (cmbDuration.Text.StartsWith("="))
            {
                parameters["duration"] = ExtractValue(cmbDuration.Text);
            }
            else if (cmbDuration.Text.IsNotEmpty())
            {
                parameters["duration"] = cmbDuration.Text;
            }

            return parameters;
        }

        /// <summary>
        /// Drops the leading "=" and reads the referenced cell's text. A null lookup becomes "", so
        /// the key is still added with an empty value.
        /// </summary>
        private string ExtractValue(string miniFormula)
        {
            var extractedValue = FunctionsAddin.GetTextFromCellFormula(miniFormula.Substring(1));
            if (extractedValue == null) return string.Empty;
            return extractedValue;
        }

        /// <summary>
        /// Sets the open arrow and shows the panel. In FullMode it calls
        /// DisableAdvancedParameters(false) instead of EnableAdvancedParameters. Making the panel
        /// visible also lets GetAdvancedParameter include the form values.
        /// </summary>
        private void ShowAdvancedSettings(bool FullMode = false)
        {
            openSetting.Points = InfGetPanel.OPEN_POINTS;
            AdvancedSettings.Visibility = System.Windows.Visibility.Visible;
            if (FullMode)
                DisableAdvancedParameters(false);
            else
                EnableAdvancedParameters();

            cmbRefPeriod.Visibility = System.Windows.Visibility.Visible;
            cmbReferenceDate.Visibility = System.Windows.Visibility.Visible;
        }

        private void HideAdvancedSettings()
        {
            openSetting.Points = InfGetPanel.CLOSE_POINTS;
            AdvancedSettings.Visibility = System.Windows.Visibility.Collapsed;
            // Hidden, unlike Collapsed, keeps the reference combos' layout space while they are
            // invisible.
            DisableAdvancedParameters(true);

            cmbRefPeriod.Visibility = System.Windows.Visibility.Hidden;
            cmbReferenceDate.Visibility = System.Windows.Visibility.Hidden;
        }

        /// <summary>
        /// Unlike SetCellAddress, this neither updates txtCellAddress nor triggers the field
        /// handler. Without an active control, the address goes to the advanced-parameter
        /// reference.
        /// </summary>
        private void GetCellAddress(string cellName)
        {
            var control = myPanel.getActiveControl();
            if (control != null)
            {
                var comboBox = control as ComboBox;
                if (comboBox != null)
                {
                    comboBox.SelectedIndex = -1;
                    comboBox.Text = GetValidCellAdress(cellName);
                }
                else
                {
                    var textBox = control as TextBox;
                    if (textBox != null)
                        textBox.Text = GetValidCellAdress(cellName);
                }
            }
            else
                PutCellAdressToAdvancedParam(cellName);
        }

        private void PutCellAdressToAdvancedParam(string cellAddress)
        {
            try
            {
                // A valid range is shown without "=" and parsed back into a parameter map that
                // refills the controls. Any other address clears both advReference and
                // _refAdvancedParam and refills the controls from an empty map.
                if (Ribbon.IsValidRangeAdress(cellAddress))
                {
                    advReference.Text = cellAddress.RemoveAll("=");
                    var mapAdvanceParam = ParseAdvancedParam("=" + advReference.Text);
                    FillAdvancedParam(mapAdvanceParam, false);
                }
                else
                {
                    advReference.Text = string.Empty;
                    _refAdvancedParam = string.Empty;
                    FillAdvancedParam(new Dictionary<string, object>(), false);
                }
            }
            catch (Exception ex)
            {
                Log.Error("PutCellAdressToAdvancedParam",ex);
                Notifier.ShowError("An error occurred while parsing values.\nCheck the log file!", 3000);
                ServerService.sendCrashReport(ex);
            }
        }
    }
}
