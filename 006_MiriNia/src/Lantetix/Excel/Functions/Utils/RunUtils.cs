namespace Lantetix.Excel.Functions.Utils
{
    using System;
    using System.Reflection;
    using System.Runtime.ExceptionServices;
    using System.Security.Principal;
    using System.Windows;
    using System.Windows.Threading;

    using log4net;

    public static class RunUtils
    {

        private static readonly ILog log = LogManager.GetLogger(MethodBase.GetCurrentMethod().DeclaringType);

        /// <summary>
        /// Runs the action synchronously on the dispatcher thread; any exception is logged and
        /// shown instead of propagating to the caller.
        /// </summary>
        public static void RunAndLog(this Dispatcher dispatcher, Action action)
        {
            dispatcher.Invoke(() =>
            {
                try
                {
                    action.Invoke();
                }
                catch (Exception e)
                {
                    log.Error(e);
                    MessageBox.Show("Error occured, contact support! " + e.Message);
                }
            }
            );
        }

        /// <summary>
        /// Shows the message with only an OK button and an empty title.
        /// </summary>
        public static void ShowErrorMessage(string errorMessage)
        {
            var messageBox = new Common.View.IfMessageBox();
            messageBox.ShowMessage(errorMessage, MessageBoxButton.OK, "");
        }

    }
}
