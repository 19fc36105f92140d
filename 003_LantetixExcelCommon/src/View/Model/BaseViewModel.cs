namespace Lantetix.Excel.Common.View.Model
{
    /// <summary>
    /// Base of the panels' view models. None of them raises a change notice: a panel replaces a
    /// whole collection and rebinds it.
    /// </summary>
    public abstract class BaseViewModel
    {
    }
}
