/*
 * Attaches the panel's layout and input event handlers once WPF finishes initializing it.
 * OnInitialized calls ConnectLayoutEvents, which hooks up buttons, editable combo boxes, date
 * pickers, numeric text boxes, the auto-complete list and the cell link. Many controls share the
 * same focus, drop-down and check handlers, so those handlers serve several senders. Static fields
 * hold a shared logger and two point collections built once per type.
 */
using System;
using System.CodeDom.Compiler;
using System.Collections.Concurrent;
using System.Diagnostics;
using System.Threading;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using System.Windows.Media;
using ComboBox = System.Windows.Controls.ComboBox;
using Lantetix.Excel.Common.Model;
using WelnoFen;
using Microsoft.VisualBasic.CompilerServices;
using XLParser;
using Control = System.Windows.Controls.Control;
using Grid = System.Windows.Controls.Grid;
using ListView = System.Windows.Controls.ListView;
using TextBox = System.Windows.Controls.TextBox;
using HorizontalAlignment = System.Windows.HorizontalAlignment;
using TextBlock = System.Windows.Controls.TextBlock;
using UserControl = System.Windows.Controls.UserControl;
using File = System.IO.File;
using System.Linq.Expressions;
using System.Windows.Forms;
using System.Reflection;
using Binding = System.Windows.Data.Binding;
using Debug = System.Diagnostics.Debug;
using Thread = System.Threading.Thread;
using ThreadStart = System.Threading.ThreadStart;
using Lantetix.Excel.Common.View;
using ExcelDna.Integration;
using ThreadingTimer = System.Threading.Timer;
using log4net;
using Lantetix.IDP.Wrapper;
using TextBoxBase = System.Windows.Controls.Primitives.TextBoxBase;
using System.Security.RightsManagement;
using System.Web;
using MiriNia.AuditViewer;
using ToggleButton = System.Windows.Controls.Primitives.ToggleButton;
using MiriNia.Model;
using MiriNia.View;
using Border = System.Windows.Controls.Border;
using Clipboard = System.Windows.Clipboard;
using Image = System.Windows.Controls.Image;

namespace MiriNia.View
{
    public partial class InfGetPanel : UserControl
    {
	/// <summary>
	/// There is one logger for the type, named after InfGetPanel and shared by every panel
	/// instance.
	/// </summary>
	private static readonly ILog Log = LogManager.GetLogger(MethodBase.GetCurrentMethod().DeclaringType);
	/// <summary>
	/// Both collections are built once when the type is initialized, in declaration order, and all
	/// panels share them.
	/// </summary>
	private static readonly PointCollection OPEN_POINTS = GetOpenPoints();
	private static readonly PointCollection CLOSE_POINTS = GetClosePoints();

	/// <summary>
	/// WPF calls this when initialization ends, so the named controls used by ConnectLayoutEvents
	/// already exist. The base call comes first so the Initialized event is still raised.
	/// </summary>
	protected override void OnInitialized(EventArgs e)
	{
		base.OnInitialized(e);
		ConnectLayoutEvents();
	}

