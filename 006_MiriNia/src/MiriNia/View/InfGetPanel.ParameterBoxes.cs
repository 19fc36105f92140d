/*
 * Handles input in the request panel's parameter boxes: the field search combo, the period and
 * reference boxes, the advanced-parameter boxes and the stats/calculation toggles. Most
 * text-changed handlers copy a trimmed box value into ListMainParameters or ListAdvParameters
 * under a fixed key, or remove that key when the box is empty. They then rebuild the
 * advanced-parameter label and call ValidateParameters and/or DisplayResult. Field search runs
 * ContextView.SearchField on a background thread that each new keystroke replaces; the result is
 * marshalled back through the Dispatcher to displayFieldDropdown. Text starting with "=" is
 * treated as a formula and handed to F4Key instead of being searched. Dropdown heights are capped
 * at 360 and shrunk when the panel lacks room below the combo.
 */
using Lantetix.Excel.Common.Business;
using System;
using System.Collections.Generic;
using System.Windows;
using System.Windows.Controls;
using Lantetix.Excel.Common;
using System.Linq;
using log4net;
using MiriNia.Model;
using System.Windows.Controls.Primitives;
using Lantetix.Excel.Common.Model;
using Lantetix.Excel.Common.Utils;
using ExcelDna.Integration;
using System.Windows.Input;
using System.Windows.Threading;
using System.Threading;
using System.Windows.Media;

namespace MiriNia.View {
    /// <summary>
    /// Logique d'interaction pour InfGetPanel.xaml
    /// </summary>
    public partial class InfGetPanel : UserControl {

        /// <summary>
        /// Runs on every key release in the field combo. Field_TextChanged always runs first.
        /// Formulas then go to F4Key, text of one character or less (or Escape) resets the field
        /// display, and any other text starts a background search for the current text.
        /// </summary>
        private void CmbField_KeyUp(object sender, KeyEventArgs e) {

            // We don't want to open dropdown if use hits the Tab key
            if (e.Key == Key.Tab) {
                return;
            }

            // Passing null event args lets the shared text handling run before the formula and
            // search branches below.
            Field_TextChanged(sender, null);

            if (cmbField.Text.Trim().StartsWith("=")) {
                F4Key(sender, e);
                return;
            }

            // On erase the content if the number of character is 1 or lower
            if (cmbField.Text.Length <= 1 || e.Key == Key.Escape) {
                // The reset closes the dropdown, clears the field display, restores the "field, "
                // placeholder in the label and clears any period error.
                cmbField.IsDropDownOpen = false;
                Field_Display(null, false);
                lblElementField.Text = "field, ";
                cmbPeriod.SetError(false);

            } else {
                // Convert.ToChar converts the numeric value of the Key enum, not the typed
                // character; the result is only used for the char.IsControl test below.
                char key = Convert.ToChar(e.Key);
                string searchText = cmbField.Text;

                // backspace or space button is not pressed
                if (e.Key != Key.Back && e.Key != Key.Space) {
                    // if it is a control character or (Ctrl or Shift) key is pressed
                    if (char.IsControl(key) ||
                        e.Key == Key.LeftCtrl || e.Key == Key.RightCtrl ||
                        e.Key == Key.LeftShift || e.Key == Key.RightShift ||
                        e.Key == Key.Escape || e.Key >= Key.Oem1) {
                        // Modifier keys, Escape, control codes and keys from Key.Oem1 upward end
                        // here without searching. Back and Space skip this test, so deleting a
                        // character or typing a space still triggers a search.
                        return;
                    }
                }
                // let's use ASYNC !                
                Action myDelegate = () => displayFieldDropdown(searchText);

                // The UI Dispatcher is captured here because DropdownTask runs off the UI thread
                // and must invoke displayFieldDropdown back on it.
                Dispatcher d = this.Dispatcher;
                // FieldSearchThread holds at most one running search. A previous search is aborted
                // before a thread for the new text starts, and every started thread is also added
                // to FunctionsAddin.listThread.
                if (FieldSearchThread == null) {
                    FieldSearchThread = new Thread(() => DropdownTask(searchText, d, myDelegate));
                    FieldSearchThread.Start();
                    FunctionsAddin.listThread.Add(FieldSearchThread);
                } else {
                    // If the abort or restart throws, the exception is logged at Info level and
                    // this keystroke starts no further search.
                    try {
                        FieldSearchThread.Abort();
                        FieldSearchThread = new Thread(() => DropdownTask(searchText, d, myDelegate));
                        FieldSearchThread.Start();
                        FunctionsAddin.listThread.Add(FieldSearchThread);
                    } catch (Exception ex) {
                        Log.Info(ex);
                    }
                }
            }
        }

