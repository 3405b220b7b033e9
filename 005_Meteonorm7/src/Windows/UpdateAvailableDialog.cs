/*
 * A dialog that offers an update, downloads the installer to the temp directory and checks it
 * against the expected SHA-256 hash. DownloadClick starts an asynchronous WebClient download, and
 * DownloadProgressed and DownloadComplete handle its events. The dialog ends with DialogResult
 * true only when the hash matches, and the caller then reads the installer path from
 * DownloadedFile. Skip cancels a running download and ends with false; the guard in
 * DownloadComplete then ignores the late completion.
 */
using System;
using System.ComponentModel;
using System.Diagnostics;
using System.IO;
using System.Net;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Navigation;
using Meteonorm7.Helpers.Misc;
using Meteonorm7.Models;
using SelratorGUI.Translation;
using MessageBox = WPFCustomMessageBox.CustomMessageBox;

namespace Meteonorm7.Windows
{
    /// <summary>
    /// Interaction logic for UpdateAvailableDialog.xaml
    /// </summary>
    public partial class UpdateAvailableDialog
    {
        private WebClient _webClient;
        /// <summary>
        /// The update info passed in, kept for the hash check and the log message after the
        /// download.
        /// </summary>
        private readonly UpdateInfo _updateVersionInfo;

        public UpdateAvailableDialog(UpdateInfo updateVersionInfo)
        {
            InitializeComponent();
            DataContext = _updateVersionInfo = updateVersionInfo;
            InstalledVersionText.Text = UpdateManager.GetApplicationVersion().ToString();
        }

        private void ChangelogHyperLinkNavigate(object sender, RequestNavigateEventArgs e)
        {
            // Opens the changelog link outside the dialog and marks the navigation handled.
            Process.Start(new ProcessStartInfo(e.Uri.AbsoluteUri));
            e.Handled = true;
        }

        /// <summary>
        /// Full path of the downloaded installer; only valid for the caller after the dialog
        /// returns true.
        /// </summary>
        public string DownloadedFile;

        private void DownloadClick(object sender, RoutedEventArgs e)
        {
            // The button is disabled before anything else, so only one download can be started.
            DownloadButton.IsEnabled = false;
            DownloadProgress.Visibility = Visibility.Visible;

            var updateInfo = DataContext as UpdateInfo;
            if (updateInfo == null)
            {
                return;
            }

            var filename = Path.GetFileName(updateInfo.URL);
            if (filename == null)
            {
                return;
            }

            // The file is named after the last segment of the update URL and placed in the temp
            // directory.
            DownloadedFile = Path.Combine(Directories.TempDirectory, filename);

            using (_webClient = new WebClient())
            {
                _webClient.Proxy = WebserviceLayer.Proxy();
                _webClient.DownloadProgressChanged += DownloadProgressed;
                _webClient.DownloadFileCompleted += DownloadComplete;
                _webClient.DownloadFileAsync(new Uri(updateInfo.URL), DownloadedFile);
            }
        }

        private void DownloadComplete(object sender, AsyncCompletedEventArgs e)
        {
            // A result already set means the dialog was closed, for example by Skip, so a late or
            // cancelled completion is ignored.
            if (DialogResult != null)
            {
                return;
            }

            if (e.Error == null && !e.Cancelled)
            {
                var actualHash = Files.GetSHA256Hash(DownloadedFile);

                // The hash must match the expected value exactly as a string; a mismatch logs the
                // URL, expected and actual sizes and hashes, then falls through to the failure
                // path.
                if (actualHash == _updateVersionInfo.SHA256Hash)
                {
                    DialogResult = true;
                    return;
                }
                Logger.Information(String.Format("Download of '{0}' to '{1}' failed, expected {2}, got {3}, expected '{4}', got '{5}'.", _updateVersionInfo.URL, DownloadedFile, Files.BytesToHumanReadableString(_updateVersionInfo.Size), Files.BytesToHumanReadableString(new FileInfo(DownloadedFile).Length), _updateVersionInfo.SHA256Hash, Files.GetHash(DownloadedFile)));
            }

            // Every failure path, whether an error, a cancellation or a wrong hash, shows the
            // message, deletes the partial file and returns false.
            MessageBox.Show(
                            "The download of the newest version of Meteonorm 7 has failed. Please go to https://go.selrator.ch/meteonorm-downloads and install the update from the website.".Translate(),
                            "Download failed".Translate(), MessageBoxButton.OK, MessageBoxImage.Error);

            File.Delete(DownloadedFile);
            DialogResult = false;
        }

        private void DownloadProgressed(object sender, DownloadProgressChangedEventArgs e)
        {
            // ProgressPercentage runs from 0 to 100, matching the progress bar's value.
            DownloadProgress.Value = e.ProgressPercentage;
        }

        /// <summary>
        /// Cancels any download in progress and closes the dialog with a false result.
        /// </summary>
        private void SkipClick(object sender, RoutedEventArgs e)
        {
            if (_webClient != null)
            {
                _webClient.CancelAsync();
            }

            DialogResult = false;
        }
    }
}
