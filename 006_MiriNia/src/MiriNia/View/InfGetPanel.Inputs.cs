/*
 * Drives the input side of a panel that builds a worksheet formula from a company, a field, a
 * period and further options: it routes keys, runs the company search box and the field combo, and
 * switches to and from a view for typing a cell address. Choices are gathered in the shared
 * ListMainParameters dictionary, and validity is tracked in _validators. Typing a company leads to
 * an async LoadInstrument lookup, then SelectItemCompany, then SetRetrievedCompany, which stores
 * the code and moves focus on to the field combo. A field change goes through Field_Display and
 * SetFieldKeyword, which rebuild the keyword preview. Enter first calls ReadyToCalcule, then calls
 * either Apply_Click or NewField_Click, and both of those end in GenerateFormula; the newField,
 * applyNewField and editOnly flags decide which one runs.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Threading;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Controls.Primitives;
using System.Windows.Input;
using System.Windows.Media;
using MiriNia.Model;
using Lantetix.Excel.Common.Business;
using Lantetix.Excel.Common.Utils;
using Lantetix.Excel.Common.View.Notification;
using System.Text.RegularExpressions;

#pragma warning disable 0105
#pragma warning restore 0105


namespace MiriNia.View
{
	public partial class InfGetPanel : UserControl
	{
        /// <summary>
        /// Strips every "=" from the address and puts exactly one back in front, so "A1" and "=A1"
        /// both become "=A1" rather than "==A1". If Ribbon does not accept the address, the result
        /// is an empty string.
        /// </summary>
        private string GetValidCellAdress(string cellName)
        {   
            if (Ribbon.IsValidRangeAdress(cellName))
            {
                cellName = cellName.Replace("=", "");
                return "=" + cellName;
            }
            else
            {
                return "";
            }
        }

        /// <summary>
        /// Pre-fills the address box with the current value, minus its "=", only when that value is
        /// a valid address; otherwise the box is left blank. It then swaps the main view (Whole)
        /// for the CellLink view and focuses the address box, so typing and F4
        /// (CellAddress_KeyDown) act there.
        /// </summary>
        private void ShowSetLinkCell(string txtVal)
        {
            if (Ribbon.IsValidRangeAdress(txtVal))
            {
                txtCellAddress.Text = txtVal.RemoveAll("=");
            }
            else
            {
                txtCellAddress.Text = string.Empty;
            }
            Whole.Visibility = Visibility.Collapsed;
            CellLink.Visibility = Visibility.Visible;
            txtCellAddress.Focus();
        }

        /// <summary>
        /// Enter and the set button pass the typed address here, while Escape passes null through
        /// CloseDropDown. In every case the main view comes back and no control is left marked
        /// active.
        /// </summary>
        private void CloseSetLinkCell(string cellAddress)
        {
            GetCellAddress(cellAddress);
            Whole.Visibility = Visibility.Visible;
            CellLink.Visibility = Visibility.Hidden;
            myPanel.SetActiveControl(null);
        }

        /// <summary>
        /// With no argument, the whole map is replaced by a fresh one from ViewController. With a
        /// dictionary, only its keys are written and every other entry keeps its value. For
        /// example, Field_Display passes {"referenceperiod": true} to mark just that entry valid.
        /// </summary>
        private void SetValidators(Dictionary<string, bool> senders = null)
        {
            if (senders == null)
            {
                _validators = ViewController.GetValidators();
            }
            else
            {
                foreach (KeyValuePair<string, bool> item in senders)
                {
                    _validators[item.Key] = item.Value;
                }
            }
        }

        /// <summary>
        /// Valid means no entry is false, so an empty map also counts as valid.
        /// </summary>
        private bool DisplayIsValid()
        {
            return !_validators.Values.Contains(false);
        }

        /// <summary>
        /// When focus comes from loading the panel, the company box is not made the active control,
        /// so the panel's active-control state does not move.
        /// </summary>
        private void SetCompanyLinkFocus(bool fromLoad = false)
        {
            if (!fromLoad)
            {
                myPanel.SetActiveControl(txtCompanyName);
            }
        }

        /// <summary>
        /// Checks run in a fixed order and stop at the first problem, focusing the control that
        /// caused it and returning false. An open autocomplete list also counts as not ready: the
        /// highlighted company is committed instead, so a second Enter can go on.
        /// </summary>
        private bool ReadyToCalcule()
        {
            if (txtCompanyName.Text.IsEmpty())
            {
                txtCompanyName.Focus();
                return false;
            }
            if (AutoComplete.IsVisible)
            {
                SelectItemCompany();
                return false;
            }
            if (cmbField.Text.IsEmpty())
            {
                cmbField.Focus();
                return false;
            }
            // A field typed as a cell reference (leading "=") skips both the field-object check
            // and the period check.
            if (!cmbField.Text.StartsWith("="))
            {
                Field selectedField = (cmbField.SelectedItem as Field);
                if (selectedField == null || selectedField.FieldId.IsEmpty())
                {
                    errorField.Text = "Missing Field";
                    cmbField.SetError(isError: true);
                    cmbField.Focus();
                    return false;
                }
                // The period is required unless the field's Services contain 7 or 8. Any() on an
                // empty Services list is false, so such a field also needs a period.
                if (cmbPeriod.Text.IsEmpty() && !selectedField.Services.Any((int s) => s == 8 || s == 7))
                {
                    errorPeriod.Text = "The field '" + selectedField.FieldId + "' requires the period parameter";
                    cmbPeriod.SetError(isError: true);
                    cmbPeriod.Focus();
                    return false;
                }
            }
            return true;
        }

        /// <summary>
        /// Closes at most one element per call, in this priority: autocomplete list, cell-link
        /// view, then each combo dropdown in turn. It returns true when something was closed, so
        /// Escape dismisses one popup per press and cancels the panel only when nothing was open.
        /// </summary>
        private bool CloseDropDown()
        {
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
            else if (cmbPeriod.IsDropDownOpen)
            {
                cmbPeriod.IsDropDownOpen = false;
            }
            else if (cmbSource.IsDropDownOpen)
            {
                cmbSource.IsDropDownOpen = false;
            }
            else if (cmbReferenceDate.IsDropDownOpen)
            {
                cmbReferenceDate.IsDropDownOpen = false;
            }
            else if (cmbDataSetType.IsDropDownOpen)
            {
                cmbDataSetType.IsDropDownOpen = false;
            }
            else if (cmbCurrency.IsDropDownOpen)
            {
                cmbCurrency.IsDropDownOpen = false;
            }
            else
            {
                if (!cmbScaleFactor.IsDropDownOpen)
                {
                    return false;
                }
                cmbScaleFactor.IsDropDownOpen = false;
            }

            return true;
        }

        /// <summary>
        /// Returns three points of an 8-wide, 7-high triangle with its apex at the top (4,0).
        /// GetClosePoints mirrors it with the apex at the bottom (4,7). A new collection is built
        /// on every call.
        /// </summary>
        private static PointCollection GetOpenPoints()
        {
            Point item = new Point(0.0, 7.0);
            Point item2 = new Point(4.0, 0.0);
            Point item3 = new Point(8.0, 7.0);
            return new PointCollection
            {
                item,
                item2,
                item3
            };
        }

        private static PointCollection GetClosePoints()
        {
            Point item = new Point(0.0, 0.0);
            Point item2 = new Point(4.0, 7.0);
            Point item3 = new Point(8.0, 0.0);
            return new PointCollection
            {
                item,
                item2,
                item3
            };
        }

        /// <summary>
        /// As a preview handler this runs before the focused control sees the key. For Enter,
        /// cell-link mode confirms the address first. Otherwise a control whose name contains
        /// "Cancel" cancels, and anything else is validated before the formula is generated.
        /// </summary>
        private void MainWindowPreviewKeyDown(object sender, KeyEventArgs e)
        {
            switch (e.Key)
            {
                case Key.Return:
                    {
                        if (CellLink.IsVisible)
                        {
                            CloseSetLinkCell(txtCellAddress.Text);
                            break;
                        }
                        Control activeControl = myPanel.getActiveControl();
                        if (activeControl != null && activeControl.Name.ContainsIgnoreCase("Cancel"))
                        {
                            Cancel_Click(sender, null);
                        }
                        else if (ReadyToCalcule())
                        {
                            // The new-field path is taken in new-field mode outside edit-only
                            // mode, when the new-field button is shown, or when that button is the
                            // active control. Every other case applies.
                            if ((newField && !editOnly) || btnNewField.IsVisible || (activeControl != null && activeControl.Name.Equals(btnNewField.Name)))
                            {
                                NewField_Click(sender, null);
                            }
                            else
                            {
                                Apply_Click(sender, null);
                            }
                        }
                        break;
                    }
                case Key.Escape:
                    if (!CloseDropDown())
                    {
                        Cancel_Click(sender, null);
                    }
                    break;
                case Key.Tab:
                    {
                        // Tab with a highlighted autocomplete item commits that company instead of
                        // moving focus. Setting Handled suppresses WPF's own tab navigation, so
                        // myPanel's control order is used in both directions.
                        if (AutoComplete.IsVisible && AutoComplete.SelectedIndex != -1)
                        {
                            SelectItemCompany();
                        }
                        else if (Keyboard.Modifiers.HasFlag(ModifierKeys.Shift))
                        {
                            myPanel.PreviousControl();
                        }
                        else
                        {
                            myPanel.NextControl();
                        }
                        e.Handled = true;
                        break;
                    }
                default:
                    // Any other key is forwarded to the company handler only while the company box
                    // has focus.
                    if (txtCompanyName.IsFocused)
                    {
                        Company_KeyDown(sender, e);
                    }
                    break;
            }
        }

        /// <summary>
        /// A click on the panel background clears the active control and refreshes the panel.
        /// </summary>
        private void Whole_MouseLeftDown(object sender, MouseButtonEventArgs e)
        {
            myPanel.SetActiveControl(null);
            myPanel.RefreshPanel();
        }

        /// <summary>
        /// When the display setting reads "TRUE" and format output index 3 is selected, the click
        /// is rerouted to the apply-new-field path and returns before the resets below. Otherwise
        /// both flags are cleared, and the format combo is re-enabled because
        /// ShowAddNewFieldSettings disables it.
        /// </summary>
        private void Apply_Click(object sender, RoutedEventArgs e)
        {
            if (RegEfFull.GetDisplayNewQRMode().EqualsIgnoreCase("TRUE")) {
                if (cmbFormatOutput.SelectedIndex == 3)
                {
					newField = false;
					Apply_NewField_Click(sender, null);
                    return;
                }
			}
            applyNewField = false;
            newField = false;
            cmbFormatOutput.IsEnabled = true;
            errorFormatOutput.Visibility = Visibility.Collapsed;
            myPanel.SetActiveControl(btnApply);
            GenerateFormula();
        }

        /// <summary>
        /// Only sets applyNewField before generating the formula; newField keeps whatever value the
        /// caller left, which is false when it comes from Apply_Click.
        /// </summary>
        private void Apply_NewField_Click(object sender, RoutedEventArgs e)
        {
            applyNewField = true;
            GenerateFormula();
        }

        /// <summary>
        /// Enters new-field mode and marks its button active before generating the formula.
        /// </summary>
        private void NewField_Click(object sender, RoutedEventArgs e)
        {
            newField = true;
            myPanel.SetActiveControl(btnNewField);
            GenerateFormula();
        }

        /// <summary>
        /// Hide and Show call each other when their own condition fails, but the recursion stops
        /// after one hop. Hide defers only when the mode is neither edit-only nor new-field; in
        /// that case Show's condition is true. Show defers only when it is edit-only, or when it is
        /// not new-field and there is no previous cell formula; in both cases Hide's condition is
        /// true.
        /// </summary>
        private void HideAddNewFieldSettings()
        {
            if (editOnly || !newField)
            {
                btnNewField.Visibility = Visibility.Collapsed;
                btnApply.Visibility = Visibility.Visible;
                cmbFormatOutput.IsEnabled = true;
                errorFormatOutput.Visibility = Visibility.Collapsed;
            }
            else
            {
                ShowAddNewFieldSettings();
            }
        }

        /// <summary>
        /// Unlike Hide, this also shows the new-field button when the previous cell holds a
        /// formula, even outside new-field mode. Diagnostic functions are not counted as such a
        /// formula.
        /// </summary>
        private void ShowAddNewFieldSettings()
        {
            if (!editOnly && (newField || FunctionsAddin.hasPreviousCellFormula(includeDiagnosticFunction: false)))
            {
                btnNewField.Visibility = Visibility.Visible;
                btnApply.Visibility = Visibility.Collapsed;
                cmbFormatOutput.IsEnabled = false;
                errorFormatOutput.Visibility = Visibility.Visible;
            }
            else
            {
                HideAddNewFieldSettings();
            }
        }

        /// <summary>
        /// Errors are reset before the task pane closes. The two new-field flags are cleared only
        /// when new-field mode was on.
        /// </summary>
        private void Cancel_Click(object sender, RoutedEventArgs e)
        {
            myPanel.SetActiveControl(null);
            myPanel.RefreshPanel(resetErrors: true);
            if (newField)
            {
                applyNewField = false;
                newField = false;
            }
            Ribbon.CloseTaskPane();
        }

        /// <summary>
        /// Toggles the advanced section based on its current visibility.
        /// </summary>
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

        /// <summary>
        /// Setting Handled drops the typed text, and the pattern matches any non-digit. So "7" goes
        /// through, while "a", "-" and "." are rejected; a new Regex is built on each keystroke.
        /// </summary>
        private void NumberValidationTextBox(object sender, TextCompositionEventArgs e)
        {
            Regex regex = new Regex("[^0-9]+");
            e.Handled = regex.IsMatch(e.Text);
        }

        /// <summary>
        /// Any key closes the dropdown first. F4 then rewrites a leading "=" reference by passing
        /// the part after "=" to ExcelWrapper.SetFixedIndex and putting "=" back. For example, "
        /// =B2" is trimmed, "B2" is converted, and the result gets one "=" in front.
        /// </summary>
        private void F4Key(object sender, KeyEventArgs e)
        {
            ComboBox comboBox = (ComboBox)sender;
            if (comboBox.IsDropDownOpen)
            {
                comboBox.IsDropDownOpen = false;
            }
            if (e.Key.Equals(Key.F4) && comboBox.Text.Trim().StartsWith("="))
            {
                string cellName = comboBox.Text.Trim().Substring(1);
                comboBox.Text = "=" + ExcelWrapper.SetFixedIndex(cellName);
            }
        }

        /// <summary>
        /// Each link button sets the caption to the label of the parameter being linked, records
        /// its control as active, and opens the cell-link view with that control's current text.
        /// </summary>
        private void CompanyLinkCell_click(object sender, RoutedEventArgs e)
        {
            lblParameterRef.Text = lblCompany.Text;
            myPanel.SetActiveControl(txtCompanyName);
            ShowSetLinkCell(txtCompanyName.Text);
        }

        private void PeriodLinkCell_Click(object sender, RoutedEventArgs e)
        {
            lblParameterRef.Text = periodTitle.Text;
            myPanel.SetActiveControl(cmbPeriod);
            ShowSetLinkCell(cmbPeriod.Text);
        }

        private void SetLinkCell_click(object sender, RoutedEventArgs e)
        {
            CloseSetLinkCell(txtCellAddress.Text);
        }

        private void CellLink_MouseDown(object sender, MouseButtonEventArgs e)
        {
            txtCellAddress.Focus();
        }

        /// <summary>
        /// Unlike the company and period buttons, the advanced parameter refreshes the panel first
        /// and leaves no control active.
        /// </summary>
        private void AdvParamLinkCell_Click(object sender, RoutedEventArgs e)
        {
            myPanel.RefreshPanel();
            lblParameterRef.Text = lblAdvancedParam.Text;
            myPanel.SetActiveControl(null);
            ShowSetLinkCell(advReference.Text);
        }

        /// <summary>
        /// Marks the format combo as the active control on focus.
        /// </summary>
        private void Format_GotFocus(object sender, RoutedEventArgs e)
        {
            myPanel.SetActiveControl(cmbFormatOutput);
        }

        /// <summary>
        /// Each help handler passes a fixed web address to Process.Start; the handlers differ only
        /// in the contentKey value.
        /// </summary>
        private void CreateTable_click(object sender, RoutedEventArgs e)
        {
            System.Diagnostics.Process.Start("https://helpcenter.example/excel-add-in/latest/?contentKey=119");
        }

        /// <summary>
        /// The address box holds a bare address without "=", so its F4 converts the whole text
        /// directly.
        /// </summary>
        private void CellAddress_KeyDown(object sender, KeyEventArgs e)
        {
            if (e.Key.Equals(Key.F4))
            {
                txtCellAddress.Text = ExcelWrapper.SetFixedIndex(txtCellAddress.Text);
            }
        }

        private void FieldHelp_click(object sender, RoutedEventArgs e)
        {
            System.Diagnostics.Process.Start("https://helpcenter.example/excel-add-in/latest/?contentKey=114");
        }

        private void CustomHelp_click(object sender, RoutedEventArgs e)
        {
            System.Diagnostics.Process.Start("https://helpcenter.example/excel-add-in/latest/?contentKey=115");
        }

        private void PeriodHelp_click(object sender, RoutedEventArgs e)
        {
            System.Diagnostics.Process.Start("https://helpcenter.example/excel-add-in/latest/?contentKey=116");
        }

        private void INFGETLinkHelp_click(object sender, RoutedEventArgs e)
        {
            System.Diagnostics.Process.Start("https://helpcenter.example/excel-add-in/latest/?contentKey=111");
        }

        private void AdvParamHelp_click(object sender, RoutedEventArgs e)
        {
            System.Diagnostics.Process.Start("https://helpcenter.example/excel-add-in/latest/?contentKey=117");
        }

        private void AddNewFieldHelp_click(object sender, RoutedEventArgs e)
        {
            System.Diagnostics.Process.Start("https://helpcenter.example/excel-add-in/latest/?contentKey=118");
        }

        /// <summary>
        /// Sends the "ShowSettings" command through XmlCreator.
        /// </summary>
        private void SettingsShortcuct_click(object sender, RoutedEventArgs e)
        {
            XmlCreator.CommandXml("ShowSettings");
        }

        /// <summary>
        /// Chooses the tooltip by the hovered element's name: the field image gets
        /// fieldAvailability, and any other element gets companyInfo. The offset is -x plus
        /// (lblFieldId left margin minus FieldTooltip left margin). For example, x=120 with margins
        /// 10 and 4 gives -120+6 = -114, pulling the tooltip left towards the keyword label.
        /// </summary>
        private void SetTooltip(object sender, MouseEventArgs e)
        {
            DependencyObject dependencyObject = e.OriginalSource as UIElement;
            if (dependencyObject != null)
            {
                if (dependencyObject.GetValue(NameProperty).ToString().EqualsIgnoreCase("FieldImgTooltip"))
                {
                    ToolTipService.SetToolTip(dependencyObject, fieldAvailability);
                    double x = FieldImgTooltip.TransformToAncestor(dckFieldLabel).Transform(new Point(0.0, 0.0)).X;
                    double left = lblFieldId.Margin.Left - FieldTooltip.Margin.Left;
                    double value = (0.0 - x) + left;
                    ToolTipService.SetHorizontalOffset(dependencyObject, value);
                }
                else
                {
                    ToolTipService.SetToolTip(dependencyObject, companyInfo);
                }
            }
        }
        /// <summary>
        /// Dispatches by control name: the company box, or otherwise any control treated as the
        /// field combo. Tooltip data is refreshed only when showing; company data also needs a
        /// non-empty code. Hiding just toggles visibility.
        /// </summary>
        private void DisplayTooltip(Control control, bool display, string companyCode = null)
        {
            if (control.Name.Equals(txtCompanyName.Name))
            {
                if (display && companyCode.IsNotEmpty())
                {
                    companyInfo.updateData(companyCode);
                }
                txtCompanyName.DisplayTooltip(display);
            }
            else
            {
                if (display)
                {
                    Field data = FieldManager.GetField(cmbField.Text);
                    fieldAvailability.updateData(data);
                }
                cmbField.DisplayTooltip(display);
            }
        }

        /// <summary>
        /// Down enters the list at its first item, Escape hides the list, and F4 converts a leading
        /// "=" reference. The fromF4KeyDown flag is true only during that text assignment, and
        /// SetRetrievedCompany checks it so that it does not move focus.
        /// </summary>
        private void Company_KeyDown(object sender, KeyEventArgs e)
        {
            if (e.Key == Key.Down && AutoComplete.Visibility == Visibility.Visible)
            {
                AutoComplete.SelectedIndex = 0;
                AutoComplete.Focus();
            }
            else if (e.Key == Key.Escape)
            {
                AutoComplete.Visibility = Visibility.Hidden;
            }
            else if (e.Key.Equals(Key.F4) && txtCompanyName.Text.Trim().StartsWith("="))
            {
                fromF4KeyDown = true;
                string cellName = txtCompanyName.Text.Trim().Substring(1);
                txtCompanyName.Text = "=" + ExcelWrapper.SetFixedIndex(cellName);
                fromF4KeyDown = false;
            }
        }

        /// <summary>
        /// A mouse click on the list commits the selected company.
        /// </summary>
        private void ListCompany_MouseClick(object sender, MouseButtonEventArgs e)
        {
            SelectItemCompany();
        }

        /// <summary>
        /// Without an argument, the first selected list item is used. With neither an argument nor
        /// a selection, the company parameter is removed instead. Any exception is logged, shown as
        /// a notification for 3000, and sent as a crash report, so the panel stays open.
        /// </summary>
        private void SelectItemCompany(ListCompanyViewModel selectedCompany = null)
        {
            try
            {
                if (selectedCompany == null && AutoComplete.SelectedItems.Count == 0)
                {
                    RemoveFromListParameters("company", ListMainParameters);
                }
                else
                {
                    txtCompanyName.SetError(isError: false);
                    if (selectedCompany == null)
                    {
                        selectedCompany = AutoComplete.SelectedItems[0] as ListCompanyViewModel;
                    }
                    _companyCode = selectedCompany.Code;
                    txtCompanyName.Text = selectedCompany.Name;
                    // The code is shown in brackets next to the name, for example "[ABC]".
                    txtCompanyCode.Text = "[" + selectedCompany.Code + "]";
                    SetRetrievedCompany(_companyCode);
                    txtCompanyCode.Visibility = Visibility.Visible;
                    AutoComplete.Visibility = Visibility.Hidden;
                    ValidateParameters();
                }
            }
            catch (Exception ex)
            {
                Log.Error("SelectItemCompany", ex);
                Notifier.ShowError("An error occurred while selecting the company.\nCheck the log file!", 3000);
                ServerService.sendCrashReport(ex);
            }
        }

        /// <summary>
        /// Runs on key events. Each call first clears the shown code, the tooltip, the company
        /// parameter and the preview label, so an earlier choice does not stay visible while
        /// typing.
        /// </summary>
        private async void Company_TextChanged(object sender, KeyEventArgs e)
        {
            IEnumerable<ListCompanyViewModel> companylist;
            txtCompanyCode.Text = string.Empty;
            DisplayTooltip(txtCompanyName, display: false);
            RemoveFromListParameters("company", ListMainParameters);
            lblElementCompany.Text = "company, ";
            txtCompanyName.BorderBrush = ContextView.BorderColor;
            if (_refCompany != null && !txtCompanyName.Text.StartsWith("="))
            {
                txtCompanyName.SetError(isAnError: true, _refCompany);
            }
            // Under two trimmed characters no search runs, for example for "a". The error is held
            // back while onLoad is true.
            if (txtCompanyName.Text.Trim().Length < 2)
            {
                AutoComplete.Visibility = Visibility.Hidden;
                if (!onLoad)
                {
                    txtCompanyName.SetError(isError: true);
                }
                myPanel.RefreshControl(txtCompanyName);
            }
            else
            {
                // At least three characters, such as "=A1", are needed before the cell is read.
                // When the cell text is non-empty, it is registered as the company straight away.
                if (txtCompanyName.Text.StartsWith("=") && txtCompanyName.Text.Trim().Length >= 3)
                {
                    string textFromCellAdress = string.Empty;
                    if (FunctionsAddin.GetTextFromCellAdress(txtCompanyName.Text) != null)
                    {
                        textFromCellAdress = FunctionsAddin.GetTextFromCellAdress(txtCompanyName.Text).Trim();
                    }

                    if (textFromCellAdress.IsNotEmpty())
                    {
                        SetRetrievedCompany(textFromCellAdress);
                    }

                    // A range such as "=A1:B2" is rejected with error 3040, and the method returns
                    // before any lookup.
                    if (txtCompanyName.Text.StartsWith("=") && txtCompanyName.Text.ContainsIgnoreCase(":"))
                    {
                        txtCompanyName.SetError(isAnError: true, null, "#Err 3040 - Multiple cells selection : you can only select one cell [" + txtCompanyName.Text + "]");
                        myPanel.RefreshControl(txtCompanyName);
                        return;
                    }
                    ValidateParameters();
                }
                txtCompanyName.SetError(isAnError: false, null, "");
                // Text containing "$", such as "=$A$1", skips the search, while "=A1" still
                // searches with its own text.
                if (!txtCompanyName.Text.ContainsIgnoreCase("$"))
                {
                    // The old source is cancelled and replaced before the new lookup, so an
                    // earlier pending lookup holds a cancelled token and the new one gets a fresh
                    // token.
                    if (cancellationTokenSource.Token.CanBeCanceled)
                    {
                        cancellationTokenSource.Cancel();
                        cancellationTokenSource = new CancellationTokenSource();
                    }
                    IEnumerable<ListCompanyViewModel> enumerable = await LoadInstrument(txtCompanyName.Text.Trim(), cancellationTokenSource.Token);
                    companylist = enumerable;
                    // List updates go through the control's Dispatcher, so they run on the UI
                    // thread after the await.
                    txtCompanyName.Dispatcher.Invoke(() =>
                    {
                        if (companylist != null && companylist.Any())
                        {
                            ContextView.Companies = new System.Collections.ObjectModel.ObservableCollection<ListCompanyViewModel>(companylist);
                            lock (AutoComplete)
                            {
                                AutoComplete.ItemsSource = companylist;
                            }
                            // The list is placed just below the code label, at the label's Y
                            // within Panel plus its Height, but only once Panel has a laid-out
                            // height.
                            if (Panel.ActualHeight > 0.0)
                            {
                                Canvas.SetTop(AutoComplete, txtCompanyCode.TransformToAncestor(Panel).Transform(new Point(0.0, 0.0)).Y + txtCompanyCode.Height);
                            }
                            int num = companylist.Count();
                            // When the text contains ":" and exactly one match comes back, that
                            // match is selected automatically; otherwise the list is shown and the
                            // code label hidden.
                            if (txtCompanyName.Text.Trim().Contains(":") && num == 1)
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
                            // With no results, the list is hidden, and an error is flagged unless
                            // the text is a cell reference.
                            if (AutoComplete.IsVisible)
                            {
                                AutoComplete.Visibility = Visibility.Hidden;
                            }
                            if (!txtCompanyName.Text.StartsWith("="))
                            {
                                txtCompanyName.SetError(isError: true);
                            }
                        }
                        myPanel.RefreshControl(txtCompanyName);
                    });
                }
            }
        }

        /// <summary>
        /// Stores the company code in ListMainParameters and shows it quoted in the preview, so
        /// code ABC appears as "ABC", with a trailing comma. A tooltip is loaded only for codes
        /// that Instrument.IsValidCode accepts.
        /// </summary>
        internal void SetRetrievedCompany(string companyCode)
        {
            AddToListParameters("company", companyCode, ListMainParameters, isDisplayResultOk: true);
            lblElementCompany.Text = "\"" + companyCode + "\", ";
            lblElementCompany.Foreground = ContextView.TitleColor;
            paramDetails.Visibility = Visibility.Visible;
            AutoComplete.Visibility = Visibility.Hidden;
            if (Instrument.IsValidCode(companyCode))
            {
                DisplayTooltip(txtCompanyName, display: true, companyCode);
            }
            DisplayResult();
            // Focus is left alone during F4. Editing an existing formula outside new-field mode
            // keeps focus on the company box; otherwise focus moves to the field combo.
            if (!fromF4KeyDown)
            {
                if (editFormula && !newField)
                {
                    txtCompanyName.Focus();
                }
                else
                {
                    cmbField.Focus();
                }
            }
        }

        /// <summary>
        /// Treated as coming from load unless the original source's text contains "InfTextBox" or
        /// the mouse is over the code label. Only then does the company box become the active
        /// control.
        /// </summary>
        private void TxtCompanyName_GotFocus(object sender, RoutedEventArgs e)
        {
            bool fromLoad = true;
            if (e.OriginalSource.ToString().ContainsIgnoreCase("InfTextBox") || txtCompanyCode.IsMouseOver)
            {
                fromLoad = false;
            }
            SetCompanyLinkFocus(fromLoad);
        }

        /// <summary>
        /// Errors and tooltip are cleared first. Empty text resets the selection and reloads the
        /// field list from ViewController. A leading "--" only shows errorField, and a single
        /// character clears the field through Field_Display with no argument.
        /// </summary>
        private void Field_TextChanged(object sender, TextChangedEventArgs e)
        {
            cmbField.SetError(isError: false);
            DisplayTooltip(cmbField, display: false);
            bool displayCustom = false;
            if (cmbField.Text.IsEmpty())
            {
                cmbField.SelectedIndex = -1;
                Field_Display();
                ContextView.StartFiels(ViewController.GetFields());
                cmbField.ItemsSource = ContextView.FieldSource;
            }
            else if (cmbField.Text.StartsWith("--"))
            {
                errorField.Visibility = Visibility.Visible;
            }
            else if (cmbField.Text.Length <= 1)
            {
                Field_Display();
            }
            else
            {
                // A reference of at least three characters reads the cell text. A range is
                // rejected with error 3040. Cell text starting with "#" is passed on as a custom
                // field with custom display kept.
                if (cmbField.Text.StartsWith("=") && cmbField.Text.Trim().Length >= 3)
                {
                    string text = string.Empty;
                    if (FunctionsAddin.GetTextFromCellAdress(cmbField.Text) != null)
                    {
                        text = FunctionsAddin.GetTextFromCellAdress(cmbField.Text).Trim();
                    }
                    if (cmbField.Text.StartsWith("=") && cmbField.Text.ContainsIgnoreCase(":"))
                    {
                        cmbField.SetError(isAnError: true, null, "#Err 3040 - Multiple cells selection : you can only select one cell [" + cmbField.Text + "]");
                        Field_Display();
                        myPanel.RefreshControl(cmbField);
                        return;
                    }
                    string customField = string.Empty;
                    if (text.StartsWith("#"))
                    {
                        customField = text;
                        displayCustom = true;
                    }
                    Field data = FieldManager.GetField(text);
                    Field_Display(data, displayCustom, customField);
                }
                else
                {
                    // A selected item is used when there is one; otherwise the trimmed text is
                    // looked up. Custom display is kept while _refCustom still equals the keyword
                    // SetFieldKeyword last built.
                    Field data2 = (cmbField.SelectedIndex != -1) ? (cmbField.SelectedItem as Field) : FieldManager.GetField(cmbField.Text.Trim());
                    if (_refCustom.EqualsIgnoreCase(_customField))
                    {
                        displayCustom = true;
                    }
                    Field_Display(data2, displayCustom);
                }
            }
            cmbField.SetError(isAnError: false, null, "");
            // The stored field error is shown again only for typed, non-reference text whose
            // keyword differs from _refCustom.
            if (_refField != null && !cmbField.Text.StartsWith("=") && !_refCustom.EqualsIgnoreCase(_customField))
            {
                cmbField.SetError(isAnError: true, _refField);
            }
            myPanel.RefreshControl(cmbField);
        }

        /// <summary>
        /// Has three branches: an authorized field with an id, a field that is not authorized, and
        /// no field or an empty id. Unless custom display is kept, custom settings and the
        /// calculation and stats toggles are cleared first.
        /// </summary>
        private void Field_Display(Field myField = null, bool displayCustom = false, string customField = null)
        {
            if (!displayCustom)
            {
                ClearCustomField();
                btnCalculation.IsChecked = false;
                btnStats.IsChecked = false;
            }
            lblElementField.Foreground = ContextView.TitleColor;
            fieldNotAuthorized = false;
            if (myField != null && myField.FieldId.IsNotEmpty() && myField.Authorized)
            {
                if (!FieldManager.isGlobalTimeSeriesField(myField))
                {
                    DisplayTooltip(cmbField, display: true);
                }
                paramDetails.Visibility = Visibility.Visible;
                // A field whose Services contain 8 drops the period parameter and marks the
                // reference period valid, which matches ReadyToCalcule skipping the period check
                // for it.
                isCompInfo = myField.Services.Any((int s) => s == 8);
                AddToListParameters("field", myField.FieldId, ListMainParameters, isDisplayResultOk: true);
                cmbCalculation.ItemsSource = ViewController.GetCalculationFields(myField);
                cmbCalculationDurationIndex.ItemsSource = ViewController.GetCalculationDurationIndex();
                cmbCalculationDurationPeriod.ItemsSource = ViewController.GetCalculationDurationPeriod(FieldManager.isCalculationField(myField));
                // Services containing 30 get the source list built with isEsgField set.
                if (myField.Services.Contains(30))
                {
                    cmbSource.ItemsSource = ViewController.GetSources(isEsgField: true);
                }
                else
                {
                    cmbSource.ItemsSource = ViewController.GetSources();
                }
                // Custom combos are filled when editing with a reference custom field and custom
                // display, or when a custom field came from a cell. Otherwise the custom controls
                // are simply enabled.
                if ((_refCustom != null && editFormula && displayCustom) || customField.IsNotEmpty())
                {
                    SetComboCustoms(customField);
                }
                else
                {
                    EnableCustomsFields();
                }
                SetFieldKeyword();
                // The comparison combo is cleared when it is showing and the new field is not a
                // beta or volatility field.
                if (cmbComparedInstrument.IsVisible && !FieldManager.isBetaOrVolatField(myField))
                {
                    EreaseBetaComboBox();
                }
                SetPeriodTitle(myField);
                if (!isCompInfo)
                {
                    if (FieldManager.isBetaOrVolatField(myField) || _refCustom == null && editFormula)
                    {
                        EnableBetaCalculation(myField);
                    }
                    SetDefaultPeriodValue(myField);
                }
                else
                {
                    cmbPeriod.Text = string.Empty;
                    RemoveFromListParameters("period", ListMainParameters, isDisplayResultOk: true);
                    errorPeriod.Visibility = Visibility.Hidden;
                    SetValidators(new Dictionary<string, bool>
                {
                    {
                        "referenceperiod",
                        true
                    }
                });
                }
                ValidateParameters();
                DisplayResult();
            }
            else if (myField != null && !myField.Authorized)
            {
                // A field that is not authorized only sets the flag and updates the keyword and
                // result; no field parameter is added.
                fieldNotAuthorized = true;
                SetFieldKeyword();
                DisplayResult();
            }
            else
            {
                // With no usable field, the field parameter is removed and the field-dependent
                // controls are reset to their defaults.
                RemoveFromListParameters("field", ListMainParameters);
                SetFieldKeyword();
                EnableCustomsFields();
                if (cmbComparedInstrument.IsVisible)
                {
                    EreaseBetaComboBox();
                }
                SetPeriodTitle();
                ValidateParameters();
                DisplayResult();
            }
        }

        /// <summary>
        /// Builds the keyword from ListMainParameters and stores it in _customField, which
        /// Field_TextChanged compares with _refCustom. A field alone gives "PX", and STAT_EST gives
        /// "#STAT_EST(PX,MEAN)". For calculations, "DATE" gives "#DATE(PX)", period YTD gives
        /// "#CHG(PX,YTD)", and otherwise duration and period are joined, as in "#CHG(PX,3M)".
        /// </summary>
        internal void SetFieldKeyword()
        {
            if (ListMainParameters.ContainsKey("field"))
            {
                string text = ListMainParameters["field"];
                if (ListMainParameters.ContainsKey("STAT_EST"))
                {
                    text = "#STAT_EST(" + ListMainParameters["field"] + "," + ListMainParameters["STAT_EST"] + ")";
                }
                else if (ListMainParameters.ContainsKey("calculation") || ListMainParameters.ContainsKey("calculationDuration") || ListMainParameters.ContainsKey("calculationDurationPeriod"))
                {
                    // A missing calculation is written as "#CALCULATION(". A missing duration
                    // falls back to the literal text "calculationDuration", and a missing period
                    // to nothing.
                    text = "#" + (ListMainParameters.ContainsKey("calculation") ? ListMainParameters["calculation"] : "calculation".ToUpper()) + "(" + ListMainParameters["field"];
                    if (ListMainParameters.ContainsKey("calculation") && ListMainParameters["calculation"].EqualsIgnoreCase("DATE"))
                    {
                        text += ")";
                    }
                    else if (ListMainParameters.ContainsKey("calculationDurationPeriod") && ListMainParameters["calculationDurationPeriod"].EqualsIgnoreCase("YTD"))
                    {
                        text = text + "," + ListMainParameters["calculationDurationPeriod"] + ")";
                    }
                    else
                    {
                        text = text + "," + (ListMainParameters.ContainsKey("calculationDuration") ? ListMainParameters["calculationDuration"] : "calculationDuration") + (ListMainParameters.ContainsKey("calculationDurationPeriod") ? ListMainParameters["calculationDurationPeriod"] : string.Empty) + ")";
                    }
                }
                lblFieldId.Text = "Keyword: " + text;
                lblElementField.Text = "\"" + text + "\", ";
                _customField = text;
                lblFieldId.Visibility = Visibility.Visible;
            }
            else
            {
                lblFieldId.Text = string.Empty;
                lblElementField.Text = "field, ";
                lblFieldId.Visibility = Visibility.Collapsed;
            }
        }

        /// <summary>
        /// Focusing the field combo hides the company list and makes the combo active.
        /// </summary>
        private void Field_GotFocus(object sender, RoutedEventArgs e)
        {
            AutoComplete.Visibility = Visibility.Hidden;
            myPanel.SetActiveControl(cmbField);
        }

        /// <summary>
        /// Typed text without a selection is matched loosely, through Matchs, when the combo loses
        /// focus.
        /// </summary>
        private void Field_LostFocus(object sender, RoutedEventArgs e)
        {
            if (cmbField.SelectedIndex < 0 && cmbField.Text.IsNotEmpty())
            {
                SetSelectedFieldItem(cmbField.Text.Trim(), matchIndex: true);
            }
        }

        /// <summary>
        /// The first matching item wins; when nothing matches, the selection is left unchanged.
        /// Loose matching uses Field.Matchs, and strict matching compares FieldId ignoring case.
        /// </summary>
        private void SetSelectedFieldItem(string fieldId, bool matchIndex = false)
        {
            foreach (Field item in cmbField.Items)
            {
                bool flag =matchIndex ? item.Matchs(fieldId) : item.FieldId.EqualsIgnoreCase(fieldId);
                if (flag)
                {
                    cmbField.SelectedIndex = cmbField.Items.IndexOf(item);
                    break;
                }
            }
        }
    }
}