        /// <summary>
        /// Called on the UI thread once SearchField has finished. Rebinds ItemsSource to
        /// ContextView.FieldSource, opens the dropdown if it is closed while keeping the typed text
        /// oldSearch, and then places the caret after the text.
        /// </summary>
        public void displayFieldDropdown(string oldSearch) {
            cmbField.ItemsSource = ContextView.FieldSource;

            if (!cmbField.IsDropDownOpen) {
                // this condition is necessary in order to get the expected behavior --> search in the dropdown'
                cmbField.SelectedIndex = -1;

                cmbField.IsDropDownOpen = true;
                cmbField.Text = oldSearch;  // setText resets the cursor position to 1, so second setText will reset it to the correct position

            }

            // set cursor to the end of the typed text. So the next typed letter will be added correctly
            TextBox TextPart = (TextBox)cmbField.Template.FindName("PART_EditableTextBox", cmbField);
            // PART_EditableTextBox is the text box inside the ComboBox template. A zero selection
            // length means no text is highlighted, so the next key appends instead of replacing
            // the selection.
            TextPart.SelectionLength = 0;
            TextPart.SelectionStart = cmbField.Text.Length;
        }

        /// <summary>
        /// Choosing an item writes its FieldId into the text, not its display string. An index of
        /// -1, which displayFieldDropdown sets, keeps the typed text. Field_TextChanged runs in
        /// both cases.
        /// </summary>
        private void cmbField_SelectionChanged(object sender, SelectionChangedEventArgs e) {
            // when a element is selected in the dropDown modify the text box accordingly
            if (cmbField.SelectedIndex != -1) {
                cmbField.Text = ((Field)cmbField.SelectedItem).FieldId;
            }

            Field_TextChanged(sender, null);
        }

        /// <summary>
        /// Body of the search thread. d.Invoke blocks until displayFieldDropdown has run on the UI
        /// thread. Any exception, including the abort raised from CmbField_KeyUp, is caught here
        /// and logged at Debug level.
        /// </summary>
        public void DropdownTask(string searchText, Dispatcher d, Action myDelegate) {
            try {
                ContextView.SearchField(searchText);
                d.Invoke(myDelegate);
            } catch (Exception ex) {
                Log.Debug("DropdownTask", ex);
            }
        }

        /// <summary>
        /// Copies the field label into lblParameterRef and makes cmbField the active control before
        /// ShowSetLinkCell receives the current field text.
        /// </summary>
        private void FieldLinkCell_click(object sender, RoutedEventArgs e) {
            lblParameterRef.Text = lblField.Text;
            myPanel.SetActiveControl(cmbField);

            ShowSetLinkCell(cmbField.Text);
        }



