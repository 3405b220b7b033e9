/*
 * Dialog code-behind that lets the user pick the hourly import file for a Location and request new
 * hourly data from the Meteonorm webservice. The import file is either one chosen manually with a
 * year or one of the files stored for that location. Stored files are rebuilt into radio buttons
 * whose text is remembered in _lastSelection, and OkButtonClicked maps that text back to a file
 * and writes it into _location.Data. A download runs through a WebClient inside a modal
 * PleaseWait; its result is stored and reselected in the list, and the subscription status is then
 * refreshed.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Documents;
using System.Windows.Navigation;
using System.Windows.Shapes;
using Meteonorm7.Models;
using SelratorGUI.Translation;
using System.IO;
using Meteonorm7.Helpers.Misc;

namespace Meteonorm7.Windows
{
    /// <summary>
    /// Interaction logic for HourlyValues.xaml
    /// </summary>
    public partial class HourlyValues : Window
    {
        readonly private Location _location;
        readonly private App _myApp;
        /// <summary>
        /// Content text of the last checked stored-file radio button. OkButtonClicked matches it
        /// against HourlyValuesFile.ToString, so two files with the same text resolve to the first
        /// one.
        /// </summary>
        private string _lastSelection = "";
        private List<HourlyValuesFile> _myHourlyValuesFiles;
        public HourlyValues(Location location)
        {
            this.InitializeComponent();
            _location = location;
            _myApp = (App)App.Current;

            this.FilenameTextBox.Text = _location.Data.ImportDataFile;
            this.GeneralYearNumeral.Value = _location.Data.ImportDataFileYear;
            // Manual is checked first; UpdateHourlyFilesInStorageList then unchecks it when the
            // current import file is one of the stored files.
            this.ManualSelection.IsChecked = true;
            this.UpdateHourlyFilesInStorageList(_location.Data.ImportDataFile);
            this.CheckSubscriptionState();
            this.SelectMostRecentTimeperiod(null, null);
        }
        private void RemoveFileNameClick(object sender, RoutedEventArgs e) {
            FilenameTextBox.Text = "";
            GeneralYearNumeral.Value = 2009;
        }
        /// <summary>
        /// Rebuilds the radio list from storage. The entry whose filename equals selectedFilename
        /// is checked and recorded in _lastSelection, and manual selection is switched on only when
        /// no entry matched.
        /// </summary>
        private void UpdateHourlyFilesInStorageList(string selectedFilename) {
            _myHourlyValuesFiles = HourlyValuesStorage.GetHourlyValuesForLocation(_location);
            var matchFound = false;

            WebserviceFiles.Items.Clear();
            foreach (HourlyValuesFile f in _myHourlyValuesFiles) {
                RadioButton rb = new RadioButton();
                rb.GroupName = "FileSelection";
                rb.Content = f.ToString();
                // Each button records its own text when checked, which is how _lastSelection
                // follows the user's clicks.
                rb.Checked += delegate (object sender, RoutedEventArgs args) {
                    this._lastSelection = (sender as RadioButton).Content.ToString();
                };
                if (selectedFilename == f.filename) {
                    rb.IsChecked = true;
                    matchFound = true;
                    this._lastSelection = f.ToString();
                }
                WebserviceFiles.Items.Add(rb);
            }
            this.ManualSelection.IsChecked = !matchFound;
        }
        private void ChooseNewFileNameClick(object sender, RoutedEventArgs e) {
            var dlg = new Microsoft.Win32.OpenFileDialog {
                CheckPathExists = true,
                CheckFileExists = true,
                DefaultExt = "csv",
                RestoreDirectory = true,
                InitialDirectory = Directories.OutputDirectory,
                Title = StringTranslateExtension.Translate("Select import file name").ToString(),
                FileName = _location.Data.ImportDataFile,
                Filter = "All files (*.*)|*.*"
            };
            var result = dlg.ShowDialog();

            if (result == true) {
                FilenameTextBox.Text = dlg.FileName;
                // Picking a file switches to the manual path so that OkButtonClicked uses the text
                // box.
                this.ManualSelection.IsChecked = true;
            }
        }
        /// <summary>
        /// Writes the chosen source into _location.Data and closes with DialogResult true. On the
        /// stored path, the first file whose text equals _lastSelection supplies the file, year,
        /// month and quality fields. If none matches, the location data stays unchanged but the
        /// result is still true.
        /// </summary>
        private void OkButtonClicked(object sender, RoutedEventArgs e) {
            if (this.ManualSelection.IsChecked == true) {
                // handled below
            } else {
                foreach (HourlyValuesFile h in _myHourlyValuesFiles) {
                    if (this._lastSelection == h.ToString()) {
                        _location.Data.ImportDataFile = h.filename;
                        _location.Data.ImportDataFileYear = h.year;
                        _location.Data.ImportDataFileMonth = h.month;
                        _location.Data.ImportDataFileGhQuality = h.qualityGh;
                        _location.Data.ImportDataFileTaQuality = h.qualityTa;
                        _location.Data.ImportDataFileGhQualityMonthly = h.qualityGhMonthly;
                        _location.Data.ImportDataFileTaQualityMonthly = h.qualityTaMonthly;
                        break;
                    }
                }
                this.DialogResult = true;
                return;

            }

            _location.Data.ImportDataFile = FilenameTextBox.Text;
            _location.Data.ImportDataFileYear = (int)GeneralYearNumeral.Value;
            // The manual path sets the month to 1 and clears the four quality fields, so values
            // from an earlier stored-file choice do not carry over.
            _location.Data.ImportDataFileMonth = 1;
            _location.Data.ImportDataFileGhQuality = null;
            _location.Data.ImportDataFileTaQuality = null;
            _location.Data.ImportDataFileGhQualityMonthly = null;
            _location.Data.ImportDataFileTaQualityMonthly = null;
            this.DialogResult = true;
        }
        /// <summary>
        /// Shows the subscription status and disables WebserviceRequest when there is no license or
        /// requesting is not allowed. The text is reset to "None." before the fetch and replaced
        /// only when requesting is allowed. This method only ever disables the button, so a later
        /// call cannot re-enable it.
        /// </summary>
        private void CheckSubscriptionState() {
            string subscriptionName = Properties.Settings.Default.TimeSeriesSubscriptionName;
            if (_myApp.LicenseManager.CurrentLicense == null) {
                SubscriptionStatus.Text = StringTranslateExtension.Translate("None.").ToString();
                this.WebserviceRequest.IsEnabled = false;
            } else {
                string serial = _myApp.LicenseManager.CurrentLicense.Serial;

                Models.SubscriptionInfo subscriptionInformation = WebserviceLayer.FetchSubscriptionInformation(subscriptionName, serial);

                SubscriptionStatus.Text = StringTranslateExtension.Translate("None.").ToString();
                if (subscriptionInformation.RequestingAllowed) {
                    SubscriptionStatus.Text = subscriptionInformation.GetInfoString();
                } else {
                    this.WebserviceRequest.IsEnabled = false;
                }
            }

        }
        private void InformationHyperLinkNavigate(object sender, RequestNavigateEventArgs e) {
            System.Diagnostics.Process.Start(new System.Diagnostics.ProcessStartInfo(e.Uri.AbsoluteUri));
            // Marks the navigation handled so the window does not also navigate to the link
            // itself; the link opens through the shell instead.
            e.Handled = true;
        }

        private void RequestNewDataClick(object sender, RoutedEventArgs e) {

            int year = (int)WebserviceYearNumeral.Value;
            // SelectedIndex is zero-based, so index 0 becomes month 1.
            int month = WebserviceMonthSelector.SelectedIndex + 1;
            using (System.Net.WebClient webClient = new System.Net.WebClient()) {
                webClient.Proxy = WebserviceLayer.Proxy();
                // This handler is subscribed before PleaseWait starts the download and adds its
                // own close handler. It therefore runs first, and the result is processed before
                // the wait dialog closes.
                webClient.DownloadStringCompleted += new System.Net.DownloadStringCompletedEventHandler((o, args) => this.DataReturnedFromWebservice(args));
                // ShowDialog blocks until the download completes or is cancelled, so the WebClient
                // is disposed only after that.
                new PleaseWait(webClient, Models.WebserviceLayer.FetchTimeSeriesDataURL(_location, year, month, "hourly", _myApp.LicenseManager.CurrentLicense.Serial)) { Owner = this }.ShowDialog();
            }
        }

        private void DataReturnedFromWebservice(System.Net.DownloadStringCompletedEventArgs args) {
            // A cancelled download is dropped silently, and the subscription status is not
            // refreshed.
            if (args.Cancelled) {
                return;
            }
            if (args.Error != null) {
                Logger.Exception(args.Error);
                WPFCustomMessageBox.CustomMessageBox.Show(string.Format(StringTranslateExtension.Translate("Call to the Meteonorm webservice failed:\n\n{0}.\n\nMake sure you are online and try again.").ToString(), args.Error.Message), StringTranslateExtension.Translate("Webservice error").ToString(), MessageBoxButton.OK, MessageBoxImage.Warning);

            } else {

                // A null return means the response could not be stored as hourly values. On
                // success the list is rebuilt with the new file checked, which also turns off
                // manual selection.
                HourlyValuesFile file = HourlyValuesStorage.StoreHourlyValuesFile(_location, args.Result);
                if (file != null) {
                    this.UpdateHourlyFilesInStorageList(file.filename);

                } else {
                    // Only the first 256 characters of the response go into the log and the
                    // message box.
                    var truncated = Strings.Truncate(args.Result, 256);
                    Logger.Exception(new Exception(string.Format("Invalid hourly values returned from webservice: {0}", truncated)));
                    WPFCustomMessageBox.CustomMessageBox.Show(string.Format(StringTranslateExtension.Translate("Call to the Meteonorm webservice failed:\n\n{0}").ToString(), truncated), StringTranslateExtension.Translate("Webservice error").ToString(), MessageBoxButton.OK, MessageBoxImage.Warning);

                }
                // Runs after any response that arrived without error, whether or not it could be
                // stored.
                this.CheckSubscriptionState();

            }
        }

        private void OpenHourlyDataFolder(object sender, RoutedEventArgs e) {
            // Hourly files are kept in one subfolder per location uniqueID; nothing opens if that
            // folder does not exist yet.
            string folder = System.IO.Path.Combine(Directories.HourlyValuesDirectory, _location.uniqueID);
            if (Directory.Exists(folder)) {
                Files.OpenFileInExternalApplication(folder);
            }
        }
        /// <summary>
        /// Selects the current month of the previous year, or the month before that if the current date is within the first eight days of the month
        /// </summary>
        private void SelectMostRecentTimeperiod(object sender, RoutedEventArgs e) {
        var nowObject = DateTime.Now;
    int curYear = nowObject.Year;
    int curMonth = nowObject.Month;
    int curDay = nowObject.Day;

    // In January with the day at 8 or less, selectMonth drops to 0 and rolls to 12, and selectYear
    // ends up two years back, giving month 12 of the year before last. From day 9 on, the same
    // month of last year is used.
    int selectYear = curYear -1;
    int selectMonth = curMonth;
    if (curDay <= 8) {
        // datum is very close to the start of the current month, default to month before
        selectMonth -= 1;
        if (selectMonth < 1) {
            // will roll into previous year
            selectYear -= 1;
            selectMonth += 12;
        }
    }
    this.WebserviceYearNumeral.Value = selectYear;
    this.WebserviceMonthSelector.SelectedIndex = selectMonth - 1;
        }
    }
}
