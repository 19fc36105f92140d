using System;
using Lantetix.Excel.Common.Utils;
using MiriNia.Model;
using Microsoft.Office.Interop.Excel;

namespace MiriNia
{
    /// <summary>
    /// Finds the report that a clicked button belongs to.
    /// </summary>
    internal static class ExternalMacro
    {
        /// <summary>
        /// The refresh cell of the report whose button ran the macro: the cell under the button,
        /// or one column left of it for the EDIT button of that kind of report, which
        /// HandlerBase.AddButton puts beside REFRESH. Null when no button ran the macro.
        /// </summary>
        internal static Range GetRangeCaller(TypeRequest typeRequest)
        {
            try
            {
                string buttonName = FunctionsAddin.XLapp.Caller as string;
                if (buttonName == null)
                {
                    return null;
                }
                string editMacro = typeRequest == TypeRequest.TS21 ? "XL_EditSettingsNewTS" : "XL_EditSettingsNewQR";
                foreach (Shape shape in FunctionsAddin.ActiveWorksheet.Shapes)
                {
                    if (shape.Name == buttonName)
                    {
                        return shape.OnAction.ContainsIgnoreCase(editMacro) ? shape.TopLeftCell.Offset[0, -1] : shape.TopLeftCell;
                    }
                }
            }
            catch (Exception)
            {
            }
            return null;
        }
    }
}
