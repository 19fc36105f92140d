/*
 * Dialog that lets the user pick a field and writes the chosen identifier into a target Excel
 * cell. On load it positions itself, shows the cell address and current text, and fills the
 * editable combo box from ViewController. Two toggles switch the combo between Field items held by
 * ContextView and RTDFields items held by RTDContext. Typing filters the active list through the
 * context's SearchField, leaving the combo resolves typed text to a matching item, and selecting a
 * Field shows its keyword and a shared FieldAvailability table. Apply, via the button or Return,
 * writes the identifier, selects the next cell and closes.
 */
using MiriNia.Model;
using Lantetix.Excel.Common.Business;
using Microsoft.Office.Interop.Excel;
using System.Collections.Generic;
using System.Linq;
using System.Windows;
using System.Windows.Input;
using System.Windows.Media;
using System.Drawing;
using Lantetix.Excel.Common.Utils;
using System;
using System.Diagnostics;

namespace MiriNia.View
{
    /// <summary>
    /// Interaction logic for FieldPicker.xaml
    /// </summary>
    public partial class FieldPicker : System.Windows.Window
    {
        /// <summary>
        /// Bound as DataContext; it supplies the Field list and the colours applied in the
        /// constructor.
        /// </summary>
        public InfGetContext ContextView { get; private set; }

        //The range for after set the function
        private Microsoft.Office.Interop.Excel.Range _CellTarget;

        /// <summary>
        /// Set only while Window_Loaded replays a key press, so that CmbField_KeyUp keeps the
        /// selection that came from the cell's existing text.
        /// </summary>
        private bool fromLoad;
        public RTDContext RTDContext { get; private set; }

        private System.Windows.Controls.UserControl FieldAvailabilityUC { get; set; }

        /// <summary>
        /// Created once and reused as the content of FieldAvailabilityUC for every Field selection;
        /// updateData rebuilds its grid each time.
        /// </summary>
        private FieldAvailability fieldAvailability { get; set; }

        public FieldPicker(Microsoft.Office.Interop.Excel.Range cellTarget)
        {
            this.ContextView = new InfGetContext();
            this.RTDContext = new RTDContext();
            // DataContext is set before InitializeComponent, so bindings in the markup see
            // ContextView from the start.
            this.DataContext = this.ContextView;

            InitializeComponent();

            this._CellTarget = cellTarget;

            this.txtCellTarget.Foreground = this.ContextView.TitleColor;
            this.PanelFieldPicker.Background = this.ContextView.BackgroundColor;

            this.lblFieldId.Foreground = this.ContextView.InfoColor;

            this.lblWarning.Foreground = this.ContextView.TextErrorColor;

            this.FieldAvailabilityUC = this.fieldAvailabilityUC;
            this.fieldAvailability = new FieldAvailability();
        }

        /// <summary>
        /// With a non-negative mouse X, the window is centered on the primary screen. Otherwise it
        /// opens at the mouse point and is shifted left or up by its own size plus 5 when it would
        /// pass that screen's working area width or height.
        /// </summary>
        private void SetPosition()
        {
            System.Drawing.Point point = WpfScreen.GetMousePositionWindowsForms();

            if (point.X >= 0)
            {
                this.Left = (Lantetix.Excel.Common.Utils.WpfScreen.GetNativePrimaryScreenSize(this).Width - this.Width) / 2;
                this.Top = (Lantetix.Excel.Common.Utils.WpfScreen.GetNativePrimaryScreenSize(this).Height - this.Height) / 2;
            }
            else
            {
                var screen = WpfScreen.GetScreenFrom(point);
                this.Left = point.X;
                this.Top = point.Y;
                if (this.Left + this.Width > screen.WorkingArea.Width)
                {
                    this.Left = point.X - Width - 5;
                }
                if (this.Top + this.Height > screen.WorkingArea.Height)
                {
                    this.Top = point.Y - Height - 5;
                }
            }
        }

