/*
 * Handles the calculation and advanced-parameter controls of the panel. Each combo box's
 * TextChanged handler copies its trimmed text into ListMainParameters or ListAdvParameters under a
 * fixed key, or removes that key when the box is emptied. It then refreshes the field keyword and
 * calls DisplayResult only when the calculation inputs are consistent; otherwise it hides the
 * result and paints the field label in the error color. EnableDurationParameter is shared by the
 * calculation handlers: it disables the duration boxes for DATE and fills defaults for other
 * calculations. ShowCalcSettings and HideCalcSettings toggle the advanced panel and its arrow
 * shape.
 */
using Lantetix.Excel.Common;
using Lantetix.Excel.Common.Utils;
using MiriNia.Model;
using System;
using System.Collections.Generic;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Controls.Primitives;
using System.Windows.Input;
using System.Windows.Threading;
using Wpf = System.Windows.Controls;

namespace MiriNia.View
{
	/// <summary>
	/// Logique d'interaction pour InfGetPanel.xaml
	/// </summary>
	public partial class InfGetPanel : UserControl
	{
		#region View variable

		#region combo calculation
		/// <summary>
		/// Records the chosen calculation and adjusts the period choices for it. For example, "AVG"
		/// with a time-series field calls SetPeriodTitle. "AVG" with no field, or with another kind
		/// of field, reloads cmbPeriod from GetRefencePeriods, resets the duration period to YEARS
		/// and the title to "Period".
		/// </summary>
		private void cmbCalculation_TextChanged(object sender, System.Windows.Controls.TextChangedEventArgs e)
		{
			if (cmbCalculation.Text.IsNotEmpty())
			{
				// Runs before the calculation key is stored, so empty duration boxes already hold
				// 3 and YEARS unless the calculation is DATE.
				this.EnableDurationParameter();

				this.AddToListParameters("calculation", cmbCalculation.Text.Trim(), this.ListMainParameters);
				Field fld = ListMainParameters.ContainsKey("field") ? FieldManager.getFieldById(ListMainParameters["field"]) : null;
				
                // Equals here is case-sensitive, so "avg" typed in lowercase does not enter this
                // branch.
                if (cmbCalculation.Text.Equals("AVG") || cmbCalculation.Text.Equals("CAGR") || cmbCalculation.Text.Equals("GROWTH"))
                {
	                if (fld != null && FieldManager.isTimeSeriesField(fld))
                    {
                        SetPeriodTitle(fld);
                    }
                    else
                    {
                        // The second argument is true only for CAGR. The first reflects whether
                        // the calculation toggle button is checked.
                        cmbPeriod.ItemsSource = ViewController.GetRefencePeriods(btnCalculation.IsChecked == true , cmbCalculation.Text.Trim().EqualsIgnoreCase("CAGR"));
                        this.RemoveFromListParameters("calculationDurationPeriod", this.ListMainParameters);
                        cmbCalculationDurationPeriod.Text = "YEARS";
						periodTitle.Text = "Period";
					}
                }
				this.SetFieldKeyword();
				this.SetDefaultPeriodValue(null);
				
				// Re-marks the field combo as in error when its text is a formula starting with
				// "=" and the reference custom differs from the current custom, compared
				// case-insensitively.
				if(_refField != null && cmbField.Text.StartsWith("=") && !_refCustom.EqualsIgnoreCase(_customField))
				{
					cmbField.SetError(true, _refField);
				}

				// A result is drawn only when both duration boxes hold text; a partial setup hides
				// the result and the custom definition.
				if (cmbCalculationDurationIndex.Text.IsNotEmpty() && cmbCalculationDurationPeriod.Text.IsNotEmpty())
				{
					this.DisplayResult();
				}
				else
				{
					this.searchResult.Visibility = Visibility.Collapsed;
					this.lblElementField.Foreground = ContextView.TextErrorColor;
					customDefinition.Visibility = Visibility.Collapsed;
				}
			}
			else
			{
				// With the calculation cleared, its key and selection are dropped before the
				// keyword and default period are recomputed.
				this.cmbCalculation.SelectedIndex = -1;
				this.RemoveFromListParameters("calculation", this.ListMainParameters);
				this.SetFieldKeyword();
				this.SetDefaultPeriodValue(null);
				if (cmbCalculationDurationIndex.Text.IsEmpty() && cmbCalculationDurationPeriod.Text.IsNotEmpty())
				{
					this.DisplayResult();
					customDefinition.Visibility = Visibility.Collapsed;
				}
			}
		}
		#endregion
		#region combo calculation duration (index)
		private void cmbCalculationDurationIndex_TextChanged(object sender, System.Windows.Controls.TextChangedEventArgs e)
		{
			// A false return means the calculation is DATE, whose duration parameters were already
			// removed, so nothing is stored.
			if (this.EnableDurationParameter())
			{
				if (cmbCalculationDurationIndex.Text.IsNotEmpty())
				{
					this.AddToListParameters("calculationDuration", cmbCalculationDurationIndex.Text.Trim(), this.ListMainParameters);
					this.SetFieldKeyword();
					if (cmbCalculation.Text.IsNotEmpty() && cmbCalculationDurationPeriod.Text.IsNotEmpty())
					{
						this.DisplayResult();
					}
				}
				else
				{
					this.cmbCalculationDurationIndex.SelectedIndex = -1;
					this.RemoveFromListParameters("calculationDuration", this.ListMainParameters);
					this.SetFieldKeyword();
					if (_refField != null && cmbField.Text.StartsWith("=") && !_refCustom.EqualsIgnoreCase(_customField))
					{
						cmbField.SetError(true, _refField);
					}
					// With the whole calculation group empty, the result is drawn again. Any other
					// mix is an incomplete setup and is shown as an error.
					if (cmbCalculation.Text.IsEmpty() && cmbCalculationDurationPeriod.Text.IsEmpty())
					{					
						this.DisplayResult();
					}
					else
					{
						this.searchResult.Visibility = Visibility.Collapsed;
						this.lblElementField.Foreground = ContextView.TextErrorColor;
					}
					customDefinition.Visibility = Visibility.Collapsed;
				}
			}
		}
		#endregion
		#region combo calculation duration (period)
		private void cmbCalculationDurationPeriod_TextChanged(object sender, System.Windows.Controls.TextChangedEventArgs e)
		{
			if (this.EnableDurationParameter())
			{
				if (cmbCalculationDurationPeriod.Text.IsNotEmpty())
				{
					Field fld = ListMainParameters.ContainsKey("field") ? FieldManager.getFieldById(ListMainParameters["field"]) : null;
					// The period is stored as a parameter only for a known field that is not a
					// calculation field. With no field, or with a calculation field, only the
					// validator entry is set to true and no key is added.
					if(fld != null && !FieldManager.isCalculationField(fld)) 
						this.AddToListParameters("calculationDurationPeriod", cmbCalculationDurationPeriod.Text.Trim(), this.ListMainParameters);
					else
						this.SetValidators(new Dictionary<string, bool>() { { "calculationDurationPeriod", true } });
					this.SetFieldKeyword();
					if (cmbCalculation.Text.IsNotEmpty() && cmbCalculationDurationIndex.Text.IsNotEmpty())
					{
						this.DisplayResult();
					}
				}
				else
				{
					this.cmbCalculationDurationPeriod.SelectedIndex = -1;
					this.RemoveFromListParameters("calculationDurationPeriod", this.ListMainParameters);
					this.SetFieldKeyword();
					if (_refField != null && cmbField.Text.StartsWith("=")  && !_refCustom.EqualsIgnoreCase(_customField))
					{
					   cmbField.SetError(true, _refField);
					}
					// Mirrors the index handler: only an entirely empty calculation group redraws
					// the result.
					if (cmbCalculation.Text.IsEmpty() && cmbCalculationDurationIndex.Text.IsEmpty())
					{
						this.DisplayResult();
					}
					else
					{
						this.searchResult.Visibility = Visibility.Collapsed;
						this.lblElementField.Foreground = ContextView.TextErrorColor;
					}
					customDefinition.Visibility = Visibility.Collapsed;
				}
			}
		}
		#endregion
		#region calculation duration enabled
		/// <summary>
		/// Returns false only for DATE, after disabling both duration boxes and removing both
		/// duration keys. For any other non-empty calculation, empty boxes get the defaults "3" and
		/// "YEARS", and calculationDuration is always stored. calculationDurationPeriod is stored
		/// only for a time-series field. For example, "GROWTH" with period YTD stores the period
		/// but then removes calculationDuration and disables the index box. An empty calculation
		/// returns true without changing anything beyond re-enabling the boxes.
		/// </summary>
		public bool EnableDurationParameter()
		{
			cmbCalculationDurationIndex.IsEnabled = !cmbCalculation.Text.EqualsIgnoreCase("DATE");
			cmbCalculationDurationPeriod.IsEnabled = !cmbCalculation.Text.EqualsIgnoreCase("DATE");

			if (cmbCalculation.Text.EqualsIgnoreCase("DATE"))
			{
				RemoveFromListParameters("calculationDuration", ListMainParameters);
				RemoveFromListParameters("calculationDurationPeriod", ListMainParameters);
				return false;
			}

			if (cmbCalculation.Text.IsNotEmpty())
			{
				if (cmbCalculationDurationIndex.Text.IsEmpty())
					cmbCalculationDurationIndex.Text = "3";
				this.AddToListParameters("calculationDuration", cmbCalculationDurationIndex.Text, this.ListMainParameters);

				if (cmbCalculationDurationPeriod.Text.IsEmpty())
					cmbCalculationDurationPeriod.Text = "YEARS";

				string idField = null;
				if (ListMainParameters.ContainsKey("field"))
				{
					idField = ListMainParameters["field"];
				}

				var fld = FieldManager.getFieldById(idField);
				if (fld != null && FieldManager.isTimeSeriesField(fld))
				{
					this.AddToListParameters("calculationDurationPeriod", cmbCalculationDurationPeriod.Text, this.ListMainParameters);
				}

				if (cmbCalculationDurationPeriod.Text.EqualsIgnoreCase("YTD"))
				{
					RemoveFromListParameters("calculationDuration", ListMainParameters);
				}

				cmbCalculationDurationIndex.IsEnabled = !cmbCalculationDurationPeriod.Text.EqualsIgnoreCase("YTD");
			}

			return true;
		}
		#endregion
		#region Reset Combox items
		/// <summary>
		/// Acts only once a field is chosen. While editing a formula that has a reference custom,
		/// the custom combo is reloaded; otherwise the custom fields are re-enabled.
		/// </summary>
		private void RefreshStatEstOption()
		{
			if (ListMainParameters.ContainsKey("field"))
			{
				if (this.editFormula && _refCustom != null)
				{
					SetComboCustoms(null);
				}
				else
				{
					EnableCustomsFields();
				}
			}
		}

