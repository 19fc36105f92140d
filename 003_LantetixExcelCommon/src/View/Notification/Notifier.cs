using log4net;
using System;
using System.Drawing;
using System.Reflection;
using System.Threading;
using System.Windows.Forms;

namespace Lantetix.Excel.Common.View.Notification
{
    /// <summary>
    /// Shows a short message in a small window at the bottom right of the screen, which closes by
    /// itself after the given time, and writes it to the log. The caller does not wait.
    /// </summary>
    public static class Notifier
    {
        private static readonly ILog log = LogManager.GetLogger(MethodBase.GetCurrentMethod().DeclaringType);

        public static void ShowNotification(string message, int ms = 3000)
        {
            log.Info(message);
            Show(message, ms, SystemColors.Info);
        }

        public static void ShowError(string message, int ms = 3000)
        {
            log.Error(message);
            Show(message, ms, Color.MistyRose);
        }

        private static void Show(string message, int ms, Color back)
        {
            var thread = new Thread(() =>
            {
                try
                {
                    var form = new Form { FormBorderStyle = FormBorderStyle.None, ShowInTaskbar = false, TopMost = true, BackColor = back, Size = new Size(320, 90), StartPosition = FormStartPosition.Manual };
                    form.Controls.Add(new Label { Text = message, Dock = DockStyle.Fill, TextAlign = ContentAlignment.MiddleCenter });
                    Rectangle area = Screen.PrimaryScreen.WorkingArea;
                    form.Location = new Point(area.Right - form.Width - 10, area.Bottom - form.Height - 10);
                    var timer = new System.Windows.Forms.Timer { Interval = Math.Max(ms, 1) };
                    timer.Tick += (s, e) => form.Close();
                    timer.Start();
                    Application.Run(form);
                }
                catch (Exception ex)
                {
                    log.Warn("The notification could not be shown", ex);
                }
            });
            thread.IsBackground = true;
            thread.SetApartmentState(ApartmentState.STA);
            thread.Start();
        }
    }
}
