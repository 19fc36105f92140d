/*
 * Shows a small always-on-top monitor window with three progress bars for pending queries, query
 * rate and cache size, read from the shared static caches on FunctionsAddin. Once the window has
 * rendered, it positions itself and starts three BackgroundWorkers. Each worker polls every 50 ms
 * until the combined pending count of the two caches drops to zero. Their values reach the UI
 * through ReportProgress, so only the ProgressChanged handlers touch controls. The pending-count
 * handler closes the window when it receives zero, and the mouse handler lets the user drag the
 * window or toggle its width.
 */
using Lantetix.Excel.Common.Utils;
using System;
using System.Linq;
using System.Threading;
using System.ComponentModel;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using System.Windows.Media;

namespace MiriNia.View
{
    /// <summary>
    /// Logique d'interaction pour IndicatorLoader.xaml
    /// </summary>
    public partial class IndicatorLoader : Window
    {
        public IndicatorLoader()
        {            
            InitializeComponent();
        }

        /// <summary>
        /// Set the position of the window at 50 pixels from the right bottom corner of screen
        /// </summary>
        private void PositionWindow()
        {
            // Example: a 1920x1080 screen and a 280x120 window give Left = 1920 - 280 - 50 = 1590
            // and Top = 1080 - 120 - 50 = 910.
            ScreenResolution screenResolution = WpfScreen.GetNativePrimaryScreenSize(this);
   
            Left = screenResolution.Width - Width - 50;
            Top = screenResolution.Height - Height - 50;

            // Keeps the indicator above other windows while it is shown.
            Topmost = true;
        }

        /// <summary>
        /// On window loaded: Update the window's controls with the number of requests, requests pending and cache size.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void Window_ContentRendered(object sender, EventArgs e)
        {
            // ContentRendered fires once per window, so positioning and worker startup happen only
            // once.
            PositionWindow();

            // The workers run independently on pool threads; ProgressChanged is raised through the
            // synchronization context captured by RunWorkerAsync, which lets the handlers update
            // controls directly.
            BackgroundWorker NbPendingWorker = new BackgroundWorker()
            {
                WorkerReportsProgress = true,
                WorkerSupportsCancellation = true,
            };

            NbPendingWorker.DoWork += NbPendingWorker_DoWork;
            NbPendingWorker.ProgressChanged += NbPendingWorker_ProgressChanged;
            NbPendingWorker.RunWorkerAsync();

            BackgroundWorker NbQueriesWorker = new BackgroundWorker()
            {
                WorkerReportsProgress = true,
                WorkerSupportsCancellation = true
            };

            NbQueriesWorker.DoWork += NbQueriesgWorker_DoWork;
            NbQueriesWorker.ProgressChanged += NbQueriesgWorker_ProgressChanged;
            NbQueriesWorker.RunWorkerAsync();

            BackgroundWorker CacheSizeWorker = new BackgroundWorker()
            {
                WorkerReportsProgress = true,
                WorkerSupportsCancellation = true
            };

            CacheSizeWorker.DoWork += CacheSizeWorker_DoWork;
            CacheSizeWorker.ProgressChanged += CacheSizeWorker_ProgressChanged;
            CacheSizeWorker.RunWorkerAsync();
        }

        /// <summary>
        /// Actualization of the number of requests
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void NbQueriesgWorker_DoWork(object sender, DoWorkEventArgs e)
        {
            BackgroundWorker worker = sender as BackgroundWorker;

            // Pool threads can be reused and may already be named, and setting Thread.Name a
            // second time throws, hence the null check.
            if (Thread.CurrentThread.Name == null)
                Thread.CurrentThread.Name = "NbQueriesWorker";

            // Reports FunctionsAddin.indicator.lastPending rather than a cache count; if nothing
            // is pending when the worker starts, the loop is skipped.
            while (FunctionsAddin.cacheInfGet.InfGetPendingCache.Count + FunctionsAddin.cacheCodeConvert.PendingCache.Count > 0)
             {
                 worker.ReportProgress(FunctionsAddin.indicator.lastPending);

                 Thread.Sleep(50);
             }

             // Pending work is re-checked after the loop; if new requests arrived in between, no
             // zero is reported and the bar keeps its last value.
             if (FunctionsAddin.cacheInfGet.InfGetPendingCache.Count + FunctionsAddin.cacheCodeConvert.PendingCache.Count == 0)
             {
                 worker.ReportProgress(0);
             }            
        }

        /// <summary>
        /// Actualization of the number of requests and color of the progress bar.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void NbQueriesgWorker_ProgressChanged(object sender, ProgressChangedEventArgs e)
        {
            // With a maximum of 400, values of 360 or more are dark red, 320 to 359 dark orange
            // and anything lower green; for example, 330 is orange.
            NbQueries.Maximum = 400;
            NbQueries.Value = e.ProgressPercentage;
            lblNbQueries.Content = e.ProgressPercentage.ToString() + " queries/sec";

            if (NbQueries.Value >= NbQueries.Maximum - NbQueries.Maximum * 0.1)
            {
                NbQueries.Foreground = Brushes.DarkRed;
            }
            else if (NbQueries.Value >= (NbQueries.Maximum - NbQueries.Maximum * 0.2))
            {
                NbQueries.Foreground = Brushes.DarkOrange;
            }
            else
            {
                NbQueries.Foreground = Brushes.Green;
            }
        }