        /// <summary>
        /// An empty period removes the "period" parameter, restores the label, hides the result and
        /// revalidates. Non-empty text is checked with isValidPeriod, adjusts the Duration box,
        /// rejects cell ranges, marks the period validator as valid and refreshes the display.
        /// Finally the text is compared with _refPeriod.
        /// </summary>
        private void cmbPeriod_TextChanged(object sender, TextChangedEventArgs e) {
            // The sample hint appears only when the box is empty and the mouse is outside it, the
            // same rule Period_MouseLeave applies.
            if (cmbPeriod.Text.IsEmpty() && !cmbPeriod.IsMouseOver) {
                periodSample.Visibility = Visibility.Visible;
            }
            if (cmbPeriod.Text.IsEmpty()) {
                RemoveFromListParameters("period", ListMainParameters, false);
                lblElementPeriod.Text = "period, ";
                cmbPeriod.SetError(false);
                searchResult.Visibility = Visibility.Collapsed;
                ValidateParameters();
                DisplayResult();
                // if the period is empty and the period's title is Duration and there is a duration
                // we send the duration for a error validation
                if (periodTitle.Text.EqualsIgnoreCase("duration") && cmbDuration.Text.IsNotEmpty()) {
                    // Duration is re-enabled here because a keyword period further down disables
                    // it.
                    cmbDuration.IsEnabled = true;
                    AddToListParameters("duration", cmbDuration.Text, ListAdvParameters, _validators["duration"]);
                }
                return;
            }

            // Once the box holds text, the sample hint is hidden, but it stays in the layout.
            periodSample.Visibility = Visibility.Hidden;

            ResultValidation validation = new ResultValidation();

            Dictionary<string, ResultValidation> reponses;

            // When a field is already chosen, the period is validated against that field's id;
            // otherwise null is passed as the field id. Only the first response is used
            // afterwards.
            if (ListMainParameters.ContainsKey("field")) {
                // CHECK THAT REQUEST PERIOD VALIDATION (AND IT'S FIELD) ARE VALID 
                Field field = FieldManager.getFieldById(ListMainParameters["field"]);
                reponses = isValidPeriod(cmbPeriod.Text, field.FieldId, validation);
            } else {
                reponses = isValidPeriod(cmbPeriod.Text, null, validation);
            }

            //taking the first validation in the list. 
            validation = reponses.First().Value;

            // if a grayed error is present we don't display a visible one. But we keep the info
            if (isAPeriodError(validation.Text)) {
                // The visible error state is set, to the inverse of IsValid, only when
                // isAPeriodError accepts the validation text.
                cmbPeriod.SetError(!validation.IsValid);
            }


            // if the period is not valid and the period's title is Duration and there is a duration
            // we send the duration for a error validation
            // if the period is valid and the period's title is Duration and there is a duration
            // we remove the duration for it's validation (we don't have error if it is valid)                
            if (periodTitle.Text.EqualsIgnoreCase("duration") && cmbDuration.Text.IsNotEmpty()) {
                // if it is a keyword (so an entire period like 'one_year') we disable the Duration box
                if (cmbPeriod.Items.Contains(new Period { Id = reponses.First().Key, Description = "" })) {
                    // A Period built from the first response key, with an empty Description, is
                    // matched against the combo items. When Contains finds it (this depends on
                    // Period's equality), the period counts as a keyword: Duration is disabled and
                    // its validator is marked valid.
                    cmbDuration.IsEnabled = false;
                    SetValidators(new Dictionary<string, bool> { { "duration", true } });

                    // if it's not a keyword (so a period like 'one') we check the duration
                } else if (periodTitle.Text.EqualsIgnoreCase("duration") && cmbDuration.Text.IsNotEmpty()) {
                    // For a non-keyword period, Duration is enabled again and re-added to
                    // ListAdvParameters with its current validator, and the period error is
                    // cleared.
                    if (!cmbPeriod.Items.Contains(new Period { Id = reponses.First().Key, Description = "" })) {
                        cmbDuration.IsEnabled = true;
                        AddToListParameters("duration", cmbDuration.Text, ListAdvParameters, _validators["duration"]);
                        cmbPeriod.SetError(false);
                    }
                }
            }

            // A formula containing ':' refers to a range, but only one cell is accepted. Error
            // 3040 is shown with the text, and handling stops before the validators are touched.
            if (cmbPeriod.Text.StartsWith("=") && cmbPeriod.Text.ContainsIgnoreCase(":")) {
                cmbPeriod.SetError(true, null, "#Err 3040 - Multiple cells selection : you can only select one cell [" + cmbPeriod.Text + "]");
                myPanel.RefreshControl(cmbPeriod, false);
                return;
            } else {
                // A valid single value clears the error, marks the period validator as valid,
                // refreshes the stat/estimate options, revalidates and redraws. An invalid
                // validation stops here, before the reference comparison.
                cmbPeriod.SetError(false, null, "");

                SetValidators(new Dictionary<string, bool> { { "period", true } });

                RefreshStatEstOption();
                ValidateParameters();
                DisplayResult();

                myPanel.RefreshControl(cmbPeriod, false);

                if (!validation.IsValid) {
                    return;
                }
            }

            // These two checks run in order. Text that differs from _refPeriod clears the error.
            // Then any literal (non-formula) text is flagged against _refPeriod whenever a
            // reference exists, overriding the clear just made.
            if (!cmbPeriod.Text.Equals(_refPeriod)) {
                cmbPeriod.SetError(false);
            }
            if (_refPeriod != null && !cmbPeriod.Text.StartsWith("=")) {
                cmbPeriod.SetError(true, _refPeriod, null);
            }

            myPanel.RefreshControl(cmbPeriod, false);
        }

        private void Period_MouseEnter(object sender, MouseEventArgs e) {
            // The hint is hidden while hovering; Period_MouseLeave shows it again only if the box
            // is still empty.
            periodSample.Visibility = Visibility.Hidden;
        }

        private void Period_MouseLeave(object sender, MouseEventArgs e) {
            if (cmbPeriod.Text.IsEmpty() && !cmbPeriod.IsMouseOver) {
                periodSample.Visibility = Visibility.Visible;
            }
        }

        private void CmbPeriod_GotFocus(object sender, RoutedEventArgs e) {
            // Registers the period box as the panel's active control.
            myPanel.SetActiveControl(cmbPeriod);
        }

        private void CmbPeriod_LostFocus(object sender, RoutedEventArgs e) {
            // Text that ParseMultiFormat reads as a date is mirrored into dpRefDate. That fires
            // datePicker_SelectionChanged, which writes the short date string back into cmbPeriod
            // when onLoad is false, so the typed date may be reformatted.
            if (DateTimeWrapper.ParseMultiFormat(cmbPeriod.Text, out DateTime myDate)) {
                dpRefDate.SelectedDate = myDate;
            }
        }