		/// <summary>
		/// The stats button appears only for an estimate or forecast period. The calculation button
		/// uses Hidden rather than Collapsed, so its layout space is kept when it is not displayed.
		/// </summary>
		private void ShowCustomSettings(bool showStats, bool showCustoms, bool displayStatButton = true, bool displayCalculationButton = true)
		{

			btnStats.Visibility = displayStatButton && (isEstimatePeriod || isForecastPeriod) ? Visibility.Visible : Visibility.Collapsed;
			CustomHelp.Visibility = displayStatButton || displayCalculationButton ? Visibility.Visible : Visibility.Collapsed;
			btnCalculation.Visibility = displayCalculationButton ? Visibility.Visible : Visibility.Hidden;
		}

		#endregion

		/// <summary>
		/// Collapses the settings without swapping the arrow shape (closePoints is false). It then
		/// drops the period and the three advanced keys and blanks their texts and the period
		/// label.
		/// </summary>
		internal void EreaseBetaComboBox()
		{
			CalcSettingsLbl.Visibility = Visibility.Collapsed;
			HideCalcSettings(false);
			RemoveFromListParameters("period", ListMainParameters, _validators["period"]);
			RemoveFromListParameters("comparedinstrument", ListAdvParameters, cmbComparedInstrument.Text.IsEmpty() ? true : false);
			RemoveFromListParameters("frequency", ListAdvParameters, false);
			RemoveFromListParameters("duration", ListAdvParameters);

			cmbComparedInstrument.Text = string.Empty;
			cmbFrequency.Text = string.Empty;
			cmbDuration.Text = string.Empty;
			lblElementPeriod.Text = string.Empty;
		}

