using System;
using System.Windows;
using Meteonorm7.Helpers.Misc;
using Meteonorm7.Models;
using Meteonorm7.Models.Importers;
using Microsoft.Win32;
using SelratorGUI.Translation;
using WPFCustomMessageBox;

namespace Meteonorm7.Windows
{
    /// <summary>
    /// Interaction logic for MonthlyValues.xaml
    /// </summary>
    public partial class MonthlyValues
    {
        private readonly Location _location;
        private ImportedData _importedData;

        public MonthlyValues(Location location)
        {
            InitializeComponent();
            DataContext = _location = location;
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
                _importedData = MonthlyDataImporter.ImportDataFromFile(openFileDialog.FileName);
                ImportedFileText.Text = openFileDialog.FileName;
                OkButton.IsEnabled = _importedData != null;
            }
            catch (Exception ex)
            {
                Logger.Exception(ex);
                CustomMessageBox.Show(ex.Message, "Import failed".Translate(), MessageBoxButton.OK, MessageBoxImage.Error);
            }
        }

        private void OkClick(object sender, RoutedEventArgs e)
        {
            _location.Data.ImportedData = _importedData;
            MonthlyDataImporter.SaveDataToUserStorage(_location);
            DialogResult = true;
        }
    }
}
