/*
 * Modal wait window that runs either a BackgroundWorker or a WebClient string download and closes
 * itself when that work completes. Each constructor sets only one of _job or _webClient, starts
 * the work itself and hooks completion to Close. Cancelling, by the button or on closing, forwards
 * to whichever one is set.
 */
using System;
using System.ComponentModel;
using System.Net;
using System.Windows;
using System.Windows.Controls;
using SelratorGUI.Translation;

namespace Meteonorm7.Windows {
    public partial class PleaseWait : Window {

        readonly private BackgroundWorker _job;
        readonly private WebClient _webClient;

        public PleaseWait(BackgroundWorker job, string activityText) {

            this.InitializeComponent();

            _job = job;

            this.ActivityText.Text = activityText;
            // The cancel button is shown only if the worker can be cancelled; the WebClient
            // constructor leaves its visibility as the layout defines it.
            this.CancelButton.Visibility = job.WorkerSupportsCancellation ? Visibility.Visible : Visibility.Hidden;

            // Attached before RunWorkerAsync so that completion cannot be missed. Errors are
            // logged and shown before the window closes, and the window closes whether the job
            // succeeded, failed or was cancelled.
            job.RunWorkerCompleted += delegate(object sender, RunWorkerCompletedEventArgs args) {
                if (args.Error != null) {
                    Helpers.Misc.Logger.Exception(args.Error);
                    WPFCustomMessageBox.CustomMessageBox.ShowOK(
                        string.Format(StringTranslateExtension.Translate("An error occured during {0}.").ToString() + Environment.NewLine + Environment.NewLine + StringTranslateExtension.Translate("Check if you left any output files open in Excel, close them and try again.").ToString(), activityText),
                        string.Format(StringTranslateExtension.Translate("Problem with {0}").ToString(), activityText),
                        StringTranslateExtension.Translate("Close").ToString(),
                        System.Windows.MessageBoxImage.Error);
                }
                this.Close();
            };
            job.RunWorkerAsync();
        }

        public PleaseWait(WebClient webClient, string url) {
            this.InitializeComponent();

            _webClient = webClient;

            this.ActivityText.Text = StringTranslateExtension.Translate("Downloading...");

            webClient.DownloadStringCompleted += delegate(object sender, DownloadStringCompletedEventArgs args) {
                this.Close();
            };

            // Completion handlers the caller subscribed before this constructor run before this
            // Close handler.
            webClient.DownloadStringAsync(new Uri(url));

        }

        /// <summary>
        /// Disables the button so it can be pressed only once. Cancellation is only a request; the
        /// window still closes through the completion handler.
        /// </summary>
        private void CancelButtonClick(object sender, RoutedEventArgs e) {
            this.CancelButton.IsEnabled = false;

            if (_job != null && _job.WorkerSupportsCancellation) {
                _job.CancelAsync();
            }

            if (_webClient != null) {
                _webClient.CancelAsync();
            }
        }

        /// <summary>
        /// Does not set e.Cancel, so the window still closes; any running work is asked to cancel
        /// first.
        /// </summary>
        private void TryingToCloseWindow(object sender, CancelEventArgs e) {
            this.CancelButtonClick(null, null);
        }

    }

}
