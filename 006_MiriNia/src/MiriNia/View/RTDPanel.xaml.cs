using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using Lantetix.Excel.Common.Utils;
using log4net;
using MiriNia.Model;
using Newtonsoft.Json.Linq;
using WelnoFen;
using Range = Microsoft.Office.Interop.Excel.Range;

namespace MiriNia.View
{
	/// <summary>
	/// Task pane of the RTD wizard: an instrument found through the IDP socket search, one of the
	/// RTD fields, and the =RTD(server, "", instrument, field) formula written to the target cell.
	/// </summary>
	public partial class RTDPanel : UserControl
	{
		private static readonly ILog Log = LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType);

		/// <summary>
		/// ProgID of the terminal's real-time data server, the first argument of Excel's RTD. No file
		/// of the suite names it: this is the terminal's COM prefix (Ontrade, as in
		/// Ontrade.LantetixApplication). An edited formula keeps its own server.
		/// </summary>
		private const string RTD_SERVER = "Ontrade.RTD";

		private Range _cellTarget;
		private string _server;
		private string _serverHost;
		private string _instrumentCode;

		public InfPanel myPanel;

		public RTDContext ContextView { get; private set; }

		public RTDPanel()
		{
			InitializeComponent();
			ContextView = new RTDContext();
			DataContext = ContextView;
			myPanel = new InfPanel(new Control[] { txtInstrument, cmbField, btnCancel, btnApply });
			txtInstrument.SetExendedAttritutes(errorInstrument, null, null, null, null, borderInstrument);
			cmbField.SetExendedAttritutes(errorField, lblFieldId, null, null, null, borderField);
		}

		/// <summary>
		/// Resets the panel for one target cell. A null list opens a new formula; otherwise it holds
		/// the arguments of the RTD formula being edited: server, server host, instrument, field.
		/// </summary>
		public void LoadView(List<string> parameters, Range cellTarget)
		{
			ViewController.UpdateDarkThemeInfo();
			_cellTarget = cellTarget;
			lblCellTarget.Text = FunctionsAddin.RangeAddress(cellTarget);
			ContextView.StartFiels(ViewController.GetRTDFields());
			cmbField.ItemsSource = ContextView.FieldSource;
			cmbField.SelectedIndex = -1;
			cmbField.Text = string.Empty;
			txtInstrument.Text = string.Empty;
			txtInstrumentCode.Text = string.Empty;
			errorInstrument.Text = string.Empty;
			errorField.Text = string.Empty;
			lblFieldId.Text = string.Empty;
			AutoComplete.Visibility = Visibility.Hidden;
			_instrumentCode = null;
			_server = RTD_SERVER;
			_serverHost = string.Empty;

			if (parameters == null)
			{
				lblTypeWizard.Text = "New Function:";
				contentWarning.Visibility = cellTarget.HasFormula ? Visibility.Visible : Visibility.Collapsed;
			}
			else
			{
				lblTypeWizard.Text = "Edit Function:";
				contentWarning.Visibility = Visibility.Collapsed;
				var args = parameters.Select(p => p.Trim().Trim('"')).ToList();
				if (args.Count > 0 && args[0].Length > 0)
					_server = args[0];
				if (args.Count > 1)
					_serverHost = args[1];
				if (args.Count > 2)
					SetInstrument(args[2], args[2]);
				if (args.Count > 3)
					SetField(ContextView.FieldSource.FirstOrDefault(f => f.rtd_field_id.EqualsIgnoreCase(args[3])));
			}
			myPanel.SetActiveControl(null);
			myPanel.RefreshPanel(true);
			DisplayFormula();
		}

		private void SetInstrument(string name, string code)
		{
			_instrumentCode = code;
			txtInstrument.Text = name;
			txtInstrumentCode.Text = "[" + code + "]";
			AutoComplete.Visibility = Visibility.Hidden;
			txtInstrument.SetError(false);
			DisplayFormula();
		}

		private void SetField(RTDFields field)
		{
			cmbField.SelectedItem = field;
			lblFieldId.Text = field == null ? string.Empty : "Keyword: " + field.rtd_field_id;
			cmbField.SetError(false);
			DisplayFormula();
		}

		private string GetFormula(string fieldId)
		{
			return "=RTD(\"" + _server + "\",\"" + _serverHost + "\",\"" + _instrumentCode + "\",\"" + fieldId + "\")";
		}

		private void DisplayFormula()
		{
			var field = cmbField.SelectedItem as RTDFields;
			lblFormula.Text = GetFormula(field == null ? "field" : field.rtd_field_id);
		}

		/// <summary>
		/// Each key past the first character runs a new IDP search; the answer comes back on the
		/// socket's thread and fills the list on the panel's own.
		/// </summary>
		private void Instrument_KeyUp(object sender, KeyEventArgs e)
		{
			if (e.Key == Key.Down && AutoComplete.Visibility == Visibility.Visible)
			{
				AutoComplete.SelectedIndex = 0;
				AutoComplete.Focus();
				return;
			}
			if (e.Key == Key.Enter && AutoComplete.Visibility == Visibility.Visible)
			{
				SelectInstrument();
				return;
			}
			_instrumentCode = null;
			txtInstrumentCode.Text = string.Empty;
			DisplayFormula();
			string search = txtInstrument.Text.Trim();
			if (search.Length < 2)
			{
				AutoComplete.Visibility = Visibility.Hidden;
				return;
			}
			FunctionsAddin.socketClient?.SearchInstrument(search, reply => Dispatcher.Invoke(() => DisplayInstruments(search, reply)));
		}

