/*
 * Tracks which control of a fixed array is active, cycles focus through that array, and redraws
 * borders to show active and error states. ContextView and _resultError are static, so all panels
 * share the same brushes and error text, and each new panel clears that text. RefreshPanel applies
 * the error text to every control, while SetActiveControl redraws only the two controls whose
 * state changed.
 */
using Lantetix.Excel.Common.Utils;
using System.Windows;
using System.Windows.Controls;

namespace MiriNia.View
{
	public class InfPanel
	{
		private Control _activeControl { get; set; }

		/// <summary>
		/// Created by the first RefreshControl call and then reused by all panels for border
		/// brushes.
		/// </summary>
		public static InfGetContext ContextView { get; private set; }

		private static string _resultError;
		private Control[] _controlList;

		public InfPanel(Control[] controlList)
		{
			_controlList = controlList;
			_activeControl = null;
			_resultError = null;
		}

		public Control getActiveControl()
		{
			return _activeControl;
		}

		public void setResultError(string result)
		{
			_resultError = result;
		}

		public string getResultError()
		{
			return _resultError;
		}

		/// <summary>
		/// Starts from the first control when none is active, and does nothing if the active
		/// control is not in the array. A positive step moves forward and any other value moves
		/// back, one place at a time; with four controls, forward from index 3 wraps to 0 and back
		/// from 0 wraps to 3.
		/// </summary>
		public void NextControl(int step = 1)
		{
			if (_activeControl == null)
			{
				_activeControl = _controlList[0];
			}

			var pos = 0;

			for (; pos < _controlList.Length; pos++)
			{
				if (_activeControl == _controlList[pos])
				{
					break;
				}
			}

			if (pos == _controlList.Length)
			{
				return;
			}

			Control next;
			do
			{
				if (step > 0)
				{
					pos++;
				}
				else
				{
					pos--;
				}

				if (pos < 0)
				{
					pos = _controlList.Length - 1;
				}
				else
				{
					pos %= _controlList.Length;
				}

				next = _controlList[pos];
				// Only focus moves here; _activeControl is unchanged. The loop ends on returning
				// to the active control, even if nothing is visible and enabled.
				if (next.Visibility == Visibility.Visible && next.IsEnabled)
				{
					next.Focus();
					return;
				}
			} while (_activeControl != next);
		}

		public void PreviousControl()
		{
			NextControl(-1);
		}

		/// <summary>
		/// Null clears the active control; a control not in the array is ignored. The new control
		/// is redrawn before the old one, so both borders reflect the change.
		/// </summary>
		public void SetActiveControl(Control myControl)
		{
			Control before = _activeControl;

			if (myControl == null)
			{
				_activeControl = null;

				if (before != null)
				{
					RefreshControl(before);
				}
				return;
			}

			for (int pos = 0; pos < _controlList.Length; pos++)
			{
				if (myControl == _controlList[pos])
				{
					_activeControl = myControl;
					RefreshControl(_activeControl);

					if (before != null)
					{
						RefreshControl(before);
					}
					return;
				}
			}
		}

		/// <summary>
		/// Combo and text boxes refresh themselves and supply their own border and error flag;
		/// other controls are styled directly and never count as failing. The active control gets
		/// the dark border, thickened to 1.5 only on error, while inactive ones are reset to 1.0.
		/// </summary>
		public void RefreshControl(Control ctrl, bool runInError = false)
		{
			Border border = null;
			var isError = false;

			if (ContextView == null)
			{
				ContextView = new InfGetContext();
			}

			if (ctrl == null)
			{
				return;
			}

			if (ctrl is InfComboBox combBox)
			{
				combBox.RefreshControl(runInError);
				border = combBox.GetBorder();
				isError = combBox.IsError();
			}
			else if (ctrl is InfTextBox edit)
			{
				edit.RefreshControl(runInError);
				border = edit.GetBorder();
				isError = edit.IsError();
			}

			if (ctrl == _activeControl)
			{
				if (border != null)
				{
					border.BorderBrush = isError ? ContextView.TextErrorColor : ContextView.BorderDarkColor;
					if (isError)
					{
						border.BorderThickness = new Thickness(1.5);
					}

					border.Visibility = Visibility.Visible;
				}
				else
				{
					ctrl.BorderBrush = isError ? ContextView.TextErrorColor : ContextView.BorderDarkColor;
					if (isError)
					{
						ctrl.BorderThickness = new Thickness(1.5);
					}
				}
			}
			else
			{
				if (border != null)
				{
					border.BorderBrush = isError ? ContextView.TextErrorColor : ContextView.BorderColor;
					border.BorderThickness = new Thickness(1.0);
					border.Visibility = Visibility.Visible;
				}
				else
				{
					ctrl.BorderBrush = isError ? ContextView.TextErrorColor : ContextView.BorderColor;
					ctrl.BorderThickness = new Thickness(1.0);
				}
			}
		}

		public void RefreshPanel(bool resetErrors = false)
		{
			for (var i = 0; i < _controlList.Length; i++)
			{
				var ctrl = _controlList[i];
				var runInError = false;
				if (ctrl is InfComboBox)
				{
					if (resetErrors)
					{
						((InfComboBox)ctrl).SetError(false);
					}
					// The error text is matched case-insensitively anywhere in the control's Name,
					// so "Ticker" marks a control named "txtTickerInput".
					if (_resultError != null && ctrl.Name.ContainsIgnoreCase(_resultError))
					{
						// runInError is cleared for each control, so only a control whose name
						// contains the error text is refreshed as failing.
						runInError = true;
					}
					((InfComboBox)ctrl).RefreshControl(runInError);
				}
				else if (ctrl is InfTextBox)
				{
					if (resetErrors)
					{
						((InfTextBox)ctrl).SetError(false);
					}
					if (_resultError != null && ctrl.Name.ContainsIgnoreCase(_resultError))
					{
						runInError = true;
					}
					((InfTextBox)ctrl).RefreshControl(runInError);
				}

				RefreshControl(ctrl, runInError);
			}
		}
	}
}