		#endregion
		#region advanced parameters

		/// <summary>
		/// Resolves the typed text to an Index. It uses the selected item first, else the first
		/// item whose IndexId matches case-insensitively, which is then selected. An unresolved
		/// text, or an exception such as a null ItemsSource or a non-Index item, sets the error and
		/// returns before the summary label and result are refreshed.
		/// </summary>
		private void CmbComparedInstrument_TextChanged(object sender, System.Windows.Controls.TextChangedEventArgs e)
		{
			if (cmbComparedInstrument.Text.IsNotEmpty())
			{
				try
				{
					Index index = (Index)cmbComparedInstrument.SelectedItem;
					if (index == null)
					{
						foreach (Index indice in cmbComparedInstrument.ItemsSource)
						{
							if (indice.IndexId.EqualsIgnoreCase(cmbComparedInstrument.Text))
							{
								cmbComparedInstrument.SelectedItem = indice;
								index = indice;
								break;
							}
						}

					}
					if (index == null)
					{
						SetAdvParameterError(sender, "comparedinstrument", @"#Err 3003 - Invalid Index code or name [" + cmbComparedInstrument.Text + "]", false);
						return;
					}
					else
					{
						// The resolved case repeats the call with true before the IndexId is
						// stored.
						SetAdvParameterError(sender, "comparedinstrument", @"#Err 3003 - Invalid Index code or name", true);
					}

					this.AddToListParameters("comparedinstrument", index.IndexId, this.ListAdvParameters);
				}
				catch (Exception)
				{
					SetAdvParameterError(sender, "comparedinstrument", @"#Err 3003 - Invalid Index code or name [" + cmbComparedInstrument.Text + "]", false);

					return;
				}
			}
			else
			{
				this.RemoveFromListParameters("comparedinstrument", ListAdvParameters);
			}

			// Every path that reaches here rebuilds the advanced summary from ListAdvParameters
			// and then redraws the result.
			lblElementAdvParameters.Text = DisplayAdvancedParameters(ListAdvParameters);
			this.DisplayResult();
		}

