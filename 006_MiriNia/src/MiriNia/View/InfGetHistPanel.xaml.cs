/*
 * Builds or edits an INFGETHIST worksheet formula for an Excel cell from a WPF task pane. The user
 * picks an instrument (company or index), a field, a from-date, a to-date and optional advanced
 * settings. Every input handler writes its value into one of two sorted dictionaries,
 * ListMainParameters and ListAdvParameters, and sets a flag for the same key in _validators.
 * DisplayResult reads these to draw the argument preview and the date-range sentence. LoadView
 * resets all controls and, for an existing formula, refills them through SetFormulaForEdit in the
 * order company, field, from-date, to-date, advanced parameters. Values that begin with EQUALS_OP
 * are cell references whose text is read from the workbook, and GenerateFormula validates
 * everything, writes a formula or a table, and closes the pane.
 */
using Lantetix.Excel.Common.Business;
using Lantetix.Excel.Common.Model;
using Lantetix.Excel.Common.Utils;
using Lantetix.Excel.Common.View.Notification;
using log4net;
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Linq;
using System.Reflection;
using System.Text.RegularExpressions;
using System.Threading;
using System.Threading.Tasks;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using System.Windows.Media;
using MiriNia.Model;
using MiriNia.View;
using System.Windows.Documents;
using System.Windows.Controls.Primitives;
using System.Diagnostics;
using Field = MiriNia.Model.Field;
using WelnoFen;
using Constants = Lantetix.Excel.Functions.Constants;

namespace MiriNia.View
{
    /// <summary>
    /// Interaction logic for InfGetHistPanel.xaml
    /// </summary>
    public partial class InfGetHistPanel : UserControl
    {
        private static readonly ILog Log = LogManager.GetLogger(MethodBase.GetCurrentMethod().DeclaringType);
        /// <summary>
        /// Vertex sets for the triangle on the openSetting polygon. WPF's y axis points down, so
        /// OPEN_POINTS, with its apex at (4,0), points up, and CLOSE_POINTS, with its apex at
        /// (4,7), points down. Both are built once and shared by every instance.
        /// </summary>
        private static readonly PointCollection OPEN_POINTS = GetOpenPoints();
        private static readonly PointCollection CLOSE_POINTS = GetClosePoints();

        /// <summary>
        /// Code of the resolved instrument. SetCompany and SelectItemCompany set it from a lookup
        /// result. GenerateFormula sets it to the reference value when the company box holds a
        /// reference. ValidateParameters checks it with Instrument.IsValidCode and
        /// IndexManager.isValidIndex.
        /// </summary>
        private string _companyCode;

        /// <summary>
        /// Reference arguments captured while editing an existing formula; they stay null for a new
        /// function. The company, field and date TextChanged handlers compare the current text with
        /// them. When a literal has replaced a reference, they pass the old reference to SetError
        /// so the replacement is flagged.
        /// </summary>
        private string _refCompany = null;
        private string _refField = null;
        private string _refCustom = null;
        /// <summary>
        /// Current field keyword. SetFieldKeyword writes the field id or a '#REBASE(' keyword here,
        /// and SetFields writes a '#'-prefixed custom field read from the edited formula.
        /// GenerateFormula uses it as the field argument. _refCustom keeps the custom field
        /// captured during edit, and Field_TextChanged treats the two being equal as an unchanged
        /// custom field.
        /// </summary>
        private string _customField = null;
        private string _refFromDate = null;
        private string _refToDate = null;
        /// <summary>
        /// Advanced-parameter cell reference without its first character. When it is set,
        /// GetAdvancedParameter returns it verbatim and SetFormula merges the current advanced
        /// values into it. Filled by ParseAdvancedParam for reference arguments; cleared by
        /// PutCellAdressToAdvancedParam when an invalid address is given.
        /// </summary>
        private string _refAdvancedParam = null;
        public string format;
        /// <summary>
        /// True when LoadView received formula arguments. Field_Display needs it, together with a
        /// captured custom field, before it restores custom settings through SetComboCustoms.
        /// </summary>
        private bool editFormula = false;
        /// <summary>
        /// Set by EnableCustomsFields when the current field is a quotes field. ClearCustomField
        /// reads it to decide whether the rebase labels stay visible or the toggle is cleared.
        /// </summary>
        private bool isRebasePermitted = false;

        public InfGetContext ContextView { get; private set; }
        /// <summary>
        /// Initialised to true. It is passed to ViewController.GetValidators,
        /// Functions.analyzeKeyWord for to-dates, and the FunctionsAddin formula writers.
        /// </summary>
        private bool fromMatrix = true;
        /// <summary>
        /// Raised only while Company_KeyDown rewrites a referenced company for F4.
        /// SetRetrievedCompany reads it and skips moving focus to the field combo.
        /// </summary>
        private bool fromF4KeyDown = false;

        // Hashtable to keep track of active control list
        private Dictionary<string, bool> _validators = null;

        /// <summary>
        /// Raw arguments of the formula being edited, or null for a new function. Index 0 is the
        /// instrument, 1 the field, 2 the from-date, 3 the to-date and 4 the advanced parameter.
        /// The Set* loaders fall back to shifted indexes when slots are missing.
        /// </summary>
        List<string> Parameters { get; set; }
        /// <summary>
        /// Main arguments keyed by the INFPARM_* constants. DisplayResult renders a preview only
        /// when all four keys are present. AddToListParameters and RemoveFromListParameters update
        /// _validators only when handed this exact instance or ListAdvParameters, because they
        /// compare by reference.
        /// </summary>
        SortedDictionary<string, string> ListMainParameters = new SortedDictionary<string, string>();
        SortedDictionary<string, string> ListAdvParameters = new SortedDictionary<string, string>();

        /// <summary>
        /// Set by Field_Display when the resolved field has Authorized false, and reset on every
        /// Field_Display call. While it is set and the main parameters are incomplete,
        /// DisplayResult shows the not-authorized message instead of hiding the panes.
        /// </summary>
        bool fieldNotAuthorized = false;
        /// <summary>
        /// True only while ClearDatas resets controls. Company_TextChanged then skips flagging a
        /// short company text, ValidateParameters tolerates a missing company or field, and
        /// datePicker_SelectionChanged ignores picker changes.
        /// </summary>
        bool onLoad = false;
        /// <summary>
        /// Wraps the control array built in InitMainControl. It tracks which input is active, so
        /// link-cell addresses and Tab or Shift+Tab navigation can find their target.
        /// </summary>
        public InfPanel myPanel;
        public FieldAvailability fieldAvailability;
        public CompanyInfo companyInfo;

        /// <summary>
        /// Static, so one background field-search thread is shared by all instances. CmbField_KeyUp
        /// aborts any previous thread and starts a new one for every qualifying keystroke.
        /// </summary>
        public static Thread FieldSearchThread;

        /// <summary>
        /// Company_TextChanged cancels this source and replaces it before every lookup. An older
        /// search that is still running then sees its token cancelled.
        /// </summary>
        private CancellationTokenSource cancellationTokenSource = new CancellationTokenSource();
        /*
         *  MAIN
         */
        public InfGetHistPanel()
        {
            InitializeComponent();
            // InitializeControls must follow InitializeComponent, because it sets the DataContext
            // and fills ItemsSources of controls created from XAML. InitMainControl then hands the
            // same controls to InfPanel.
            InitializeControls();
            InitMainControl();
            // PreviewKeyDown tunnels from the panel before any child sees the key. Return, Escape
            // and Tab are therefore handled in one place, whichever input has focus.
            PreviewKeyDown += new KeyEventHandler(MainWindowPreviewKeyDown);
        }
        private void InitializeControls()
        {
            // ContextView is both the binding source and the provider of the brushes used
            // throughout: BorderColor, TitleColor, TextErrorColor, ResultColor and
            // SelectedBorderColor.
            ContextView = new InfGetContext();

            DataContext = ContextView;

            // The advanced section starts collapsed, and HideAdvancedSettings also disables its
            // controls until the section is opened.
            HideAdvancedSettings();
            LoadControl();
        }

        private void InitMainControl()
        {
            // Inputs handed to InfPanel. The Tab handler moves through them with NextControl and
            // PreviousControl, and the Cancel button's name is checked when Return is pressed.
            Control[] controls = { txtCompanyName, cmbField, cmbFromDate, cmbToDate,
                                        cmbFrequency, cmbSort, cmbSource, cmbCurrency,
                                        cmbAdjustment, cmbScaleFactor, txtBackPadding, txtRounding,
                                        cmbOrientation, cmbHeader, txtProperty,  cmbFormatOutput,
                                        btnCancel, btnApply};

            myPanel = new InfPanel(controls);

            fieldAvailability = new FieldAvailability();
            companyInfo = new CompanyInfo();

            // Ties each input to its error label, id label, tooltip, error-detail label, preview
            // element and border. Null marks parts an input does not have, such as the output
            // format combo, which has only a border.
            txtCompanyName.SetExendedAttritutes(errorCompany, null, CompanyTooltip, errorDetailCompany, lblElementCompany, borderCompany);
            txtCompanyName.defaultBorderSize = 1.0;
            cmbField.SetExendedAttritutes(errorField, lblFieldId, FieldTooltip, errorDetailField, lblElementField, borderField);
            cmbFromDate.SetExendedAttritutes(errorFromDate, null, null, errorDetailFromDate, lblElementFromDate, borderFromDate);
            cmbToDate.SetExendedAttritutes(errorToDate, null, null, errorDetailToDate, lblElementToDate, borderToDate);
            cmbFormatOutput.SetExendedAttritutes(null, null, null, null, null, borderFormat);
        }

        public void LoadView(List<string> parameters, Microsoft.Office.Interop.Excel.Range cellTarget)
        {
            ViewController.UpdateDarkThemeInfo();

            paramDetails.Visibility = Visibility.Collapsed;
            searchResult.Visibility = Visibility.Collapsed;
            contentWarning.Visibility = Visibility.Collapsed;

            CellLink.Background = Brushes.LightSalmon;
            Whole.Background = Brushes.Transparent;
            CellLink.Background = Brushes.Transparent;
            // Shows the target cell's address as text in the header.
            lblCellTarget.Text = ExcelWrapper.RangeAddress(cellTarget);

            // All controls are reset and the 'Default :' labels refreshed before the new argument
            // list is stored. The load below therefore always starts from empty parameter maps and
            // a fresh validator set.
            ClearDatas();
            SetDefaultValues();

            Parameters = parameters;

            // A null argument list means a new function. If the target cell already contains a
            // formula, contentWarning is shown; otherwise only the wizard title changes.
            if (parameters == null)
            {
                this.editFormula = false;
                lblTypeWizard.Text = "New Function:";
                if (cellTarget.HasFormula)
                {
                    contentWarning.Visibility = Visibility.Visible;
                }
            }
            else
            {
                this.editFormula = true;
                paramDetails.Visibility = Visibility.Visible;
                lblTypeWizard.Text = "Edit Function:";
                // For an edit, the argument details pane is shown and each argument is loaded into
                // its control.
                SetFormulaForEdit();
            }

            // The output format is reset to the simple-function entry on every load.
            // SetSelectedIndex leaves the combo at -1 when no item text matches.
            SetFormatOutput("[Active Cell] Simple Function");
        }

        private void ClearDatas()
        {
            // onLoad stays true until the last line, so the TextChanged handlers fired by clearing
            // texts below do not raise company or field errors and picker changes are ignored.
            onLoad = true;

            lblElementCompany.Text = string.Empty;
            lblElementField.Text = string.Empty;
            lblElementFromDate.Text = string.Empty;
            lblElementToDate.Text = string.Empty;
            lblElementAdvParameters.Text = string.Empty;

            // Both parameter maps are emptied before the texts are cleared. Handlers fired by the
            // clears then only remove keys that are already gone, which sets validator flags
            // without changing the maps.
            ListMainParameters.Clear();
            ListAdvParameters.Clear();

            dateRangeDefinition.Visibility = Visibility.Collapsed;

            txtCompanyName.Text = string.Empty;
            txtCompanyName.IsEnabled = true;
            txtCompanyCode.Text = string.Empty;
            txtCompanyName.BorderBrush = ContextView.BorderColor;
            cmbField.Text = string.Empty;
            cmbField.SelectedIndex = -1;
            cmbField.IsEnabled = true;
            cmbFromDate.Text = string.Empty;
            cmbFromDate.SelectedIndex = -1;
            cmbFromDate.IsEnabled = true;
            // The pickers' displayed month returns to today while their selections are left
            // untouched.
            dpFromDate.DisplayDate = System.DateTime.Now;
            cmbToDate.Text = string.Empty;
            cmbToDate.SelectedIndex = -1;
            cmbToDate.IsEnabled = true;
            dpToDate.DisplayDate = System.DateTime.Now;

            advReference.Text = string.Empty;
            cmbFrequency.Text = string.Empty;
            cmbFrequency.SelectedIndex = -1;
            cmbSort.Text = string.Empty;
            cmbSort.SelectedIndex = -1;
            cmbSource.Text = string.Empty;
            cmbSource.SelectedIndex = -1;
            cmbAdjustment.Text = string.Empty;
            cmbAdjustment.SelectedIndex = -1;
            cmbCurrency.Text = string.Empty;
            cmbCurrency.SelectedIndex = -1;
            cmbScaleFactor.Text = string.Empty;
            cmbScaleFactor.SelectedIndex = -1;
            txtRounding.Text = string.Empty;
            txtBackPadding.Text = string.Empty;
            cmbOrientation.Text = string.Empty;
            cmbHeader.Text = string.Empty;
            txtProperty.Text = string.Empty;

            AdvancedSettings.IsEnabled = true;
            cmbFrequency.IsEnabled = true;
            cmbSort.IsEnabled = true;
            cmbSource.IsEnabled = true;
            cmbCurrency.IsEnabled = true;
            cmbAdjustment.IsEnabled = true;
            cmbScaleFactor.IsEnabled = true;
            txtBackPadding.IsEnabled = true;
            txtRounding.IsEnabled = true;
            cmbOrientation.IsEnabled = true;
            cmbHeader.IsEnabled = true;
            txtProperty.IsEnabled = true;

            lblAdvRef.Visibility = Visibility.Collapsed;
            openSetting.Visibility = Visibility.Visible;

            btnRebase.IsChecked = false;
            CustomsLabels.Visibility = Visibility.Collapsed;

            // Reference captures from a previous edit are dropped, so the TextChanged handlers
            // stop flagging replacements.
            _refCompany = null;
            _refField = null;
            _refCustom = null;
            _customField = null;
            _refFromDate = null;
            _refToDate = null;
            _refAdvancedParam = null;
            _companyCode = null;

            lblFieldId.Visibility = Visibility.Hidden;

            errorCompany.Visibility = Visibility.Collapsed;
            errorField.Visibility = Visibility.Collapsed;
            errorFromDate.Visibility = Visibility.Hidden;
            errorToDate.Visibility = Visibility.Hidden;

            errorDetailCompany.Visibility = Visibility.Collapsed;
            errorDetailField.Visibility = Visibility.Collapsed;
            errorDetailFromDate.Visibility = Visibility.Collapsed;
            errorDetailToDate.Visibility = Visibility.Collapsed;

            // Closes the link-cell overlay without an address. GetCellAddress routes null either
            // to the active input or, when none is active, through PutCellAdressToAdvancedParam.
            CloseSetLinkCell(null);
            HideAdvancedSettings();
            // Registers SetCellAddress as the ribbon's GetCellAddress callback, so cell picks made
            // while the pane is open reach this instance.
            Ribbon.GetCellAddress = SetCellAddress;
            SetCompanyLinkFocus(true);
            // Without arguments SetValidators reloads the whole validator map from ViewController.
            // Flags left by the previous formula are discarded.
            SetValidators();

            cmbFormatOutput.IsEnabled = true;

            fromDateTitle.Text = "Reference Date";
            toDateTitle.Text = "Reference Date or Back Duration";

            // Sample texts use last year, so the hint shows a past year-end date next to relative
            // keywords.
            fromDateSample.Text = string.Format("Ex: 31/12/{0}, CYS-2, CWS+2d", DateTime.Now.Year - 1);
            toDateSample.Text = string.Format("Ex: 31/12/{0}, CYS-2, 3weeks, 2months", DateTime.Now.Year - 1);

            onLoad = false;
        }

        private void LoadControl()
        {
            try
            {
                // Fields are fetched once, with GetFields(true). StartFiels seeds ContextView, and
                // the combo binds to FieldSource, which the typed search later narrows through
                // ContextView.SearchField.
                var Fields = ViewController.GetFields(true);
                ContextView.StartFiels(Fields);
                cmbField.ItemsSource = ContextView.FieldSource;

                cmbFromDate.ItemsSource = ViewController.GetReferenceDates();

                cmbToDate.ItemsSource = ViewController.GetRefDateAndDuration();

                cmbSource.ItemsSource = ViewController.GetSources(false);

                // Currencies load inside their own try block, so a failure logs, notifies and
                // reports but lets the remaining lists load. A failure in any other list ends the
                // sequence at that point, and only the outer handler runs.
                try
                {
                    cmbCurrency.ItemsSource = ViewController.GetCurrencies();
                }
                catch (Exception ex)
                {
                    Log.Error("LoadControl", ex);
                    Notifier.ShowError("An error occurred while retrieving list of currencies.\nCheck the log file!");
                    ServerService.sendCrashReport(ex);
                }

                cmbScaleFactor.ItemsSource = ViewController.GetScalesFactor();

                cmbFormatOutput.ItemsSource = ViewController.GetFormatOutput(false);

                cmbSort.ItemsSource = ViewController.GetSort();

                cmbAdjustment.ItemsSource = ViewController.GetAdjustment();

                cmbFrequency.ItemsSource = ViewController.GetFrequencies(false);

                cmbOrientation.ItemsSource = ViewController.GetOrientation();

                cmbHeader.ItemsSource = ViewController.GetHeader();

                // Validators are loaded last. If an earlier list throws, _validators keeps its
                // previous value until ClearDatas reloads it through SetValidators.
                _validators = ViewController.GetValidators(fromMatrix);
            }
            catch (Exception ex)
            {
                Log.Error("LoadControl", ex);
                Notifier.ShowError("An error occurred while loading data from layer.\nCheck the log file!");
                ServerService.sendCrashReport(ex);
            }
        }