        /// <summary>
        /// Actualization of the number of requests pending
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void NbPendingWorker_DoWork(object sender, DoWorkEventArgs e)
        {
            BackgroundWorker worker = sender as BackgroundWorker;
            if (Thread.CurrentThread.Name == null)
                Thread.CurrentThread.Name = "NbPendingWorker";

            while (FunctionsAddin.cacheInfGet.InfGetPendingCache.Count + FunctionsAddin.cacheCodeConvert.PendingCache.Count > 0)
            {
                // Reports the same combined count that controls the loop, so the bar tracks the
                // real backlog.
                worker.ReportProgress(FunctionsAddin.cacheInfGet.InfGetPendingCache.Count + FunctionsAddin.cacheCodeConvert.PendingCache.Count);

                Thread.Sleep(50);
            }

            if (FunctionsAddin.cacheInfGet.InfGetPendingCache.Count + FunctionsAddin.cacheCodeConvert.PendingCache.Count == 0)
            {
                worker.ReportProgress(0);
            }
        }

        /// <summary>
        /// Actualization of the number of requests pending and color of the progress bar.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void NbPendingWorker_ProgressChanged(object sender, ProgressChangedEventArgs e)
        {
            // The maximum grows with the backlog. At 3000 pending it stays 5000, so red starts at
            // 4000 and orange at 3000, making 3000 orange. At 8000 pending the maximum becomes
            // 8000 and red starts at 6400.
            int maxPending = 5000;
            NbPending.Maximum = Math.Max(maxPending, FunctionsAddin.cacheInfGet.InfGetPendingCache.Count + FunctionsAddin.cacheCodeConvert.PendingCache.Count);
            NbPending.Value = e.ProgressPercentage;

            lblNbPending.Content = e.ProgressPercentage.ToString() + " pending queries";

            if (NbPending.Value >= NbPending.Maximum - NbPending.Maximum * 0.2)
            {
                NbPending.Foreground = Brushes.DarkRed;
            }
            else if (NbPending.Value >= (NbPending.Maximum - NbPending.Maximum * 0.4))
            {
                NbPending.Foreground = Brushes.DarkOrange;
            }
            else
            {
                NbPending.Foreground = Brushes.Green;
            }

            // This is the only place the window closes itself: when the pending worker reports
            // zero after the backlog empties.
            if (NbPending.Value == 0)
            {
                Close();
            }
        }

        /// <summary>
        /// Actualization of the cache size
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void CacheSizeWorker_DoWork(object sender, DoWorkEventArgs e)
        {
            BackgroundWorker worker = sender as BackgroundWorker;

            if (Thread.CurrentThread.Name == null)
                Thread.CurrentThread.Name = "CacheSizeWorker";

            while (FunctionsAddin.cacheInfGet.InfGetPendingCache.Count + FunctionsAddin.cacheCodeConvert.PendingCache.Count > 0)
            {
                // Reports the number of stored values rather than pending ones; there is no final
                // report after the loop, so the bar keeps its last value.
                worker.ReportProgress(FunctionsAddin.cacheInfGet.InfGetCacheValues.Count + FunctionsAddin.cacheCodeConvert.CodeConvertCache.Count);

                Thread.Sleep(50);
            }
        }

        /// <summary>
        /// Actualization of the cache size and color of the progress bar.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void CacheSizeWorker_ProgressChanged(object sender, ProgressChangedEventArgs e)
        {
            // With a maximum of 8,000,000, red starts at 7,200,000 and orange at 5,600,000.
            CacheSize.Maximum = 8000000;
            CacheSize.Value = e.ProgressPercentage;

            lblCacheSize.Content = e.ProgressPercentage.ToString() + " in cache";

            if (CacheSize.Value >= CacheSize.Maximum - 0.8e6)
            {
                CacheSize.Foreground = Brushes.DarkRed;
            }
            else if (CacheSize.Value >= (CacheSize.Maximum - 2.4e6))
            {
                CacheSize.Foreground = Brushes.DarkOrange;
            }
            else
            {
                CacheSize.Foreground = Brushes.Green;
            }
        }

        /// <summary>
        /// Resize the window on double click
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void OnMouseDown(object sender, MouseButtonEventArgs e)
        {
            // A double click toggles the width between 280 and 175; any other current width is set
            // to 280.
            if (e.ClickCount == 2)
            {
                if (Width == 280)
                    Width = 175d;
                else
                    Width = 280;
            }
            else if (e.LeftButton == MouseButtonState.Pressed)
            {
                // A single press with the left button drags the borderless window.
                DragMove();
            }
        }
    }
}
