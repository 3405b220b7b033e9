using Meteonorm7.Models;
using Meteonorm7.Models.Importers;
using System.Collections.Generic;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Documents;

namespace Meteonorm7.Windows {
    /// <summary>
    /// Interaction logic for InterpolationMonthlyValues.xaml
    /// </summary>
    public partial class InterpolationMonthlyValues : Window
    {
        private readonly App _myApp;
        private List<LocationForInterpolationValueHolder> _locationsList;
        public InterpolationMonthlyValues()
        {
            // some errors might occur due to missing location updates. They are caught inside UpdateDataGrid and the list 
            // is updated in case of errors.
            this.InitializeComponent();
            _myApp = (App)App.Current;
            this.UpdateDataGrid();
        }
        /// <summary>
        /// Updates the datagrid to ensure items are up-to-date in case they were removed e.g. by the user.
        /// </summary>
        private void UpdateDataGrid() {
            _locationsList = new List<LocationForInterpolationValueHolder>();
            foreach (var guid in MonthlyDataImporter.LoadAllLocationsUsedForInterpolation()) {
                try {
                    var location = _myApp.State.FindLocation(string.Format("LocationUserDefined {0}", guid));
                    if (location != null) {
                        _locationsList.Add(new LocationForInterpolationValueHolder(location));
                    }
                } catch {
                    // location does not exist anymore. Remove it from used list for interpolation
                    MonthlyDataImporter.RemoveLocationByIdFromInterpolation(guid);
                }
            }
            this.LocationsDataGrid.ItemsSource = _locationsList;
        }
        /// <summary>
        /// Opens the location information subwindow for the selected item
        /// </summary>
        private void ShowLocationInformation(object sender, RoutedEventArgs e) {
            var button = sender as Button;
            if (button == null) {
                return;
            }
            var location = _myApp.State.FindLocation(string.Format("LocationUserDefined {0}", button.Tag));
            new LocationInformation(location) { Owner = this }.ShowDialog();
            this.UpdateDataGrid();
        }
        /// <summary>
        /// Removes the selected location from the MonthlyDataImporter-Setting and updates the datagrid item.<br/>
        /// Caution, this might have an effect on other windows as well.
        /// </summary>
        private void RemoveLocationFromUsedForInterpolationList(object sender, RoutedEventArgs e) {
            var button = sender as Button;
            if (button == null) {
                return;
            }
            MonthlyDataImporter.RemoveLocationByIdFromInterpolation((string) button.Tag);
            this.UpdateDataGrid();
        }
    }
}