        /// <summary>
        /// Only formula text is handled, by passing it to F4Key; any other key release does
        /// nothing.
        /// </summary>
        private void CmbPeriod_KeyUp(object sender, KeyEventArgs e) {
            // we don't display the description of a formula
            if (cmbPeriod.Text.Trim().StartsWith("=")) {
                F4Key(sender, e);
                return;
            }
        }

        /// <summary>
        /// The handler dispatches on the sender's Name. onLoad suppresses write-back while the
        /// panel loads. Dates are written with ToShortDateString, so the format follows the current
        /// culture.
        /// </summary>
        private void datePicker_SelectionChanged(object sender, SelectionChangedEventArgs e) {
            string name = ((DatePicker)sender).Name;
            if (name.Equals(dpRefDate.Name) && !onLoad) {
                // we set the text box value with the selected date
                if (dpRefDate.SelectedDate.HasValue) {
                    cmbPeriod.Text = dpRefDate.SelectedDate.Value.ToShortDateString();
                }
            } else if (name.Equals(dpRefDateAdvParam.Name) && !onLoad) {
                // we set the text box value with the selected date
                if (dpRefDateAdvParam.SelectedDate.HasValue) {
                    cmbReferenceDate.Text = dpRefDateAdvParam.SelectedDate.Value.ToShortDateString();
                }
            }
        }

        private void ControlGotFocus(object sender, RoutedEventArgs e) {
            // Shared focus handler that makes whichever control received focus the active one in
            // myPanel.
            myPanel.SetActiveControl((Control)sender);
        }

        private void RefPeriod_MouseEnter(object sender, MouseEventArgs e) {
            refPeriodSample.Visibility = Visibility.Hidden;
        }

        private void RefPeriod_MouseLeave(object sender, MouseEventArgs e) {
            if (cmbRefPeriod.Text.IsEmpty() && !cmbRefPeriod.IsMouseOver) {
                refPeriodSample.Visibility = Visibility.Visible;
            }
        }

        private void RefDate_MouseEnter(object sender, MouseEventArgs e) {
            refDateSample.Visibility = Visibility.Hidden;
        }

        private void RefDate_MouseLeave(object sender, MouseEventArgs e) {
            if (cmbReferenceDate.Text.IsEmpty() && !cmbReferenceDate.IsMouseOver) {
                refDateSample.Visibility = Visibility.Visible;
            }
        }

        /// <summary>
        /// Empty text with the mouse outside the box removes "referenceperiod" without
        /// revalidating. Empty text while hovering also removes it but does revalidate. Non-empty
        /// text is stored trimmed. The advanced label is rebuilt in every case.
        /// </summary>
        private void cmbRefPeriod_TextChanged(object sender, TextChangedEventArgs e) {
            if (cmbRefPeriod.Text.IsEmpty() && !cmbRefPeriod.IsMouseOver) {
                refPeriodSample.Visibility = Visibility.Visible;
                RemoveFromListParameters("referenceperiod", ListAdvParameters, true);
            } else {
                refPeriodSample.Visibility = Visibility.Hidden;
                if (cmbRefPeriod.Text.IsEmpty()) {
                    RemoveFromListParameters("referenceperiod", ListAdvParameters, true);
                } else {
                    AddToListParameters("referenceperiod", cmbRefPeriod.Text.Trim(), ListAdvParameters, true);
                }
                ValidateParameters();
            }

            lblElementAdvParameters.Text = DisplayAdvancedParameters(ListAdvParameters);

            if (cmbRefPeriod.Text.IsNotEmpty()) {
                DisplayResult();
            } else {
                // When the reference period is cleared, a field is set, the period is empty and
                // the period title mentions "period", the result is hidden and the period label is
                // reset.
                if (cmbField.Text.IsNotEmpty() && cmbPeriod.Text.IsEmpty() && periodTitle.Text.ContainsIgnoreCase("period")) {
                    searchResult.Visibility = Visibility.Collapsed;
                    lblElementPeriod.Text = "period, ";
                    ValidateParameters();
                }
            }
        }

