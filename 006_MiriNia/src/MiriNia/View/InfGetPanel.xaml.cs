/*
 * Builds the Excel panel for creating or editing a function call: the user picks a company, a
 * field, a period and advanced options, and the panel fills its lists from ViewController. The
 * constructor runs InitializeComponent, then InitializeControls (binding context and list
 * contents), then InitMainControl (wrapping the inputs in an InfPanel). Each LoadView call resets
 * the controls through ClearDatas and SetDefaultValues. For an edit, it then replays the formula's
 * argument list through SetFormulaForEdit. The chosen values build up in the _ref fields and in
 * the sorted ListMainParameters and ListAdvParameters dictionaries, so LoadView must store
 * Parameters before the Set methods read it.
 */
using Lantetix.Excel.Common;
using Lantetix.Excel.Common.Utils;
using Lantetix.Excel.Common.View.Notification;
using ExcelDna.Integration;
using MiriNia.Model;
using Microsoft.Office.Interop.Excel;
using Newtonsoft.Json;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Net.Http.Headers;
using System.Threading;
using System.Threading.Tasks;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Controls.Primitives;
using System.Reflection;
using Lantetix.Excel.Common.View;
using System.Windows.Media;
using Newtonsoft.Json.Linq;

namespace MiriNia.View
{
    public partial class InfGetPanel : UserControl
    {
        #region Constant

        /// <summary>
        /// Set only when SetCompany resolves a typed code through a company or index search;
        /// ClearDatas resets it to null.
        /// </summary>
        private string _companyCode { get; set; }
        /// <summary>
        /// Holds the company argument when it starts with "=", meaning the company is read from a
        /// worksheet cell.
        /// </summary>
        private string _refCompany { get; set; }
        /// <summary>
        /// Either an "=" cell reference, or, for a "#" custom field, the field id resolved from it.
        /// </summary>
        private string _refField { get; set; }
        /// <summary>
        /// SetFields always sets this together with _customField, to the same "#"-prefixed text.
        /// </summary>
        private string _refCustom { get; set; }
        private string _customField { get; set; }
        private string _refPeriod { get; set; }
        private string _refAdvancedParam { get; set; }
        private bool isCompInfo = false;
        public string format;
        /// <summary>
        /// True after LoadView receives a non-null parameter list, false for a new function.
        /// </summary>
        private bool editFormula = false;
        private bool fromF4KeyDown = false;
        /// <summary>
        /// Filled once by LoadControl from ViewController.GetValidators; it stays null if an
        /// earlier list load throws.
        /// </summary>
        private Dictionary<string, bool> _validators;
        private bool fieldNotAuthorized = false;
        /// <summary>
        /// ClearDatas sets this to true while it resets every control and back to false before it
        /// refreshes the panel.
        /// </summary>
        private bool onLoad = false;
        /// <summary>
        /// EnableCustomsFields reads this flag and isForecastPeriod; the stats option is offered
        /// only when one of them is true.
        /// </summary>
        private bool isEstimatePeriod = false;
        private bool isForecastPeriod = false;

        //_ new field or not 
        public bool applyNewField = false;
        /// <summary>
        /// Copied from LoadView's addField argument; SetFields uses it together with a "NEWFIELD"
        /// second argument.
        /// </summary>
        public bool newField = false;
        /// <summary>
        /// SetFields sets this to false when a new-field request turns out to name an existing
        /// field.
        /// </summary>
        public bool ereaseCell = false;
        /// <summary>
        /// ClearDatas resets this to false; SetFields sets it to true when newField is set but the
        /// formula already names a real field.
        /// </summary>
        public bool editOnly = false;

        /// <summary>
        /// Created in InitMainControl, so it is still null while InitializeControls runs.
        /// </summary>
        public InfPanel myPanel;
        public FieldAvailability fieldAvailability;
        public CompanyInfo companyInfo;
        #endregion

        #region Contructor
        /// <summary>
        /// Initializes a new instance of the <see cref="InfGetPanel" /> class.
        /// </summary>
        public InfGetPanel()
        {
            // Must run first, because it creates every named control that the next two calls use.
            InitializeComponent();
            // Runs before InitMainControl, so LoadControl and HideAdvancedSettings run before
            // myPanel exists.
            InitializeControls();
            InitMainControl();
            this.PreviewKeyDown += MainWindowPreviewKeyDown;
        }

