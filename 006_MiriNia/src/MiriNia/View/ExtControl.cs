/*
 * Holds the error and tooltip display state behind an input control and applies it to the text
 * blocks, run and border the caller supplies. SetExendedAttritutes wires the targets, and SetError
 * and DisplayTooltip change the state. RefreshControl redraws from that state, using colors from
 * one InfGetContext shared by every instance. A target left null is skipped when drawing.
 */
using Lantetix.Excel.Common.Utils;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Documents;


namespace MiriNia.View
{
	class ExtControl:IExtControl
	{
		private TextBlock _ErrorTxt;
		private TextBlock _ErrorDetailedTxt;
		private TextBlock _labelId;
		private TextBlock _ToolTip;
		private Run _run;
		private bool _isError;
		private bool _displayTooltip;
		private string reference;
		private Border _border;
	   

		/// <summary>
		/// Created on the first RefreshControl and, being static, shared by all instances.
		/// </summary>
		public static InfGetContext ContextView {get; private set;}

		public void SetExendedAttritutes(TextBlock ErrorTxt, TextBlock labelId, TextBlock ToolTip, TextBlock ErrorDetailedTxt, Run run, Border border=null)
		{
			_ErrorTxt = ErrorTxt;
			_labelId = labelId;           
			_ToolTip = ToolTip;
			_ErrorDetailedTxt = ErrorDetailedTxt;
			_run = run;
			_border = border;
		}

		public void SetError(bool isError)
		{
			_isError = isError;
			RefreshControl();
		}
		public bool IsError()
		{
			return _isError;
		}

		public double defaultBorderSize
		{
			get;
			set;
		}

		/// <summary>
		/// Picks one of three looks. A pending reference shows the static-value notice; otherwise
		/// _isError picks the error or the normal look. In every branch the tooltip follows
		/// _displayTooltip. When runInError is true, the run's color is left alone in the reference
		/// and normal looks, so a caller can keep it in the error color.
		/// </summary>
		public void RefreshControl(bool runInError = false)
		{
			if (ContextView==null)
				ContextView = new InfGetContext();

			if (reference != null)
			{
				// A pending reference wins over _isError: the notice is shown and the label hidden
				// whatever the error flag says.
				if (_ErrorTxt != null)
				{
					_ErrorTxt.Text = "Note that the reference[" + reference + "] will be replaced by a static value";
					_ErrorTxt.Foreground = ContextView.TextErrorColor;
					_ErrorTxt.Visibility = Visibility.Visible;
				}
				if (_run != null && !runInError)
					_run.Foreground = ContextView.TitleColor;
				if (_labelId != null)
					_labelId.Visibility = Visibility.Collapsed;
				if (_ToolTip != null)
					_ToolTip.Visibility = _displayTooltip ? System.Windows.Visibility.Visible : System.Windows.Visibility.Collapsed;
			}
			else
			{
				if (!_isError)
				{
					if (_ErrorTxt != null)
						_ErrorTxt.Visibility = Visibility.Collapsed;
					if (_run != null && !runInError)
						_run.Foreground = ContextView.TitleColor;
					if (_labelId != null)
						_labelId.Visibility = Visibility.Visible;
					if (_ToolTip != null)
						_ToolTip.Visibility = _displayTooltip ? System.Windows.Visibility.Visible : System.Windows.Visibility.Collapsed;
				}

				else
				{
					if (_ErrorTxt != null)
					{
						_ErrorTxt.Visibility = Visibility.Visible;
						_ErrorTxt.Foreground = ContextView.TextErrorColor;
					}
					if (_run != null)
						_run.Foreground = ContextView.TextErrorColor;
					if (_labelId != null)
						_labelId.Visibility = Visibility.Collapsed;

					if (_ToolTip != null)
						_ToolTip.Visibility = _displayTooltip ? System.Windows.Visibility.Visible : System.Windows.Visibility.Collapsed;

				}
				
			}
		}

		/// <summary>
		/// With a detailed message, only that message changes: it is shown unless empty, the
		/// controls are redrawn, and _isError and the reference stay untouched. This path writes
		/// _ErrorDetailedTxt without a null check, so that target must have been supplied through
		/// SetExendedAttritutes.
		/// </summary>
		public void SetError(bool isAnError, string newreference = null, string detailedErrorMsg = null)
		{
			if(detailedErrorMsg != null)
			{
			   _ErrorDetailedTxt.Text = detailedErrorMsg;
			   _ErrorDetailedTxt.Visibility = detailedErrorMsg.IsEmpty() ? System.Windows.Visibility.Collapsed : System.Windows.Visibility.Visible;
				RefreshControl();
				return;
			}
            
			_isError = isAnError;

            if (newreference!=null)
            {
				reference = newreference;
            }

			// The reference lasts for this one redraw only; clearing it afterwards makes the next
			// RefreshControl fall back to the error or normal look.
			RefreshControl();
			reference = null;
		}

        public Border GetBorder()
        {
			return _border;
        }

        public void DisplayTooltip(bool display)
		{
			// Stored so that later refreshes keep the same tooltip visibility.
			_displayTooltip = display;

			if (_ToolTip != null)
				_ToolTip.Visibility = display ? System.Windows.Visibility.Visible : System.Windows.Visibility.Collapsed;
		}
	}
}
