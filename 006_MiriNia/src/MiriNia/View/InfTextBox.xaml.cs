/*
 * Text box that selects all its text when it gains keyboard focus or is double-clicked. Like
 * InfComboBox, it forwards its error display members to a private ExtControl. The mouse handler
 * makes the first click on an unfocused box only focus it, so a caret placed by the click does not
 * replace the selection made on focus.
 */
using System.Windows;
using System.Windows.Controls;
using System.Windows.Documents;
using System.Windows.Input;
using System.Windows.Media;

namespace MiriNia.View
{
	public class InfTextBox : TextBox,IExtControl
	{
		private ExtControl Ext = new ExtControl();

		public InfTextBox()
		{
			// The true argument registers these handlers even for events another handler has
			// already marked handled.
			this.AddHandler(PreviewMouseLeftButtonDownEvent,
				new MouseButtonEventHandler(SelectivelyIgnoreMouseButton), true);
			this.AddHandler(GotKeyboardFocusEvent,
				new RoutedEventHandler(SelectAllText), true);
			this.AddHandler(MouseDoubleClickEvent,
				new RoutedEventHandler(SelectAllText), true);
		}

		void SelectivelyIgnoreMouseButton(object sender,
			MouseButtonEventArgs e)
		{
			// Find the TextBox
			DependencyObject parent = e.OriginalSource as UIElement;
			// Walks up the visual tree from the clicked element to the enclosing TextBox. If the
			// source is not a UIElement the walk never starts and the click passes through
			// unchanged.
			while (parent != null && !(parent is TextBox))
				parent = System.Windows.Media.VisualTreeHelper.GetParent(parent);

			if (parent != null)
			{
				var textBox = (TextBox)parent;
				if (!textBox.IsKeyboardFocusWithin)
				{
					// If the text box is not yet focused, give it the focus and
					// stop further processing of this click event.
					textBox.Focus();
					e.Handled = true;
				}
			}
		}

		void SelectAllText(object sender, RoutedEventArgs e)
		{
			// Acts only when the event started on a TextBox, so events routed up from other
			// elements are ignored.
			var textBox = e.OriginalSource as TextBox;
			if (textBox != null)
				textBox.SelectAll();
		}

		public void SetError(bool isError)
		{
			Ext.SetError(isError);
		}

		public void SetExendedAttritutes(TextBlock ErrorTxt, TextBlock labelId, TextBlock ToolTip, TextBlock ErrorDetailedTxt, Run run, Border border = null)
		{
			Ext.SetExendedAttritutes(ErrorTxt, labelId, ToolTip, ErrorDetailedTxt, run, border);
		}

		public double defaultBorderSize
		{
			get
			{
				return Ext.defaultBorderSize;
			}
			set
			{
				Ext.defaultBorderSize = value;
			}
		}

		public void RefreshControl(bool runInError = false)
		{
			Ext.RefreshControl(runInError);
		}

		public void SetError(bool isAnError, string newreference = null, string detailedErrorMsg = null)
		{
			Ext.SetError(isAnError, newreference, detailedErrorMsg);
		}

		public void DisplayTooltip(bool display)
		{

						Ext.DisplayTooltip(display);
		}

        public bool IsError()
        {
			return Ext.IsError();
        }

        public Border GetBorder()
        {
			return Ext.GetBorder();
		}
    }
}