        /// <summary>
        /// Separated  Initializes the components of the instance.
        /// </summary>
        private void InitializeControls()
        {
            // The context has to exist before LoadControl, which calls ContextView.StartFiels and
            // binds cmbField to its FieldSource.
            ContextView = new InfGetContext();
            DataContext = ContextView;

            HideAdvancedSettings();
            LoadControl();
        }
        #endregion

        #region Methods
        private void InitMainControl()
        {
            // These are the inputs and buttons handed to InfPanel as one group.
            Control[] _controls = new Control[] { txtCompanyName, cmbStats, cmbCalculation, cmbCalculationDurationIndex, cmbCalculationDurationPeriod, cmbField, cmbPeriod,
                cmbComparedInstrument, cmbFrequency, cmbDuration, cmbRefPeriod, cmbReferenceDate, cmbSource, cmbCurrency, cmbDataSetType, cmbScaleFactor, txtBackPadding
                , txtRounding, cmbFormatOutput, btnCancel, btnApply, btnNewField};
            myPanel = new InfPanel(_controls);
            fieldAvailability = new FieldAvailability();
            companyInfo = new CompanyInfo();

            // Links each main input to its error marker, id label, tooltip, error detail, summary
            // label and border, with null wherever a control has none.
            txtCompanyName.SetExendedAttritutes(errorCompany, null, CompanyTooltip, errorDetailCompany, lblElementCompany, borderCompany);
            txtCompanyName.defaultBorderSize = 1;
            cmbPeriod.SetExendedAttritutes(errorPeriod, null, null, errorDetailPeriod, lblElementPeriod, borderPeriod);
            cmbField.SetExendedAttritutes(errorField, lblFieldId, FieldTooltip, errorDetailField, lblElementField, borderField);
            cmbFormatOutput.SetExendedAttritutes(null, null, null, null, null, borderFormat);

        }

        private void LoadControl()
        {
            // The outer try has no per-list guard except for currencies, so one failing getter,
            // for example GetPeriods, leaves every later list unset and _validators null.
            try
            {
                var fields = ViewController.GetFields();
                ContextView.StartFiels(fields);

                this.cmbField.ItemsSource = ContextView.FieldSource;
                this.cmbStats.ItemsSource = ViewController.GetStatsParameters();
                this.cmbCalculation.ItemsSource = ViewController.GetCalculationFields();
                this.cmbPeriod.ItemsSource = ViewController.GetPeriods();
                this.cmbRefPeriod.ItemsSource = ViewController.GetRefencePeriods();
                this.cmbReferenceDate.ItemsSource = ViewController.GetReferenceDates();
                this.cmbSource.ItemsSource = ViewController.GetSources();
                this.cmbDataSetType.ItemsSource = ViewController.GetDatasetTypes();
                // Currencies get their own handler, so a failure there still lets the scale,
                // format, frequency, index and duration lists load.
                try
                {
                    this.cmbCurrency.ItemsSource = ViewController.GetCurrencies();
                }
                catch (Exception e)
                {
                    Log.Error(nameof(LoadControl), e);
                    Notifier.ShowError("An error occurred while retrieving list of currencies.\nCheck the log file!", 3000);
                    ServerService.sendCrashReport(e);
                }
                this.cmbScaleFactor.ItemsSource = ViewController.GetScalesFactor();
                this.cmbFormatOutput.ItemsSource = ViewController.GetFormatOutput();
                this.cmbFrequency.ItemsSource = ViewController.GetFrequencies();
                this.cmbComparedInstrument.ItemsSource = ViewController.GetIndex();
                this.cmbDuration.ItemsSource = ViewController.GetDuration();

                _validators = ViewController.GetValidators();
            }
            catch (Exception e)
            {
                Log.Error(nameof(LoadControl), e);
                Notifier.ShowError("An error occurred while loading data from layer.\nCheck the log file!", 3000);
                ServerService.sendCrashReport(e);
            }
        }

        private CancellationTokenSource cancellationTokenSource = new CancellationTokenSource();

        /// <summary>
        /// The edited formula's arguments: index 0 is the company, 1 the field, and more than two
        /// means a period follows; it is null for a new function.
        /// </summary>
        private List<string> Parameters { get; set; }