        /// <summary>
        /// Works like cmbRefPeriod_TextChanged. Text that parses as a date is stored as an
        /// eight-digit yyyyMMdd string; unparsable text is stored trimmed as typed.
        /// </summary>
        private void cmbRefDate_TextChanged(object sender, TextChangedEventArgs e) {
            if (cmbReferenceDate.Text.IsEmpty() && !cmbReferenceDate.IsMouseOver) {
                refDateSample.Visibility = Visibility.Visible;
                RemoveFromListParameters("referencedate", ListAdvParameters, true);
            } else {
                refDateSample.Visibility = Visibility.Hidden;

                if (cmbReferenceDate.Text.IsEmpty()) {
                    RemoveFromListParameters("referencedate", ListAdvParameters, true);
                } else {
                    if (DateTimeWrapper.ParseMultiFormat(cmbReferenceDate.Text, out DateTime myDate)) {
                        string formatedDate = myDate.ToString("yyyyMMdd");
                        AddToListParameters("referencedate", formatedDate, ListAdvParameters, true);
                    } else {
                        AddToListParameters("referencedate", cmbReferenceDate.Text.Trim(), ListAdvParameters, true);
                    }
                }
                ValidateParameters();
            }

            lblElementAdvParameters.Text = DisplayAdvancedParameters(ListAdvParameters);

            if (cmbReferenceDate.Text.IsNotEmpty()) {
                DisplayResult();
            } else {
                // Same reset as for the reference period, but only when the period title mentions
                // "date".
                if (cmbField.Text.IsNotEmpty() && cmbPeriod.Text.IsEmpty() && periodTitle.Text.ContainsIgnoreCase("date")) {
                    searchResult.Visibility = Visibility.Collapsed;
                    lblElementPeriod.Text = "period, ";
                    ValidateParameters();
                }
            }
        }

        /// <summary>
        /// Shared handler for the two toggles, told apart by Name. Each toggle enables and shows
        /// its own combos, and turning one on unchecks the other, so at most one stays checked.
        /// Failures are logged and sent with ServerService.sendCrashReport.
        /// </summary>
        private void btn_Check(object sender, RoutedEventArgs e) {
            try {
                var btn = ((ToggleButton)sender);
                bool isOn = btn.IsChecked == true;
                if (btn.Name.Equals(btnStats.Name)) {
                    cmbStats.IsEnabled = isOn;
                    cmbStats.Visibility = isOn ? Visibility.Visible : Visibility.Collapsed;
                    if (isOn && btnCalculation.IsChecked == true) {
                        btnCalculation.IsChecked = false;
                    }
                } else if (btn.Name.Equals(btnCalculation.Name)) {
                    cmbCalculation.IsEnabled = isOn;
                    cmbCalculationDurationIndex.IsEnabled = isOn;
                    cmbCalculationDurationPeriod.IsEnabled = isOn;
                   
                    cmbCalculation.Visibility = isOn ? Visibility.Visible : Visibility.Collapsed;
                    cmbCalculationDurationIndex.Visibility = isOn ? Visibility.Visible : Visibility.Collapsed;
                    cmbCalculationDurationPeriod.Visibility = isOn ? Visibility.Visible : Visibility.Collapsed;
                    if (isOn && btnStats.IsChecked == true) {
                        btnStats.IsChecked = false;
                    }
                }
            } catch (Exception ex) {
                Log.Error("btn_check()", ex);
                ServerService.sendCrashReport(ex);
            }
        }

        private void cmbReferenceDate_LostFocus(object sender, RoutedEventArgs e) {
            // Mirrors a parsable reference date into dpRefDateAdvParam. The picker's change
            // handler then rewrites cmbReferenceDate in short-date form.
            if (DateTimeWrapper.ParseMultiFormat(cmbReferenceDate.Text, out DateTime myDate)) {
                dpRefDateAdvParam.SelectedDate = myDate;
            }
        }

        /// <summary>
        /// Stores or removes the trimmed "source" value, then rebuilds the advanced label and the
        /// result.
        /// </summary>
        private void cmbSource_TextChanged(object sender, TextChangedEventArgs e) {
            if (cmbSource.Text.IsNotEmpty()) {
                AddToListParameters("source", cmbSource.Text.Trim(), ListAdvParameters, true);
            } else {
                RemoveFromListParameters("source", ListAdvParameters, true);
            }

            lblElementAdvParameters.Text = DisplayAdvancedParameters(ListAdvParameters);
            DisplayResult();
        }

        private void cmbCurrency_TextChanged(object sender, TextChangedEventArgs e) {
            if (cmbCurrency.Text.IsNotEmpty()) {
                // A selected item wins; otherwise GetCurrency looks the currency up from the typed
                // text. An unknown currency shows error 3032 and returns early, because
                // SetAdvParameterError already refreshes the label and the result.
                CurrencyItem currency = (CurrencyItem)cmbCurrency.SelectedItem ?? CurrencyItem.GetCurrency(cmbCurrency.Text);
                if (currency == null) {
                    SetAdvParameterError(sender, "currency", "#Err 3032 - Currency : Invalid currency code or name [" + cmbCurrency.Text + "]");
                    return;
                } else {
                    // Erases any earlier currency error first. The value then stored is the code
                    // after transformLocalCurrencies, which replaces the raw text that
                    // SetAdvParameterError has just written.
                    SetAdvParameterError(sender, "currency", "#Err 3032 - Currency : Invalid currency code or name", true);
                    AddToListParameters("currency", CurrencyItem.transformLocalCurrencies(currency.Code, true), ListAdvParameters, true);
                }
            } else {
                RemoveFromListParameters("currency", ListAdvParameters, true);
            }

            lblElementAdvParameters.Text = DisplayAdvancedParameters(ListAdvParameters);
            DisplayResult();
        }