        private void SetFormulaForEdit()
        {
            // Each argument loads in its own try block, so a malformed argument leaves only its
            // control empty. The order matters: SetFields records _customField, which SetToDate
            // reads, and the date loaders use Parameters[1] to resolve the field for keyword
            // analysis.
            try
            {
                SetCompany();
            }
            catch (Exception ex)
            {
                Log.Error("SetCompany", ex);
                ServerService.sendCrashReport(ex);
            }

            try
            {
                SetFields();
            }
            catch (Exception ex)
            {
                Log.Error("SetFields", ex);
                ServerService.sendCrashReport(ex);
            }

            try
            {
                SetFromDate();
            }
            catch (Exception ex)
            {
                Log.Error("SetFromDate", ex);
                ServerService.sendCrashReport(ex);
            }

            try
            {
                SetToDate();
            }
            catch (Exception ex)
            {
                Log.Error("SetToDate", ex);
                ServerService.sendCrashReport(ex);
            }

            try
            {
                SetAdvancedParameters();
            }
            catch (Exception ex)
            {
                Log.Error("SetAdvancedParameters", ex);
                ServerService.sendCrashReport(ex);
            }
        }

        private void SetCompany()
        {
            // A first argument that begins with EQUALS_OP is a reference. The name box shows the
            // reference, txtCompanyCode shows the cell's current text in brackets, and that text
            // becomes the company parameter.
            if (Parameters[0].StartsWith(Constants.EQUALS_OP))
            {
                _refCompany = Parameters[0];
                txtCompanyName.Text = _refCompany;

                string value = FunctionsAddin.XLapp.Range[_refCompany].Text.Trim();
                txtCompanyCode.Text = $"[{value}]";
                lblElementCompany.Text = $"\"{value}\", ";

                AddToListParameters(Constants.INFPARM_COMPANY, value, ListMainParameters);
                txtCompanyCode.Visibility = Visibility.Visible;

                // The field entry in _validators goes false, so DisplayIsValid reports false until
                // a field handler sets it again.
                SetValidators(new Dictionary<string, bool>
                {
                    { Constants.INFPARM_FIELD, false }
                });


                if (Instrument.IsValidCode(value))
                {
                    DisplayTooltip(txtCompanyName, true, value);
                }
            }
            else
            {
                // A literal argument is resolved by lookup. A valid instrument code goes to the
                // company search, a valid index name to SearchIndex, and anything else yields no
                // company. In each case the first hit is taken as the match.
                var valueLabel = Parameters[0].Trim();
                ListCompanyViewModel company;

                if (Instrument.IsValidCode(valueLabel))
                {
                    // Task.Run moves the asynchronous search onto the thread pool, where its
                    // continuations do not need the UI thread. .Result then blocks the UI thread
                    // until the lookup completes and returns the first page of results.
                    var lookupResult = Task.Run(() => SearchCompanies(valueLabel, CancellationToken.None)).Result;
                    company = lookupResult?.FirstOrDefault();
                }
                else if (IndexManager.isValidIndex(valueLabel))
                {
                    var lookupResult = SearchIndex(valueLabel);
                    company = lookupResult?.FirstOrDefault();
                }
                else
                {
                    company = null;
                }

                // With no match the company parameter is removed, with its validator set false,
                // and the name box keeps the empty text set by ClearDatas.
                if (company == null)
                {
                    RemoveFromListParameters(Constants.INFPARM_COMPANY, ListMainParameters);
                    return;
                }

                _companyCode = company.Code;

                txtCompanyName.Text = company.Name;
                txtCompanyCode.Text = $"[{company.Code}]";
                lblElementCompany.Text = $"\"{company.Code}\", ";
                txtCompanyCode.Visibility = Visibility.Visible;
                // The suggestion list is hidden because the company is already resolved; otherwise
                // the next Tab or Apply would pick from it.
                AutoComplete.Visibility = Visibility.Hidden;

                AddToListParameters(Constants.INFPARM_COMPANY, company.Code, ListMainParameters);

                SetValidators(new Dictionary<string, bool>
                {
                    { Constants.INFPARM_FIELD, false }
                });


                if (Instrument.IsValidCode(valueLabel))
                {
                    DisplayTooltip(txtCompanyName, true, valueLabel);
                }
            }
        }

        private void SetFields()
        {
            // The field is only loaded when there are more than two arguments. Then both date
            // validators start false until the date loaders or handlers set them. With two or
            // fewer, the field parameter is removed and its validator set true.
            if (Parameters.Count > 2)
            {
                SetValidators(new Dictionary<string, bool>
                {
                    { Constants.INFPARM_FROM_DATE, false },
                    { Constants.INFPARM_TO_DATE, false }
                });
            }
            else
            {
                RemoveFromListParameters(Constants.INFPARM_FIELD, ListMainParameters, true);
                return;
            }

            // A '#' prefix marks a custom field keyword such as the '#REBASE(...)' form built by
            // SetFieldKeyword. Such a keyword, or a reference, takes this branch; a plain field id
            // takes the else branch.
            if (Parameters[1].StartsWith(Constants.EQUALS_OP) || Parameters[1].StartsWith("#"))
            {
                if (Parameters[1].StartsWith(Constants.EQUALS_OP))
                {
                    _refField = Parameters[1];
                    string value = FunctionsAddin.XLapp.Range[_refField].Text.Trim();

                    // If the referenced cell holds a '#' keyword, it is remembered as the custom
                    // field. SetToDate then restores the to-date from the keyword's own duration
                    // through SetComboCustoms.
                    if (value.StartsWith("#"))
                    {
                        _customField = value;
                        _refCustom = _customField;
                        SetValidators(new Dictionary<string, bool>
                        {
                            { Constants.INFPARM_TO_DATE, false }
                        });
                    }
                }
                else
                {
                    var existingField = FieldManager.GetField(Parameters[1]);

                    // For a literal custom keyword the base field is first looked up by the whole
                    // text, then derived with Constants.GetFieldByCustomField. The keyword itself
                    // is kept in _customField and _refCustom.
                    _refField = (existingField != null) ? existingField.FieldId : Constants.GetFieldByCustomField(Parameters[1]);
                    _customField = Parameters[1];
                    _refCustom = _customField;
                    SetValidators(new Dictionary<string, bool>
                    {
                        { Constants.INFPARM_TO_DATE, false }
                    });

                    SetSelectedFieldItem(_refField);
                }

                // When nothing was selected, the reference or the derived field id is written into
                // the combo. Field_TextChanged is then called directly; it ignores its event
                // argument, so null is passed.
                if (cmbField.Text.IsEmpty())
                {
                    cmbField.Text = _refField;

                    Field_TextChanged(cmbField, null);
                }
            }
            else
            {
                // FieldSource is reset to the full list before matching, so SetSelectedFieldItem
                // can find the id even if an earlier search had filtered the list.
                ContextView.StartFiels(ViewController.GetFields(true));
                cmbField.ItemsSource = ContextView.FieldSource;

                var field = FieldManager.GetField(Parameters[1].Trim());
                if (field != null)
                {
                    // Passing false stores the field but keeps its validator false until the
                    // user-facing handlers confirm it.
                    AddToListParameters(Constants.INFPARM_FIELD, field.FieldId, ListMainParameters, false);
                }
                
                SetSelectedFieldItem(Parameters[1].Trim());
                SetFieldKeyword();
                // If no list item matched the id, the raw text is written and the field handler is
                // run directly. SetFieldKeyword runs again afterwards because Field_Display may
                // have changed the field parameter.
                if (cmbField.Text.IsEmpty())
                {
                    cmbField.Text = Parameters[1].Trim();
                    Field_TextChanged(cmbField, null);
                    SetFieldKeyword();
                }
            }
        }

        private void EnableCustomsFields()
        {
            // Rebase is only offered for quotes fields. The field is looked up from the current
            // field parameter, or from null when that parameter is absent. Any other field clears
            // the toggle, and the custom labels are shown only when rebase is permitted.
            string fieldId = null;
            isRebasePermitted = false;

            if (ListMainParameters.ContainsKey(Constants.INFPARM_FIELD))
            {
                fieldId = ListMainParameters[Constants.INFPARM_FIELD];
            }

            Field field = FieldManager.getFieldById(fieldId);

            // isRebasePermitted has just been set false, so this ClearCustomField call always
            // collapses the labels and unchecks rebase. The final line then re-shows them only for
            // a quotes field.
            ClearCustomField();

            if (field != null)
            {
                if (FieldManager.isQuotesField(field))
                {
                    isRebasePermitted = true;
                }
                else
                {
                    btnRebase.IsChecked = false;
                }
            }

            CustomsLabels.Visibility = isRebasePermitted ? Visibility.Visible : Visibility.Collapsed;
        }

        private void SetComboCustoms(string customField = null)
        {
            if (customField == null)
            {
                // Defaults to the custom field captured from the edited formula.
                customField = _refCustom;
            }
            if (customField.IsNotEmpty())
            {
                try
                {
                    // GetCustomDico splits a custom keyword into entries keyed by a fixed prefix
                    // plus the upper-cased keyword, so a keyword typed in any case finds its
                    // entries. A missing key throws and ends up in the catch below.
                    var customDico = Constants.GetCustomDico(customField);
                    if (customDico != null)
                    {
                        var calcul = customDico["calculation" + customField.ToUpper()];
                        var compoDuration = customDico["calculationDuration" + customField.ToUpper()];
                        var periodDuration = customDico["calculationDurationPeriod" + customField.ToUpper()];
                        Field customFieldIndex = FieldManager.GetField(customField);

                        // For REBASE the toggle is set, the to-date selection is cleared, and the
                        // text becomes duration and period joined with no separator; for example,
                        // 3 and 'months' give '3months'. The currency defaults to USD if it is
                        // empty.
                        if (calcul.EqualsIgnoreCase("REBASE"))
                        {
                            btnRebase.IsChecked = true;
                            cmbToDate.SelectedIndex = -1 ; cmbToDate.Text = compoDuration+ periodDuration ;
                            SetRebasedCurrency();
                        }
                        else
                        {
                            btnRebase.IsChecked = false;
                            // For any other calculation the toggle is cleared and the to-date list
                            // is switched to durations. The labels are shown either way.
                            cmbToDate.ItemsSource = ViewController.GetDuration();
                        }
                        CustomsLabels.Visibility = Visibility.Visible;
                    }
                }
                catch (Exception ex)
                {
                    // Failures here are only logged, with no crash report or notification.
                    Log.Error("SetComboCustoms", ex);
                }
            }
            else
            {
                CustomsLabels.Visibility = Visibility.Collapsed;
            }
        }

        private void SetFromDate()
        {
            // numAdv is the argument index parsed as the from-date; it is normally 2.
            int numAdv = 2;
            Field fieldIndex = null;
            // The from-date slot counts as absent when any of these holds: the list is missing,
            // there are fewer than three arguments, the slot is empty, it is a multi-cell
            // reference (EQUALS_OP plus ':'), or it contains '{' but names neither 'reference' nor
            // DURATION. && binds tighter than ||, so each pair of && tests forms one case.
            if (Parameters == null || Parameters.Count < 3 || Parameters[2].IsEmpty() ||
                Parameters[2].ContainsIgnoreCase(Constants.EQUALS_OP) && Parameters[2].ContainsIgnoreCase(":") ||
                Parameters[2].ContainsIgnoreCase("{") && Parameters[2].ContainsIgnoreCase("reference") == false && Parameters[2].ContainsIgnoreCase(Constants.DURATION) == false)
            {
                RemoveFromListParameters(Constants.INFPARM_FROM_DATE, ListMainParameters, true);
                // When the slot is absent and the field argument resolves to a known field,
                // nothing more is loaded. Otherwise numAdv drops to 1, so Parameters[1] is parsed
                // as the from-date instead.
                if (Parameters != null && Parameters.Count > 1)
                {
                    fieldIndex = FieldManager.GetField(Parameters[1]);
                    if (fieldIndex != null) return;
                    numAdv = 1;
                }
            }

            try
            {
                var fromDate = string.Empty;
                if (numAdv == 2)
                {
                    fieldIndex = FieldManager.GetField(Parameters[1]);
                }
                // For a reference, GetTextFromCellFormula reads the cell's text and analyzeKeyWord
                // turns it into JSON. A date is taken through GetJsonPeriod only when that JSON
                // contains REFERENCE_DATE; otherwise fromDate stays empty.
                if (Parameters[numAdv].StartsWith(Constants.EQUALS_OP))
                {
                    _refFromDate = Parameters[numAdv];
                    cmbFromDate.Text = _refFromDate;
                    var fromTextValue = FunctionsAddin.GetTextFromCellFormula(cmbFromDate.Text);
                    if (fromTextValue.IsNotEmpty())
                    {
                        var analyzedfromValue = Functions.analyzeKeyWord(fromTextValue, fieldIndex, false);
                        if (analyzedfromValue.ContainsIgnoreCase(Constants.REFERENCE_DATE)) 
                        {
                            fromDate = ViewController.GetJsonPeriod(analyzedfromValue).First().Value;
                        }
                    }
                }
                else
                {
                    var myValue = Parameters[numAdv];
                    if (myValue.ContainsIgnoreCase(Constants.REFERENCE_DATE))
                    {
                        // A literal argument is a JSON-like object, which Newtonsoft parses even
                        // with single-quoted strings. The REFERENCE_DATE value is taken, trimmed,
                        // and any single quotes left inside it are removed.
                        fromDate = Newtonsoft.Json.Linq.JObject.Parse(myValue).GetValue(Constants.REFERENCE_DATE).ToString().Trim().Replace("'", "");
                    }
                    else
                    {
                        // Any other literal is shown as typed and flagged with an error message.
                        // The preview label is not updated.
                        cmbFromDate.SelectedIndex = -1;
                        cmbFromDate.Text = myValue;
                        errorFromDate.Text = "Error retrieving from_date";
                        cmbFromDate.SetError(true);
                        return;
                    }
                    cmbFromDate.SelectedIndex = -1;
                    cmbFromDate.Text = fromDate;
                }

                lblElementFromDate.Text = "\"" + fromDate + "\", ";
                lblElementFromDate.Foreground = (cmbFromDate.IsError() ? ContextView.TextErrorColor : ContextView.TitleColor);

                // When the value parses as a date, the picker is synced and the preview is
                // normalised to dd/MM/yyyy. For example, a value parsed as 31 December 2023 shows
                // as "31/12/2023". A reference argument keeps the reference in the combo.
                if (DateTimeWrapper.ParseMultiFormat(fromDate, out DateTime parsedDate))
                {
                    dpFromDate.SelectedDate = parsedDate;
                    fromDate = parsedDate.ToString("dd/MM/yyyy");

                    lblElementFromDate.Text = "\"" + fromDate + "\", ";

                    if (Parameters[numAdv].StartsWith(Constants.EQUALS_OP))
                    {
                        cmbFromDate.Text = _refFromDate;
                    }
                }

            }
            catch (Exception ex)
            {
                Log.Error("SetFromDate", ex);
                errorFromDate.Text = "Error retrieving from_date";
                cmbFromDate.SetError(true);
            }
        }

        private void SetToDate()
        {
            // Mirrors SetFromDate for the to-date at index 3, falling back to index 2.
            int numAdv = 3;
            Field fieldIndex = null;
            if (Parameters == null || Parameters.Count < 4 || Parameters[3].IsEmpty() ||
                Parameters[3].ContainsIgnoreCase(Constants.EQUALS_OP) && Parameters[3].ContainsIgnoreCase(":") ||
                Parameters[3].ContainsIgnoreCase("{") && Parameters[3].ContainsIgnoreCase("reference") == false && Parameters[3].ContainsIgnoreCase(Constants.DURATION) == false)
            {
                RemoveFromListParameters(Constants.INFPARM_TO_DATE, ListMainParameters, true);
                if (Parameters != null && Parameters.Count > 1)
                {
                    // If SetFields captured a custom keyword, the to-date is derived from that
                    // keyword's own duration by SetComboCustoms, and parsing stops here.
                    if (_customField.IsNotEmpty())
                    {
                        SetComboCustoms(_customField);
                        return;
                    }
                        
                    fieldIndex = FieldManager.GetField(Parameters[1]);
                    if (fieldIndex != null) return;
                    numAdv = 2;
                }
            }

            try
            {
                var toDate = string.Empty;
                if (numAdv == 3)
                {
                    fieldIndex = FieldManager.GetField(Parameters[1]);
                }
                if (Parameters[numAdv].StartsWith(Constants.EQUALS_OP))
                {
                    _refToDate = Parameters[numAdv];

                    cmbToDate.Text = _refToDate;
                    var toTextValue = FunctionsAddin.GetTextFromCellFormula(cmbToDate.Text);
                    if (toTextValue.IsNotEmpty())
                    {
                        // A to-date reference accepts either a 'reference' entry or a DURATION
                        // entry from keyword analysis, and passes fromMatrix where the from-date
                        // passes false.
                        var analyzedtoValue = Functions.analyzeKeyWord(toTextValue, fieldIndex, fromMatrix);
                        if ((analyzedtoValue.ContainsIgnoreCase("reference")) ||
                            (analyzedtoValue.ContainsIgnoreCase(Constants.DURATION))) 
                        {
                            toDate = ViewController.GetJsonPeriod(analyzedtoValue).First().Value;
                        }
                    }
                }
                else
                {
                    var myValue = Parameters[numAdv];
                    // DURATION is checked before REFERENCE_DATE, so an object that names both
                    // yields the duration.
                    if (myValue.ContainsIgnoreCase(Constants.DURATION))
                    {
                        toDate = Newtonsoft.Json.Linq.JObject.Parse(myValue).GetValue(Constants.DURATION).ToString().Trim().Replace("'", "");
                    }
                    else if (myValue.ContainsIgnoreCase(Constants.REFERENCE_DATE))
                    {
                        toDate = Newtonsoft.Json.Linq.JObject.Parse(myValue).GetValue(Constants.REFERENCE_DATE).ToString().Trim().Replace("'", "");
                    }
                    else
                    {
                        cmbToDate.SelectedIndex = -1;
                        cmbToDate.Text = myValue;
                        errorToDate.Text = "Error retrieving To_date";
                        cmbToDate.SetError(true);
                        return;
                    }
                    cmbToDate.SelectedIndex = -1;
                    cmbToDate.Text = toDate;
                }
                lblElementToDate.Text = "\"" + toDate + "\", ";
                lblElementToDate.Foreground = (cmbToDate.IsError() ? ContextView.TextErrorColor : ContextView.TitleColor);

                // As for the from-date, a parsable value syncs the picker and the preview is shown
                // as dd/MM/yyyy.
                if (DateTimeWrapper.ParseMultiFormat(toDate, out DateTime parsedDate))
                {
                    dpToDate.SelectedDate = parsedDate;
                    toDate = parsedDate.ToString("dd/MM/yyyy");
                    lblElementToDate.Text = "\"" + toDate + "\", ";

                    if (Parameters[numAdv].StartsWith(Constants.EQUALS_OP))
                    {
                        cmbToDate.Text = _refToDate;
                    }
                }
            }
            catch (System.Exception ex)
            {
                Log.Error("SetToDate", ex);
                errorToDate.Text = "Error retrieving To_date";
                cmbToDate.SetError(true);
            }
        }