        public InfGetContext ContextView { get; private set; }

        /// <summary>
        /// Keyed by names such as "company", "field", "calculation" and "STAT_EST"; being sorted,
        /// the keys enumerate in ordinal string order.
        /// </summary>
        private SortedDictionary<string, string> ListMainParameters = new SortedDictionary<string, string>();
        private SortedDictionary<string, string> ListAdvParameters = new SortedDictionary<string, string>();

        /// <summary>
        /// Prepares the panel for one target cell; with parameters == null it starts a new
        /// function, otherwise it replays an existing one.
        /// </summary>
        public void LoadView(List<string> parameters, Microsoft.Office.Interop.Excel.Range cellTarget, bool addField = false)
        {
            ViewController.UpdateDarkThemeInfo();
            paramDetails.Visibility = Visibility.Collapsed;
            searchResult.Visibility = Visibility.Collapsed;
            customDefinition.Visibility = Visibility.Collapsed;
            contentWarning.Visibility = Visibility.Collapsed;
            CellLink.Background = Brushes.LightSalmon;
            Whole.Background = Brushes.Transparent;
            CellLink.Background = Brushes.Transparent;
            lblCellTarget.Text = cellTarget.RangeAddress();

            // Stored before ClearDatas so SetFields can later see whether a new field was
            // requested.
            newField = addField;
            ClearDatas();

            // Defaults are applied after the full reset, so that ClearDatas does not wipe them.
            SetDefaultValues();

            // Must be assigned before SetFormulaForEdit, which indexes into this list without
            // re-checking for null.
            Parameters = parameters;
            if (parameters == null)
            {
                cmbFormatOutput.IsEnabled = true;
                lblTypeWizard.Text = "New Function:";
                editFormula = false;
                // For a new function on a cell that already holds a formula, only a warning is
                // shown; nothing is blocked.
                if (cellTarget.HasFormula)
                {
                    contentWarning.Visibility = Visibility.Visible;
                }
            }
            else
            {
                paramDetails.Visibility = Visibility.Visible;
                lblTypeWizard.Text = "Edit Function:";
                editFormula = true;
                SetFormulaForEdit();
            }
            // Runs in both branches, so the output format is set to the simple active-cell
            // function after either a new or an edited load.
            SetFormatOutput("[Active Cell] Simple Function");
        }