        private void Window_Loaded(object sender, System.Windows.RoutedEventArgs e)
        {
            this.SetPosition();

            // Relative A1 address, e.g. B3 rather than $B$3.
            this.lblCellName.Text = _CellTarget.AddressLocal[false, false, XlReferenceStyle.xlA1, System.Type.Missing, System.Type.Missing];
            IEnumerable<Field> fields = ViewController.GetFields(false);
            this.ContextView.StartFiels(fields);
            this.cmbField.ItemsSource = this.ContextView.FieldSource;
            // Putting the cell's displayed text into the combo lets an existing identifier
            // preselect its matching item.
            this.cmbField.Text = _CellTarget.Text;
            this.lblFieldId.Visibility = System.Windows.Visibility.Hidden;

            if (!RegEfFull.isLantetixPartner() && !RegEfFull.isLantetixIPT())
            {
                this.GridToogleButton.Visibility = System.Windows.Visibility.Hidden;
            }
            
            // Applying replaces the cell value, which would drop a formula, so the warning is
            // shown for formula cells.
            if (this._CellTarget.HasFormula)
            {
                this.lblWarning.Visibility = System.Windows.Visibility.Visible;
            }
            else
            {
                this.lblWarning.Visibility = System.Windows.Visibility.Hidden;
            }

            this.cmbField.Focus();
            // When the cell text matched an item, a synthetic Key.S press runs the search and
            // dropdown logic once. fromLoad keeps that pass from clearing the selection and is
            // reset right after.
            if(this.cmbField.Text.IsNotEmpty() && this.cmbField.SelectedIndex != -1)
            {
                this.fromLoad = true;
                this.CmbField_KeyUp(this.cmbField, new KeyEventArgs(Keyboard.PrimaryDevice, PresentationSource.FromVisual(this), 0, Key.S));
            }

            this.fromLoad = false;
        }

        /// <summary>
        /// Each branch writes only a non-empty identifier; otherwise the window stays open and the
        /// cell is untouched. After writing, the cell one column to the right is selected.
        /// </summary>
        private void Apply()
        {
            if (this.cmbField.SelectedItem is Field)
            {
                Field fieldSelected = this.cmbField.SelectedItem as Field;
                if (fieldSelected != null && fieldSelected.FieldId.IsNotEmpty())
                {
                    _CellTarget.Value = fieldSelected.FieldId;
                    _CellTarget.Offset[0, 1].Select();
                    this.Close();
                }
            }
            else
            {
                Model.RTDFields rTDFields = this.cmbField.SelectedItem as Model.RTDFields;
                if (rTDFields != null && rTDFields.rtd_field_id.IsNotEmpty())
                {
                    _CellTarget.Value = rTDFields.rtd_field_id;
                    _CellTarget.Offset[0, 1].Select();
                    this.Close();
                }
            }

            
        }

        private void FieldHelp_click(object sender, RoutedEventArgs e)
        {
            Process.Start("https://helpcenter.example/excel-add-in/latest/?contentKey=114");
        }

        private void Cancel_Click(object sender, RoutedEventArgs e)
        {
            this.Close();
        }

        private void Apply_Click(object sender, RoutedEventArgs e)
        {
            this.Apply();
        }

        private void Window_KeyDown(object sender, KeyEventArgs e)
        {
            if (e.Key == Key.Escape)
            {
                this.Close();
            }

            if (e.Key == Key.Return)
            {
                this.Apply();
            }
        }

        /// <summary>
        /// With the RTD toggle unchecked, a Field updates the keyword label, and unless
        /// FieldManager reports a global time series field, the label and availability table are
        /// shown. For such time series fields only the label text changes and visibility stays as
        /// it was. An RTDFields item only updates the keyword text. An empty or missing identifier
        /// hides both the label and the table.
        /// </summary>
        private void Field_SelectionChanged(object sender, System.Windows.Controls.SelectionChangedEventArgs e)
        {
            if (this.cmbField.SelectedItem is Field)
            {
                Field fieldSelected = this.cmbField.SelectedItem as Field;
                if (fieldSelected != null && fieldSelected.FieldId.IsNotEmpty())
                {
                    if (this.ToogleRTDFields.IsChecked == false)
                    {
                        this.lblFieldId.Text = "Keyword: " + fieldSelected.FieldId;

                        if (!FieldManager.isGlobalTimeSeriesField(fieldSelected))
                        {
                            this.lblFieldId.Visibility = Visibility.Visible;
                            this.FieldAvailabilityBorder.Visibility = Visibility.Visible;
                            
                            this.fieldAvailability.updateData(fieldSelected);
                            this.FieldAvailabilityUC.Content = this.fieldAvailability;
                        }
                        
                    }
                    else
                    {
                        lblFieldId.Visibility = Visibility.Hidden;
                        FieldAvailabilityBorder.Visibility = Visibility.Collapsed;
                        this.FieldAvailabilityUC.Content = null;
                    }

                }
                else
                {
                    lblFieldId.Visibility = Visibility.Hidden;
                    FieldAvailabilityBorder.Visibility = Visibility.Collapsed;
                    this.FieldAvailabilityUC.Content = null;
                }
            }
            else
            {
                Model.RTDFields rTDFields = this.cmbField.SelectedItem as Model.RTDFields;
                if (rTDFields != null && rTDFields.rtd_field_id.IsNotEmpty())
                {
                    this.lblFieldId.Text = "Keyword: " + rTDFields.rtd_field_id;
                }
                else
                {
                    lblFieldId.Visibility = Visibility.Hidden;
                    FieldAvailabilityBorder.Visibility = Visibility.Collapsed;
                    this.FieldAvailabilityUC.Content = null;
                }

            }
        }