        private void SetPeriodTitle()
        {
            // IsChecked is a nullable bool, and comparing with true treats an indeterminate state
            // as unchecked.
            bool isRebase = (btnRebase.IsChecked == true);
            // Rebase mode accepts only durations and hides the date picker. Normal mode offers
            // reference dates and durations together.
            toDateTitle.Text = isRebase ? "Back Duration" : "Reference Date or Back Period";
            cmbToDate.ItemsSource = isRebase ? ViewController.GetDuration() : ViewController.GetRefDateAndDuration();
            toDateSample.Text = isRebase ? "Ex: 3-months, 1-year, 4-years" : string.Format("Ex: 31/12/{0}, CYS-2, 3weeks, 2months", DateTime.Now.Year - 1);
            dpToDate.Visibility = isRebase ? Visibility.Collapsed : Visibility.Visible;
        }

        private void SetAdvancedParameters()
        {
            try
            {
                // Fewer than five arguments means there is no advanced slot, so the preview is
                // rendered right away. Otherwise index 4 is parsed. Exceptions are logged and
                // rethrown, and SetFormulaForEdit logs them again and sends a crash report.
                if (Parameters == null || Parameters.Count < 5) { DisplayResult(); return; }
                if (Parameters.Count > 4) GetLastCaller(4);
            }
            catch (Exception ex)
            {
                Log.Error("SetAdvancedParameters", ex);
                throw;
            }
        }

        private void GetLastCaller(int numParameters)
        {
            // ParseAdvancedParam also records a reference and locks the controls. Only a non-empty
            // result continues: GetLast lowers the validator flags, and FillAdvancedParam copies
            // values into controls. fullMode is true for a reference argument, so the controls
            // stay disabled.
            Dictionary<String, Object> advParameters = ParseAdvancedParam(Parameters[numParameters]);
            if (advParameters != null && advParameters.Count > 0)
            {
                GetLast(advParameters);
                FillAdvancedParam(advParameters, Parameters[numParameters].StartsWith(Constants.EQUALS_OP));
            }
        }

        private void GetLast(Dictionary<String, Object> advParameters)
        {
            // Collects one false flag for each recognised key whose value is non-empty. The flags
            // are stored under fixed lower-case names rather than under the Constants values, and
            // unrecognised keys are ignored.
            Dictionary<String, bool> _valuesToChange = new Dictionary<string, bool>();
            foreach (KeyValuePair<String, Object> entry in advParameters)
            {
                if(entry.Value.ToString().IsNotEmpty())
                {
                    switch (entry.Key)
                    {
                        case Constants.FREQUENCY:
                            _valuesToChange.Add("frequency", false);
                            break;
                        case Constants.SORT:
                            _valuesToChange.Add("sort", false);
                            break;
                        case Constants.SOURCE:
                            _valuesToChange.Add("source", false);
                            break;
                        case Constants.CURRENCY:
                            _valuesToChange.Add("currency", false);
                            break;
                        case Constants.ADJUSTMENT:
                            _valuesToChange.Add("adjustment", false);
                            break;
                        case Constants.SCALEFACTOR:
                            _valuesToChange.Add("scalefactor", false);
                            break;
                        case Constants.BACKPADDING:
                            _valuesToChange.Add("backpadding", false);
                            break;
                        case Constants.ROUNDINGDECIMALS:
                            _valuesToChange.Add("roundingdecimals", false);
                            break;
                        case Constants.ORIENTATION:
                            _valuesToChange.Add("orientation", false);
                            break;
                        case Constants.HEADER:
                            _valuesToChange.Add("header", false);
                            break;
                        case Constants.PROPERTY:
                            _valuesToChange.Add("property", false);
                            break;
                    }
                }
            }

            SetValidators(_valuesToChange);
        }

        private Dictionary<String, Object> ParseAdvancedParam(String advParam)
        {
            // A reference argument is stored without its first character and shown in
            // advReference. The advanced controls are locked, because their values now come from
            // the cell.
            if (advParam.StartsWith(Constants.EQUALS_OP))
            {
                _refAdvancedParam = advParam.Substring(1);
                lblAdvRef.Visibility = Visibility.Visible;
                advReference.Text = _refAdvancedParam;
                DisableAdvancedParameters();
            }
            // AdvancedParameters parses the raw text with the arguments true and 4.
            // GetAdvParamFromCache is then asked for the INFGETHIST caller. An invalid result
            // empties ListAdvParameters before the parsed non-empty values are added back.
            AdvancedParameters advParameters = new AdvancedParameters(advParam, true, 4);
            var advParamResult = advParameters.GetAdvParamFromCache(Constants.CacheItemCaller.INFGETHIST, false, null, true);
            if (advParamResult.IsNotValid)
            {
                ListAdvParameters.Clear();
            }

            foreach (KeyValuePair<String, Object> entry in advParameters.advParamDictionary)
            {
                if (entry.Value.ToString().IsNotEmpty())
                {
                    AddToListParameters(entry.Key, entry.Value.ToString(), ListAdvParameters);
                }
            }

            // The returned dictionary still contains empty entries; only ListAdvParameters is
            // restricted to non-empty values.
            return advParameters.advParamDictionary;
        }

        private void DisableAdvancedParameters()
        {
            // Locks every advanced input. This runs for reference-driven advanced values and
            // whenever the section is hidden.
            AdvancedSettings.IsEnabled = false;
            cmbFrequency.IsEnabled = false;
            cmbSort.IsEnabled = false;
            cmbSource.IsEnabled = false;
            cmbCurrency.IsEnabled = false;
            cmbAdjustment.IsEnabled = false;
            cmbScaleFactor.IsEnabled = false;
            txtBackPadding.IsEnabled = false;
            txtRounding.IsEnabled = false;
            cmbOrientation.IsEnabled = false;
            cmbHeader.IsEnabled = false;
            txtProperty.IsEnabled = false;
        }

        private void EnableAdvancedParameters()
        {
            // Unlocks the same set of inputs that DisableAdvancedParameters locks.
            AdvancedSettings.IsEnabled = true;
            cmbFrequency.IsEnabled = true;
            cmbSort.IsEnabled = true;
            cmbSource.IsEnabled = true;
            cmbCurrency.IsEnabled = true;
            cmbAdjustment.IsEnabled = true;
            cmbScaleFactor.IsEnabled = true;
            txtBackPadding.IsEnabled = true;
            txtRounding.IsEnabled = true;
            cmbOrientation.IsEnabled = true;
            cmbHeader.IsEnabled = true;
            txtProperty.IsEnabled = true;
        }

        private void DisplayResult()
        {
            try
            {
                // A preview needs all four main parameters. With fewer, it shows the
                // not-authorized message when Field_Display flagged the field, or otherwise hides
                // the result and date-range panes.
                if (ListMainParameters.Count < 4)
                {
                    if (fieldNotAuthorized)
                    {
                        searchResult.Visibility = Visibility.Visible;
                        var field = FieldManager.GetField(cmbField.Text);
                        if (field != null)
                        {
                            string result = "#Err: You are not autorized to retrieve the field '" + field.FullName + "'";
                            resultDetails.Text = result;
                            DisplayResultErrorParamater(result);
                        }
                    }
                    else
                    {
                        searchResult.Visibility = Visibility.Collapsed;
                        dateRangeDefinition.Visibility = Visibility.Collapsed;
                    }
                    return;
                }

                if (ListMainParameters.ContainsKey(Constants.INFPARM_COMPANY) && ListMainParameters.ContainsKey(Constants.INFPARM_FIELD) && ListMainParameters.ContainsKey(Constants.INFPARM_FROM_DATE) && ListMainParameters.ContainsKey(Constants.INFPARM_TO_DATE))
                {
                    
                    resultDetails.Foreground = ContextView.TitleColor;
                    resultDetails.Text = "";
                    // Defaults go into a copy, so ListAdvParameters keeps only the values the user
                    // or the formula supplied.
                    var listCopy = new SortedDictionary<string, string>(ListAdvParameters);
                    var field = FieldManager.getFieldById(ListMainParameters[Constants.INFPARM_FIELD]);

                    if (cmbFromDate.Text.IsEmpty() || cmbToDate.Text.IsEmpty())
                    {
                        DisplayResultErrorParamater("#Errerror....");
                        return;
                    } 
                        
                    // Add default value to the list
                    if (!listCopy.ContainsKey(Constants.ROUNDINGDECIMALS) && txtRounding.Text.IsEmpty())
                    {
                        AddToListParameters(Constants.ROUNDINGDECIMALS, "9", listCopy);
                    }
                    if (!listCopy.ContainsKey(Constants.SCALEFACTOR) && cmbScaleFactor.Text.IsEmpty())
                    {
                        AddToListParameters(Constants.SCALEFACTOR, DefaultValues.ScaleFactor, listCopy);
                    }
                    if (!listCopy.ContainsKey(Constants.CURRENCY) && cmbCurrency.Text.IsEmpty())
                    {
                        AddToListParameters(Constants.CURRENCY, CurrencyItem.transformLocalCurrencies(DefaultValues.Currency, true).ToLower(), listCopy);
                    }

                    DisplayAdvancedParameters(listCopy);

                    var listParameters = new SortedDictionary<string, string>(ListMainParameters);
                    var arrayParam = new List<String>();

                    // Each main parameter recolours its preview element in turn. A from-date or
                    // to-date is kept only when its error label is hidden, or when the label's
                    // text mentions 'replaced'.
                    foreach (KeyValuePair<string, string> entry in listParameters)
                    {
                        switch (entry.Key)
                        {
                            case Constants.INFPARM_COMPANY:
                                lblElementCompany.Foreground = ContextView.TitleColor;
                                break;
                            case Constants.INFPARM_FIELD:
                                lblElementField.Foreground = ContextView.TitleColor;
                                break;
                            case Constants.INFPARM_FROM_DATE:
                                if (entry.Value.IsEmpty() || !(entry.Value.EqualsIgnoreCase(Constants.REFERENCE_DATE)))
                                {
                                    lblElementFromDate.Foreground = ContextView.TextErrorColor;
                                }
                                DateTime result;
                                // Parsable dates are shown in the preview as yyyyMMdd; for
                                // example, a value parsed as 31 December 2023 becomes "20231231".
                                if (DateTimeWrapper.ParseMultiFormat(entry.Value, out result))
                                {
                                    lblElementFromDate.Text = "\"" +result.ToString("yyyyMMdd") + "\", ";
                                }
                                // An error label mentioning 'replaced' is treated as a warning
                                // about a replaced reference, not as an invalid date.
                                if (errorFromDate.IsVisible)
                                {
                                    if (!errorFromDate.Text.ContainsIgnoreCase("replaced"))
                                    {
                                        lblElementFromDate.Foreground = ContextView.TextErrorColor;
                                    }
                                    else
                                    {
                                        arrayParam.Add(entry.Value);
                                        lblElementFromDate.Foreground = ContextView.TitleColor;
                                    }
                                    
                                }
                                else
                                {
                                    arrayParam.Add(entry.Value);
                                    lblElementFromDate.Foreground = ContextView.TitleColor;
                                }
                                break;
                            case Constants.INFPARM_TO_DATE:
                                if (entry.Value.IsEmpty() || !(entry.Value.EqualsIgnoreCase(Constants.REFERENCE_DATE)) || !(entry.Value.EqualsIgnoreCase(Constants.DURATION)))
                                {
                                    lblElementToDate.Foreground = ContextView.TextErrorColor;
                                }
                                DateTime result1;
                                if (DateTimeWrapper.ParseMultiFormat(entry.Value, out result1))
                                {
                                    lblElementToDate.Text = "\"" + result1.ToString("yyyyMMdd") + "\", ";
                                }
                                if (errorToDate.IsVisible)
                                {
                                    if (!errorToDate.Text.ContainsIgnoreCase("replaced"))
                                    {
                                        lblElementToDate.Foreground = ContextView.TextErrorColor;
                                    }
                                    else
                                    {
                                        arrayParam.Add(entry.Value);
                                        lblElementToDate.Foreground = ContextView.TitleColor;
                                    }
                                    
                                }
                                else
                                {
                                    arrayParam.Add(entry.Value);
                                    lblElementToDate.Foreground = ContextView.TitleColor;
                                }
                                break;
                        }
                    }

                    DisplayIsValid();
                    SetDateRangeDefinition(field.FieldId);
                    // The label is rebuilt from ListAdvParameters itself, so the defaults added to
                    // the copy do not show.
                    lblElementAdvParameters.Text = DisplayAdvancedParameters(ListAdvParameters);
                }
            }
            catch (Exception ex)
            {
                Log.Error("DisplayResult", ex);
                ServerService.sendCrashReport(ex);
            }
        }

        private void SetDateRangeDefinition(string fieldId)
        {
            // Builds the sentence 'The <field> values will be retrieved from <from> to <to>' from
            // the main date parameters. In rebase mode the field name is the current keyword in
            // _customField.
            var myField = FieldManager.getFieldById(fieldId);
            var fieldName = myField != null ? myField.Name : "field";
            if (btnRebase.IsChecked == true)
            {
                fieldName = _customField;
            }
            var from = string.Empty;
            var to = string.Empty;
            var bSearchFrom = false;
            var bSearchTo = false;


            if (cmbFromDate.Text.IsNotEmpty() && cmbToDate.Text.IsNotEmpty())
            { 
                dateRangeDefinition.Visibility = Visibility.Visible;
                // Both ends start at today. A parsable literal replaces its end, and relative
                // keywords are resolved against these values.
                var dateFrom = DateTime.Today;
                var dateTo = DateTime.Today;
                if (ListMainParameters.ContainsKey(Constants.INFPARM_FROM_DATE) && ListMainParameters.ContainsKey(Constants.INFPARM_TO_DATE))
                {
                    from = ListMainParameters[Constants.INFPARM_FROM_DATE];
                    to = ListMainParameters[Constants.INFPARM_TO_DATE];

                    if (DateTimeWrapper.ParseMultiFormat(from, out DateTime result))
                    {
                        bSearchFrom = true;
                        dateFrom = result;
                    }
                        
                    if (DateTimeWrapper.ParseMultiFormat(to, out DateTime result1))
                    {
                        bSearchTo = true;
                        dateTo = result1;
                    }

                    // A to-value whose keyword analysis lacks REFERENCE_DATE is treated as a
                    // duration counted back from the from-date.
                    var isComposedDuration = !(Functions.analyzeKeyWord(to, null, true).ContainsIgnoreCase(Constants.REFERENCE_DATE));
                    try
                    {
                        if (!bSearchFrom)
                        {
     
                            // Relative keywords CMS, CWS, CYS, YESTERDAY and TODAY are split by
                            // ParseReferenceDate into up to four parts: keyword, operand and two
                            // durations. Parts that are missing stay null. GetComposedDate
                            // evaluates them against dateFrom.
                            if (from.ContainsIgnoreCase("CMS") || from.ContainsIgnoreCase("CWS") || from.ContainsIgnoreCase("CYS") || from.ContainsIgnoreCase("YESTERDAY") || from.ContainsIgnoreCase("TODAY"))
                            {
                                var composedDateTable = Constants.ParseReferenceDate(from);
                                var keyWord = string.Empty;
                                string operand1 = null;
                                string dur1 = null;
                                string dur2 = null;

                                if (composedDateTable != null)
                                {
                                    var myCount = composedDateTable.Count;

                                    if (myCount > 0)
                                    {
                                        keyWord = composedDateTable[0];
                                    }

                                     if (myCount > 1)
                                    {
                                        operand1 = composedDateTable[1];
                                    }

                                     if (myCount > 2)
                                    {
                                        dur1 = composedDateTable[2];
                                    }

                                     if (myCount > 3)
                                    {
                                        dur2 = composedDateTable[3];
                                    }


                                    from = ViewController.GetComposedDate(keyWord, dateFrom, operand1, dur1, dur2);
                                    if (DateTimeWrapper.ParseMultiFormat(from, out DateTime composedResult))
                                    {
                                        bSearchFrom = true;
                                        dateFrom = composedResult;
                                    }
                                }
                                else
                                {
                                    // An unparsable keyword clears the from-value. The sentence
                                    // then shows only the to-side.
                                    from = string.Empty;
                                }
                            }
                        }

                        if (!bSearchTo)
                        {
                            // For a duration, ParseComposedDuration gives a value and a period.
                            // The end date becomes the from-date, and the start is computed back
                            // from it by GetYearFromComposedDuration. For example, a from-date of
                            // 31/12/2023 with two years ends the sentence at 31/12/2023 and begins
                            // it at the computed start.
                            if (isComposedDuration)
                            {
                                var compositeDurationTable = Constants.ParseComposedDuration(to);
                                if (compositeDurationTable != null)
                                {
                                    var val1 = compositeDurationTable[0];
                                    var per1 = compositeDurationTable[1];
                                    dateTo = dateFrom;
                                    bSearchFrom = false;
                                    bSearchTo = true;

                                    from = ViewController.GetYearFromComposedDuration(val1, per1, dateFrom, bSearchTo);
                                }
                            }
                            else if (to.ContainsIgnoreCase("CMS") || to.ContainsIgnoreCase("CWS") || to.ContainsIgnoreCase("CYS") || to.ContainsIgnoreCase("YESTERDAY") || to.ContainsIgnoreCase("TODAY"))
                            {
                                // The to-side keyword is resolved the same way as the from-side,
                                // but against dateTo. The result is used as returned, without
                                // parsing it back into a date.
                                var composedDateTable = Constants.ParseReferenceDate(to);
                                var keyWord = string.Empty;
                                string operand1 = null;
                                string dur1 = null;
                                string dur2 = null;

                                if (composedDateTable != null)
                                {
                                    var myCount = composedDateTable.Count;
                                    if (myCount > 0)
                                    {
                                        keyWord = composedDateTable[0];
                                    }
                                    
                                    if (myCount > 1)
                                    {
                                        operand1 = composedDateTable[1];
                                    }
                                    
                                    if (myCount > 2)
                                    {
                                        dur1 = composedDateTable[2];
                                    }

                                    if (myCount > 3)
                                    {
                                        dur2 = composedDateTable[3];
                                    }


                                    to = ViewController.GetComposedDate(keyWord, dateTo, operand1, dur1, dur2);
                                }
                            }
                        }

                        // Resolved dates are printed with ToShortDateString, so the sentence
                        // follows the current culture's short date pattern.
                        from = bSearchFrom ? dateFrom.ToShortDateString() : from;
                        to = bSearchTo ? dateTo.ToShortDateString() : to;
                    }
                    catch (Exception ex)
                    {
                        Log.Error("SetDateRangeDefinition", ex);
                    }

                }
            }

            // When both ends are empty there is nothing to describe, and the pane is hidden.
            var definition = (String.IsNullOrEmpty(from) && String.IsNullOrEmpty(to)) ? String.Empty : "The " + fieldName + " values will be retrieved from " + from + " to " + to;

            rangeDetails.Text = definition;

            if (String.IsNullOrEmpty(definition))
            {
                dateRangeDefinition.Visibility = Visibility.Collapsed;
            }
        }