        private void ClearDatas()
        {
            // The reset touches almost every input, so onLoad marks the whole span until it is set
            // back to false at the end.
            onLoad = true;
            editOnly = false;
            lblElementCompany.Text = string.Empty;
            lblElementField.Text = string.Empty;
            lblElementPeriod.Text = string.Empty;
            lblElementAdvParameters.Text = string.Empty;
            resultDetails.Text = string.Empty;
            ListMainParameters.Clear();
            ListAdvParameters.Clear();

            txtCompanyName.Text = string.Empty;
            txtCompanyName.IsEnabled = true;
            txtCompanyCode.Text = string.Empty;
            txtCompanyName.BorderBrush = ContextView.BorderColor;

            cmbField.Text = string.Empty;
            cmbField.SelectedIndex = -1;
            cmbField.IsEnabled = true;
            btnStats.Visibility = Visibility.Collapsed;
            btnStats.IsChecked = false;
            btnCalculation.Visibility = Visibility.Collapsed;
            btnCalculation.IsChecked = false;
            CustomHelp.Visibility = Visibility.Collapsed;
            cmbStats.Text = string.Empty;
            cmbStats.SelectedIndex = -1;
            cmbStats.IsEnabled = true;
            cmbStats.Visibility = Visibility.Collapsed;
            cmbCalculation.Text = string.Empty;
            cmbCalculation.SelectedIndex = -1;
            cmbCalculation.IsEnabled = true;
            cmbCalculation.Visibility = Visibility.Collapsed;
            cmbCalculationDurationIndex.Text = string.Empty;
            cmbCalculationDurationIndex.SelectedIndex = -1;
            cmbCalculationDurationIndex.IsEnabled = true;
            cmbCalculationDurationIndex.Visibility = Visibility.Collapsed;
            cmbCalculationDurationPeriod.Text = string.Empty;
            cmbCalculationDurationPeriod.SelectedIndex = -1;
            cmbCalculationDurationPeriod.IsEnabled = true;
            cmbCalculationDurationPeriod.Visibility = Visibility.Collapsed;

            cmbPeriod.Text = string.Empty;
            cmbPeriod.SelectedIndex = -1;
            cmbPeriod.IsEnabled = true;
            dpRefDate.DisplayDate = System.DateTime.Now;
            dpRefDateAdvParam.DisplayDate = System.DateTime.Now;
            advReference.Text = string.Empty;

            cmbSource.Text = string.Empty;
            cmbSource.SelectedIndex = -1;
            cmbReferenceDate.Text = string.Empty;
            cmbRefPeriod.Text = string.Empty;
            cmbDataSetType.Text = string.Empty;
            cmbDataSetType.SelectedIndex = -1;
            cmbCurrency.Text = string.Empty;
            cmbCurrency.SelectedIndex = -1;
            cmbScaleFactor.Text = string.Empty;
            cmbScaleFactor.SelectedIndex = -1;
            txtRounding.Text = string.Empty;
            txtBackPadding.Text = string.Empty;

            AdvancedSettings.IsEnabled = true;
            CalcSettings.IsEnabled = true;
            cmbRefPeriod.IsEnabled = true;
            cmbReferenceDate.IsEnabled = true;
            dpRefDateAdvParam.IsEnabled = true;
            cmbSource.IsEnabled = true;
            cmbCurrency.IsEnabled = true;
            cmbDataSetType.IsEnabled = true;
            cmbScaleFactor.IsEnabled = true;
            txtBackPadding.IsEnabled = true;
            txtRounding.IsEnabled = true;
            lblAdvRef.Visibility = Visibility.Collapsed;
            openSetting.Visibility = Visibility.Visible;

            _refCompany = null;
            _refField = null;
            _refPeriod = null;
            _refCustom = null;
            _customField = null;
            _refAdvancedParam = null;
            _companyCode = null;
            lblFieldId.Visibility = Visibility.Hidden;

            errorCompany.Visibility = Visibility.Collapsed;
            errorField.Visibility = Visibility.Collapsed;
            errorPeriod.Visibility = Visibility.Hidden;
            errorDetailCompany.Visibility = Visibility.Collapsed;
            errorDetailField.Visibility = Visibility.Collapsed;
            errorDetailPeriod.Visibility = Visibility.Collapsed;
            // The format error shows exactly when FormatOutput is disabled.
            errorFormatOutput.Visibility = FormatOutput.IsEnabled ? Visibility.Collapsed : Visibility.Visible;

            CloseSetLinkCell(null);
            HideAdvancedSettings();
            HideCalcSettings(true);
            HideAddNewFieldSettings();

            DisplayTooltip(cmbField, false);
            // Routes the ribbon's cell-address callback to this panel's SetCellAddress.
            Ribbon.GetCellAddress = SetCellAddress;
            SetCompanyLinkFocus(true);
            SetValidators(null);
            periodTitle.Text = "Period or Reference Date";
            this.cmbPeriod.ItemsSource = ViewController.GetPeriods();
            // The sample follows the current year: with year Y it reads "Ex: Y-2, 31/12/Y-1,
            // LASTY-2".
            periodSample.Text = string.Format("Ex: {0}, 31/12/{1}, LASTY-2", DateTime.Now.Year - 2, DateTime.Now.Year - 1);

            onLoad = false;
            // The panel is refreshed only after onLoad is cleared, once all controls hold their
            // reset values.
            myPanel.RefreshPanel(true);
        }

        /// <summary>
        /// Each step has its own try so a failure in one, such as an unresolved company, still lets
        /// the field, period and advanced steps run. Errors are logged and reported, not shown.
        /// </summary>
        private void SetFormulaForEdit()
        {
            try
            {
                SetCompany();
            }
            catch (Exception e)
            {
                Log.Error(nameof(SetCompany), e);
                ServerService.sendCrashReport(e);
            }

            try
            {
                SetFields();
            }
            catch (Exception e)
            {
                Log.Error(nameof(SetFields), e);
                ServerService.sendCrashReport(e);
            }

            try
            {
                SetPeriod();
            }
            catch (Exception e)
            {
                Log.Error(nameof(SetPeriod), e);
                ServerService.sendCrashReport(e);
            }

            try
            {
                SetAdvancedParameters();
            }
            catch (Exception e)
            {
                Log.Error(nameof(SetAdvancedParameters), e);
                ServerService.sendCrashReport(e);
            }
        }