        /// <summary>
        /// resultDetails can hold two error messages joined by " &amp; ": 3003 (index) and 3032
        /// (currency). Each control replaces or erases only its own message. Afterwards the raw
        /// combo text is stored under listKey whether valid or not, and the message goes to
        /// DisplayResultErrorParamater.
        /// </summary>
        private void SetAdvParameterError(object sender, string listKey, string message, bool ereaseMessage = false) {
            string controlName = ((ComboBox)sender).Name;

            // Any text that holds neither of the two known errors is discarded before merging.
            if (!resultDetails.Text.ContainsIgnoreCase("#Err 3003 - Invalid Index code or name")
                && !resultDetails.Text.ContainsIgnoreCase("#Err 3032 - Currency : Invalid currency code or name")) {
                resultDetails.Text = string.Empty;
            }

            if (resultDetails.Text.IsNotEmpty()) {
                if (controlName.Equals(cmbCurrency.Name)) {
                    if (!resultDetails.Text.ContainsIgnoreCase("#Err 3032 - Currency : Invalid currency code or name")) {
                        resultDetails.Text += ereaseMessage ? string.Empty : " & " + message;
                    } else {
                        // Example: "=#Err 3003 ... & #Err 3032 ..." splits into two parts. Erasing
                        // the currency error empties rep[1], which leaves only the index message
                        // with a trailing space.
                        var rep = resultDetails.Text.Split('&');
                        if (rep.Length > 1) {
                            if (rep[0].ContainsIgnoreCase("#Err 3032 - Currency : Invalid currency code or name")) {
                                rep[0] = ereaseMessage ? string.Empty : message + " & ";
                                resultDetails.Text = rep[0] + rep[1];
                            } else if (rep[1].ContainsIgnoreCase("#Err 3032 - Currency : Invalid currency code or name")) {
                                rep[1] = ereaseMessage ? string.Empty : " & " + message;
                                resultDetails.Text = rep[0] + rep[1];
                            }
                        } else {
                            // With a single part that already holds this control's error, the
                            // whole text becomes "=" plus the new message, or empty when erasing.
                            resultDetails.Text = ereaseMessage ? string.Empty : "=" + message;
                        }
                    }
                } else if (controlName.Equals(cmbComparedInstrument.Name)) {
                    if (!resultDetails.Text.ContainsIgnoreCase("#Err 3003 - Invalid Index code or name")) {
                        resultDetails.Text += ereaseMessage ? string.Empty : " & " + message;
                    } else {
                        var rep = resultDetails.Text.Split('&');
                        if (rep.Length > 1) {
                            if (rep[0].ContainsIgnoreCase("#Err 3003 - Invalid Index code or name")) {
                                rep[0] = ereaseMessage ? string.Empty : message + " & ";
                                resultDetails.Text = rep[0] + rep[1];
                            } else if (rep[1].ContainsIgnoreCase("#Err 3003 - Invalid Index code or name")) {
                                rep[1] = ereaseMessage ? string.Empty : " & " + message;
                                resultDetails.Text = rep[0] + rep[1];
                            }
                        } else {
                            resultDetails.Text = ereaseMessage ? string.Empty : "=" + message;
                        }
                    }
                }
            } else {
                // Empty details start fresh with the "=" prefix, or stay empty when erasing.
                resultDetails.Text = ereaseMessage ? string.Empty : "=" + message;
            }

            searchResult.Visibility = Visibility.Visible;

            // The raw combo text is stored even for an invalid value; the currency handler
            // overwrites it with the code when the value is valid.
            AddToListParameters(listKey, ((ComboBox)sender).Text, ListAdvParameters, true);

            lblElementAdvParameters.Text = DisplayAdvancedParameters(ListAdvParameters);

            // The message is passed on whether or not ereaseMessage is set.
            DisplayResultErrorParamater(message, false);
        }

