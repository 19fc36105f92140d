using Lantetix.Excel.Common.Utils;
using MiriNia.View;
using System.CodeDom.Compiler;
using System.ComponentModel;
using System.Timers;
using System.Windows;

namespace Lantetix.Excel.Functions.View
{
    /// <summary>
    /// Interaction logic for EndSyncForm.xaml
    /// </summary>
    public partial class EndSyncForm : Window
    {
        public InfGetContext ContextView { get; private set; }
        private Timer timer;
        private int count;
    

        public EndSyncForm()
        {
            ContextView = new InfGetContext();
            // The countdown starts from the configured timeout in seconds and reaches zero after
            // that many ticks.
            count = MiriNia.InfCommandMacro.timeout;
            timer = new Timer();
            // System.Timers.Timer raises Elapsed on a pool thread, so every UI access below goes
            // through the Dispatcher.
            timer.Elapsed += new ElapsedEventHandler(DecreaseTimer);
            timer.Interval = 1000;
            timer.Enabled = true;
            InitializeComponent();
            PanelEndSync.Background = ContextView.BackgroundColor;
        }

        private void DecreaseTimer(object source, ElapsedEventArgs e)
        {
            // When the count reaches zero the dialog cancels itself exactly as if the user had
            // pressed Cancel.
            count--;
            this.Dispatcher.Invoke(() => lblCount.Text = count.ToString());
            if (count == 0) this.Dispatcher.Invoke(() => Cancel_Click(this, new RoutedEventArgs()));
            
        }

        private void SetPosition()
        {
            // Centres the window on the primary screen using its native size, e.g. 1920 wide gives
            // Left = (1920 - 350) / 2 = 785.
            ScreenResolution size = WpfScreen.GetNativePrimaryScreenSize(this);
            Left = (size.Width - Width) / 2;
            Top = (size.Height - Height) / 2;
        }

        private void Window_Loaded(object sender, RoutedEventArgs e)
        {
            SetPosition();
        }

        private void Cancel_Click(object sender, RoutedEventArgs e)
        {
            MiriNia.InfCommandMacro.CancelSyncWaitRequest = false;
            Close();
        }

        private void Window_KeyDown(object sender, System.Windows.Input.KeyEventArgs e)
        {
            // Both Escape and Return cancel, so no key press can confirm the wait.
            if ((e.Key == System.Windows.Input.Key.Escape || e.Key == System.Windows.Input.Key.Return)) Cancel_Click(sender, new RoutedEventArgs());
        }

        protected override void OnClosing(CancelEventArgs e)
        {
            // Disposing the timer stops further ticks from reaching a closing window.
            timer.Dispose();
            base.OnClosing(e);
        }
    }
}