        private void SetCompany()
        {
            // A leading "=" marks a cell reference; the company code is that cell's displayed
            // text, trimmed.
            if (Parameters[0].StartsWith("="))
            {
                _refCompany = Parameters[0];
                txtCompanyName.Text = _refCompany;
                string c = FunctionsAddin.XLapp.Range[_refCompany].Text.Trim();
                txtCompanyCode.Text = "[" + c + "]";
                lblElementCompany.Text = "\"" + c + "\", ";

                // The code read from the cell, not the reference, is what enters the parameter
                // list.
                AddToListParameters("company", c, ListMainParameters, true);

                txtCompanyCode.Visibility = Visibility.Visible;
                SetValidators(new Dictionary<string, bool> { { "field", false } });

                if (Instrument.IsValidCode(c))
                    DisplayTooltip(txtCompanyName, true, c);
            }
            else
            {
                var c = Parameters[0].Trim();

                // A valid instrument code is searched as a company and a valid index name as an
                // index; each takes the first hit. Any other text resolves to nothing.
                ListCompanyViewModel code;
                if (Instrument.IsValidCode(c))
                    code = Task.Run(() => SearchCompanies(c, CancellationToken.None)).Result?.FirstOrDefault();
                else if (IndexManager.isValidIndex(c))
                    code = SearchIndex(c)?.FirstOrDefault();
                else
                    code = null;

                // With no match, the company entry is removed and the rest of the company UI stays
                // cleared; the caller still goes on to SetFields.
                if (code == null)
                {
                    RemoveFromListParameters("company", ListMainParameters);
                    return;
                }

                _companyCode = code.Code;
                txtCompanyName.Text = code.Name;
                txtCompanyCode.Text = "[" + code.Code + "]";
                lblElementCompany.Text = "\"" + code.Code + "\", ";
                txtCompanyCode.Visibility = Visibility.Visible;
                AutoComplete.Visibility = Visibility.Hidden;
                AddToListParameters("company", code.Code, ListMainParameters, true);
                SetValidators(new Dictionary<string, bool> { { "field", false } });
                if (Instrument.IsValidCode(c))
                    DisplayTooltip(txtCompanyName, true, c);
            }
        }