        private void cmbDataSetType_TextChanged(object sender, TextChangedEventArgs e) {
            if (cmbDataSetType.Text.IsNotEmpty()) {
                AddToListParameters("datasettype", cmbDataSetType.Text.Trim(), ListAdvParameters, true);
            } else {
                RemoveFromListParameters("datasettype", ListAdvParameters, true);
            }

            // isForecastPeriod is true only for "forecast", compared ignoring case, and it is set
            // before RefreshStatEstOption reads the options.
            isForecastPeriod = (cmbDataSetType.Text.IsNotEmpty() && cmbDataSetType.Text.EqualsIgnoreCase("forecast")) ? true : false;

            RefreshStatEstOption();

            lblElementAdvParameters.Text = DisplayAdvancedParameters(ListAdvParameters);

            DisplayResult();
        }

        private void cmbScaleFactor_TextChanged(object sender, TextChangedEventArgs e) {
            // Stores or removes the trimmed "scalefactor" value, then rebuilds the label and the
            // result.
            if (cmbScaleFactor.Text.IsNotEmpty()) {
                AddToListParameters("scalefactor", cmbScaleFactor.Text.Trim(), ListAdvParameters, true);
            } else {
                RemoveFromListParameters("scalefactor", ListAdvParameters, true);
            }

            lblElementAdvParameters.Text = DisplayAdvancedParameters(ListAdvParameters);
            DisplayResult();
        }

        private void txtRounding_TextChanged(object sender, TextChangedEventArgs e) {
            // Stores or removes the trimmed "roundingdecimals" text without checking that it is
            // numeric.
            if (txtRounding.Text.IsNotEmpty()) {
                AddToListParameters("roundingdecimals", txtRounding.Text.Trim(), ListAdvParameters, true);
            } else {
                RemoveFromListParameters("roundingdecimals", ListAdvParameters, true);
            }

            lblElementAdvParameters.Text = DisplayAdvancedParameters(ListAdvParameters);
            DisplayResult();
        }

        private void txtBackPadding_TextChanged(object sender, TextChangedEventArgs e) {
            // Stores or removes the trimmed "backpadding" text, then rebuilds the label and the
            // result.
            if (txtBackPadding.Text.IsNotEmpty()) {
                AddToListParameters("backpadding", txtBackPadding.Text.Trim(), ListAdvParameters, true);
            } else {
                RemoveFromListParameters("backpadding", ListAdvParameters, true);
            }

            lblElementAdvParameters.Text = DisplayAdvancedParameters(ListAdvParameters);
            DisplayResult();
        }

        private void Grid_SizeChanged(object sender, SizeChangedEventArgs e) {
            // Keeps the AutoComplete popup as wide as the company-name box whenever the grid
            // resizes.
            AutoComplete.Width = txtCompanyName.ActualWidth;
        }


        /// <summary>
        /// Picks the container that holds the combo: combos in AdvancedSettings or CalcSettings are
        /// measured inside that grid, plus the grid's offset within Panel; main combos are measured
        /// inside Panel with a zero offset. The drop-down height is capped at 360 and shrunk so it
        /// fits. senderBottom holds the Y of the combo's top-left corner.
        /// </summary>
        private void ChangeDropDownPosition(object sender) {
            ComboBox cb = (ComboBox)sender;
            string senderName = cb.Name;

            Grid grid = null;
            double gridBelowHeight = 0;

            if (senderName.Equals(cmbCurrency.Name) ||
                senderName.Equals(cmbRefPeriod.Name) ||
                senderName.Equals(cmbReferenceDate.Name) ||
                senderName.Equals(cmbSource.Name) ||
                senderName.Equals(cmbScaleFactor.Name) ||
                senderName.Equals(cmbDataSetType.Name)) {
                grid = AdvancedSettings;
                gridBelowHeight = AdvancedSettings.TransformToAncestor(Panel).Transform(new Point(0, 0)).Y;
            } else if (senderName.Equals(cmbComparedInstrument.Name)
            || senderName.Equals(cmbFrequency.Name)
            || senderName.Equals(cmbDuration.Name)) {
                grid = CalcSettings;
                gridBelowHeight = CalcSettings.TransformToAncestor(Panel).Transform(new Point(0, 0)).Y;
            } else if (senderName.Equals(cmbField.Name)
            || senderName.Equals(cmbFormatOutput.Name)
            || senderName.Equals(cmbPeriod.Name)
            || senderName.Equals(cmbStats.Name)
            || senderName.Equals(cmbCalculation.Name)
            || senderName.Equals(cmbCalculationDurationIndex.Name)
            || senderName.Equals(cmbCalculationDurationPeriod.Name)) {
                grid = Panel;
            }

            double senderBottom = cb.TransformToAncestor(grid).Transform(new Point(0, 0)).Y;
            double heightFreeSpace = 0;
            cb.MaxDropDownHeight = 360;
            // Example: with ActualHeight 600, offset 200 and Y 100, the sum 660 exceeds 600, so
            // the free space is 600 - (200 + 100 + 12) = 288 and becomes the cap. Zero or negative
            // free space keeps 360.
            if (senderBottom + gridBelowHeight + cb.MaxDropDownHeight > ActualHeight) {
                heightFreeSpace = ActualHeight - (gridBelowHeight + senderBottom + 12);
            }

            if (heightFreeSpace > 0) {
                cb.MaxDropDownHeight = heightFreeSpace;
            }
        }