		/// <summary>
		/// Frequency and duration follow the same pattern without validation: the trimmed text is
		/// stored, or the key is removed when the box is empty.
		/// </summary>
		private void CmbFrequency_TextChanged(object sender, System.Windows.Controls.TextChangedEventArgs e)
		{
			if (cmbFrequency.Text.IsNotEmpty())
			{
				this.AddToListParameters("frequency", cmbFrequency.Text.Trim(), this.ListAdvParameters);
			}
			else
			{
				this.RemoveFromListParameters("frequency", ListAdvParameters);
			}
			lblElementAdvParameters.Text = DisplayAdvancedParameters(ListAdvParameters);
			this.DisplayResult();
		}

		private void CmbDuration_TextChanged(object sender, System.Windows.Controls.TextChangedEventArgs e)
		{
			if (cmbDuration.Text.IsNotEmpty())
			{
				this.AddToListParameters("duration", cmbDuration.Text.Trim(), this.ListAdvParameters);
			}
			else
			{
				this.RemoveFromListParameters("duration", ListAdvParameters);
			}
			lblElementAdvParameters.Text = DisplayAdvancedParameters(ListAdvParameters);
			this.DisplayResult();
		}

		/// <summary>
		/// Opens the calculation-parameter help page through the shell, so the default handler for
		/// the address is used.
		/// </summary>
		private void CalcParamHelp_click(object sender, RoutedEventArgs e)
		{
			System.Diagnostics.Process.Start(@"https://helpcenter.example/excel-add-in/latest/?contentKey=117");
		}

		/// <summary>
		/// Toggles the advanced panel based on its current visibility. Both directions swap the
		/// arrow shape.
		/// </summary>
		private void CalcSetting_MouseClick(object sender, MouseButtonEventArgs e)
		{
			if (CalcSettings.Visibility == Visibility.Visible)
			{
				HideCalcSettings(true);
			}
			else
			{
				ShowCalcSettings(true);
			}
		}
		/// <summary>
		/// The combos become visible together with the panel. The arrow is set to its open shape
		/// only when openPoints is true.
		/// </summary>
		private void ShowCalcSettings(bool openPoints = true)
		{
			{
				errorPeriod.Visibility = errorPeriod.IsVisible ? Visibility.Visible : Visibility.Collapsed;
				if (openPoints)
				{ 
					CalcOpenSetting.Points = OPEN_POINTS;
				}
				CalcSettings.Visibility = Visibility.Visible;
				cmbComparedInstrument.Visibility = Visibility.Visible;
				cmbFrequency.Visibility = Visibility.Visible;
				cmbDuration.Visibility = Visibility.Visible;
			}
		}
		/// <summary>
		/// Unlike the panel, which collapses, the combos and the period error use Hidden, so they
		/// keep their layout space.
		/// </summary>
		private void HideCalcSettings(bool closePoints = true)
		{
			{
				errorPeriod.Visibility = errorPeriod.IsVisible ? Visibility.Visible : Visibility.Hidden;
				if (closePoints)
				{
					CalcOpenSetting.Points = CLOSE_POINTS;
				}
				CalcSettings.Visibility = Visibility.Collapsed;
				cmbComparedInstrument.Visibility = Visibility.Hidden;
				cmbFrequency.Visibility = Visibility.Hidden;
				cmbDuration.Visibility = Visibility.Hidden;

			}
		}
		private void CalcParamLinkCell_Click(object sender, RoutedEventArgs e)
		{

		}
		#endregion
	}
}
