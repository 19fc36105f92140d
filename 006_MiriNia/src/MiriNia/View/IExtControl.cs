/*
 * Contract for a WPF control that shows an error state. It is wired to its error, label, tooltip
 * and detail text blocks, a Run and an optional border, and it can set and report errors, refresh,
 * and toggle its tooltip.
 */
using System.Windows.Controls;
using System.Windows.Documents;

namespace MiriNia.View
{
    internal interface IExtControl
    {
        void SetExendedAttritutes(TextBlock ErrorTxt, TextBlock labelId, TextBlock ToolTip, TextBlock ErrorDetailedTxt, Run run, Border border = null);
        void SetError(bool b);
        bool IsError();

        double defaultBorderSize { get; set; }

        void RefreshControl(bool runInError = false);

        void SetError(bool isAnError, string reference = null, string detailedErrorMsg = null);
        Border GetBorder();
        void DisplayTooltip(bool display);
    }
}