        private void SetFields()
        {
            // Skips the field when only the company was given, for example ["X"], or when adding a
            // new field whose second argument is "NEWFIELD" in any case.
            if ((Parameters.Count < 2) || ((newField) && (Parameters.Count > 1) && (Parameters[1].EqualsIgnoreCase("NEWFIELD"))))
            {
                RemoveFromListParameters("field", ListMainParameters, true);
                return;
            }

            // A third argument means a period was supplied.
            if (Parameters.Count > 2)
                SetValidators(new Dictionary<string, bool> { { "period", false } });

            // A new-field request that names an actual field is treated as editing that field
            // only, so the add-field section is hidden.
            if ((newField) && (Parameters.Count >= 2) && (!Parameters[1].EqualsIgnoreCase("NEWFIELD")))
            {
                editOnly = true;
                ereaseCell = false;
                HideAddNewFieldSettings();
            }

            // "=" reads the field from a cell; "#" names a custom field directly. Both are handled
            // here and return before the standard lookup.
            if (Parameters[1].StartsWith("=") || Parameters[1].StartsWith("#"))
            {
                if (Parameters[1].StartsWith("="))
                {
                    _refField = Parameters[1];
                    string customF = FunctionsAddin.XLapp.Range[_refField].Text.Trim();
                    // Only cell text starting with "#" counts as custom; any other cell text keeps
                    // only _refField.
                    if (customF.StartsWith("#"))
                    {
                        _customField = customF;
                        _refCustom = _customField;
                        SetValidators(new Dictionary<string, bool> { { "STAT_EST", false }, { "calculation", false }, { "calculationDuration", false }, { "calculationDurationPeriod", false } });
                    }
                }
                else
                {
                    var f = FieldManager.GetField(Parameters[1]);
                    // Looks the custom name up as a field first; if there is no match, it falls
                    // back to the custom-field mapping in Constants.
                    _refField = (f != null ? f.FieldId : Lantetix.Excel.Functions.Constants.GetFieldByCustomField(Parameters[1]));
                    _customField = Parameters[1];
                    _refCustom = _customField;
                    SetValidators(new Dictionary<string, bool> { { "STAT_EST", false }, { "calculation", false }, { "calculationDuration", false }, { "calculationDurationPeriod", false } });
                    SetSelectedFieldItem(_refField);
                }

                // When selection leaves the combo empty, the reference text is typed in and the
                // text handler is called by hand with null event args.
                if (cmbField.Text.IsEmpty())
                {
                    cmbField.Text = _refField;
                    Field_TextChanged(cmbField, null);
                }
                return;
            }
            // The field source is rebuilt before selection, so the lookup runs against a fresh
            // list.
            ContextView.StartFiels(ViewController.GetFields());
            this.cmbField.ItemsSource = ContextView.FieldSource;
            var field = FieldManager.GetField(Parameters[1].Trim());

            // Only a known field is added to the parameters; an unknown name can still end up as
            // the combo text below.
            if (field != null)
                AddToListParameters("field", field.FieldId, ListMainParameters, false);
            SetSelectedFieldItem(Parameters[1].Trim());
            SetFieldKeyword();
            if (cmbField.Text.IsEmpty())
            {
                // Names containing "reference" or "duration", ignoring case, are not copied into
                // the combo; for example "RefDuration" leaves it empty.
                cmbField.Text = Parameters[1].Trim().ContainsIgnoreCase("reference") || (Parameters[1].Trim().ContainsIgnoreCase("duration")) ? string.Empty : Parameters[1].Trim();
                Field_TextChanged(cmbField, null);
                SetFieldKeyword();
            }

        }

        /// <summary>
        /// Decides which calculation and stats options the current field allows, and drops
        /// parameters the field no longer supports.
        /// </summary>
        private void EnableCustomsFields()
        {
            string field = null;
            bool calculationEnabled = false;
            bool calculationDurationEnabled = false;

            if (ListMainParameters.ContainsKey("field"))
            {
                field = ListMainParameters["field"];
            }

            // field stays null when no "field" entry exists; that null is passed to getFieldById
            // as is.
            Field fieldById = FieldManager.getFieldById(field);

            // Stats text with a period that is neither estimate nor forecast clears the custom
            // field selection.
            if(!isEstimatePeriod && !isForecastPeriod && cmbStats.Text.IsNotEmpty())
            {
                ClearCustomField();
            }

            if (fieldById != null)
            {
                // Calculation is offered for calculation or time-series fields; any other field
                // unchecks it and removes the three calculation entries.
                if (FieldManager.isCalculationField(fieldById) || FieldManager.isTimeSeriesField(fieldById))
                {
                    calculationEnabled = true;
                }
                else
                {
                    btnCalculation.IsChecked = false;
                    RemoveFromListParameters("calculation", ListMainParameters, true);
                    RemoveFromListParameters("calculationDuration", ListMainParameters, true);
                    RemoveFromListParameters("calculationDurationPeriod", ListMainParameters, true);
                }

                // Stats need both a stats field and an estimate or forecast period; otherwise the
                // toggle is unchecked and "STAT_EST" removed.
                if (FieldManager.isStatsField(fieldById) && (isEstimatePeriod || isForecastPeriod))
                {
                    calculationDurationEnabled = true;
                }
                else
                {
                    btnStats.IsChecked = false;
                    RemoveFromListParameters("STAT_EST", ListMainParameters, true);
                }
            }
            else
            {
                customDefinition.Visibility = Visibility.Collapsed;
            }

            // The stats flag fills the first and third arguments and the calculation flag the
            // second and fourth.
            ShowCustomSettings(calculationDurationEnabled, calculationEnabled, calculationDurationEnabled, calculationEnabled);
        }

        #endregion

        #region Staitc part
        /// <summary>
        /// Static, so one thread reference is shared by every instance of this panel.
        /// </summary>
        public static Thread FieldSearchThread;
        #endregion

    }
}
