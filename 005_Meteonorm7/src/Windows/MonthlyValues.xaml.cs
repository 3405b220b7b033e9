/*
 * Shows a location's monthly values in a grid and lets the user replace them from a file or the
 * monthly data service before confirming. ShowValues keeps the last loaded ImportedData; OkClick
 * builds new data from the grid rows, takes the quality levels from that kept data and the year
 * and month from the selectors, then stores it for the location and for interpolation.
 */
using System;
using System.Windows;
using System.Windows.Controls;
using Meteonorm7.Helpers.Misc;
using Meteonorm7.Models;
using Meteonorm7.Models.Importers;
using meteonorm7DllAccess;
using Microsoft.Win32;
using SelratorGUI.Translation;
using WPFCustomMessageBox;

namespace Meteonorm7.Windows
{
    /// <summary>
    /// Interaction logic for MonthlyValues.xaml: monthly means of a location from a file, from the
    /// monthly data service or typed in
    /// </summary>
    public partial class MonthlyValues
    {
        private readonly Location _location;
        private readonly App _myApp;

        /// <summary>
        /// the data last loaded; its quality levels go with the values of the grid
        /// </summary>
        private ImportedData _importedData;

        public MonthlyValues(Location location)
        {
            InitializeComponent();
            _myApp = (App)Application.Current;
            DataContext = _location = location;

            // A location without imported data starts from an empty set; the year defaults to the
            // one before the current year.
            var data = location.Data.ImportedData ?? new ImportedData();
            YearNumeral.Value = data.Year ?? DateTime.Now.Year - 1;
            // Month is 1 to 12 and the selector index 0 to 11: month 3 selects index 2, no month
            // selects January.
            MonthSelector.SelectedIndex = (data.Month ?? 1) - 1;
            ShowValues(data);

            // Only user-defined locations may change the setting; others just show it.
            UseForInterpolationCheckBox.IsEnabled = location.type == LocationTypes.Userdefined;
            UseForInterpolationCheckBox.IsChecked = MonthlyDataImporter.LocationIsUsedForInterpolation(location);
        }

        private void ShowValues(ImportedData data)
        {
            _importedData = data;
            ValuesGrid.ItemsSource = data.ConvertToHolderList();
        }

        private void ValuesGridRowLoading(object sender, DataGridRowEventArgs e)
        {
            // Rows 0 to 11 get month names, row 12 the word Year, each translated.
            e.Row.Header = Time.MonthOrYearFromRowIndex(e.Row.GetIndex()).Translate();
        }

        private void ImportFileClick(object sender, RoutedEventArgs e)
        {
            var openFileDialog = new OpenFileDialog
            {
                Filter = "Monthly values|*.csv;*.txt|All Files|*.*".Translate(),
                CheckFileExists = true
            };
            if (openFileDialog.ShowDialog(this) != true)
            {
                return;
            }

            try
            {
                // If the import throws, the grid keeps its previous values and _importedData stays
                // unchanged.
                ShowValues(MonthlyDataImporter.ImportDataFromFile(openFileDialog.FileName));
            }
            catch (Exception ex)
            {
                Logger.Exception(ex);
                CustomMessageBox.Show(ex.Message, "Import failed".Translate(), MessageBoxButton.OK, MessageBoxImage.Error);
            }
        }

        private void RequestDataClick(object sender, RoutedEventArgs e)
        {
            // The licence is checked before any request is sent.
            if (!_myApp.LicenseManager.IsAllowedToUseWebservices())
            {
                CustomMessageBox.Show("Please register the program to request monthly values.".Translate(), "Demo mode".Translate(), MessageBoxButton.OK, MessageBoxImage.Asterisk);
                return;
            }

            ImportedData data;
            // On failure the grid keeps its values.
            if (!WebserviceLayer.FetchCurrentData(_location, (int)YearNumeral.Value, MonthSelector.SelectedIndex + 1, out data))
            {
                CustomMessageBox.Show("The monthly data service could not be reached. Make sure you are online and try again.".Translate(), "Webservice error".Translate(), MessageBoxButton.OK, MessageBoxImage.Warning);
                return;
            }
            ShowValues(data);
        }

        /// <summary>
        /// The values of the grid become the location's imported data, stored for the location and,
        /// for user-defined locations, for the interpolation of others.
        /// </summary>
        private void OkClick(object sender, RoutedEventArgs e)
        {
            // Commits a cell still being edited so its value is in ItemsSource before it is read
            // below.
            ValuesGrid.CommitEdit(DataGridEditingUnit.Row, true);

            // Quality levels come from the last loaded data, not the grid, so values typed over
            // keep the loaded data's quality.
            _location.Data.ImportedData = new ImportedData(ValuesGrid.ItemsSource)
            {
                Year = (int)YearNumeral.Value,
                Month = MonthSelector.SelectedIndex + 1,
                RadiationDataQuality = _importedData.RadiationDataQuality,
                TemperatureDataQuality = _importedData.TemperatureDataQuality
            };
            MonthlyDataImporter.SaveDataToUserStorage(_location);
            MonthlyDataImporter.SaveDataForInterpolation(_location, UseForInterpolationCheckBox.IsChecked == true);
            DialogResult = true;
        }
    }
}