        private string GetNumberFormat(string format, int nbDecimals)
        {
            // Appends one '0' per decimal; for example, ("0.", 2) gives "0.00". A zero or negative
            // count returns the format unchanged.
            for (int i = 0; i < nbDecimals; i++)
            {
                format += "0";
            }

            return format;
        }

        private void DisplayResultErrorParamater(string result)
        {
            // Styles resultDetails by prefix. Texts without '#Err' get Calibri, and those not
            // starting '#N/A' also get the result colour; '#N/A' uses Calibri Light. Both
            // non-error cases highlight the to-date border.
            if (!result.StartsWith("#Err"))
            {
                if (!result.StartsWith("#N/A"))
                {
                    resultDetails.Foreground = ContextView.ResultColor;
                    resultDetails.SetValue(TextBlock.FontFamilyProperty, new FontFamily("Calibri"));
                }
                else
                {
                    resultDetails.SetValue(TextBlock.FontFamilyProperty, new FontFamily("Calibri Light"));
                }
                borderToDate.BorderBrush = ContextView.SelectedBorderColor;
            }
            else
            {
                resultDetails.Foreground = ContextView.TextErrorColor;
                resultDetails.SetValue(TextBlock.FontFamilyProperty, new FontFamily("Calibri Light"));
                // For '#Err' texts, the first parameter named in the text is marked, checked in
                // the order company, field, from-date, to-date. Only that one is passed to
                // myPanel.setResultError.
                if (result.ContainsIgnoreCase("company"))
                {
                    lblElementCompany.Foreground = ContextView.TextErrorColor;
                    myPanel.setResultError((Constants.INFPARM_COMPANY));
                }
                else if (result.ContainsIgnoreCase(Constants.INFPARM_FIELD))
                {
                    lblElementField.Foreground = ContextView.TextErrorColor;
                    myPanel.setResultError((Constants.INFPARM_FIELD));
                }
                else if (result.ContainsIgnoreCase(Constants.INFPARM_FROM_DATE))
                {
                    lblElementFromDate.Foreground = ContextView.TextErrorColor;
                    borderFromDate.BorderBrush = ContextView.TextErrorColor;
                    myPanel.setResultError((Constants.INFPARM_FROM_DATE));
                }
                else if (result.ContainsIgnoreCase(Constants.INFPARM_TO_DATE))
                {
                    lblElementToDate.Foreground = ContextView.TextErrorColor;
                    borderToDate.BorderBrush = ContextView.TextErrorColor;
                    myPanel.setResultError((Constants.INFPARM_TO_DATE));
                }
            }
        }

        private void AddToListParameters(string parameter, string text, SortedDictionary<string, string> listParameters, Boolean isDisplayResultOk = true)
        {
            // Inserts the key or overwrites it, so the last write wins.
            if (listParameters.ContainsKey(parameter))
            {
                listParameters[parameter] = text;
            }
            else
            {
                listParameters.Add(parameter, text);
            }

            // SortedDictionary does not override Equals, so this is a reference check. Only the
            // two panel maps update _validators; the copies made in DisplayResult never do.
            if (listParameters.Equals(ListMainParameters) || listParameters.Equals(ListAdvParameters))
            {
                SetValidators(new Dictionary<string, bool>
                {
                    { parameter, isDisplayResultOk }
                });
            }
        }

        private void RemoveFromListParameters(string parameter, SortedDictionary<string, string> listParameters, Boolean isDisplayResultOk = false)
        {
            // Removing an absent key changes nothing in the map, but the validator is still
            // written, as false unless the caller passes true.
            if (listParameters.ContainsKey(parameter))
            {
                listParameters.Remove(parameter);
            }

            if (listParameters.Equals(ListMainParameters) || listParameters.Equals(ListAdvParameters))
            {
                // Set validator off to block displaying Result on 'lost focus'
                SetValidators(new Dictionary<string, bool>
                {
                    { parameter, isDisplayResultOk }
                });
            }
        }

        private string DisplayAdvancedParameters(SortedDictionary<string, string> listParameters)
        {
            if (listParameters.Count > 0)
            {
                // Serialises the map and swaps double quotes for single. For example, one entry
                // gives {'<key>':'<value>'}, with keys in the map's sorted order. An empty map
                // gives an empty string.
                return JsonConvert.SerializeObject(listParameters).Replace("\"", "'");
            }
            else
            {
                return string.Empty;
            }
        }

        private void FillAdvancedParam(Dictionary<string, object> advParameters, Boolean fullMode = false)
        {
            var isDisplayAdvParameters = false;

            // Three source short codes are replaced by their display names before being stored.
            // Any other source text is only placed in the combo.
            if (advParameters.ContainsKey(Constants.SOURCE))
            {
                cmbSource.Text = advParameters[Constants.SOURCE].ToString().Trim();
                if (cmbSource.Text.EqualsIgnoreCase("INQ"))
                {
                    AddToListParameters(Constants.SOURCE, "Lantetix", ListAdvParameters, false);
                    cmbSource.Text = "Lantetix";
                }
                else if (cmbSource.Text.EqualsIgnoreCase("SNP"))
                {
                    AddToListParameters(Constants.SOURCE, "S&P", ListAdvParameters, false);
                    cmbSource.Text = "S&P";
                    
                }
                else if (cmbSource.Text.EqualsIgnoreCase("MRS"))
                {
                    AddToListParameters(Constants.SOURCE, "MorningStar", ListAdvParameters, false);
                    cmbSource.Text = "MorningStar";
                }
                isDisplayAdvParameters = true;
            }

            if (advParameters.ContainsKey(Constants.ADJUSTMENT))
            {
                AddToListParameters(Constants.ADJUSTMENT, advParameters[Constants.ADJUSTMENT].ToString().Trim(), ListAdvParameters, false);
                cmbAdjustment.Text = ListAdvParameters[Constants.ADJUSTMENT];
                isDisplayAdvParameters = true;
            }

            // A currency is applied only when non-empty, so an empty currency in the argument
            // leaves the combo as it was.
            if (advParameters.ContainsKey(Constants.CURRENCY) && advParameters[Constants.CURRENCY].ToString().IsNotEmpty())
            {
                var value = advParameters[Constants.CURRENCY].ToString().Trim();
                AddToListParameters(Constants.CURRENCY, value, ListAdvParameters, false);
                cmbCurrency.Text = value;
                isDisplayAdvParameters = true;
            }

            if (advParameters.ContainsKey(Constants.SCALEFACTOR) && advParameters[Constants.SCALEFACTOR].ToString().IsNotEmpty())
            {
                // The scale factor is first matched to a combo item. If nothing is selected, the
                // raw value is stored with its validator true and the preview refreshed; otherwise
                // the combo text is stored.
                SetScaleFactorDefault(advParameters[Constants.SCALEFACTOR].ToString().Trim());
                if (cmbScaleFactor.Text.IsEmpty())
                {
                    AddToListParameters(Constants.SCALEFACTOR, advParameters[Constants.SCALEFACTOR].ToString().Trim(), ListAdvParameters);
                    DisplayResult();
                }
                else
                {
                    AddToListParameters(Constants.SCALEFACTOR, cmbScaleFactor.Text, ListAdvParameters);
                }
                isDisplayAdvParameters = true;
            }

            if (advParameters.ContainsKey(Constants.ROUNDINGDECIMALS))
            {
                // Values stored from the formula pass false, so each of these keys keeps its
                // validator false until the user edits that control.
                AddToListParameters(Constants.ROUNDINGDECIMALS, advParameters[Constants.ROUNDINGDECIMALS].ToString().Trim(), ListAdvParameters, false);
                txtRounding.Text = ListAdvParameters[Constants.ROUNDINGDECIMALS];
                isDisplayAdvParameters = true;
            }

            if (advParameters.ContainsKey(Constants.BACKPADDING))
            {
                AddToListParameters(Constants.BACKPADDING, advParameters[Constants.BACKPADDING].ToString().Trim(), ListAdvParameters, false);
                txtBackPadding.Text = ListAdvParameters[Constants.BACKPADDING];
                isDisplayAdvParameters = true;
            }

            if (advParameters.ContainsKey(Constants.FREQUENCY))
            {
                AddToListParameters(Constants.FREQUENCY, advParameters[Constants.FREQUENCY].ToString().Trim(), ListAdvParameters, false);
                cmbFrequency.Text = ListAdvParameters[Constants.FREQUENCY];
                isDisplayAdvParameters = true;
            }

            if (advParameters.ContainsKey(Constants.SORT))
            {
                AddToListParameters(Constants.SORT, advParameters[Constants.SORT].ToString().Trim(), ListAdvParameters, false);
                cmbSort.Text = ListAdvParameters[Constants.SORT];
                isDisplayAdvParameters = true;
            }
            
            if (advParameters.ContainsKey(Constants.ORIENTATION))
            {
                AddToListParameters(Constants.ORIENTATION, advParameters[Constants.ORIENTATION].ToString().Trim(), ListAdvParameters, false);
                cmbOrientation.Text = ListAdvParameters[Constants.ORIENTATION];
                isDisplayAdvParameters = true;
            }
            
            if (advParameters.ContainsKey(Constants.HEADER))
            {
                AddToListParameters(Constants.HEADER, advParameters[Constants.HEADER].ToString().Trim(), ListAdvParameters, false);
                cmbHeader.Text = ListAdvParameters[Constants.HEADER];
                isDisplayAdvParameters = true;
            }
            
            if (advParameters.ContainsKey(Constants.PROPERTY))
            {
                AddToListParameters(Constants.PROPERTY, advParameters[Constants.PROPERTY].ToString().Trim(), ListAdvParameters, false);
                txtProperty.Text = ListAdvParameters[Constants.PROPERTY];
                isDisplayAdvParameters = true;
            }

            // The label is refreshed whenever any key was parsed, even an unrecognised one.
            if (advParameters.Count > 0)
            {
                lblElementAdvParameters.Text = DisplayAdvancedParameters(ListAdvParameters);
            }

            // The section opens only if a recognised key was present. fullMode keeps its controls
            // locked for a reference argument.
            if (isDisplayAdvParameters)
            {
                ShowAdvancedSettings(fullMode);
            }
        }

