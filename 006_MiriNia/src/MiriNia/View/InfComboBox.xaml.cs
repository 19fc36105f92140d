/*
 * Combo box that joins the shared error display by forwarding every IExtControl member to its own
 * ExtControl. The wrapped instance holds this control's error, reference and tooltip state. The
 * colors come from the InfGetContext that all ExtControl instances share.
 */
using System.Windows;
using System.Windows.Controls;
using System.Windows.Documents;

namespace MiriNia.View
{
	public class InfComboBox : ComboBox,IExtControl
	{  
		/// <summary>
		/// One per combo box, so error state is never shared between controls.
		/// </summary>
		private ExtControl Ext = new ExtControl();
		public void SetError(bool isError)
		{
			Ext.SetError(isError);
		}

		public void SetExendedAttritutes(TextBlock ErrorTxt,TextBlock labelId,TextBlock ToolTip,TextBlock ErrorDetailedTxt,Run run,Border border=null)
		{
			Ext.SetExendedAttritutes(ErrorTxt, labelId, ToolTip, ErrorDetailedTxt,run, border);
		}

		public double defaultBorderSize { 
			get{
				return Ext.defaultBorderSize;
		   }
			set{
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

        public Border GetBorder()
        {
			return Ext.GetBorder();
        }

        public bool IsError()
        {
			return Ext.IsError();
        }
    }
}