        private void OnDropDownOpened(object sender, EventArgs e) {
            // Recomputed on each opening because the layout and the expanded sections may have
            // changed since the last one.
            ChangeDropDownPosition(sender);
        }

        private void Stats_Click(object sender, RoutedEventArgs e) {
            // Clears any custom stats or calculation values first. When checked, unchecks
            // Calculation and shows the stats settings; when unchecked, marks the STAT_EST
            // validator as valid.
            EreaseCustomComboBox();
            if (btnStats.IsChecked == true) {
                btnCalculation.IsChecked = false;
                ShowCustomSettings(true, false, btnStats.IsVisible, btnCalculation.IsVisible);

                CustomsFields.Visibility = Visibility.Visible;
            } else {
                SetValidators(new Dictionary<string, bool> { { "STAT_EST", true } });
            }
        }

        private void CalculationField_Click(object sender, RoutedEventArgs e) {
            // Same as Stats_Click for Calculation. When unchecked, the three calculation
            // validators are marked valid together.
            EreaseCustomComboBox();
            if (btnCalculation.IsChecked == true) {
                btnStats.IsChecked = false;
                ShowCustomSettings(false, true, btnStats.IsVisible, true);

                CustomsFields.Visibility = Visibility.Visible;
            } else {
                SetValidators(new Dictionary<string, bool> { { "calculation", true }, { "calculationDuration", true }, { "calculationDurationPeriod", true } });
            }
        }

        /// <summary>
        /// The clearing must come before SetFieldKeyword so the keyword is built from the emptied
        /// custom values.
        /// </summary>
        internal void EreaseCustomComboBox() {
            ClearCustomField();
            SetFieldKeyword();
        }

        /// <summary>
        /// Parameters are removed only when the boxes hold text. For calculationDurationPeriod, the
        /// third argument is true only when that box is already empty. Emptying cmbStats here fires
        /// cmbStats_TextChanged. Both custom panels collapse in every case.
        /// </summary>
        internal void ClearCustomField() {
            if (cmbCalculation.Text.IsNotEmpty() || cmbCalculationDurationIndex.Text.IsNotEmpty()) {
                RemoveFromListParameters("calculation", ListMainParameters);
                RemoveFromListParameters("calculationDuration", ListMainParameters);
                RemoveFromListParameters("calculationDurationPeriod", ListMainParameters, cmbCalculationDurationPeriod.Text.IsEmpty());

                cmbCalculation.Text = string.Empty;
                cmbCalculationDurationIndex.Text = string.Empty;
                cmbCalculationDurationPeriod.Text = string.Empty;
            }
            if (cmbStats.Text.IsNotEmpty()) {
                RemoveFromListParameters("STAT_EST", ListMainParameters);
                cmbStats.Text = string.Empty;
            }

            customDefinition.Visibility = Visibility.Collapsed;
            CustomsFields.Visibility = Visibility.Collapsed;
        }

        private void cmbStats_TextChanged(object sender, TextChangedEventArgs e) {
            if (cmbStats.Text.IsNotEmpty()) {
                // A non-empty STAT_EST goes into ListMainParameters, and the field keyword and
                // default period are then recomputed from it.
                AddToListParameters("STAT_EST", cmbStats.Text.Trim(), ListMainParameters, true);

                SetFieldKeyword();
                SetDefaultPeriodValue();

                // compare with the original formula or value
                if (_refField != null && cmbField.Text.StartsWith("=") && !_refCustom.EqualsIgnoreCase(_customField)) {
                    // A formula field with a reference value is flagged against _refField when
                    // _refCustom differs from _customField.
                    cmbField.SetError(true, _refField, null);
                }

                DisplayResult();
            } else {
                // Clearing the selection keeps a stale item from refilling the text. The result
                // stays hidden while the calculation box is visible or has text; otherwise it is
                // redrawn.
                cmbStats.SelectedIndex = -1;
                RemoveFromListParameters("STAT_EST", ListMainParameters, true);

                SetFieldKeyword();
                SetDefaultPeriodValue();
                if (cmbCalculation.IsVisible || cmbCalculation.Text.IsNotEmpty()) {
                    searchResult.Visibility = Visibility.Collapsed;
                } else {
                    DisplayResult();

                }
                customDefinition.Visibility = Visibility.Collapsed;
            }
        }
    }
}