        private void SetScaleFactorDefault(string factorValue)
        {
            double size;

            // Numbers map exactly: 1 to unit, 1000 to thousands, 1000000 to millions and
            // 1000000000 to billions. Any other number returns without selecting anything. Texts
            // accept a one-letter code or the word, in any case; for example, 'k' selects
            // thousands.
            if (Double.TryParse(factorValue, out size))
            {
                if (size == 1)
                {
                    SetScaleFactor("unit");
                }
                else if (size == 1000)
                {
                    SetScaleFactor("thousands");
                }
                else if (size == 1000000)
                {
                    SetScaleFactor("millions");
                }
                else if (size == 1000000000)
                {
                    SetScaleFactor("billions");
                }
                return;
            }
            else if (factorValue.EqualsIgnoreCase("U") || factorValue.EqualsIgnoreCase("unit"))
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

        private void SetScaleFactor(string factor)
        {
            // The combo's resulting text is stored as the scale-factor parameter with its
            // validator true.
            SetSelectedIndex(cmbScaleFactor, factor);

            AddToListParameters(Constants.SCALEFACTOR, cmbScaleFactor.Text, ListAdvParameters);
        }

        private void SetFormatOutput(string formatOutput)
        {
            SetSelectedIndex(cmbFormatOutput, formatOutput);
        }

        private void SetDefaultValues()
        {
            // Defaults are requested for the INFGETHIST caller. When none come back, the 'Default
            // :' labels keep their previous text.
            var defaults = DefaultValues.getDefaultValues(Constants.CacheItemCaller.INFGETHIST, null);
            if (defaults != null)
            {
                lblCurrency.Text = "Default : " + defaults[Constants.CURRENCY];
                lblScaleFactor.Text = "Default : " + defaults[Constants.SCALEFACTOR];
                lblRounding.Text = "Default : " + defaults[Constants.ROUNDINGDECIMALS];
                lblBackPadding.Text = "Default : " + defaults[Constants.BACKPADDING];
                lblSource.Text = "Default : " + defaults[Constants.SOURCE];
                lblFrequency.Text = "Default : " + defaults[Constants.FREQUENCY];
                lblAdjustment.Text = "Default : " + defaults[Constants.ADJUSTMENT];
                lblSort.Text = "Default : " + defaults[Constants.SORT];
                lblOrientation.Text = "Default : " + defaults[Constants.ORIENTATION];
                lblHeader.Text = "Default : " + defaults[Constants.HEADER];
            }
        }

        private void SetSelectedIndex(ComboBox comboBox, string selectedValue)
        {
            // Items are matched case-insensitively against a ComboBoxItem's content, or against
            // ToString for data items. The first match wins, and no match leaves the index at -1.
            comboBox.SelectedIndex = -1;
            foreach (var item in comboBox.Items)
            {
                var comboBoxItem = item as ComboBoxItem;
                if ((comboBoxItem == null ? item.ToString() : comboBoxItem.Content.ToString()).EqualsIgnoreCase(selectedValue))
                {
                    comboBox.SelectedIndex = comboBox.Items.IndexOf(item);
                    return;
                }
            }
        }

        private void SetCellAddress(string cellName)
        {
            // Apply CellAddress to textbox
            txtCellAddress.Text = cellName;
            // Ribbon callback. The picked address goes into the overlay box and into the active
            // input as a reference built by GetValidCellAdress, which yields an empty string for
            // an invalid address. For the field combo, the field handler is run directly
            // afterwards.
            var control = myPanel.getActiveControl();
            if (control == null) return;

            var combo = control as ComboBox;
            if (combo != null)
            {
                combo.SelectedIndex = -1;
                combo.Text = GetValidCellAdress(cellName);
                if (control.Name == cmbField.Name)
                {
                    Field_TextChanged(cmbField, null);
                }
            }
            else
            {
                var txtBox = control as TextBox;
                if (txtBox != null)
                {
                    txtBox.Text = GetValidCellAdress(cellName);
                }
            }
        }

        private static async Task<IEnumerable<ListCompanyViewModel>> LoadInstrument(string inputText, CancellationToken cancellation)
        {
            // Company results come from the async lookup and index matches from the in-memory
            // table. They are concatenated only when both exist, so index matches are dropped when
            // the company search returns null.
            var companyInstruments = (await SearchCompanies(inputText, cancellation));
            var indexInstruments = SearchIndex(inputText);

            if (indexInstruments != null && companyInstruments != null)
            {
                return companyInstruments.Concat(indexInstruments);
            }

            return companyInstruments;
        }

        internal static async Task<IEnumerable<ListCompanyViewModel>> SearchCompanies(string inputText, CancellationToken cancellation)
        {

            // Passes the cancellation token and the arguments false and 20 to the lookup. Each
            // result is mapped to a view model tagged COMPANY. A null response gives null rather
            // than an empty sequence. Select is lazy, so the mapping runs when the caller
            // enumerates it.
            var data = await CompanyLookUp.lookupItems(inputText, cancellation, false, 20);
            if (data == null) return null;
            else return data.results.Select(item =>
               new ListCompanyViewModel
               {
                   Name = item.name,
                   Code = item.id,
                   Country = item.country_code,
                   InstrumentType = Enum.GetName(typeof(Constants.InstrumentType), Constants.InstrumentType.COMPANY)
               });
        }

        internal static IEnumerable<ListCompanyViewModel> SearchIndex(string inputText)
        {
            var listCat = new List<Instrument>();

            var allIndexes = FunctionsAddin._indexes;
            if (allIndexes != null)
            {
                foreach (KeyValuePair<String, Index> index in allIndexes)
                {
                    try
                    {
                        // Prefix match of index keys against the upper-cased input; for example,
                        // 'ab' matches keys starting with 'AB'. A key that is not upper-case is
                        // never matched. A failure on one entry is logged and reported, and the
                        // scan goes on.
                        if (index.Key.StartsWith(inputText.ToUpper()))
                        {
                            // Only name, id and country are filled, and the remaining positional
                            // arguments are empty strings. The INDEX type tag lets the view model
                            // show the instrument kind.
                            var instrument = new Instrument(index.Value.IndexName, index.Value.IndexId, index.Value.IndexCountry, "", "", "", "", "", "", "", "", "", "", (int)Constants.InstrumentType.INDEX);
                            listCat.Add(instrument);
                        }
                    }
                    catch (Exception ex)
                    {
                        Log.Error("SearchIndex", ex);
                        ServerService.sendCrashReport(ex);
                    }
                }

                if (listCat.Count > 0)
                {
                    return listCat.Select(ind =>
                        new ListCompanyViewModel
                        {
                            Name = ind.Name,
                            Code = ind.Code,
                            Country = ind.Country,
                            InstrumentType = Enum.GetName(typeof(Constants.InstrumentType), ind.InstrumentType)
                        });
                }
            }

            // Returns null, not an empty sequence, when nothing matches or the index table is
            // absent. Callers check for null before using the result.
            return null;
        }

        private void GenerateFormula()
        {
            try
            {
                // ReadyToCalcule focuses the first required input that is empty and stops. Its
                // return still passes through finally, so the cursor is reset even when it was
                // never changed.
                if (!ReadyToCalcule()) return;
                myPanel.RefreshPanel();
                Mouse.OverrideCursor = Cursors.Wait;

                var resultValidation = ValidateParameters();
                if (resultValidation.IsValid)
                {
                    // FIELD
                    var myField = cmbField.SelectedItem as Field;

                    var strFromDate = string.Empty;
                    var strToDate = string.Empty;
                    var fromDate = cmbFromDate.Text.Trim();
                    // A reference date goes through GetReferenceValue. Otherwise a selected item
                    // contributes its Period Id and free text is used as typed. A parsable result
                    // is rewritten as yyyyMMdd and quoted; for example, a value parsed as 31
                    // December 2023 becomes "20231231".
                    if (fromDate.StartsWith(Constants.EQUALS_OP))
                    {
                        strFromDate = GetReferenceValue(fromDate);
                    }
                    else
                    {
                        if (cmbFromDate.SelectedIndex >= 0)
                        {
                            strFromDate = ((MiriNia.Model.Period)cmbFromDate.SelectedItem).Id;
                        }
                        else
                        {
                            strFromDate = fromDate;
                        }

                        if (DateTimeWrapper.ParseMultiFormat(strFromDate, out DateTime result))
                        {
                            strFromDate = result.ToString("yyyyMMdd");
                        }
                        strFromDate = "\"" + strFromDate + "\"";
                        
                    }

                    var toDate = cmbToDate.Text.Trim();
                    if (toDate.StartsWith(Constants.EQUALS_OP))
                    {
                        strToDate = GetReferenceValue(toDate);
                    }
                    else
                    {
                        if (cmbToDate.SelectedIndex >= 0)
                        {
                            strToDate = ((MiriNia.Model.Period)cmbToDate.SelectedItem).Id;
                        }
                        else
                        {
                            strToDate = toDate;
                        }
                        if (DateTimeWrapper.ParseMultiFormat(strToDate, out DateTime result))
                        {
                            strToDate = result.ToString("yyyyMMdd");
                        }
                        strToDate = "\"" + strToDate + "\"";
                    }

                    
                    // A literal company uses the stored code in quotes. For a reference, the
                    // assignment inside the conditional also stores the resolved value back into
                    // _companyCode.
                    var strCompanyCode = !txtCompanyName.Text.StartsWith(Constants.EQUALS_OP) ? "\"" + _companyCode + "\"" : _companyCode = GetReferenceValue(txtCompanyName.Text);

                    // A referenced field goes through GetReferenceValue; otherwise the selected
                    // Field's id is quoted.
                    var strField = cmbField.Text.StartsWith(Constants.EQUALS_OP) ? GetReferenceValue(cmbField.Text) : "\"" + myField.FieldId + "\"" ;

                    var strFieldTransform = string.Empty; 
                    if ((cmbField.Text.StartsWith(Constants.EQUALS_OP) && strField.EqualsIgnoreCase(cmbField.Text.Substring(1))))
                    {
                        strFieldTransform = FunctionsAddin.XLapp.Range[strField].Text.Trim();
                    }

                    // When the referenced cell's text equals the current keyword, the reference is
                    // kept. Otherwise the quoted _customField replaces the field argument. For
                    // example, a keyword '#REBASE(PX,3months)' becomes "#REBASE(PX,3months)".
                    var finalfieldValue = strFieldTransform.EqualsIgnoreCase(_customField) ? strField : "\"" + _customField + "\"";

                    // Construct Function based on retained parameters   
                    if (finalfieldValue.IsNotEmpty())
                    {
                        strField = finalfieldValue;
                    }
                        
                    SetFormula(myField, strFromDate, strToDate, strCompanyCode, strField);

                    // The pane closes only after a formula was written and no exception was
                    // thrown.
                    Ribbon.CloseTaskPane();
                }
            }
            catch (Exception ex)
            {
                Log.Error("GenerateFormula", ex);
                ServerService.sendCrashReport(ex);
            }
            finally
            {
                Mouse.OverrideCursor = null;
            }
        }

        private void SetFormula(Field field, string fromDate, string toDate, string companyCode, string fieldId)
        {
            var transpose = false;
            var header = false;
            format = "string";
            // Format index 0 writes one INFGETHIST formula into the active cell, with the advanced
            // argument from GetAdvancedParameter. The other indexes write a table through
            // SetTableInfGetHist.
            if (cmbFormatOutput.SelectedIndex == 0)
            {
                FunctionsAddin.SetFormulaInfGet("=INFGETHIST(" + companyCode + "," + fieldId + "," + fromDate + "," + toDate + "," + GetAdvancedParameter(field) + ")", format, fromMatrix);
                return;
            }
            // Index 1 gives a plain table, 2 adds a header, 3 transposes, and 4 transposes with a
            // header. For example, index 3 leaves transpose true and header false.
            if (cmbFormatOutput.SelectedIndex == 2)
            {
                header = true;
            }
            else if (cmbFormatOutput.SelectedIndex > 2)
            {
                transpose = true;
                header = false;

                if (cmbFormatOutput.SelectedIndex == 4)
                {
                    header = true;
                }
            }
            // Orientation follows header, Horizontal when a header is requested, and Header falls
            // back to 'Dates' when nothing is selected. GetMapAdvancedParameters reads these
            // controls for the table call.
            cmbOrientation.Text = header ? "Horizontal" : "Vertical";
            cmbHeader.Text = cmbHeader.SelectedIndex != -1 ? cmbHeader.Text : "Dates";

            if (_refAdvancedParam.IsNotEmpty())
            {
                var newparam = DisplayAdvancedParameters(ListAdvParameters);
                // Current advanced values are merged into the referenced JSON. The merged text is
                // sent back through ParseAdvancedParam with the EQUALS_OP prefix, which also
                // stores it in _refAdvancedParam and locks the advanced controls.
                _refAdvancedParam = JsonWrapper.MergeJson(_refAdvancedParam, newparam);
                FunctionsAddin.SetTableInfGetHist(companyCode, fieldId, fromDate, toDate, ParseAdvancedParam(Constants.EQUALS_OP + _refAdvancedParam), transpose, header, fromMatrix);
            }
            else
            {
                FunctionsAddin.SetTableInfGetHist(companyCode, fieldId, fromDate, toDate, GetMapAdvancedParameters(), transpose, header, fromMatrix);
            }
        }

        private string GetReferenceValue(string input)
        {
            // Table outputs read the referenced cell's text, or an empty string when it cannot be
            // read. The simple function keeps the reference itself, minus its first character,
            // inside the formula.
            if (cmbFormatOutput.SelectedIndex > 0)
            {
                return FunctionsAddin.GetTextFromCellAdress(input) ?? "";
            }
            else
            {
                return input.Substring(1);
            }
        }

        private ResultValidation ValidateParameters()
        {
            // VALIDATE PARAMETERS
            var resultValidation = new ResultValidation();

            // A literal company is invalid when its code is neither an instrument code nor an
            // index; this check is skipped while onLoad. A reference is invalid when it spans
            // several cells, which is detected by a ':'.
            if (!txtCompanyName.Text.StartsWith(Constants.EQUALS_OP) && !Instrument.IsValidCode(_companyCode) && !IndexManager.isValidIndex(_companyCode) && !onLoad)
            {
                resultValidation.IsValid = false;
                resultValidation.Text += " - Company";
                errorCompany.Text = "Missing or invalid Company";
                txtCompanyName.SetError(true);
            }
            else if (txtCompanyName.Text.StartsWith(Constants.EQUALS_OP) && txtCompanyName.Text.ContainsIgnoreCase(":"))
            {
                resultValidation.IsValid = false;
                resultValidation.Text += " - Company";
                errorCompany.Text = "Missing or invalid Company";
                txtCompanyName.SetError(true);
            }
            else
            {
                txtCompanyName.SetError(false);
            }

            Field myField;
            if (!cmbField.Text.StartsWith(Constants.EQUALS_OP))
            {
                // A literal field comes from the selected item, or is looked up by the typed text;
                // a reference is looked up by its text.
                myField = cmbField.SelectedIndex != -1 ? cmbField.SelectedItem as Field : FieldManager.GetField(cmbField.Text.Trim());
            }
            else
            {
                myField = FieldManager.GetField(cmbField.Text.Trim());
            }

            // Only fields whose Type is TIMESERIE pass. While onLoad, a missing field is tolerated
            // and Text is made non-null.
            if (myField == null || myField.FieldId.IsEmpty() || myField.Type.EqualsIgnoreCase("TIMESERIE") == false)
            {
                if (!onLoad)
                {
                    resultValidation.IsValid = false;
                    resultValidation.Text += " - Field";
                    errorField.Text = "Missing or invalid Field";
                    cmbField.SetError(true);
                }
                else
                {
                    resultValidation.IsValid = true;
                    resultValidation.Text = resultValidation.Text ?? "";
                }
            }
            else if (cmbFromDate.Text.IsEmpty() || cmbToDate.Text.IsEmpty())
            {
                if (cmbFromDate.Text.IsEmpty())
                {
                    resultValidation.IsValid = false;
                    resultValidation.Text += " - " + Constants.INFPARM_FROM_DATE;
                    errorFromDate.Text = "The field '" + myField.FieldId + "' requires the date parameter";
                }
                else
                {
                    resultValidation.IsValid = false;
                    resultValidation.Text += " - " + Constants.INFPARM_TO_DATE;
                    errorToDate.Text = btnRebase.IsChecked == true ? "The field '" + myField.FieldId + "' requires the duration parameter" : "The field '" + myField.FieldId + "' requires the date or duration parameter";
                }
            }
            else
            {
                var fromValue = string.Empty;
                var toValue = string.Empty;

                if (!cmbFromDate.Text.StartsWith(Constants.EQUALS_OP))
                {
                    fromValue = cmbFromDate.Text;
                }
                else if (cmbFromDate.Text.StartsWith(Constants.EQUALS_OP))
                {
                    fromValue = FunctionsAddin.GetTextFromCellFormula(cmbFromDate.Text);
                }
                // isValidPeriod mutates and returns the same ResultValidation instance, so errors
                // from the from-date and the to-date accumulate in one Text. Each combo is flagged
                // only when the accumulated text names its own parameter.
                resultValidation = isValidPeriod(fromValue, myField.FieldId, resultValidation, true).First().Value;
                cmbFromDate.SetError(!resultValidation.IsValid && resultValidation.Text.ContainsIgnoreCase(Constants.INFPARM_FROM_DATE));

                if (!cmbToDate.Text.StartsWith(Constants.EQUALS_OP))
                {
                    toValue = cmbToDate.Text;
                }
                else if (cmbToDate.Text.StartsWith(Constants.EQUALS_OP))
                {
                    toValue = FunctionsAddin.GetTextFromCellFormula(cmbToDate.Text);
                }
                resultValidation = isValidPeriod(toValue, myField.FieldId, resultValidation).First().Value;
                cmbToDate.SetError(!resultValidation.IsValid && resultValidation.Text.ContainsIgnoreCase(Constants.INFPARM_TO_DATE));


                // A visible detail error on the to-date keeps it flagged whatever the check
                // returned.
                if (errorDetailToDate.IsVisible)
                {
                    cmbToDate.SetError(true);
                }
            }
            // A final pass flags the first date parameter named in the text.
            if (resultValidation.Text.IsNotEmpty())
            {
                if (resultValidation.Text.ContainsIgnoreCase(Constants.INFPARM_FROM_DATE))
                {
                    cmbFromDate.SetError(!resultValidation.IsValid);
                }
                else if (resultValidation.Text.ContainsIgnoreCase(Constants.INFPARM_TO_DATE))
                {
                    cmbToDate.SetError(!resultValidation.IsValid);
                }
            }

            return resultValidation;
        }

        internal Dictionary<string, ResultValidation> isValidPeriod(string dateValue, string fieldId, ResultValidation result, bool fromDate = false)
        {
            var isReferenceDate = false;
            var cmbPeriod = fromDate ? cmbFromDate : cmbToDate;
            // In rebase mode the to-date must be a duration; a reference date there is rejected.
            var isDurationParam = cmbPeriod.Name.Equals(cmbToDate.Name) ? (btnRebase.IsChecked == true) : false;
            var lblElement = fromDate ? lblElementFromDate : lblElementToDate;
            var error     = fromDate ? errorFromDate : errorToDate;
            var dateTitle = fromDate ? fromDateTitle : toDateTitle;
            var paramName = fromDate ? Constants.INFPARM_FROM_DATE : Constants.INFPARM_TO_DATE;
            dateValue = dateValue != null ? dateValue.Trim() : string.Empty;
            Dictionary<string, ResultValidation> detailsDate = new Dictionary<string, ResultValidation>();
            Field myField = FieldManager.GetField(fieldId != null ? fieldId.Trim() : null);
            
            // Slashes become dots before keyword analysis. The value is re-read from the combo
            // text, so '31/12/2023' becomes '31.12.2023'.
            if(dateValue.Contains("/"))
            {
                dateValue = cmbPeriod.Text.ToString().Replace("/", ".").Trim();
            }

            // A reference longer than two characters is replaced by the cell's text, with dots for
            // slashes, or by GetTextFromCellFormula when the cell text has no slash.
            if (dateValue.StartsWith(Constants.EQUALS_OP) && dateValue.Length > 2)
            {
                var cellText = FunctionsAddin.GetTextFromCellAdress(cmbPeriod.Text);

                if (cellText != null && cellText.Contains("/"))
                {
                    dateValue = cellText.Replace("/", ".").Trim();
                }
                else
                {
                    dateValue = FunctionsAddin.GetTextFromCellFormula(cmbPeriod.Text);
                }
            }

            // analyzeKeyWord returns JSON text. A DURATION entry counts only for the to-date. A
            // REFERENCE_DATE entry counts, and supplies the value, except for a to-date in rebase
            // mode, where it marks the value invalid even after a duration was found.
            var analyzedValue = Functions.analyzeKeyWord(dateValue, null, true);
            
            if (analyzedValue != null)
            {
                if ((analyzedValue.Contains(Constants.REFERENCE_DATE)) ||
                    (analyzedValue.Contains(Constants.DURATION)))
                {
                    JObject dateParse = JObject.Parse(analyzedValue);
                    if (cmbPeriod.Name.Equals(cmbToDate.Name) && dateParse.TryGetValue(Constants.DURATION, out JToken duration))
                    {
                        isReferenceDate = true;
                        dateValue = (string)duration;
                    }
                    if (dateParse.TryGetValue(Constants.REFERENCE_DATE, out JToken refDate))
                    {
                        if (isDurationParam)
                        {
                            isReferenceDate = false;
                        }
                        else
                        {
                            isReferenceDate = true;
                            dateValue = (string)refDate;
                        }                        
                    }
                }
            }

            if (isReferenceDate == false )
            {
                result.IsValid = false;
                result.Text += " - " + paramName;
                // The message names the expected kind: the DURATION constant in rebase mode, or
                // otherwise the title lower-cased with 'reference' removed. For example,
                // 'Reference Date' gives 'date'.
                var periodText = isDurationParam ? (Constants.DURATION) : dateTitle.Text.ToLower().RemoveAll("reference").Trim();
                if (myField != null)
                {
                    error.Text = "The field '" + myField.FieldId + "' requires the " + periodText + " parameter";
                }
            }
            else
            {
                result.Text = result.Text ?? "";
            }

            if (dateValue.IsNotEmpty())
            {
                // The value is stored even when invalid, with the current validator flag for this
                // parameter. _validators must already hold that key, or the Dictionary indexer
                // throws.
                AddToListParameters(paramName, dateValue, ListMainParameters, _validators[paramName]);
                lblElement.Text = "\"" + dateValue + "\", ";
            }
            else
            {
                RemoveFromListParameters(paramName, ListMainParameters);
                lblElement.Text = paramName + ", ";
                dateValue = string.Empty;
            }
            // The returned dictionary always has exactly one entry, keyed by the final value, with
            // the shared result as its value.
            detailsDate.Add(dateValue, result);
            return detailsDate;
        }

        private string GetAdvancedParameter(Field field)
        {
            // A referenced advanced argument is returned as stored, so the formula keeps pointing
            // at the cell.
            if (_refAdvancedParam.IsNotEmpty()) return _refAdvancedParam;

            var strAdvancedParameter = string.Empty;

            // A non-TIMESERIE field with no advanced values gets an empty advanced argument.
            if (field != null && field.Type.EqualsIgnoreCase("TIMESERIE") == false && ListAdvParameters.Count == 0)
            {
                return strAdvancedParameter;
            }

            try
            {
                var advParameters = GetMapAdvancedParameters();
                if (advParameters.Any())
                {
                    // Control values are serialised, quotes swapped to single, and a space added
                    // after every comma, including commas inside values. The whole is then quoted;
                    // for example, two entries give "{'k1':'v1', 'k2':'v2'}".
                    strAdvancedParameter = JsonConvert.SerializeObject(advParameters);
                    strAdvancedParameter = strAdvancedParameter.Replace("\"", "'");
                    strAdvancedParameter = strAdvancedParameter.Replace(",", ", ");
                    strAdvancedParameter = "\"" + strAdvancedParameter + "\"";
                }
            }
            catch (Exception ex)
            {
                Log.Error("GetAdvancedParameter", ex);
                Notifier.ShowError("An error occurred retrieving data from Advanced Parameters.\nCheck the log file!");
                ServerService.sendCrashReport(ex);
            }

            return strAdvancedParameter;
        }

        private Dictionary<string, object> GetMapAdvancedParameters()
        {
            // Reads the controls, not ListAdvParameters. References are resolved to cell text
            // through ExtractValue, non-empty literals are taken as typed, and currency text is
            // converted by transformLocalCurrencies.
            var MapAdvancedParamerer = new Dictionary<string, object>();

            if (cmbFrequency.Text.StartsWith(Constants.EQUALS_OP))
            {
                MapAdvancedParamerer[Constants.FREQUENCY] = ExtractValue(cmbFrequency.Text);
            }
            else if (cmbFrequency.Text.IsNotEmpty())
            {
                MapAdvancedParamerer[Constants.FREQUENCY] = cmbFrequency.Text;
            }

            if (cmbSort.Text.StartsWith(Constants.EQUALS_OP))
            {
                MapAdvancedParamerer[Constants.SORT] = ExtractValue(cmbSort.Text);
            }
            else if (cmbSort.Text.IsNotEmpty())
            {
                MapAdvancedParamerer[Constants.SORT] = cmbSort.Text;
            }

            if (cmbSource.Text.StartsWith(Constants.EQUALS_OP))
            {
                MapAdvancedParamerer[Constants.SOURCE] = ExtractValue(cmbSource.Text);
            }
            else if (cmbSource.Text.IsNotEmpty())
            {
                MapAdvancedParamerer[Constants.SOURCE] = cmbSource.Text;
            }

            if (cmbAdjustment.Text.StartsWith(Constants.EQUALS_OP))
            {
                MapAdvancedParamerer[Constants.ADJUSTMENT] = ExtractValue(cmbAdjustment.Text);
            }
            else if (cmbAdjustment.Text.IsNotEmpty())
            {
                MapAdvancedParamerer[Constants.ADJUSTMENT] = cmbAdjustment.Text;
            }

            if (cmbCurrency.Text.StartsWith(Constants.EQUALS_OP))
            {
                MapAdvancedParamerer[Constants.CURRENCY] = ExtractValue(cmbCurrency.Text);
            }
            else if (cmbCurrency.Text.IsNotEmpty())
            {
                MapAdvancedParamerer[Constants.CURRENCY] = CurrencyItem.transformLocalCurrencies(cmbCurrency.Text, true);
            }

            if (cmbScaleFactor.Text.StartsWith(Constants.EQUALS_OP))
            {
                MapAdvancedParamerer[Constants.SCALEFACTOR] = ExtractValue(cmbScaleFactor.Text);
            }
            else if (cmbScaleFactor.Text.IsNotEmpty())
            {
                MapAdvancedParamerer[Constants.SCALEFACTOR] = cmbScaleFactor.Text;
            }

            if (txtRounding.Text.StartsWith(Constants.EQUALS_OP))
            {
                MapAdvancedParamerer[Constants.ROUNDINGDECIMALS] = ExtractValue(txtRounding.Text);
            }
            else if (txtRounding.Text.IsNotEmpty())
            {
                MapAdvancedParamerer[Constants.ROUNDINGDECIMALS] = txtRounding.Text;
            }

            if (txtBackPadding.Text.StartsWith(Constants.EQUALS_OP))
            {
                MapAdvancedParamerer[Constants.BACKPADDING] = ExtractValue(txtBackPadding.Text);
            }
            else if (txtBackPadding.Text.IsNotEmpty())
            {
                MapAdvancedParamerer[Constants.BACKPADDING] = txtBackPadding.Text;
            }

            if (cmbOrientation.Text.StartsWith(Constants.EQUALS_OP))
            {
                MapAdvancedParamerer[Constants.ORIENTATION] = ExtractValue(cmbOrientation.Text);
            }
            else if (cmbOrientation.Text.IsNotEmpty())
            {
                MapAdvancedParamerer[Constants.ORIENTATION] = cmbOrientation.Text;
            }

            if (cmbHeader.Text.StartsWith(Constants.EQUALS_OP))
            {
                MapAdvancedParamerer[Constants.HEADER] = ExtractValue(cmbHeader.Text);
            }
            else if (cmbHeader.Text.IsNotEmpty())
            {
                MapAdvancedParamerer[Constants.HEADER] = cmbHeader.Text;
            }

            if (txtProperty.Text.StartsWith(Constants.EQUALS_OP))
            {
                MapAdvancedParamerer[Constants.PROPERTY] = ExtractValue(txtProperty.Text);
            }
            else if (txtProperty.Text.IsNotEmpty())
            {
                MapAdvancedParamerer[Constants.PROPERTY] = txtProperty.Text;
            }

            // Rebase with an empty currency box forces a USD currency entry, after conversion by
            // transformLocalCurrencies.
            if (btnRebase.IsChecked == true && cmbCurrency.Text.IsEmpty())
            {
                MapAdvancedParamerer[Constants.CURRENCY] = CurrencyItem.transformLocalCurrencies("USD", true);
            }
            
            return MapAdvancedParamerer;
        }

        private string ExtractValue(string miniFormula)
        {
            // The first character is dropped before the cell is read, and a null result becomes an
            // empty string.
            var strFormula = miniFormula.Substring(1);
            var value = FunctionsAddin.GetTextFromCellFormula(strFormula);

            return value ?? string.Empty;
        }
        /*
         * ADVANCED SETTINGS
         */
        private void ShowAdvancedSettings(Boolean FullMode = false)
        {
            // The arrow switches to the up-pointing shape. FullMode keeps the controls locked for
            // a referenced advanced argument; otherwise they are unlocked.
            openSetting.Points = OPEN_POINTS;
            AdvancedSettings.Visibility = Visibility.Visible;
            if (FullMode)
            {
                DisableAdvancedParameters();
            }
            else
            {
                EnableAdvancedParameters();
            }
        }

        private void HideAdvancedSettings()
        {
            // Collapsing the section also disables its controls, so hidden values cannot receive
            // Tab focus or edits.
            openSetting.Points = CLOSE_POINTS;
            AdvancedSettings.Visibility = Visibility.Collapsed;
            DisableAdvancedParameters();
        }

        /*
         * LINK CELL ADDRESS
         */
        private void GetCellAddress(string cellName)
        {
            // Routes an address to the active input as a normalised reference. When no input is
            // active, the address is treated as the advanced-parameter cell.
            var control = myPanel.getActiveControl();
            if (control != null)
            {
                if (control is ComboBox combo)
                {
                    combo.SelectedIndex = -1;
                    combo.Text = GetValidCellAdress(cellName);
                }
                else if (control is TextBox txtBox)
                {
                    txtBox.Text = GetValidCellAdress(cellName);
                }
            }
            else
            {
                PutCellAdressToAdvancedParam(cellName);
            }
        }

        private void PutCellAdressToAdvancedParam(string cellAddress)
        {
            try
            {
                // A valid range re-parses the advanced parameters from that cell and fills the
                // controls. ParseAdvancedParam locks them, but FillAdvancedParam runs with
                // fullMode false and unlocks them again if any recognised key was found.
                if (Ribbon.IsValidRangeAdress(cellAddress))
                {
                    advReference.Text = cellAddress.RemoveAll(Constants.EQUALS_OP);
                    Dictionary<String, Object> advParameters = ParseAdvancedParam(Constants.EQUALS_OP + advReference.Text);
                    FillAdvancedParam(advParameters);
                }
                else
                {
                    // An invalid address clears the advanced reference. The empty dictionary makes
                    // FillAdvancedParam change nothing else.
                    advReference.Text = string.Empty;
                    _refAdvancedParam = string.Empty;
                    FillAdvancedParam(new Dictionary<string, object>());
                }
            }
            catch (Exception ex)
            {
                Log.Error("PutCellAdressToAdvancedParam", ex);
                Notifier.ShowError("An error occurred while parsing values.\nCheck the log file!");
                ServerService.sendCrashReport(ex);
            }
        }

        private string GetValidCellAdress(string cellName)
        {
            if (Ribbon.IsValidRangeAdress(cellName))
            {
                // Every EQUALS_OP occurrence is removed and one is put back in front, so an
                // address with or without the prefix ends up with exactly one.
                cellName = cellName.Replace(Constants.EQUALS_OP, "");
                return Constants.EQUALS_OP + cellName;
            }
            return "";
        }

        private void ShowSetLinkCell(string txtVal)
        {
            // The overlay opens pre-filled only with a valid address, shown without its EQUALS_OP.
            // Focus goes to its box so typing starts there.
            if (Ribbon.IsValidRangeAdress(txtVal))
            {
                txtCellAddress.Text = txtVal.RemoveAll(Constants.EQUALS_OP);
            }
            else
            {
                txtCellAddress.Text = string.Empty;
            }
            Whole.Visibility = Visibility.Collapsed;
            CellLink.Visibility = Visibility.Visible;
            txtCellAddress.Focus();
        }

        private void CloseSetLinkCell(string cellAddress)
        {
            // The address must be applied while the target input is still active, because the
            // active control is cleared right after.
            GetCellAddress(cellAddress);
            Whole.Visibility = Visibility.Visible;
            CellLink.Visibility = Visibility.Hidden;
            myPanel.SetActiveControl(null);
        }

        private void SetValidators(Dictionary<string, bool> senders = null)
        {
            if (senders == null)
            {
                // Null reloads the full map; otherwise each given key is overwritten or added, and
                // other flags stay as they are.
                _validators = ViewController.GetValidators(fromMatrix);
            }
            else
            {
                foreach (var item in senders)
                    _validators[item.Key] = item.Value;
            }
        }

        private bool DisplayIsValid()
        {
            // True only when no flag is false, so an empty map counts as valid.
            return !_validators.Values.Contains(false);
        }

        private void SetCompanyLinkFocus(bool fromLoad = false)
        {
            // Focus coming from loading does not make the company box the link-cell target.
            if (!fromLoad)
            {
                myPanel.SetActiveControl(txtCompanyName);
            }
        }

        private bool ReadyToCalcule()
        {
            // Moving focus to Apply first lets the edited input's LostFocus handlers, such as the
            // field match and date picker sync, run before these checks.
            btnApply.Focus();

            if (txtCompanyName.Text.IsEmpty())
            {
                txtCompanyName.Focus();
                return false;
            }
            else if (AutoComplete.IsVisible)
            {
                SelectItemCompany();
                return false;
            }
            else if (cmbField.Text.IsEmpty())
            {
                cmbField.Focus();
                return false;
            }

            Field myField = null;
            // A literal field must be a selected list item with an id. A referenced field skips
            // this check and is validated later.
            if (!cmbField.Text.StartsWith(Constants.EQUALS_OP))
            {
                myField = cmbField.SelectedItem as Field;
                if (myField == null || myField.FieldId.IsEmpty())
                {
                    errorField.Text = "Missing Field";
                    cmbField.SetError(true);
                    cmbField.Focus();
                    return false;
                }
            }

            if (cmbFromDate.Text.IsEmpty())
            {
                if (myField != null)
                {
                    errorFromDate.Text = "The field '" + myField.FieldId + "' requires the date parameter";
                }
                else
                {
                    errorFromDate.Text = "Missing the date parameter";
                }
                cmbFromDate.SetError(true);
                cmbFromDate.Focus();
                return false;
            }
            else if (cmbToDate.Text.IsEmpty())
            {
                if (myField != null)
                {
                    errorToDate.Text = "The field '" + myField.FieldId + "' requires the date or duration parameter";
                }
                else
                {
                    errorToDate.Text = "Missing the date or duration parameter";
                }
                cmbToDate.SetError(true);
                cmbToDate.Focus();
                return false;
            }

            return true;
        }

        private bool CloseDropDown()
        {
            // Closes the first open popup in this order and returns true. False means nothing was
            // open, which lets Escape close the pane.
            if (AutoComplete.IsVisible)
            {
                AutoComplete.Visibility = Visibility.Hidden;
                txtCompanyName.Focus();
            }
            else if (CellLink.IsVisible)
            {
                CloseSetLinkCell(null);
            }
            else if (cmbField.IsDropDownOpen)
            {
                cmbField.IsDropDownOpen = false;
            }
            else if (cmbFromDate.IsDropDownOpen)
            {
                cmbFromDate.IsDropDownOpen = false;
            }
            else if (cmbToDate.IsDropDownOpen)
            {
                cmbToDate.IsDropDownOpen = false;
            }
            else if (cmbSource.IsDropDownOpen)
            {
                cmbSource.IsDropDownOpen = false;
            }
            else if (cmbFrequency.IsDropDownOpen)
            {
                cmbFrequency.IsDropDownOpen = false;
            }
            else if (cmbSort.IsDropDownOpen)
            {
                cmbSort.IsDropDownOpen = false;
            }
            else if (cmbAdjustment.IsDropDownOpen)
            {
                cmbAdjustment.IsDropDownOpen = false;
            }
            else if (cmbCurrency.IsDropDownOpen)
            {
                cmbCurrency.IsDropDownOpen = false;
            }
            else if (cmbScaleFactor.IsDropDownOpen)
            {
                cmbScaleFactor.IsDropDownOpen = false;
            }
            else return false;

            return true;
        }

        private static PointCollection GetOpenPoints()
        {
            Point p1 = new Point(0, 7);
            Point p2 = new Point(4, 0);
            Point p3 = new Point(8, 7);
            return new PointCollection { p1, p2, p3 };
        }

        private static PointCollection GetClosePoints()
        {
            Point p1 = new Point(0, 0);
            Point p2 = new Point(4, 7);
            Point p3 = new Point(8, 0);
            return new PointCollection { p1, p2, p3 };
        }

        /*
         *  CTRLS EVENT
         */
        private void MainWindowPreviewKeyDown(object sender, KeyEventArgs e)
        {
            switch (e.Key)
            {
                case Key.Return:
                    {
                        // Return confirms the overlay address when the overlay is open. It cancels
                        // when the active control's name contains 'Cancel', and otherwise
                        // generates the formula.
                        if (CellLink.IsVisible)
                        {
                            CloseSetLinkCell(txtCellAddress.Text);
                        }
                        else
                        {
                            var control = myPanel.getActiveControl();
                            if (control != null && control.Name.ContainsIgnoreCase("Cancel"))
                            {
                                Cancel_Click(sender, null);
                            }
                            else
                            {
                                GenerateFormula();
                            }
                        }
                        break;
                    }
                case Key.Escape:
                    {
                        // Escape first closes an open popup. Only a second Escape with nothing
                        // open closes the pane.
                        if (!CloseDropDown())
                        {
                            myPanel.SetActiveControl(null);
                            myPanel.RefreshPanel(true);
                            Ribbon.CloseTaskPane();
                        }
                        break;
                    }
                case Key.Tab:
                    {
                        // Tab with a highlighted suggestion selects it. Otherwise myPanel moves
                        // focus, and Handled stops WPF's own tab traversal.
                        if (AutoComplete.IsVisible && AutoComplete.SelectedIndex != -1)
                        {
                            SelectItemCompany();
                        }
                        else
                        {
                            if (Keyboard.Modifiers.HasFlag(ModifierKeys.Shift))
                            {
                                myPanel.PreviousControl();
                            }
                            else
                            {
                                myPanel.NextControl(1);
                            }
                        }
                        e.Handled = true;
                        break;
                    }
                default:
                    {
                        // Other keys reach the company box's handler here, because this preview
                        // handler sees them first.
                        if (txtCompanyName.IsFocused)
                        {
                            Company_KeyDown(sender, e);
                        }
                        break;
                    }
            }
        }

        private void Whole_MouseLeftDown(object sender, MouseButtonEventArgs e)
        {
            // Clicking blank space clears the link-cell target.
            myPanel.SetActiveControl(null);
            myPanel.RefreshPanel();
        }
        private void Apply_Click(object sender, RoutedEventArgs e)
        {
            GenerateFormula();
        }

        private void Cancel_Click(object sender, RoutedEventArgs e)
        {
            myPanel.SetActiveControl(null);
            myPanel.RefreshPanel(true);
            Ribbon.CloseTaskPane();
        }

        private void AdSetting_MouseClick(object sender, MouseButtonEventArgs e)
        {
            if (AdvancedSettings.Visibility == Visibility.Visible)
            {
                HideAdvancedSettings();
            }
            else
            {
                ShowAdvancedSettings();
            }
        }

        private void NumberValidationTextBox(object sender, TextCompositionEventArgs e)
        {
            // Rejects any typed chunk that contains a non-digit; for example, '12' passes while
            // '1.5' and '-3' are blocked.
            Regex regex = new Regex("[^0-9]+");
            e.Handled = regex.IsMatch(e.Text);
        }

        private void F4Key(object sender, KeyEventArgs e)
        {
            ComboBox cmb = (ComboBox)sender;
            // Any open dropdown is closed first, so the key does not move through its items.
            if (cmb.IsDropDownOpen)
            {
                cmb.IsDropDownOpen = false;
            }

            if (e.Key.Equals(Key.F4))
            {
                // The first character is dropped before SetFixedIndex and EQUALS_OP is put back.
                // Callers only invoke this when the trimmed text starts with '='.
                var textValue = cmb.Text.Trim().Substring(1);
                cmb.Text = Constants.EQUALS_OP + ExcelWrapper.SetFixedIndex(textValue);
            }
        }

        private void CompanyLinkCell_click(object sender, RoutedEventArgs e)
        {
            // Each link-cell button copies its section title into the overlay, makes its input the
            // target, and opens the overlay pre-filled with that input's text.
            lblParameterRef.Text = lblCompany.Text;
            myPanel.SetActiveControl(txtCompanyName);
            ShowSetLinkCell(txtCompanyName.Text);
        }

        private void FromDateLinkCell_Click(object sender, RoutedEventArgs e)
        {
            lblParameterRef.Text = fromDateTitle.Text;
            myPanel.SetActiveControl(cmbFromDate);
            ShowSetLinkCell(cmbFromDate.Text);
        }

        private void ToDateLinkCell_Click(object sender, RoutedEventArgs e)
        {
            lblParameterRef.Text = toDateTitle.Text;
            myPanel.SetActiveControl(cmbToDate);
            ShowSetLinkCell(cmbToDate.Text);
        }

        private void SetLinkCell_click(object sender, RoutedEventArgs e)
        {
            CloseSetLinkCell(txtCellAddress.Text);
        }

        private void CellLink_MouseDown(object sender, MouseButtonEventArgs e)
        {
            // Used to set focus out of type of textBox
            txtCellAddress.Focus();
        }

        private void AdvParamLinkCell_Click(object sender, RoutedEventArgs e)
        {
            myPanel.RefreshPanel();
            lblParameterRef.Text = lblAdvancedParam.Text;
            // No input is active, so the confirmed address is routed to the advanced-parameter
            // reference.
            myPanel.SetActiveControl(null);
            ShowSetLinkCell(advReference.Text);
        }

        private void Format_GotFocus(object sender, RoutedEventArgs e)
        {
            myPanel.SetActiveControl(cmbFormatOutput);
        }

        private void CreateTable_click(object sender, RoutedEventArgs e)
        {
            // Process.Start with a web address opens it with the shell's default handler.
            Process.Start("https://help.example/excel-add-in/latest/?contentKey=119");
        }

        private void CellAddress_KeyDown(object sender, KeyEventArgs e)
        {
            if (e.Key.Equals(Key.F4))
            {
                // F4 in the overlay box passes the address through SetFixedIndex, as F4Key does
                // for combos.
                txtCellAddress.Text = ExcelWrapper.SetFixedIndex(txtCellAddress.Text);
            }
        }

        private void FieldHelp_click(object sender, RoutedEventArgs e)
        {
            Process.Start("https://help.example/excel-add-in/latest/?contentKey=120");
        }

        private void CustomHelp_click(object sender, RoutedEventArgs e)
        {
            Process.Start("https://help.example/excel-add-in/latest/?contentKey=115");
        }

        private void FromDateHelp_click(object sender, RoutedEventArgs e)
        {
            Process.Start("https://help.example/excel-add-in/latest/?contentKey=120");
        }

        private void ToDateHelp_click(object sender, RoutedEventArgs e)
        {
            Process.Start("https://help.example/excel-add-in/latest/?contentKey=120");
        }

        private void INFGETHISTLinkHelp_click(object sender, RoutedEventArgs e)
        {
            Process.Start("https://help.example/excel-add-in/latest/?contentKey=120");
        }

        private void AdvParamHelp_click(object sender, RoutedEventArgs e)
        {
            Process.Start("https://help.example/excel-add-in/latest/?contentKey=121");
        }

        private void SettingsShortcuct_click(object sender, RoutedEventArgs e)
        {
            XmlCreator.CommandXml("ShowSettings");
        }

        

        private void SetTooltip(object sender, MouseEventArgs e)
        {
            var elem = e.OriginalSource as UIElement;

            if (elem != null)
            {
                var displayName = elem.GetValue(FrameworkElement.NameProperty).ToString();
            }
        }

        private void DisplayTooltip(System.Windows.Controls.Control control, bool display, string companyCode = null)
        {
        }

        private void Company_KeyDown(object sender, KeyEventArgs e)
        {
            if (e.Key == Key.Down && AutoComplete.Visibility == Visibility.Visible)
            {
                // Down moves keyboard focus into the suggestion list, starting at the first item.
                AutoComplete.SelectedIndex = 0;
                AutoComplete.Focus();
            }
            else if (e.Key == Key.Escape)
            {
                AutoComplete.Visibility = Visibility.Hidden;
            }
            else if (e.Key.Equals(Key.F4) && txtCompanyName.Text.Trim().StartsWith(Constants.EQUALS_OP))
            {
                // F4 is activated - avoid reseting fixed value on text changed
                fromF4KeyDown = true;
                // The reference is passed through SetFixedIndex without its first character, and
                // EQUALS_OP is put back.
                var value = ExcelWrapper.SetFixedIndex(txtCompanyName.Text.Trim().Substring(1));

                txtCompanyName.Text = Constants.EQUALS_OP + value;

                fromF4KeyDown = false;
            }
        }

        private void ListCompany_MouseClick(object sender, MouseButtonEventArgs e)
        {
            SelectItemCompany();
        }

        private void SelectItemCompany(ListCompanyViewModel selectedCompany = null)
        {
            try
            {
                // With no item passed and none selected, the company parameter is removed and
                // nothing else changes.
                if (selectedCompany == null && AutoComplete.SelectedItems.Count == 0)
                {
                    RemoveFromListParameters(Constants.INFPARM_COMPANY, ListMainParameters);
                    return;
                }
                txtCompanyName.SetError(false);
                if (selectedCompany == null)
                {
                    selectedCompany = AutoComplete.SelectedItems[0] as ListCompanyViewModel;
                }
                _companyCode = selectedCompany.Code;
                txtCompanyName.Text = selectedCompany.Name;
                txtCompanyCode.Text = "[" + selectedCompany.Code +"]";

                // SetRetrievedCompany stores the code, refreshes the preview and moves focus to
                // the field combo. The list is hidden and validation runs after that.
                SetRetrievedCompany(_companyCode);

                txtCompanyCode.Visibility = Visibility.Visible;
                AutoComplete.Visibility = Visibility.Hidden;

                ValidateParameters();
            }
            catch (Exception ex)
            {
                Log.Error("SelectItemCompany", ex);
                Notifier.ShowError("An error occurred while selecting the company.\nCheck the log file!");
                ServerService.sendCrashReport(ex);
            }
        }

        private async void Company_TextChanged(object sender, KeyEventArgs e)
        {
            // Every change drops the company parameter first. It is re-added only when a
            // suggestion is chosen or a reference resolves.
            txtCompanyCode.Text = string.Empty;

            DisplayTooltip(txtCompanyName, false);

            RemoveFromListParameters(Constants.INFPARM_COMPANY, ListMainParameters);

            lblElementCompany.Text = "company, ";
            txtCompanyName.BorderBrush = ContextView.BorderColor;

            // When the edited formula had a reference and the user now types a literal, the old
            // reference is passed to SetError to flag the replacement.
            if (_refCompany != null && !txtCompanyName.Text.StartsWith(Constants.EQUALS_OP))
            {
                txtCompanyName.SetError(true, _refCompany);
            }

            // Text shorter than two characters hides suggestions and, unless loading, flags the
            // box.
            if (txtCompanyName.Text.Trim().Length < 2)
            {
                AutoComplete.Visibility = Visibility.Hidden;
                if (!onLoad)
                {
                    txtCompanyName.SetError(true);
                }
                myPanel.RefreshControl(txtCompanyName, false);
                return;
            }

            else if (txtCompanyName.Text.StartsWith(Constants.EQUALS_OP) && txtCompanyName.Text.Trim().Length >= 3)
            {
                var lookupStr = string.Empty;

                if (FunctionsAddin.GetTextFromCellAdress(txtCompanyName.Text) != null)
                {
                    lookupStr = FunctionsAddin.GetTextFromCellAdress(txtCompanyName.Text).Trim();
                }

                if (lookupStr.IsNotEmpty())
                {
                    SetRetrievedCompany(lookupStr);
                }
                if (txtCompanyName.Text.StartsWith(Constants.EQUALS_OP) && txtCompanyName.Text.ContainsIgnoreCase(":"))
                {
                    txtCompanyName.SetError(true, null, "#Err 3040 - Multiple cells selection : you can only select one cell [" + txtCompanyName.Text + "]");
                    myPanel.RefreshControl(txtCompanyName, false);

                    return;
                }
                ValidateParameters();
            }

            txtCompanyName.SetError(false, null, "");

            // Text containing '$' skips the instrument search.
            if (!txtCompanyName.Text.ContainsIgnoreCase("$"))
            {
                // A token from a CancellationTokenSource can always be cancelled, so every change
                // cancels the previous lookup and starts a fresh source.
                if (cancellationTokenSource.Token.CanBeCanceled)
                {
                    cancellationTokenSource.Cancel();
                    cancellationTokenSource = new CancellationTokenSource();
                }

                // The await resumes on the UI thread in this WPF event handler, so the
                // Dispatcher.Invoke calls below run immediately.
                var companylist = await LoadInstrument(txtCompanyName.Text.Trim(), cancellationTokenSource.Token);

                txtCompanyName.Dispatcher.Invoke(new Action(() =>
                {
                    if (companylist != null && companylist.Any())
                    {
                        ContextView.Companies = new ObservableCollection<ListCompanyViewModel>(companylist);
                        AutoComplete.ItemsSource = companylist;

                        // Suggestions are placed just below the code label, but only once Panel
                        // has been measured.
                        if (Panel.ActualHeight > 0)
                        {
                            AutoComplete.SetValue(Canvas.TopProperty, (txtCompanyCode.TransformToAncestor(Panel).Transform(new Point(0, 0))).Y + txtCompanyCode.Height);
                        }

                        var nbItemsInCompanylist = companylist.Count();
                        // Text containing ':' with exactly one hit selects that hit automatically.
                        // Otherwise the list is shown and the code label hidden.
                        if (txtCompanyName.Text.Trim().Contains(":") && nbItemsInCompanylist == 1)
                        {
                            SelectItemCompany(companylist.First());
                        }
                        else
                        {
                            AutoComplete.Visibility = Visibility.Visible;
                            txtCompanyCode.Visibility = Visibility.Hidden;
                        }
                    }
                    else
                    {
                        if (AutoComplete.IsVisible)
                        {
                            AutoComplete.Visibility = Visibility.Hidden;
                        }
                        // With no hits, a literal is flagged; a reference is not.
                        if (!txtCompanyName.Text.StartsWith(Constants.EQUALS_OP))
                        {
                            txtCompanyName.SetError(true);
                        }
                    }
                }));
            }
            txtCompanyName.Dispatcher.Invoke(new Action(() =>
            {
                myPanel.RefreshControl(txtCompanyName, false);
            }));
        }

        internal void SetRetrievedCompany(string companyCode)
        {
            // The code is stored with its validator true and shown in the preview.
            AddToListParameters(Constants.INFPARM_COMPANY, companyCode, ListMainParameters);
            lblElementCompany.Text = "\"" + companyCode + "\", ";

            lblElementCompany.Foreground = ContextView.TitleColor;
            paramDetails.Visibility = Visibility.Visible;

            if (Instrument.IsValidCode(companyCode))
            {
                DisplayTooltip(txtCompanyName, true, companyCode);
            }

            DisplayResult();

            // Focus moves to the field combo unless an F4 rewrite is in progress.
            if (!fromF4KeyDown)
            {
                cmbField.Focus();
            }
        }

        private void TxtCompanyName_GotFocus(object sender, RoutedEventArgs e)
        {
            var fromLoad = true;
            // Only focus arriving from the InfTextBox itself, or with the mouse over the code
            // label, makes the company box the link-cell target.
            if (e.OriginalSource.ToString().ContainsIgnoreCase("InfTextBox") || txtCompanyCode.IsMouseOver)
            {
                fromLoad = false;
            }
            SetCompanyLinkFocus(fromLoad);
        }

        private void Field_TextChanged(object sender, TextChangedEventArgs e)
        {
            cmbField.SetError(false);


            DisplayTooltip(cmbField, false);

            var isCustomHidden = false;
            // Empty text clears the selection and restores the full field list. Text starting '--'
            // shows the field error, and a single character clears the field.
            if (cmbField.Text.IsEmpty())
            {
                cmbField.SelectedIndex = -1;
                Field_Display(null);
                ContextView.StartFiels(ViewController.GetFields(true));
                cmbField.ItemsSource = ContextView.FieldSource;
            }
            else if (cmbField.Text.StartsWith("--"))
            {
                errorField.Visibility = Visibility.Visible;
            }
            else if (cmbField.Text.Length <= 1)
            {
                Field_Display(null);
            }
            else if (cmbField.Text.StartsWith(Constants.EQUALS_OP) && cmbField.Text.Trim().Length >= 3)
            {
                var lookupStr = string.Empty;

                if (FunctionsAddin.GetTextFromCellAdress(cmbField.Text) != null)
                {
                    lookupStr = FunctionsAddin.GetTextFromCellAdress(cmbField.Text).Trim();
                }
                // A multi-cell reference is rejected with error 3040, and the field is cleared.
                if (cmbField.Text.StartsWith(Constants.EQUALS_OP) && cmbField.Text.ContainsIgnoreCase(":"))
                {
                    cmbField.SetError(true, null, "#Err 3040 - Multiple cells selection : you can only select one cell [" + cmbField.Text + "]");
                    Field_Display(null);
                    myPanel.RefreshControl(cmbField, false);

                    return;
                }

                var customValue = string.Empty;

                // A cell holding a '#' keyword is shown as a custom field without clearing the
                // rebase controls, and the keyword is passed on.
                if (lookupStr.StartsWith("#"))
                {
                    customValue = lookupStr;
                    isCustomHidden = true;
                }

                Field field = FieldManager.GetField(lookupStr);

                Field_Display(field, isCustomHidden, customValue);
            }
            else
            {
                // For a literal, the selected item wins over a lookup by text. The custom controls
                // are kept when the captured custom field is unchanged.
                Field myField = cmbField.SelectedIndex != -1 ? cmbField.SelectedItem as Field : FieldManager.GetField(cmbField.Text.Trim());

                if (_refCustom.EqualsIgnoreCase(_customField))
                {
                    isCustomHidden = true;
                }
                Field_Display(myField, isCustomHidden);
            }

            cmbField.SetError(true, null, "");
            // When the edited formula's field was a reference, replacing it with a literal flags
            // the old reference, unless the custom keyword is unchanged.
            if (_refField != null && !cmbField.Text.StartsWith(Constants.EQUALS_OP) && !_refCustom.EqualsIgnoreCase(_customField)) cmbField.SetError(true, _refField, null);
            myPanel.RefreshControl(cmbField, false);
        }

        private void Field_Display(Field myField = null, Boolean displayCustom = false, string customField = null)
        {
            // Rebase settings are cleared unless a custom field is being shown.
            if (displayCustom == false)
            {
                ClearCustomField();
            }

            // Clear error
            lblElementField.Foreground = ContextView.TitleColor;
            fieldNotAuthorized = false;

            // An authorised field with an id becomes the field parameter and refreshes, in order:
            // custom controls, keyword, to-date mode, frequency defaults, validation and preview.
            if (myField != null && myField.FieldId.IsNotEmpty() && myField.Authorized == true)
            {
                
                 DisplayTooltip(cmbField, true);
                 paramDetails.Visibility = Visibility.Visible;
                 AddToListParameters(Constants.INFPARM_FIELD, myField.FieldId, ListMainParameters);

                // && binds tighter than ||. Custom settings are restored either during an edit
                // with a captured custom field and displayCustom set, or whenever a custom value
                // is passed.
                if (_refCustom != null && editFormula && displayCustom || customField.IsNotEmpty())
                {
                    SetComboCustoms(customField);
                }
                else
                {
                    EnableCustomsFields();
                }
                SetFieldKeyword();

                SetPeriodTitle();

                SetFrequency(myField);

                ValidateParameters();
                DisplayResult();
            }
            else if (myField != null && myField.Authorized == false)
            {
                // An unauthorised field is not stored. The flag makes DisplayResult show the
                // permission message.
                fieldNotAuthorized = true;
                SetFieldKeyword();
                DisplayResult();
            }
            else
            {
                // Any other case, including null, removes the field parameter and refreshes the
                // rest as above.
                RemoveFromListParameters(Constants.INFPARM_FIELD, ListMainParameters);
                EnableCustomsFields();
                SetFieldKeyword();
                SetPeriodTitle();
                ValidateParameters();
                DisplayResult();
            }
        }

        internal void SetFieldKeyword()
        {
            if (ListMainParameters.ContainsKey(Constants.INFPARM_FIELD))
            {
                var value = ListMainParameters[Constants.INFPARM_FIELD];

                // In rebase mode the keyword wraps the field id and the to-date; for example, id
                // PX with to-date 3months gives '#REBASE(PX,3months)'.
                if (btnRebase.IsChecked == true)
                {
                    value = "#REBASE(" + ListMainParameters[Constants.INFPARM_FIELD];
                    if (ListMainParameters.ContainsKey(Constants.INFPARM_TO_DATE))
                    {
                        value = value + "," + ListMainParameters[Constants.INFPARM_TO_DATE] + ")";
                    }
                }
                lblFieldId.Text = "Keyword: " + value;
                lblElementField.Text = "\"" + value + "\", ";
                // The keyword is stored in _customField, which GenerateFormula uses as the field
                // argument.
                _customField = value;
                lblFieldId.Visibility = Visibility.Visible;
            }
            else
            {
                lblFieldId.Text = string.Empty;
                lblElementField.Text = "field, ";
                lblFieldId.Visibility = Visibility.Collapsed;
            }
        }

        private void Field_GotFocus(object sender, RoutedEventArgs e)
        {
            AutoComplete.Visibility = Visibility.Hidden;
            myPanel.SetActiveControl(cmbField);
        }

        private void Field_LostFocus(object sender, RoutedEventArgs e)
        {
            // Typed text with no selection is matched loosely through Field.Matchs.
            if (cmbField.SelectedIndex < 0 && cmbField.Text.IsNotEmpty())
            {
                SetSelectedFieldItem(cmbField.Text.Trim(), true);
            }
        }

        private void SetSelectedFieldItem(string fieldId, bool matchIndex = false)
        {
            // Exact case-insensitive id match, or Matchs when matchIndex is set; the first hit is
            // selected. The foreach cast requires every item to be a Field.
            foreach (Field field in cmbField.Items)
            {
                bool isOk = matchIndex ? field.Matchs(fieldId) : field.FieldId.EqualsIgnoreCase(fieldId);
                if (isOk)
                {
                    cmbField.SelectedIndex = cmbField.Items.IndexOf(field);
                    return;
                }
            }
        }

        private void CmbField_KeyUp(object sender, KeyEventArgs e)
        {
            // The text is re-evaluated on every key release. Then a reference goes to F4Key, short
            // text or Escape clears the field, and other keys may start a search.
            Field_TextChanged(sender, null);
            if (cmbField.Text.Trim().StartsWith("="))
            {
                F4Key(sender, e);
            }
            else if ((cmbField.Text.Length <= 1) || (e.Key == Key.Escape))
            {
                cmbField.IsDropDownOpen = false;
                Field_Display(null);
                lblElementField.Text = "field, ";
                cmbFromDate.SetError(false);
            }
            else
            {
                Char C = Convert.ToChar(e.Key);
                var oldSearch = cmbField.Text;
                // The search starts for Back, Space, or any key outside the excluded set. That set
                // is control characters, Ctrl, Shift, Escape, and Key values of 140 or above.
                if (e.Key == Key.Back || e.Key == Key.Space || !(char.IsControl(C) || e.Key == Key.LeftCtrl || e.Key == Key.RightCtrl || e.Key == Key.LeftShift || e.Key == Key.RightShift || e.Key == Key.Escape || 140 <= (int)e.Key))
                {
                    // The search text is captured now, so the dropdown shows what was typed when
                    // this search started.
                    Action myDelegate = new Action(() => displayFieldDropdown(oldSearch));
                    var uiDispatcher = Dispatcher;
                    // Only one search thread runs at a time: a previous one is aborted and
                    // replaced. Each thread is also added to FunctionsAddin.listThread.
                    if (FieldSearchThread == null)
                    {
                        FieldSearchThread = new Thread(() => DropdownTask(oldSearch, uiDispatcher, myDelegate));
                        FieldSearchThread.Start();
                        FunctionsAddin.listThread.Add(FieldSearchThread);
                    }
                    else
                    {
                        try
                        {
                            FieldSearchThread.Abort();
                            FieldSearchThread = new Thread(() => DropdownTask(oldSearch, uiDispatcher, myDelegate));
                            FieldSearchThread.Start();
                            FunctionsAddin.listThread.Add(FieldSearchThread);
                        }
                        catch (Exception exc)
                        {
                            Log.Info(exc);
                        }
                    }
                }
            }
        }

        /// <summary>
        ///    Opens the field dropdown on the matching fields and keeps the typed search text
        /// </summary>
        public void displayFieldDropdown(string oldSearch)
        {
            cmbField.ItemsSource = ContextView.FieldSource;

            // Opening the dropdown clears the selection and writes the search text back. The
            // template's PART_EditableTextBox then gets its caret at the end with nothing
            // selected.
            if (!cmbField.IsDropDownOpen)
            {
                cmbField.SelectedIndex = -1;
                cmbField.IsDropDownOpen = true;
                cmbField.Text = oldSearch;
            }

            TextBox myText = (TextBox)cmbField.Template.FindName("PART_EditableTextBox", cmbField);
            myText.SelectionLength = 0;
            myText.SelectionStart = cmbField.Text.Length;
        }

        private void cmbField_SelectionChanged(object sender, SelectionChangedEventArgs e)
        {


            if (cmbField.SelectedIndex != -1)
            {
                // A selection replaces the text with the field id before the field is
                // re-evaluated.
                var myField = cmbField.SelectedItem as Field;
                 
                cmbField.Text = myField.FieldId;
            }

            Field_TextChanged(sender, null);
        }

        public void DropdownTask(String searchText, System.Windows.Threading.Dispatcher dispatcher, Action myDelegate)
        {
            try
            {
                // Runs on the search thread. ContextView is filtered off the UI thread, and Invoke
                // marshals the dropdown refresh back to it. Exceptions, including one raised by an
                // abort, are logged at debug level.
                ContextView.SearchField(searchText);
                dispatcher.Invoke(myDelegate);
            }
            catch (Exception ex)
            {
                Log.Debug("DropdownTask", ex);
            }
        }

        private void FieldLinkCell_click(object sender, RoutedEventArgs e)
        {
            lblParameterRef.Text = lblField.Text;
            myPanel.SetActiveControl(cmbField);
            ShowSetLinkCell(cmbField.Text);
        }

        private void cmbFromDate_TextChanged(object sender, TextChangedEventArgs e)
        {
            // An empty box with the mouse elsewhere only shows the sample hint.
            if (cmbFromDate.Text.IsEmpty() && cmbFromDate.IsMouseOver == false)
            {
                fromDateSample.Visibility = Visibility.Visible;
            }
            else
            {
                // Emptying the box while the mouse is over it removes the from-date and refreshes
                // validation and preview.
                if (cmbFromDate.Text.IsEmpty())
                {
                    RemoveFromListParameters(Constants.INFPARM_FROM_DATE, ListMainParameters);
                    lblElementFromDate.Text = "fromDate, ";
                    cmbFromDate.SetError(false);
                    searchResult.Visibility = Visibility.Collapsed;
                    ValidateParameters();
                    DisplayResult();
                    return;
                }
                else
                {
                    fromDateSample.Visibility = Visibility.Hidden;
                    var result = new ResultValidation();
                    // Non-empty text is validated, and a multi-cell reference is rejected with
                    // error 3040. Then the validator is set true and validation and preview are
                    // refreshed.
                    result = isValidPeriod(cmbFromDate.Text, null, result, true).First().Value;
                    cmbFromDate.SetError(!result.IsValid);

                    if (cmbFromDate.Text.StartsWith(Constants.EQUALS_OP) && cmbFromDate.Text.ContainsIgnoreCase(":"))
                    {
                        cmbFromDate.SetError(true, null, "#Err 3040 - Multiple cells selection : you can only select one cell [" + cmbFromDate.Text + "]");
                        myPanel.RefreshControl(cmbFromDate, false);
                        return;
                    }

                    cmbFromDate.SetError(false, null, string.Empty);

                    SetValidators(new Dictionary<string, bool>
                    {
                        { Constants.INFPARM_FROM_DATE, true }
                    });
                    ValidateParameters();
                    DisplayResult();

                    myPanel.RefreshControl(cmbFromDate, false);

                    if (!result.IsValid)
                    {
                        return;
                    }
                }                
            }

            // Text that differs from the original reference hides the error label. A literal
            // replacing that reference is flagged with the old reference.
            if (cmbFromDate.Text.Equals(_refFromDate) == false)
            {
                errorFromDate.Visibility = Visibility.Hidden;
            }

            if (_refFromDate != null && !cmbFromDate.Text.StartsWith(Constants.EQUALS_OP))
            {
                cmbFromDate.SetError(true, _refFromDate);
            }
        }

        private void FromDate_MouseEnter(object sender, MouseEventArgs e)
        {
            fromDateSample.Visibility = Visibility.Hidden;
        }

        private void FromDate_MouseLeave(object sender, MouseEventArgs e)
        {
            // The sample reappears only when the box is empty and the mouse has really left.
            if (cmbFromDate.Text.IsEmpty() && cmbFromDate.IsMouseOver == false)
            {
                fromDateSample.Visibility = Visibility.Visible;
            }
        }

        private void CmbFromDate_GotFocus(object sender, RoutedEventArgs e)
        {

            myPanel.SetActiveControl(cmbFromDate);
        }

        private void CmbFromDate_LostFocus(object sender, RoutedEventArgs e)
        {
            // Leaving the box syncs the picker when the text parses as a date.
            if (DateTimeWrapper.ParseMultiFormat(cmbFromDate.Text, out DateTime result))
            {
                dpFromDate.SelectedDate = result;
            }
        }

        private void CmbFromDate_KeyUp(object sender, KeyEventArgs e)
        {
            if (cmbFromDate.Text.Trim().StartsWith("="))
            {
                F4Key(sender, e);
            }
        }

        private void datePicker_SelectionChanged(object sender, SelectionChangedEventArgs e)
        {
            var strName = ((System.Windows.Controls.DatePicker)sender).Name;
            // Picker choices are written as culture-dependent short dates into the matching combo,
            // but not while onLoad.
            if (strName.Equals(this.dpFromDate.Name) && !this.onLoad)
            {
                if (this.dpFromDate.SelectedDate.HasValue)
                {
                    cmbFromDate.Text = this.dpFromDate.SelectedDate.Value.ToShortDateString();
                }
            }
            else if (strName.Equals(this.dpToDate.Name) && !this.onLoad)
            {
                if (this.dpToDate.SelectedDate.HasValue)
                {
                    cmbToDate.Text = this.dpToDate.SelectedDate.Value.ToShortDateString();
                }
            }
        }

        private void cmbToDate_TextChanged(object sender, TextChangedEventArgs e)
        {
            if (cmbToDate.Text.IsEmpty() && cmbToDate.IsMouseOver == false)
            {
                toDateSample.Visibility = Visibility.Visible;
            }
            else
            {
                // Same flow as the from-date handler, with SetFieldKeyword added because a rebase
                // keyword embeds the to-date.
                if (cmbToDate.Text.IsEmpty())
                {
                    RemoveFromListParameters(Constants.INFPARM_TO_DATE, ListMainParameters);
                    lblElementToDate.Text = "toDate, ";
                    cmbToDate.SetError(false);
                    searchResult.Visibility = Visibility.Collapsed;
                    ValidateParameters();
                    SetFieldKeyword();
                    DisplayResult();
                    return;
                }
                else
                {
                    toDateSample.Visibility = Visibility.Hidden;
                    var result = new ResultValidation();
                    result = isValidPeriod(cmbToDate.Text, null, result).First().Value;
                    cmbToDate.SetError(!result.IsValid);
                    if (cmbToDate.Text.StartsWith(Constants.EQUALS_OP) && cmbToDate.Text.ContainsIgnoreCase(":"))
                    {
                        cmbToDate.SetError(false, null, "#Err 3040 - Multiple cells selection : you can only select one cell [" + cmbToDate.Text+ "]");
                        myPanel.RefreshControl(cmbToDate, false);

                        return;
                    }

                    cmbToDate.SetError(false, null, "");
                    SetValidators(new Dictionary<string, bool>
                    {
                        { Constants.INFPARM_TO_DATE, true }
                    });
                    SetFieldKeyword();
                    ValidateParameters();
                    DisplayResult();

                    myPanel.RefreshControl(cmbToDate, false);

                    if (!result.IsValid)
                    {
                        return;
                    }
                }                
            }

            // As for the from-date, a literal replacing the original reference is flagged.
            if (cmbToDate.Text.Equals(_refToDate) == false)
            {
                errorToDate.Visibility = Visibility.Hidden;
            }


            if (_refToDate != null && !cmbToDate.Text.StartsWith(Constants.EQUALS_OP))
            {
                cmbToDate.SetError(true, _refToDate);
            }
        }

        private void ToDate_MouseEnter(object sender, MouseEventArgs e)
        {
            toDateSample.Visibility = Visibility.Hidden;
        }

        private void ToDate_MouseLeave(object sender, MouseEventArgs e)
        {
            if (cmbToDate.Text.IsEmpty() && cmbToDate.IsMouseOver == false)
            {
                toDateSample.Visibility = Visibility.Visible;
            }
        }

        private void CmbToDate_GotFocus(object sender, RoutedEventArgs e)
        {

            myPanel.SetActiveControl(cmbToDate);
        }

        private void CmbToDate_LostFocus(object sender, RoutedEventArgs e)
        {
            if (DateTimeWrapper.ParseMultiFormat(cmbToDate.Text, out DateTime result))
            {
                dpToDate.SelectedDate = result;
            }
        }

        private void CmbToDate_KeyUp(object sender, KeyEventArgs e)
        {
            if (cmbToDate.Text.Trim().StartsWith("="))
            {
                F4Key(sender, e);
            }
        }

        private void Rebase_Click(object sender, RoutedEventArgs e)
        {
            // Toggling rebase rebuilds the keyword, switches the to-date mode, and refreshes the
            // preview. An empty currency box is set to USD in either direction.
            SetFieldKeyword();
            SetPeriodTitle();
            SetRebasedCurrency();
            DisplayResult();
        }

        internal void ClearCustomField()
        {
            // When rebase is not permitted, the labels collapse and the toggle is cleared.
            if (isRebasePermitted) CustomsLabels.Visibility = Visibility.Visible;
            else
            {
                CustomsLabels.Visibility = Visibility.Collapsed;
                btnRebase.IsChecked = false;
            }
        }

        private void ControlGotFocus(Object sender, RoutedEventArgs e)
        {
            // Any input taking focus becomes the link-cell target after the panel refresh.
            myPanel.RefreshPanel();
            myPanel.SetActiveControl((Control)sender);
        }

        private void SetFrequency(Field myField)
        {
            if (myField != null)
            {
                // TARGETPRICE and CONSRECO get the alternate frequency list and a Weekly preset.
                // The frequency handler is called directly to store that value.
                if (myField.Code.EqualsIgnoreCase("TARGETPRICE") ||
                myField.Code.EqualsIgnoreCase("CONSRECO"))
                {
                    cmbFrequency.ItemsSource = ViewController.GetFrequencies(true);
                    lblFrequency.Text = "Default : Weekly";
                    cmbFrequency.Text = "Weekly";

                    cmbFrequency_TextChanged(cmbFrequency, null);
                    return;
                }
            }

            // Every other field gets the standard list with the selection cleared. DIVIDENDS shows
            // a default of none, and all others Daily.
            cmbFrequency.ItemsSource = ViewController.GetFrequencies(false);
            cmbFrequency.SelectedIndex = -1;

            if (myField != null && myField.Code.EqualsIgnoreCase("DIVIDENDS"))
            {
                lblFrequency.Text = "Default : none";
            }
            else
            {
                lblFrequency.Text = "Default : Daily";
            }
        }

        /*
         *  ADVANCED SETTINGS
         */
        private void cmbFrequency_TextChanged(object sender, TextChangedEventArgs e)
        {
            // The advanced handlers share one pattern: trimmed non-empty text is stored with its
            // validator true, empty text removes the key with its validator true, then the label
            // is rebuilt and the preview refreshed.
            if (cmbFrequency.Text.IsNotEmpty())
            {
                AddToListParameters(Constants.FREQUENCY, cmbFrequency.Text.Trim(), ListAdvParameters);
            }
            else
            {
                RemoveFromListParameters(Constants.FREQUENCY, ListAdvParameters, true);
            }
            lblElementAdvParameters.Text = DisplayAdvancedParameters(ListAdvParameters);

            DisplayResult();
        }

        private void cmbSort_TextChanged(object sender, TextChangedEventArgs e)
        {
            if (cmbSort.Text.IsNotEmpty())
            {
                AddToListParameters(Constants.SORT, cmbSort.Text.Trim(), ListAdvParameters);
            }
            else
            {
                RemoveFromListParameters(Constants.SORT, ListAdvParameters, true);
            }

            lblElementAdvParameters.Text = DisplayAdvancedParameters(ListAdvParameters);

            DisplayResult();
        }

        private void cmbSource_TextChanged(object sender, TextChangedEventArgs e)
        {
            if (cmbSource.Text.IsNotEmpty())
            {
                AddToListParameters(Constants.SOURCE, cmbSource.Text.Trim(), ListAdvParameters);
            }
            else
            {
                RemoveFromListParameters(Constants.SOURCE, ListAdvParameters, true);
            }

            lblElementAdvParameters.Text = DisplayAdvancedParameters(ListAdvParameters);

            DisplayResult();
        }

        private void cmbCurrency_TextChanged(object sender, TextChangedEventArgs e)
        {
            if (cmbCurrency.Text.IsNotEmpty())
            {
                // Currency accepts a list item or text resolved by CurrencyItem.GetCurrency, and
                // stores the converted code. Unknown text is stored raw and shown as error 3032,
                // without refreshing the preview.
                var myCurrency = cmbCurrency.SelectedItem as CurrencyItem;

                if (myCurrency == null)
                {
                    myCurrency = CurrencyItem.GetCurrency(cmbCurrency.Text);
                }

                if (myCurrency == null)
                {
                    SetAdvParameterError(sender, Constants.CURRENCY, "#Err 3032 - Currency : Invalid currency code or name [" + cmbCurrency.Text + "]");
                    return;
                }
                AddToListParameters(Constants.CURRENCY, CurrencyItem.transformLocalCurrencies(myCurrency.Code, true), ListAdvParameters);
            }
            else
            {
                RemoveFromListParameters(Constants.CURRENCY, ListAdvParameters, true);
            }

            lblElementAdvParameters.Text = DisplayAdvancedParameters(ListAdvParameters);

            DisplayResult();
        }
        private void SetRebasedCurrency()
        {
            // USD is filled in only when the box is empty.
            if (cmbCurrency.Text.IsEmpty())
            {
                cmbCurrency.Text = "USD";
            }
        }

        private void SetAdvParameterError(object sender, string listKey, string message)
        {
            // The raw text is still stored, so the label shows what was typed next to the error.
            resultDetails.Text = "=" + message;
            searchResult.Visibility = Visibility.Visible;
            AddToListParameters(listKey, ((ComboBox)sender).Text, ListAdvParameters);
            lblElementAdvParameters.Text = DisplayAdvancedParameters(ListAdvParameters);
            DisplayResultErrorParamater(message);
        }

        private void cmbAdjustment_TextChanged(object sender, TextChangedEventArgs e)
        {
            if (cmbAdjustment.Text.IsNotEmpty())
            {
                AddToListParameters(Constants.ADJUSTMENT, cmbAdjustment.Text.Trim(), ListAdvParameters);
            }
            else
            {
                RemoveFromListParameters(Constants.ADJUSTMENT, ListAdvParameters, true);
            }

            lblElementAdvParameters.Text = DisplayAdvancedParameters(ListAdvParameters);

            DisplayResult();
        }

        private void cmbScaleFactor_TextChanged(object sender, TextChangedEventArgs e)
        {
            if (cmbScaleFactor.Text.IsNotEmpty())
            {
                AddToListParameters(Constants.SCALEFACTOR, cmbScaleFactor.Text.Trim(), ListAdvParameters);
            }
            else
            {
                RemoveFromListParameters(Constants.SCALEFACTOR, ListAdvParameters, true);
            }

            lblElementAdvParameters.Text = DisplayAdvancedParameters(ListAdvParameters);

            DisplayResult();
        }

        private void txtRounding_TextChanged(object sender, TextChangedEventArgs e)
        {
            if (txtRounding.Text.IsNotEmpty())
            {
                AddToListParameters(Constants.ROUNDINGDECIMALS, txtRounding.Text.Trim(), ListAdvParameters);
            }
            else
            {
                RemoveFromListParameters(Constants.ROUNDINGDECIMALS, ListAdvParameters, true);
            }

            lblElementAdvParameters.Text = DisplayAdvancedParameters(ListAdvParameters);

            DisplayResult();
        }

        private void txtBackPadding_TextChanged(object sender, TextChangedEventArgs e)
        {
            if (txtBackPadding.Text.IsNotEmpty())
            {
                AddToListParameters(Constants.BACKPADDING, txtBackPadding.Text.Trim(), ListAdvParameters);
            }
            else
            {
                RemoveFromListParameters(Constants.BACKPADDING, ListAdvParameters, true);
            }

            lblElementAdvParameters.Text = DisplayAdvancedParameters(ListAdvParameters);

            DisplayResult();
        }

        private void cmbOrientation_TextChanged(object sender, TextChangedEventArgs e)
        {
            if (cmbOrientation.Text.IsNotEmpty())
            {
                AddToListParameters(Constants.ORIENTATION, cmbOrientation.Text.Trim(), ListAdvParameters);
            }
            else
            {
                RemoveFromListParameters(Constants.ORIENTATION, ListAdvParameters, true);
            }
            lblElementAdvParameters.Text = DisplayAdvancedParameters(ListAdvParameters);

            DisplayResult();
        }

        private void cmbHeader_TextChanged(object sender, TextChangedEventArgs e)
        {
            if (cmbHeader.Text.IsNotEmpty())
            {
                AddToListParameters(Constants.HEADER, cmbHeader.Text.Trim(), ListAdvParameters);
            }
            else
            {
                RemoveFromListParameters(Constants.HEADER, ListAdvParameters, true);
            }
            lblElementAdvParameters.Text = DisplayAdvancedParameters(ListAdvParameters);

            DisplayResult();
        }

        private void txtProperty_TextChanged(object sender, TextChangedEventArgs e)
        {
            if (txtProperty.Text.IsNotEmpty())
            {
                AddToListParameters(Constants.PROPERTY, txtProperty.Text.Trim(), ListAdvParameters);
            }
            else
            {
                RemoveFromListParameters(Constants.PROPERTY, ListAdvParameters, true);
            }
            lblElementAdvParameters.Text = DisplayAdvancedParameters(ListAdvParameters);

            DisplayResult();
        }

        private void Grid_SizeChanged(object sender, SizeChangedEventArgs e)
        {
            // The suggestion list keeps the company box's width when the layout resizes.
            AutoComplete.Width = txtCompanyName.ActualWidth;
        }

        private void ChangeDropDownPosition(object sender)
        {
            var comboBox = (ComboBox)sender;
            var comboBoxName = comboBox.Name;
            Grid refGrid = null;

            double advSettingTransformTop = 0.0;
            // Only the listed combos are handled, so the sender must be one of them. Advanced
            // combos are measured inside AdvancedSettings and add that section's offset within
            // Panel; the main combos are measured inside Panel.
            if (comboBoxName.Equals(cmbFrequency.Name)
                || comboBoxName.Equals(cmbSort.Name)
                || comboBoxName.Equals(cmbCurrency.Name)
                || comboBoxName.Equals(cmbSource.Name)
                || comboBoxName.Equals(cmbScaleFactor.Name)
                || comboBoxName.Equals(cmbAdjustment.Name)
                || comboBoxName.Equals(cmbOrientation.Name)
                || comboBoxName.Equals(cmbHeader.Name))
            {
                refGrid = AdvancedSettings;
                advSettingTransformTop = AdvancedSettings.TransformToAncestor(Panel).Transform(new Point(0, 0)).Y;
            }
            else if (comboBoxName.Equals(cmbField.Name)
                || comboBoxName.Equals(cmbFormatOutput.Name)
                || comboBoxName.Equals(cmbFromDate.Name)
                || comboBoxName.Equals(cmbToDate.Name))
            {
                refGrid = Panel;
            }

            var transformTop = comboBox.TransformToAncestor(refGrid).Transform(new Point(0, 0)).Y;
            var maxComboBoxSize = 360.0;
            var expectedNewMaxSize = 0.0;
            comboBox.MaxDropDownHeight = maxComboBoxSize;

            // The height is capped at 360 and shrunk to fit this control. For example,
            // ActualHeight 600, section offset 300 and combo offset 100 give 760 > 600, so the
            // height becomes 600 − 412 = 188. A result of zero or less keeps 360.
            if (transformTop + advSettingTransformTop + comboBox.MaxDropDownHeight > this.ActualHeight)
            {
                expectedNewMaxSize = this.ActualHeight - (advSettingTransformTop + transformTop + 12);
            }

            if (expectedNewMaxSize > 0)
            {
                comboBox.MaxDropDownHeight = expectedNewMaxSize;
            }
        }

        private void OnDropDownOpened(object sender, EventArgs e)
        {
            // The height is recomputed on every opening, because scrolling or resizing moves the
            // combo.
            ChangeDropDownPosition(sender);
        }



    }
}