	/// <summary>
	/// Every subscription uses +=, so a second call would make each handler run twice.
	/// OnInitialized calls this once per panel.
	/// </summary>
	private void ConnectLayoutEvents()
	{
		Panel.SizeChanged += Grid_SizeChanged;
		Whole.MouseLeftButtonDown += Whole_MouseLeftDown;

		// This icon and FieldImgTooltip both use SetTooltip when the mouse enters.
		CompanyImgTooltip.MouseEnter += SetTooltip;

		btnStats.Click += Stats_Click;
		// Toggling raises Checked or Unchecked as well as Click, and both states go to btn_Check,
		// so it runs on either transition. btnCalculation follows the same pattern.
		btnStats.Checked += btn_Check;
		btnStats.Unchecked += btn_Check;

		btnCalculation.Click += CalculationField_Click;
		btnCalculation.Checked += btn_Check;
		btnCalculation.Unchecked += btn_Check;

		// ControlGotFocus and OnDropDownOpened are shared by most input controls below.
		cmbStats.GotFocus += ControlGotFocus;
		// ComboBox has no TextChanged event of its own. The editable box's inner text box raises
		// the routed TextBoxBase.TextChangedEvent, which bubbles up and is caught here. Each
		// editable combo below uses this pattern.
		cmbStats.AddHandler(TextBoxBase.TextChangedEvent, new TextChangedEventHandler(cmbStats_TextChanged));
		cmbStats.DropDownOpened += OnDropDownOpened;

		cmbCalculation.GotFocus += ControlGotFocus;
		cmbCalculation.AddHandler(TextBoxBase.TextChangedEvent, new TextChangedEventHandler(cmbCalculation_TextChanged));
		cmbCalculation.DropDownOpened += OnDropDownOpened;

		cmbCalculationDurationIndex.GotFocus += ControlGotFocus;
		cmbCalculationDurationIndex.AddHandler(TextBoxBase.TextChangedEvent, new TextChangedEventHandler(cmbCalculationDurationIndex_TextChanged));
		cmbCalculationDurationIndex.DropDownOpened += OnDropDownOpened;

		cmbCalculationDurationPeriod.GotFocus += ControlGotFocus;
		cmbCalculationDurationPeriod.AddHandler(TextBoxBase.TextChangedEvent, new TextChangedEventHandler(cmbCalculationDurationPeriod_TextChanged));
		cmbCalculationDurationPeriod.DropDownOpened += OnDropDownOpened;

		FieldImgTooltip.MouseEnter += SetTooltip;

		// This picker and dpRefDateAdvParam report date changes through the same handler.
		dpRefDate.SelectedDateChanged += datePicker_SelectionChanged;

		// cmbPeriod gets only the text handler, with no focus or drop-down handlers.
		cmbPeriod.AddHandler(TextBoxBase.TextChangedEvent, new TextChangedEventHandler(cmbPeriod_TextChanged));

		CalcSettingsLbl.MouseLeftButtonDown += CalcSetting_MouseClick;

		cmbComparedInstrument.GotFocus += ControlGotFocus;
		cmbComparedInstrument.AddHandler(TextBoxBase.TextChangedEvent, new TextChangedEventHandler(CmbComparedInstrument_TextChanged));
		cmbComparedInstrument.DropDownOpened += OnDropDownOpened;

		cmbFrequency.AddHandler(TextBoxBase.TextChangedEvent, new TextChangedEventHandler(CmbFrequency_TextChanged));
		cmbFrequency.GotFocus += ControlGotFocus;
		cmbFrequency.DropDownOpened += OnDropDownOpened;

		cmbDuration.AddHandler(TextBoxBase.TextChangedEvent, new TextChangedEventHandler(CmbDuration_TextChanged));
		cmbDuration.GotFocus += ControlGotFocus;
		cmbDuration.DropDownOpened += OnDropDownOpened;

		cmbRefPeriod.AddHandler(TextBoxBase.TextChangedEvent, new TextChangedEventHandler(cmbRefPeriod_TextChanged));
		// cmbRefPeriod and cmbReferenceDate each pair a MouseEnter handler with a MouseLeave
		// handler.
		cmbRefPeriod.MouseEnter += RefPeriod_MouseEnter;
		cmbRefPeriod.MouseLeave += RefPeriod_MouseLeave;
		cmbRefPeriod.GotFocus += ControlGotFocus;
		cmbRefPeriod.DropDownOpened += OnDropDownOpened;

		dpRefDateAdvParam.SelectedDateChanged += datePicker_SelectionChanged;

		cmbReferenceDate.AddHandler(TextBoxBase.TextChangedEvent, new TextChangedEventHandler(cmbRefDate_TextChanged));
		cmbReferenceDate.MouseEnter += RefDate_MouseEnter;
		cmbReferenceDate.MouseLeave += RefDate_MouseLeave;
		cmbReferenceDate.GotFocus += ControlGotFocus;
		// cmbReferenceDate is the only combo here that also reacts to losing focus.
		cmbReferenceDate.LostFocus += cmbReferenceDate_LostFocus;
		cmbReferenceDate.DropDownOpened += OnDropDownOpened;

		cmbSource.GotFocus += ControlGotFocus;
		cmbSource.AddHandler(TextBoxBase.TextChangedEvent, new TextChangedEventHandler(cmbSource_TextChanged));
		cmbSource.DropDownOpened += OnDropDownOpened;

		cmbCurrency.GotFocus += ControlGotFocus;
		cmbCurrency.AddHandler(TextBoxBase.TextChangedEvent, new TextChangedEventHandler(cmbCurrency_TextChanged));
		cmbCurrency.DropDownOpened += OnDropDownOpened;

		cmbDataSetType.GotFocus += ControlGotFocus;
		cmbDataSetType.AddHandler(TextBoxBase.TextChangedEvent, new TextChangedEventHandler(cmbDataSetType_TextChanged));
		cmbDataSetType.DropDownOpened += OnDropDownOpened;

		cmbScaleFactor.GotFocus += ControlGotFocus;
		cmbScaleFactor.AddHandler(TextBoxBase.TextChangedEvent, new TextChangedEventHandler(cmbScaleFactor_TextChanged));
		cmbScaleFactor.DropDownOpened += OnDropDownOpened;

		// PreviewTextInput fires before typed text reaches the box, so NumberValidationTextBox can
		// mark the event handled and keep a character out. txtBackPadding uses the same handler.
		txtRounding.PreviewTextInput += NumberValidationTextBox;
		txtRounding.GotFocus += ControlGotFocus;
		txtRounding.TextChanged += txtRounding_TextChanged;

		txtBackPadding.PreviewTextInput += NumberValidationTextBox;
		txtBackPadding.GotFocus += ControlGotFocus;
		txtBackPadding.TextChanged += txtBackPadding_TextChanged;

		// Cancel, Apply and New Field also go through ControlGotFocus, so focus moving onto a
		// button reaches the same handler as the inputs.
		btnCancel.GotFocus += ControlGotFocus;
		btnCancel.Click += Cancel_Click;

		btnApply.GotFocus += ControlGotFocus;
		btnApply.Click += Apply_Click;

		btnNewField.Click += NewField_Click;
		btnNewField.GotFocus += ControlGotFocus;

		// The new style is based on the current item style, so its setters are kept. The added
		// EventSetter makes every generated list item send left-button release to
		// ListCompany_MouseClick, and the preview event arrives before the item handles the click
		// itself.
		Style autoCompleteItemStyle = new Style(typeof(System.Windows.Controls.ListViewItem), AutoComplete.ItemContainerStyle);
		autoCompleteItemStyle.Setters.Add(new EventSetter(UIElement.PreviewMouseLeftButtonUpEvent, new MouseButtonEventHandler(ListCompany_MouseClick)));
		AutoComplete.ItemContainerStyle = autoCompleteItemStyle;

		// The cell link reacts to any mouse button press, and key presses in the address box go to
		// CellAddress_KeyDown.
		CellLink.MouseDown += CellLink_MouseDown;
		txtCellAddress.KeyDown += CellAddress_KeyDown;
	}
    }
}