        /// <summary>
        /// Runs only when text was typed but nothing is selected. The item type is inferred from
        /// CurrentItem, and the first item whose Matchs accepts the text becomes the selection.
        /// </summary>
        private void CmbField_LostFocus(object sender, System.Windows.RoutedEventArgs e)
        {
            if (this.cmbField.SelectedIndex < 0 && this.cmbField.Text.IsNotEmpty())
            {
                if (this.cmbField.Items.CurrentItem is Field)
                {
                    foreach (Field field in this.cmbField.Items)
                    {
                        if (field.Matchs(this.cmbField.Text))
                        {
                            this.cmbField.SelectedIndex = this.cmbField.Items.IndexOf(field);
                            break;
                        }
                    }
                }
                else
                {
                    foreach (Model.RTDFields fields in this.cmbField.Items)
                    {
                        if (fields.Matchs(this.cmbField.Text))
                        {
                            this.cmbField.SelectedIndex = this.cmbField.Items.IndexOf(fields);
                            break;
                        }
                    }
                }
                
            }
        }

        /// <summary>
        /// The two toggles act as a pair: checking one unchecks the other, relabels the field
        /// caption and reloads the combo's source from the matching list. A click that leaves the
        /// toggle unchecked does nothing and keeps the current list.
        /// </summary>
        private void ToogleRTDFields_Click(object sender, RoutedEventArgs e)
        {
            if ((sender as System.Windows.Controls.Primitives.ToggleButton).IsChecked == true)
            {
                this.ToogleINFGETFields.IsChecked = false;

                this.lblField.Text = "RTD Field";

                IEnumerable<Model.RTDFields> fields = ViewController.GetRTDFields();
                this.RTDContext.StartFiels(fields);
                this.cmbField.ItemsSource = this.RTDContext.FieldSource;
                
            }
        }

        private void ToogleINFGETFields_Click(object sender, RoutedEventArgs e)
        {
            if ((sender as System.Windows.Controls.Primitives.ToggleButton).IsChecked == true)
            {
                this.ToogleRTDFields.IsChecked = false;

                this.lblField.Text = "INFGET Field";

                IEnumerable<Field> fields = ViewController.GetFields(false);
                this.ContextView.StartFiels(fields);
                this.cmbField.ItemsSource = this.ContextView.FieldSource;
                
            }
        }

        private void CmbField_KeyUp(object sender, KeyEventArgs e)
        {
            // The key is converted by its enum number, so the filter below tests that number as a
            // character, not the typed text.
            char letter = Convert.ToChar(e.Key);

            // Example: Key.S is 62, the non-control character '>', so letters and digits pass.
            // Key.Escape is 13, which becomes '\r' and counts as whitespace, so it passes, clears
            // the selection and then returns. Key.Return (6) and the arrow keys (23 to 26) map to
            // non-whitespace control characters and are ignored.
            if (!char.IsControl(letter) || e.Key == Key.Back || char.IsWhiteSpace(letter) || e.Key >= Key.Oem1)
            {
                if (!fromLoad)
                {
                    // Any edit drops the current selection, so the search text rather than a stale
                    // item drives what is shown.
                    this.cmbField.SelectedIndex = -1;
                }

                if (e.Key == Key.Escape)
                {
                    return;
                }

                // With neither toggle checked, no search runs and the list stays as it is.
                if (this.ToogleRTDFields.IsChecked == true)
                {
                    this.RTDContext.SearchField(this.cmbField.Text);
                    this.cmbField.ItemsSource = this.RTDContext.FieldSource;
                    
                }
                else if (this.ToogleINFGETFields.IsChecked == true)
                {
                    this.ContextView.SearchField(this.cmbField.Text);
                    this.cmbField.ItemsSource = this.ContextView.FieldSource;
                }

                // The dropdown opens once the text has at least two characters. The caret is then
                // put at the end of the text with nothing selected, so the next key press appends
                // to what was typed.
                if (this.cmbField.Text.Length > 1 && !this.cmbField.IsDropDownOpen)
                {
                    this.cmbField.IsDropDownOpen = true;

                    System.Windows.Controls.TextBox textbox =
                    (System.Windows.Controls.TextBox)this.cmbField.Template.FindName("PART_EditableTextBox", this.cmbField);
                    textbox.SelectionLength = 0;
                    textbox.SelectionStart = this.cmbField.Text.Length;
                }
            }
        }

        private void ToogleRTDFields_Checked(object sender, RoutedEventArgs e)
        {

        }
    }
}