		private void DisplayInstruments(string search, JObject reply)
		{
			// An answer to an older search than the text now typed is dropped.
			if (!search.Equals(txtInstrument.Text.Trim()))
				return;
			var result = reply == null ? null : Transparency.CreateGenericItem<LantetixItemsDto>(reply);
			if (result?.results == null || result.results.Count == 0)
			{
				AutoComplete.Visibility = Visibility.Hidden;
				txtInstrument.SetError(true);
				errorInstrument.Text = "No instrument found";
				myPanel.RefreshControl(txtInstrument);
				return;
			}
			ContextView.Companies = new ObservableCollection<InstrumentViewModel>(result.results.Select(item => new InstrumentViewModel
			{
				Name = item.fullname,
				Code = item.InstrumentCode,
				GALSATO_key = item.galsato_key,
				TypeDescription = item.feed_description
			}));
			AutoComplete.ItemsSource = ContextView.Companies;
			AutoComplete.Width = txtInstrument.ActualWidth;
			Canvas.SetTop(AutoComplete, txtInstrument.TransformToAncestor(Panel).Transform(new Point(0.0, 0.0)).Y + txtInstrument.ActualHeight);
			AutoComplete.Visibility = Visibility.Visible;
			txtInstrument.SetError(false);
			myPanel.RefreshControl(txtInstrument);
		}

		private void Instrument_MouseClick(object sender, MouseButtonEventArgs e)
		{
			SelectInstrument();
		}

		private void SelectInstrument()
		{
			if (AutoComplete.SelectedItem is InstrumentViewModel instrument)
			{
				SetInstrument(instrument.Name, instrument.Code);
				cmbField.Focus();
			}
		}

		/// <summary>
		/// Filters the field list on the typed text, as the INFGET panel does for its fields.
		/// </summary>
		private void CmbField_KeyUp(object sender, KeyEventArgs e)
		{
			if (e.Key == Key.Tab || e.Key == Key.Enter || e.Key == Key.Down || e.Key == Key.Up)
				return;
			string search = cmbField.Text;
			cmbField.SelectedIndex = -1;
			ContextView.SearchField(search);
			cmbField.ItemsSource = ContextView.FieldSource;
			cmbField.Text = search;
			cmbField.IsDropDownOpen = ContextView.FieldSource != null && search.Trim().Length > 1;
			TextBox textPart = (TextBox)cmbField.Template.FindName("PART_EditableTextBox", cmbField);
			textPart.SelectionLength = 0;
			textPart.SelectionStart = search.Length;
		}

		private void CmbField_SelectionChanged(object sender, SelectionChangedEventArgs e)
		{
			var field = cmbField.SelectedItem as RTDFields;
			// The category headers of the list have no id and cannot be chosen.
			if (field != null && field.rtd_field_id.IsEmpty())
			{
				cmbField.SelectedIndex = -1;
				return;
			}
			lblFieldId.Text = field == null ? string.Empty : "Keyword: " + field.rtd_field_id;
			DisplayFormula();
		}

		private void ControlGotFocus(object sender, RoutedEventArgs e)
		{
			myPanel.SetActiveControl((Control)sender);
		}

		private void Cancel_Click(object sender, RoutedEventArgs e)
		{
			myPanel.SetActiveControl(null);
			Ribbon.CloseTaskPane();
		}

		/// <summary>
		/// Writes the formula when an instrument is chosen and the field is a known RTD field, either
		/// picked from the list or typed as its id or name; otherwise flags what is missing.
		/// </summary>
		private void Apply_Click(object sender, RoutedEventArgs e)
		{
			var field = cmbField.SelectedItem as RTDFields ?? RTDFieldManager.GetField(cmbField.Text.Trim(), FunctionsAddin.XLapp);
			if (_instrumentCode.IsEmpty())
			{
				errorInstrument.Text = "Missing instrument";
				txtInstrument.SetError(true);
			}
			if (field == null || field.rtd_field_id.IsEmpty())
			{
				errorField.Text = "Missing field";
				cmbField.SetError(true);
			}
			if (_instrumentCode.IsEmpty() || field == null || field.rtd_field_id.IsEmpty())
			{
				myPanel.RefreshPanel();
				return;
			}
			try
			{
				_cellTarget.Formula = GetFormula(field.rtd_field_id);
				Ribbon.CloseTaskPane();
			}
			catch (Exception ex)
			{
				Log.Error(nameof(Apply_Click), ex);
				errorField.Text = "The formula could not be written to the cell";
				cmbField.SetError(true);
				myPanel.RefreshPanel();
			}
		}
	}
}
