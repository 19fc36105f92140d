/*
 * Lets the user write a period code, a typed or picked date, or a composed relative period into an
 * Excel cell, then steps to the next cell so a run of cells can be filled in turn. The constructor
 * saves the target cell's fill and highlights the cell. Window_Loaded places the window, fills the
 * combo boxes and calls CheckField, which reads a field label above or left of the cell; that
 * label sets the stepping direction and can switch the form into reference-date mode. The three
 * toggle buttons choose annual, interim or reference-date mode, and each change goes through
 * CheckPeriodTitle to relabel and reset the form. Choosing a period can enable the composed-period
 * controls, whose sign, index and unit build a preview in lblFinalPeriodDetail; Apply writes
 * either that composed text or the period, puts back the old fill and moves on.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Diagnostics;
using System.Drawing;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using System.Windows.Media;
using Lantetix.Excel.Common.Utils;
using MiriNia.Model;
using Microsoft.Office.Interop.Excel;
using MessageBox = System.Windows.MessageBox;
using Point = System.Windows.Point;
using SelectionChangedEventArgs = System.Windows.Controls.SelectionChangedEventArgs;
using TextChangedEventArgs = System.Windows.Controls.TextChangedEventArgs;
using Window = System.Windows.Window;

namespace MiriNia.View
{
    /// <summary>
    /// Interaction logic for PeriodPicker.xaml
    /// </summary>
    public partial class PeriodPicker : Window
    {
        /// <summary>
        /// Apply writes to this cell and then replaces it with its right or lower neighbour, so
        /// setActiveCellColor always acts on whichever cell it holds now.
        /// </summary>
        private Range _CellTarget;
        /// <summary>
        /// Set by CheckField to the cell above the target when stepping right, or the cell to its
        /// left when stepping down; only its address is shown.
        /// </summary>
        private Range _FieldCell;

        private static readonly log4net.ILog Log =
            log4net.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType);

        /// <summary>
        /// True only while Window_Loaded runs: CheckField then resets horizontal to true, and
        /// Image_click only shows the arrow instead of flipping the direction.
        /// </summary>
        private bool fromLoad;
        /// <summary>
        /// True moves right after Apply and false moves down; CheckField sets it false when the
        /// field label is found to the left of the cell.
        /// </summary>
        private bool horizontal;
        /// <summary>
        /// Copy of the reference-date toggle, taken at the end of CheckPeriodTitle and read by
        /// CleanDescriptions and EnableComposedParameters.
        /// </summary>
        private bool isRefDate;
        /// <summary>
        /// Set true by Period_SelectionChanged only for CY or LASTY outside reference-date mode; it
        /// makes DisplayComposedPeriod compute a year with GetComposedYear instead of a date.
        /// </summary>
        private bool isComposedPeriodCompatible = false;
        private Field _field;
        /// <summary>
        /// Two triangles in an 8 by 7 box for openSetting: the open shape has its apex at the top,
        /// the close shape at the bottom.
        /// </summary>
        private static readonly PointCollection OPEN_POINTS = GetOpenPoints();
        private static readonly PointCollection CLOSE_POINTS = GetClosePoints();
        /// <summary>
        /// Fill read from the target cell in the constructor and again whenever Apply moves to a
        /// new cell, so each cell gets its own fill back when it stops being the active cell.
        /// </summary>
        private dynamic COLOR_INTERIOR;
        /// <summary>
        /// Read together with COLOR_INTERIOR; setActiveCellColor compares it with -4142 to choose
        /// between restoring the index and restoring the colour.
        /// </summary>
        private int COLOR_INDEX;
        private System.Drawing.Color COLOR_SELECTED = System.Drawing.Color.FromArgb(255, 240, 89);

        public InfGetContext ContextView { get; private set; }

        /// <summary>
        /// DataContext is set before InitializeComponent so bindings find ContextView, and the
        /// colours are assigned afterwards because the named controls exist only once
        /// InitializeComponent has run.
        /// </summary>
        public PeriodPicker(Range cellTarget)
        {
            ContextView = new InfGetContext();
            Closing += OnWindowClosing;
            DataContext = ContextView;
            InitializeComponent();

            _CellTarget = cellTarget;
            // The fill must be read before setActiveCellColor(true) paints over it, or closing
            // would restore the highlight.
            COLOR_INTERIOR = cellTarget.Interior.Color;
            COLOR_INDEX = cellTarget.Interior.ColorIndex;
            setActiveCellColor(true);

            txtTargetCell.Foreground = ContextView.TitleColor;
            PanelPeriodPicker.Background = ContextView.BackgroundColor;
            lblDescription.Foreground = ContextView.InfoColor;
            lblDate.Foreground = ContextView.InfoColor;
            lblWarning.Foreground = ContextView.TextErrorColor;
        }

        private void Window_Loaded(object sender, RoutedEventArgs e)
        {
            fromLoad = true;
            SetPosition();

            cmbIndex.ItemsSource = ViewController.GetCalculationDurationIndex();
            // YTD is removed from the unit choices for the composed period, and the cast expects
            // the controller to return a List<string>.
            List<string> durationList = (List<string>) ViewController.GetCalculationDurationPeriod(false);
            durationList.Remove("YTD");
            cmbComposedPeriod.ItemsSource = durationList;
            // Starts with the composed panel collapsed and all its inputs cleared.
            HideComposedParameters();

            lblCellName.Text = _CellTarget.get_Address(false, false, XlReferenceStyle.xlA1);
            CheckField();
            CheckPeriodTitle();
            // Because fromLoad is still true, this does not flip the direction; it only sets the
            // arrow image to match what CheckField chose.
            Image_click(imgType, new RoutedEventArgs());
            fromLoad = false;

            // This runs after CheckField, so any today limit CheckField set during load is
            // replaced here; later CheckField calls from Apply can set it again.
            dpRefDate.DisplayDateEnd = System.DateTime.MaxValue;
        }

        /// <summary>
        /// A negative X means the cursor is on a screen left of the primary one: the window opens
        /// at the cursor and moves left or up by its size plus 5 when it would pass that screen's
        /// working width or height. Otherwise it is centred on the primary screen; for example a
        /// width of 1920 and a window width of 400 give Left = 760.
        /// </summary>
        private void SetPosition()
        {
            var mousePosition = WpfScreen.GetMousePositionWindowsForms();

            if (mousePosition.X < 0)
            {
                var screen = WpfScreen.GetScreenFrom(mousePosition);
                Left = mousePosition.X;
                Top = mousePosition.Y;

                if (Left + Width > screen.WorkingArea.Width)
                {
                    Left = mousePosition.X - Width - 5;
                }

                if (Top + Height > screen.WorkingArea.Height)
                {
                    Top = mousePosition.Y - Height - 5;
                }
            }
            else
            {
                ScreenResolution screen = WpfScreen.GetNativePrimaryScreenSize(this);
                Left = (screen.Width - Width) / 2;
                Top = (screen.Height - Height) / 2;
            }
        }

        /// <summary>
        /// A non-empty preview takes precedence; without it the selected Period's Id is written,
        /// and without a selection the raw combo text is written, such as a typed date. Apply_Click
        /// calls this and then highlights the new cell again.
        /// </summary>
        private void Apply()
        {
            if (lblFinalPeriodDetail.Text.IsNotEmpty())
            {
                // Spaces are stripped, so a text such as "A - 2" is stored as "A-2".
                _CellTarget.Value = lblComposedPeriod.Text.RemoveAll(" ");
            }
            else
            {
                Period period = cmbPeriod.SelectedItem as Period;
                if (period != null)
                {
                    _CellTarget.Value = period.Id;
                } else {
                    _CellTarget.Value = cmbPeriod.Text;
                }
            }

            // Only the description is cleared here; the mode and the composed inputs stay in place
            // for the next cell.
            lblPeriodDescription.Text = string.Empty;

            // The old cell gets its saved fill back before _CellTarget moves on.
            setActiveCellColor(false);

            if (horizontal)
            {
                _CellTarget = _CellTarget.get_Offset(0, 1);
                _CellTarget.Select();
            }
            else
            {
                _CellTarget = _CellTarget.get_Offset(1, 0);
                _CellTarget.Select();
            }

            // The new cell's fill is saved before any highlight is applied, so a later restore
            // gives back its own fill.
            COLOR_INTERIOR = _CellTarget.Interior.Color;
            COLOR_INDEX = _CellTarget.Interior.ColorIndex;

            lblCellName.Text = _CellTarget.get_Address(false, false, XlReferenceStyle.xlA1);
            // The field and title are checked again for the new cell, which can change the mode
            // and the direction.
            CheckField();
            CheckPeriodTitle();
        }

        /// <summary>
        /// With active false the saved fill is put back, by index when COLOR_INDEX is -4142 and by
        /// colour otherwise.
        /// </summary>
        private void setActiveCellColor(bool active = false)
        {
            if (active)
            {
                _CellTarget.Interior.Color = COLOR_SELECTED;
            }
            else
            {
                if (COLOR_INDEX == -4142)
                { 
                    _CellTarget.Interior.ColorIndex = COLOR_INDEX;
                }
                else
                {
                    _CellTarget.Interior.Color = COLOR_INTERIOR;
                }
            }
        }

        /// <summary>
        /// The label above the cell is tried first and the one on the left only when that finds no
        /// field. Only a match on the left changes the direction; outside the load, a match above
        /// keeps the current direction. On any exception the labels show empty placeholders and the
        /// error is logged.
        /// </summary>
        private void CheckField()
        {
            _field = null;
            if (fromLoad)
            {
                horizontal = true;
            }

            try
            {
                object value = _CellTarget.get_Offset(-1, 0).Value;
                // An empty cell gives null here, so FieldManager is not asked.
                string text = value != null ? value.ToString() : null;

                if (text.IsNotEmpty())
                {
                    _field = FieldManager.GetField(text);
                }

                if (_field == null)
                {
                    value = _CellTarget.get_Offset(0, -1).Value;
                    text = value != null ? value.ToString() : null;

                    if (text.IsNotEmpty())
                    {
                        _field = FieldManager.GetField(text);
                    }

                    if (_field != null)
                    {
                        horizontal = false;
                    }
                }

                // The field cell follows the direction, not where the field was found.
                _FieldCell = horizontal ? _CellTarget.get_Offset(-1, 0) : _CellTarget.get_Offset(0, -1);

                lblCellFielddName.Text = "(" + _FieldCell.get_Address(false, false, XlReferenceStyle.xlA1) + "):";
                lblFieldName.Text = _field != null ? _field.FieldId : string.Empty;

                if(_field != null)
                {
                    if(FieldManager.isGlobalTimeSeriesField(_field))
                    {
                        if(_field.Type.EqualsIgnoreCase("TIMESERIE"))
                        {
                          // A TIMESERIE field stops the date picker at today.
                          dpRefDate.DisplayDateEnd = System.DateTime.Today;
                        }

                        ToogleRefDate.IsChecked = true;
                        // Setting IsChecked does not raise Click, so the handler is called
                        // directly; it clears the other toggles and loads the reference dates.
                        ToogleRefDate_Click(ToogleRefDate, new RoutedEventArgs());
                    }
                    else
                    {
                        // A field that is not a global time series leaves reference-date mode for
                        // annual mode.
                        if (ToogleRefDate.IsChecked == true)
                        {
                            ToogleAnnualPeriod.IsChecked = true;
                            ToogleAnnualPeriod_Click(ToogleAnnualPeriod, new RoutedEventArgs());
                        }
                    }
                }
            }
            catch (System.Exception ex)
            {
                lblCellFielddName.Text = "():";
                lblFieldName.Text = _field != null ? _field.FieldId : string.Empty;
                Log.Error("CheckField :", ex);
            }
        }

        /// <summary>
        /// Annual mode is the fallback whenever neither other toggle is checked: it is checked
        /// again and its periods are reloaded here. The interim and reference-date lists are loaded
        /// only by their click handlers. In reference-date mode the labels read "Relative Date:",
        /// "Date:" and "'Date'".
        /// </summary>
        private void CheckPeriodTitle()
        {
            var text = "Period";

            if (ToogleRefDate.IsChecked.Value)
            {
                text = "Date";
                lblPeriod.Text = "Reference Date";
            }
            else if (ToogleInterimPeriod.IsChecked.Value)
            {
                lblPeriod.Text = "Interim Period";
            }
            else
            {
                ToogleAnnualPeriod.IsChecked = true;
                cmbPeriod.ItemsSource = ViewController.GetAnnualPeriods(false, false);
                lblPeriod.Text = "Yearly Period";
            }

            lblPeriodType.Text = "Relative " + text + ":";
            lblFinalPeriodTitle.Text = text + ":";
            lblComposedParameters.Text = "Relative " + text + " Parameters";
            lblWarningType.Text = "'" + text + "'";
            // The warning shows whenever the target cell already holds a value.
            lblWarning.Visibility = _CellTarget.Value != null ? Visibility.Visible : Visibility.Collapsed;
            // Must be updated before CleanDescriptions, which reads it.
            isRefDate = ToogleRefDate.IsChecked.Value;
            CleanDescriptions();
        }

        /// <summary>
        /// In reference-date mode the composed panel keeps its open or closed state but is
        /// disabled; in the other modes it is closed and cleared.
        /// </summary>
        private void CleanDescriptions()
        {
            DisableComposedParameters();
            HighlightResult();
            dpRefDate.Visibility = isRefDate ? Visibility.Visible : Visibility.Hidden;

            if (!isRefDate)
            {
                HideComposedParameters();
            }

            lblDate.Visibility = Visibility.Hidden;
            lblDescription.Visibility = Visibility.Hidden;
            lblInfo.Visibility = Visibility.Collapsed;
            lblPeriodDescription.Text = string.Empty;
            lblDateDetail.Text = string.Empty;
            // Clearing the combo text also clears what Apply would write if no period were chosen
            // again.
            cmbPeriod.Text = string.Empty;
            lblFinalPeriodDetail.ToolTip = string.Empty;
        }

        private static PointCollection GetOpenPoints()
        {
            Point point1 = new Point(0, 7);
            Point point2 = new Point(4, 0);
            Point point3 = new Point(8, 7);

            var myPointCollection = new PointCollection();
            myPointCollection.Add(point1);
            myPointCollection.Add(point2);
            myPointCollection.Add(point3);

            return myPointCollection;
        }

        private static PointCollection GetClosePoints()
        {
            Point point1 = new Point(0, 0);
            Point point2 = new Point(4, 7);
            Point point3 = new Point(8, 0);

            var myPointCollection = new PointCollection();
            myPointCollection.Add(point1);
            myPointCollection.Add(point2);
            myPointCollection.Add(point3);

            return myPointCollection;
        }

        /// <summary>
        /// Besides closing the panel, this clears every composed input and the preview, so Apply
        /// falls back to the plain period.
        /// </summary>
        private void HideComposedParameters()
        {
            openSetting.Points = CLOSE_POINTS;
            gridComposePeriod.Visibility = Visibility.Collapsed;

            lblPeriodTemp.Text = string.Empty;
            lblSumTemp.Text = string.Empty;
            lblIndexTemp.Text = string.Empty;
            lblComposeTemp.Text = string.Empty;
            cmbIndex.Text = string.Empty;
            cmbComposedPeriod.Text = string.Empty;
            lblFinalPeriodDetail.Text = string.Empty;
            cmbIndex.SelectedIndex = -1;
            cmbComposedPeriod.SelectedIndex = -1;
        }

        private void ShowComposedParameters()
        {
            openSetting.Points = OPEN_POINTS;
            gridComposePeriod.Visibility = Visibility.Visible;
        }

        private void DisableComposedParameters()
        {
            cmbIndex.IsEnabled = false;
            cmbComposedPeriod.IsEnabled = false;
        }

        /// <summary>
        /// The unit combo is enabled only in reference-date mode; year mode needs only the index.
        /// </summary>
        private void EnableComposedParameters()
        {
            cmbIndex.IsEnabled = true;
            cmbComposedPeriod.IsEnabled = isRefDate ? true : false;
        }

        private void HighlightResult(bool highlight = false)
        {
            lblPeriodTemp.Foreground = highlight ? ContextView.ResultColor : ContextView.InfoColor;
            lblSumTemp.Foreground = highlight ? ContextView.ResultColor : ContextView.InfoColor;
            lblIndexTemp.Foreground = highlight ? ContextView.ResultColor : ContextView.InfoColor;
            lblComposeTemp.Foreground = highlight ? ContextView.ResultColor : ContextView.InfoColor;
        }

        /// <summary>
        /// Year mode needs the period, sign and index, while date mode also needs the unit. The
        /// result labels are highlighted even when no preview was computed.
        /// </summary>
        private void DisplayComposedPeriod()
        {
            if (isComposedPeriodCompatible &&
                lblPeriodTemp.Text.IsNotEmpty() && lblSumTemp.Text.IsNotEmpty() && lblIndexTemp.Text.IsNotEmpty())
            {
                lblFinalPeriodDetail.Text = GetComposedYear();
            }
            else if (lblPeriodTemp.Text.IsNotEmpty() && lblSumTemp.Text.IsNotEmpty() && lblIndexTemp.Text.IsNotEmpty() && lblComposeTemp.Text.IsNotEmpty())
            {
                lblFinalPeriodDetail.Text = ViewController.GetComposedDate(lblPeriodTemp.Text, DateTime.Today, lblSumTemp.Text, lblIndexTemp.Text, lblComposeTemp.Text);
            }

            HighlightResult(true);
        }

        /// <summary>
        /// The index is signed by lblSumTemp. For CY the year is the four digits after the first
        /// "(" in lblDescription plus that signed index, so "-" with 2 subtracts 2. Otherwise it is
        /// today plus (signed index - 1) years, so "+1" gives the current year and "-1" goes back
        /// two years.
        /// </summary>
        private string GetComposedYear()
        {
            try
            {
                // A non-numeric index throws and is caught, giving an empty preview.
                int index = int.Parse(cmbIndex.Text);
                int genericIndex = lblSumTemp.Text.EqualsIgnoreCase("+") ? index : -index;

                if(cmbPeriod.Text.EqualsIgnoreCase("CY"))
                {
                    int indexOfFYE = lblDescription.Text.IndexOf("(");
                    int year = int.Parse(lblDescription.Text.Substring(indexOfFYE + 1, 4)) + genericIndex;
                    return year.ToString();
                }

                return System.DateTime.Today.AddYears(genericIndex - 1).Year.ToString();
            }
            catch(System.Exception e)
            {
                Log.Error("GetComposedYear", e);
                return string.Empty;
            }
        }

        private void Cancel_Click(object sender, RoutedEventArgs e)
        {
            Close();
        }

        /// <summary>
        /// The focus returns to the period combo so the next cell can be typed at once.
        /// </summary>
        private void Apply_Click(object sender, RoutedEventArgs e)
        {
            Apply();
            setActiveCellColor(true);
            cmbPeriod.Focus();
        }

        /// <summary>
        /// Close raises Closing, and OnWindowClosing puts back the fill of the cell that Apply
        /// moved to.
        /// </summary>
        private void ApplyAndClose_Click(object sender, RoutedEventArgs e)
        {
            Apply();
            Close();
        }

        /// <summary>
        /// Every way out of the window passes here, so the highlighted cell always gets its saved
        /// fill back.
        /// </summary>
        private void OnWindowClosing(object sender, CancelEventArgs e)
        {
            setActiveCellColor(false);
        }

        /// <summary>
        /// Return applies and moves on but, unlike Apply_Click, does not highlight the new cell.
        /// </summary>
        private void Window_KeyDown(object sender, KeyEventArgs e)
        {
            if (e.Key == Key.Escape)
            {
                Close();
            }
            else if (e.Key == Key.Return)
            {
                Apply();
            }
        }

        /// <summary>
        /// The arrow shows the direction Apply steps in: right when horizontal and down otherwise.
        /// </summary>
        private void Image_click(object sender, RoutedEventArgs e)
        {
            if (!fromLoad)
            {
                horizontal = !horizontal;
            }

            if (horizontal)
            {
                imgType.Source = new System.Windows.Media.Imaging.BitmapImage(
                    new Uri("pack://application:,,,/Lantetix.Excel.Common;component/Images/arrow_right_blue.png"));
                lblImg.ToolTip = "Select next cell horizontally";
            }
            else
            {
                imgType.Source = new System.Windows.Media.Imaging.BitmapImage(
                    new Uri("pack://application:,,,/Lantetix.Excel.Common;component/Images/arrow_down_blue.png"));
                lblImg.ToolTip = "Select next cell vertically";
            }
        }

        /// <summary>
        /// The three toggles are kept exclusive by hand. Unchecking the checked one leaves all
        /// three unchecked, and CheckPeriodTitle then checks annual again.
        /// </summary>
        private void ToogleAnnualPeriod_Click(object sender, RoutedEventArgs e)
        {
            if ((sender as System.Windows.Controls.Primitives.ToggleButton).IsChecked.Value)
            {
                ToogleInterimPeriod.IsChecked = false;
                ToogleRefDate.IsChecked = false;
            } 

            CheckPeriodTitle();
        }

        private void ToogleInterimPeriod_Click(object sender, RoutedEventArgs e)
        {
            if ((sender as System.Windows.Controls.Primitives.ToggleButton).IsChecked.Value)
            {
                ToogleAnnualPeriod.IsChecked = false;
                ToogleRefDate.IsChecked = false;
                // The interim list is loaded before CheckPeriodTitle; unlike annual mode, it is
                // not reloaded there.
                cmbPeriod.ItemsSource = ViewController.GetInterimPeriods(false, false);
            };

            CheckPeriodTitle();
        }

        private void ToogleRefDate_Click(object sender, RoutedEventArgs e)
        {
            if ((sender as System.Windows.Controls.Primitives.ToggleButton).IsChecked.Value)
            {
                ToogleAnnualPeriod.IsChecked = false;
                ToogleInterimPeriod.IsChecked = false;
                cmbPeriod.ItemsSource = ViewController.GetReferenceDates();
            }
   
            CheckPeriodTitle();
        }

        private void PeriodHelp_click(object sender, RoutedEventArgs e)
        {
            // The help page is opened through the shell's default handler.
            Process.Start("https://helpcenter.example/excel-add-in/latest/?contentKey=116");
        }

        /// <summary>
        /// Erasing the text clears the description and date that the last selection left behind.
        /// </summary>
        private void CmbPeriod_KeyUp(object sender, KeyEventArgs e)
        {
            if (cmbPeriod.Text.IsEmpty())
            {
                lblPeriodDescription.Text = string.Empty;
                lblDateDetail.Text = string.Empty;
            }
        }

        /// <summary>
        /// Each change first resets year mode and disables the composed inputs. A null selection,
        /// such as typed text, stops with them disabled.
        /// </summary>
        private void Period_SelectionChanged(object sender, SelectionChangedEventArgs e)
        {
            isComposedPeriodCompatible = false;
            DisableComposedParameters();
            Period period = cmbPeriod.SelectedItem as Period;

            if (period == null)
            {
                return;
            }

            lblDescription.Visibility = Visibility.Visible;
            // An info label that is visible now is hidden and keeps its space; otherwise it is
            // collapsed.
            lblInfo.Visibility = lblInfo.IsVisible ? Visibility.Hidden : Visibility.Collapsed;
            lblPeriodDescription.Text = period.Description.IsNotEmpty() ? period.Description : period.Id;

            if (ToogleRefDate.IsChecked == true)
            {
                EnableComposedParameters();
                lblDate.Visibility = Visibility.Visible;
                // In reference-date mode the period id is turned into a date relative to today,
                // and the id becomes the base of a composed date.
                DateTime date = ViewController.GetDate(period.Id, DateTime.Today);
                lblDateDetail.Text = date.ToShortDateString();
                lblPeriodTemp.Text = period.Id;
            }
            else
            {
                // FY periods, NTM and LTM show whether the data is historical or an estimate and
                // do not enable composition.
                if (period.Id.StartsWith("FY") || period.Id.EqualsIgnoreCase("NTM") || period.Id.EqualsIgnoreCase("LTM"))
                {
                    lblDate.Visibility = Visibility.Collapsed;
                    lblInfo.Visibility = Visibility.Visible;
                    lblPeriodInfo.Text = period.Id.EqualsIgnoreCase("LTM") ? "Historical Data" : "Estimates Data";
                } else if (period.Id.EqualsIgnoreCase("CY") || period.Id.EqualsIgnoreCase("LASTY"))
                {
                    EnableComposedParameters();
                    isComposedPeriodCompatible = true;
                    lblPeriodTemp.Text = period.Id;
                    lblFinalPeriodDetail.ToolTip = period.Id.EqualsIgnoreCase("LASTY") ? "Depends on the company's FYE" : "";
                }
            }
        }

        /// <summary>
        /// If the typed text parses as a date in one of the accepted formats, it is shown as a date
        /// and copied into the date picker.
        /// </summary>
        private void CmbPeriod_LostFocus(object sender, RoutedEventArgs e)
        {
            DateTime date;
            if (DateTimeWrapper.ParseMultiFormat(cmbPeriod.Text, out date))
            {
                lblDescription.Visibility = Visibility.Collapsed;
                lblDate.Visibility = Visibility.Visible;
                dpRefDate.SelectedDate = date;
                lblDateDetail.Text = date.ToShortDateString();
            }
        }

        private void datePicker_SelectionChanged(object sender, SelectionChangedEventArgs e)
        {
            if (dpRefDate.SelectedDate == null)
            {
                return;
            }

            // The picked date becomes the combo text, which Apply writes when no Period item is
            // selected.
            cmbPeriod.Text = dpRefDate.SelectedDate.Value.ToShortDateString();
            lblDescription.Visibility = Visibility.Collapsed;
            lblDate.Visibility = Visibility.Visible;
            lblDateDetail.Text = cmbPeriod.Text;
            lblPeriodDescription.Text = string.Empty;
        }

        /// <summary>
        /// More and Less set the sign that GetComposedYear and GetComposedDate apply to the index.
        /// </summary>
        private void More_click(object sender, RoutedEventArgs e)
        {
            lblSumTemp.Text = "+";
            DisplayComposedPeriod();
        }

        private void Less_click(object sender, RoutedEventArgs e)
        {
            lblSumTemp.Text = "-";
            DisplayComposedPeriod();
        }

        private void cmbIndex_TextChanged(object sender, TextChangedEventArgs e)
        {
            // The preview is not refreshed when the index is cleared to nothing, such as by
            // HideComposedParameters.
            if(cmbIndex.SelectedIndex != -1 || cmbIndex.Text.IsNotEmpty())
            {
                lblIndexTemp.Text = cmbIndex.Text;
                DisplayComposedPeriod();
            }
        }

        private void cmbComposedPeriod_SelectionChanged(object sender, SelectionChangedEventArgs e)
        {
            if(cmbComposedPeriod.SelectedIndex != -1) {
                var selectedText = cmbComposedPeriod.SelectedItem as string;
                // Only the first letter of the unit is kept, so an item "Week" gives "W".
                lblComposeTemp.Text = selectedText.Substring(0,1);
                DisplayComposedPeriod();
            }
        }

        private void ControlGotFocus(object sender, RoutedEventArgs e)
        { }

        private void OnDropDownOpened(object sender, EventArgs e)
        { }

        /// <summary>
        /// Closing the panel clears all composed inputs and the preview, so the next Apply writes
        /// the plain period.
        /// </summary>
        private void ComposeSettings_MouseClick(object sender, MouseButtonEventArgs e)
        {
            if (gridComposePeriod.IsVisible)
            {
                HideComposedParameters();
            }
            else
            {
                ShowComposedParameters();
            }
        }
    }
}
