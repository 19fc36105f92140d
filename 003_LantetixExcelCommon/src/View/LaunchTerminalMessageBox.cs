namespace Lantetix.Excel.Common.View
{
    /// <summary>
    /// Asks whether to launch the Lantetix Terminal, which is not running: Yes launches it, No
    /// declines, and closing the window answers Cancel.
    /// </summary>
    public class LaunchTerminalMessageBox : IfInfoMessageBox
    {
        public LaunchTerminalMessageBox()
            : base("The Lantetix Terminal is not running. It is needed to connect.\nDo you want to launch it?")
        {
            AddButton("Yes", MessageReport.Yes);
            AddButton("No", MessageReport.No);
        }
    }
}
