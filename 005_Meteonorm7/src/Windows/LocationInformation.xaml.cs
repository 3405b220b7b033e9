/*
 * Shows the details of one location in a dialog with a small map. For user-defined locations it
 * also lets the user edit the name, coordinates, altitude, timezone and situation; other locations
 * are shown read-only. Coordinate edits in either WGS84 or CH1903 go through
 * UpdateLocationCoordinates. That method normalises the values, moves the map marker and starts a
 * BackgroundWorker that looks up altitude and timezone. The worker's completion handler writes
 * those results back to the DataContext location. Save swaps the stored user-defined location for
 * the edited object and writes the state to disk, while Delete removes the stored one.
 */
using System;
using System.ComponentModel;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using GMap.NET;
using GMap.NET.WindowsPresentation;
using Meteonorm7.Helpers.Coordinates;
using Meteonorm7.Helpers.Misc;
using Meteonorm7.Models;
using Meteonorm7.Views;
using MeteotestGUI.Translation;
using Point = System.Windows.Point;
using UserControl = System.Windows.Controls.UserControl;
using meteonorm7DllAccess;
using WPFCustomMessageBox;

namespace Meteonorm7.Windows
{
    /// <summary>
    /// Interaktionslogik für LocationInformation.xaml
    /// </summary>
    public partial class LocationInformation
    {
        /// <summary>
        /// Marker on the small map; UpdateLocationCoordinates moves it together with the map centre
        /// whenever the coordinates change.
        /// </summary>
        readonly GMapMarker _myMarker;
        /// <summary>
        /// The location passed in. In edit mode DataContext is a separately constructed
        /// LocationUserDefined, so Save and Delete use this field to find the stored entry; the Id
        /// tooltip, Copy and the sunrise window also read it.
        /// </summary>
        readonly Location _originalLocation;
        private readonly App _app;
        /// <summary>
        /// Single worker for altitude and timezone lookups; UpdateLocationAltitudeAndTimzone skips
        /// requests while it is busy, so at most one lookup runs at a time.
        /// </summary>
        private BackgroundWorker _backgroundWorker;

        public LocationInformation(Location sendingLocation)
        {
            InitializeComponent();
            _app = (App)Application.Current;

            _originalLocation = sendingLocation;
            // Created before anything below can reach UpdateLocationCoordinates, which starts this
            // worker.
            InitializeBackgroundWorker();
            LocationTypeComboBox.ItemsSource = Enum.GetValues(typeof(LocationTypes));
            LocationSituationComboBox.ItemsSource = Enum.GetValues(typeof(LocationSituations));

            // The runtime type of the passed location picks the mode: LocationUserDefined gets
            // edit mode, anything else gets read-only mode.
            if (sendingLocation is LocationUserDefined)
            {
                // Edits go to a new LocationUserDefined built from the passed one, so
                // SaveButtonClick has two objects to work with: the stored one to replace and the
                // edited one to insert.
                DataContext = new LocationUserDefined(sendingLocation);
                // block ok button
                CloseButton.Visibility = Visibility.Collapsed;
                CopyButton.Visibility = Visibility.Collapsed;
                // With IsCancel set, pressing Escape clicks CancelButton in edit mode.
                CancelButton.IsCancel = true;
                LocationTypeComboBox.IsEnabled = false;
            }
            else
            {
                // Read-only mode binds the passed instance itself, so the constructor's own
                // altitude lookup below can still write to it.
                DataContext = sendingLocation;
                // block save button
                SaveButton.Visibility = Visibility.Collapsed;
                CancelButton.Visibility = Visibility.Collapsed;
                DeleteButton.Visibility = Visibility.Collapsed;
                NameTextBox.IsEnabled = false;
                LocationTypeComboBox.IsEnabled = false;
                CoordinateX.IsEnabled = CoordinateY.IsEnabled = CoordinateXCH.IsEnabled = CoordinateYCH.IsEnabled = false;
                AltitudeTextBox.IsEnabled = false;
                TimezoneTextBox.IsEnabled = false;
                TimereferenceTextBox.IsEnabled = false;
                LocationSituationComboBox.IsEnabled = false;
            }

            // little map
            GMapHelper.SetUpMapProperties(LittleMap);

            // Applied after SetUpMapProperties so the zoom is three levels out from the helper's
            // setting.
            LittleMap.Zoom -= 3;
            // Add the marker
            LittleMap.Markers.Add(_myMarker = GMapHelper.GenerateMarkerFromLocation(sendingLocation));
            // The WMO panel appears only when the location reports a non-empty WMO value.
            if (!string.IsNullOrEmpty(sendingLocation.GetWmo()))
            {
                WMOPanel.Visibility = Visibility.Visible;
                WMOTextBox.Text = sendingLocation.GetWmo();
            }

            // mask per location type
            switch (sendingLocation.type)
            {
                // Only the listed types fill the information panel; any other type leaves it as
                // the XAML defines it.
                case LocationTypes.City:
                    InformationPanel.Content = new TextBlock { Text = "This is an interpolated location.".Translate() };
                    break;
                case LocationTypes.Userdefined:
                    InformationPanel.Content = new TextBlock { Text = "This is a user defined location.".Translate() };
                    break;
                case LocationTypes.Weatherstation:
                case LocationTypes.WeatherstationWithoutGlobalRadiation:
                    InformationPanel.Header = "Parameters measured at location".Translate();
                    InformationPanel.Content = new LocationParameterDetails { DataContext = sendingLocation };
                    break;
                case LocationTypes.DRY:
                    // A DRY-typed location that is not a LocationDesignReferenceYear leaves the
                    // panel unchanged.
                    if (sendingLocation is LocationDesignReferenceYear)
                    {
                        InformationPanel.Content = new TextBlock { Text = string.Format("Base data range: {0}".Translate(), (sendingLocation as LocationDesignReferenceYear).BaseDataRange) };
                    }
                    break;
                case LocationTypes.BatchMode:
                    InformationPanel.Content = new TextBlock { Text = "This is a batch mode location.".Translate() };
                    // Formats, for example, azimuth 180 and inclination 30 as "180° / 30°".
                    AzimuthInclinationTextBox.Text = string.Format("{0}° / {1}°", sendingLocation.Data.Azimuth, sendingLocation.Data.Inclination);
                    AzimuthInclinationInformation.Visibility = Visibility.Visible;
                    break;
            }

            // Sets the initial grid visibility from the toggle's current state.
            SwitchVisibilityOfCoordinates();

            // With no altitude yet, the early-return check in UpdateLocationCoordinates does not
            // apply. It therefore runs fully on the current coordinates, rounding them, placing
            // the marker and starting the background lookup.
            if (sendingLocation.Coordinates.Altitude == null)
            {
                UpdateLocationCoordinates(sendingLocation.Coordinates.Latitude, sendingLocation.Coordinates.Longitude);
            }

            // Called directly because the call above is conditional and would otherwise be the
            // only place this indicator is set.
            UpdateUrbanHeatIndicator(sendingLocation.Coordinates.Latitude, sendingLocation.Coordinates.Longitude);

            NameTextBox.ToolTip = String.Format("Id: {0}", _originalLocation.uniqueID);
        }

        private void InitializeBackgroundWorker()
        {
            _backgroundWorker = new BackgroundWorker
            {
                WorkerReportsProgress = false,
                WorkerSupportsCancellation = true
            };
            _backgroundWorker.DoWork += (sender, args) =>
            {
                var worker = sender as BackgroundWorker;
                // The argument is the tuple built in UpdateLocationAltitudeAndTimzone: latitude
                // first, longitude second.
                var coordinates = (Tuple<double, double>) args.Argument;
                var latitude = coordinates.Item1;
                var longitude = coordinates.Item2;
                try
                {
                    var result = new AltitudeFinderResult();
                    // Cancellation is checked between the two lookups, so a cancelled run skips
                    // the timezone lookup and returns no result.
                    result.Altitude = Utilities.GetAltitude(latitude, longitude, Directories.DataDirectory, true);
                    if (worker != null && worker.CancellationPending)
                    {
                        args.Cancel = true;
                        return;
                    }
                    result.Timezone = Utilities.GetTimezone(latitude, longitude, Directories.DataDirectory);
                    args.Result = result;
                }
                catch (Exception e)
                {
                    // The exception is logged and swallowed, so the completion handler sees no
                    // Error and a null Result, and returns without changing the location.
                    Logger.Exception(e);
                }
            };
            _backgroundWorker.RunWorkerCompleted += _backgroundWorker_RunWorkerCompleted;
        }

        /// <summary>
        /// Re-enables the controls before any early return, so errors, cancellation and missing
        /// results all leave the form editable again.
        /// </summary>
        void _backgroundWorker_RunWorkerCompleted(object sender, RunWorkerCompletedEventArgs e)
        {
            // enable controls
            ToggleGUIForAltitudeFinding(true);

            if (e.Error != null)
            {
                Logger.Exception(e.Error);
                return;
            }

            if (e.Cancelled)
                return;

            var finderResult = e.Result as AltitudeFinderResult;
            // DataContext is read at completion time, and the result is applied to whatever
            // location is bound then.
            var selectedLocation = DataContext as Location;
            if (selectedLocation == null || finderResult == null)
                return;

            selectedLocation.Coordinates.Altitude = finderResult.Altitude;
            selectedLocation.timezone = finderResult.Timezone;

            // The text boxes are refreshed explicitly from the updated values.
            AltitudeTextBox.Text = selectedLocation.Coordinates.Altitude.ToString();
            TimezoneTextBox.Text = selectedLocation.timezone.ToString();
        }

        private void OkButtonClick(object sender, RoutedEventArgs e)
        {
            DialogResult = true;
        }

        private void CopyButtonClick(object sender, RoutedEventArgs e)
        {
            // Opens a nested edit-mode dialog over a LocationUserDefined built from the original;
            // this dialog then closes with the nested dialog's result.
            var window = new LocationInformation(new LocationUserDefined(_originalLocation)){Owner = this};
            window.ShowDialog();
            DialogResult = window.DialogResult;
        }

        private void SaveButtonClick(object sender, RoutedEventArgs e)
        {
            // Both casts succeed only in edit mode; otherwise the dialog just closes with false.
            var oldLocation = _originalLocation as LocationUserDefined;
            var newLocation = DataContext as LocationUserDefined;

            if (newLocation == null || oldLocation == null)
            {
                DialogResult = false;
                return;
            }

            // The edited object keeps the old entry's id and Data, then goes to the front of the
            // custom list.
            newLocation.id = oldLocation.id;
            newLocation.Data = oldLocation.Data;
            _app.State.CustomLocations.Insert(0, newLocation);

            // if the old location was selected, the new location must be too
            if (_app.State.SelectedLocations.Contains(oldLocation))
            {
                _app.State.AddLocationToSelected(newLocation);
            }

            // The old stored instance is removed only after the new one is inserted, then the
            // whole state is persisted.
            _app.State.DeleteUserDefinedLocation(oldLocation);
            _app.State.SaveStateToDisk();

            // Saving closes with false, the same value Delete uses; OK and Cancel both close with
            // true.
            DialogResult = false;
        }

        private void CancelButtonClick(object sender, RoutedEventArgs e)
        {
            DialogResult = true;
        }

        private void DeleteButtonClick(object sender, RoutedEventArgs e)
        {
            // Deletion applies only to user-defined locations, which only exist in edit mode.
            if (!(DataContext is LocationUserDefined))
                return;
            var location = DataContext as LocationUserDefined;

            var result = CustomMessageBox.ShowOKCancel(
                string.Format("Do you want to permanently delete the user defined location '{0}'?".Translate(), location.name),
                "Delete location".Translate(),
                "Delete".Translate(), "Cancel".Translate(),
                MessageBoxImage.Exclamation);

            if (result == MessageBoxResult.OK)
            {
                // Removes the stored _originalLocation, not the edited DataContext object.
                _app.State.DeleteUserDefinedLocation((LocationUserDefined)_originalLocation);
                DialogResult = false;
            }
        }

        private void Wgs84Checked(object sender, RoutedEventArgs e)
        { 
            SwitchVisibilityOfCoordinates();
        }

        private void Ch1903Checked(object sender, RoutedEventArgs e)
        {
            SwitchVisibilityOfCoordinates();
        }

        private void SwitchVisibilityOfCoordinates()
        {
            if (!(DataContext is Location))
                return;

            // Only an explicit false shows the WGS84 grid; true or an indeterminate null shows the
            // CH1903 grid.
            if (CoordinatesToggle.IsChecked == false)
            {
                WGSGrid.Visibility = Visibility.Visible;
                CHGrid.Visibility = Visibility.Collapsed;
            }
            else
            {
                WGSGrid.Visibility = Visibility.Collapsed;
                CHGrid.Visibility = Visibility.Visible;
            }
        }

        private void WindowClosing(object sender, CancelEventArgs e)
        {
            // Map resources are handed to GMapHelper for disposal when the window closes.
            GMapHelper.DestroyMap(LittleMap);
        }

        private void ResetMapClick(object sender, RoutedEventArgs e)
        {
            // Re-centres on the DataContext location, which holds any coordinate edits made so
            // far.
            GMapHelper.SetUpMapProperties(LittleMap, DataContext as Location);
        }

        private void ZoomInClick(object sender, RoutedEventArgs e)
        {
            LittleMap.Zoom = LittleMap.Zoom + 1;
        }

        private void SunsetButtonClick(object sender, RoutedEventArgs e)
        {
            // The modeless sunrise window always uses the original location's data and
            // coordinates, not unsaved edits.
            var sunPage = new SunriseWindow(_originalLocation.SunriseSunsets, _originalLocation.Coordinates) { Owner = this };
            sunPage.Show();
        }

        private void ZoomOutClick(object sender, RoutedEventArgs e)
        {
            LittleMap.Zoom = LittleMap.Zoom - 1;
        }

        private void LocationNameChanged(object sender, TextChangedEventArgs e)
        {
            // Save is enabled only while the name contains non-whitespace text.
            SaveButton.IsEnabled = !String.IsNullOrWhiteSpace(NameTextBox.Text);
        }

        private void CoordinatesChanged()
        {
            float x, y;
            // Both boxes must parse as floats using the current culture; if either fails, the edit
            // is ignored. X is latitude and Y is longitude.
            if (float.TryParse(CoordinateX.Text, out x) && float.TryParse(CoordinateY.Text, out y))
                UpdateLocationCoordinates(x, y);
        }

        private void CHCoordinatesChanged()
        {
            float x, y;
            if (float.TryParse(CoordinateXCH.Text, out x) && float.TryParse(CoordinateYCH.Text, out y))
            {
                // Swiss CH1903 input is converted to WGS84 so it shares the same update path.
                var target = Coordinator.CH2WGS(new CH1903(x, y));
                UpdateLocationCoordinates(target.Latitude, target.Longitude);
            }
        }

        private void UpdateLocationCoordinates(double latitude, double longitude)
        {
            var selectedLocation = DataContext as Location;
            if (selectedLocation == null)
                return;

            // Rounding to six decimals happens before the comparison, so tiny differences do not
            // trigger a lookup.
            latitude = Math.Round(latitude, 6);
            longitude = Math.Round(longitude, 6);

            // For example, stored 47.0 and new 47.000004 differ by less than 0.00001, so nothing
            // updates. This skip only happens once an altitude is known.
            if (selectedLocation.Coordinates.Altitude != null && Math.Abs(selectedLocation.Coordinates.Latitude - latitude) < 0.00001 && Math.Abs(selectedLocation.Coordinates.Longitude - longitude) < 0.00001)
                    return;

            // if the location is changed by changing latitude >>> update latitude also of the map marker
            if (latitude > 90)
                latitude = ((latitude + 90)%180) - 90;
            // Wraps out-of-range latitudes using C# remainder, which keeps the dividend's sign:
            // 100 becomes (190 % 180) - 90 = -80, and -100 becomes (-190 % 180) + 90 = 80.
            if (latitude < -90)
                latitude = ((latitude - 90)%180) + 90;

            // Longitude wraps the same way: 190 becomes (370 % 360) - 180 = -170, and -190 becomes
            // (-370 % 360) + 180 = 170.
            if (longitude > 180)
                longitude = ((longitude + 180)%360) - 180;
            if (longitude < -180)
                longitude = ((longitude - 180)%360) + 180;

            // The marker and the map centre move together to the normalised position.
            _myMarker.Position = LittleMap.Position = new PointLatLng { Lat = latitude, Lng = longitude };
            selectedLocation.Coordinates.Latitude = latitude;
            selectedLocation.Coordinates.Longitude = longitude;
            // Shows the current timezone until the background lookup replaces it; the CH boxes are
            // refreshed from the Coordinates object after the new latitude and longitude are set.
            TimezoneTextBox.Text = selectedLocation.timezone.ToString();
            CoordinateXCH.Text = selectedLocation.Coordinates.ChX.ToString();
            CoordinateYCH.Text = selectedLocation.Coordinates.ChY.ToString();

            // The lookup is asynchronous; the urban heat check runs immediately.
            UpdateLocationAltitudeAndTimzone(latitude, longitude);
            UpdateUrbanHeatIndicator(latitude, longitude);
        }

        private void UpdateUrbanHeatIndicator(double latitude, double longitude)
        {
            // The point is built with latitude as X and longitude as Y.
            var point = new Point(latitude, longitude);
            UrbanHeatPanel.Visibility = UrbanHeatCityLimits.Contains(point) ? Visibility.Visible : Visibility.Collapsed;
        }

        private void UpdateLocationAltitudeAndTimzone(double latitude, double longitude)
        {
            // A request made while busy is dropped, not queued, so those coordinates get no lookup
            // unless another edit triggers one.
            if (_backgroundWorker.IsBusy)
                return;

            // Controls stay disabled until the completion handler re-enables them.
            ToggleGUIForAltitudeFinding(false);

            // search for first altitude available in existing Datafiles
            _backgroundWorker.RunWorkerAsync(new Tuple<double, double>(latitude, longitude));
        }

        private void ToggleGUIForAltitudeFinding(bool enable)
        {
            SaveButton.IsEnabled = AltitudeTextBox.IsEnabled = TimezoneTextBox.IsEnabled = enable;
            CoordinateX.IsEnabled = CoordinateY.IsEnabled = CoordinateXCH.IsEnabled = CoordinateYCH.IsEnabled = enable;
            // Puts keyboard focus back on the window's logically focused element after enabling or
            // disabling controls.
            Keyboard.Focus(FocusManager.GetFocusedElement(this));
        }

        private void CoordinatesKeyUp(object sender, KeyEventArgs e)
        {
            // Return commits the WGS84 fields without leaving them.
            if (e.Key == Key.Return)
                CoordinatesChanged();
        }

        private void CoordinatesLostFocus(object sender, RoutedEventArgs e)
        {
            CoordinatesChanged();
        }

        private void CHCoordinatesKeyUp(object sender, KeyEventArgs e)
        {
            if (e.Key == Key.Return)
                CHCoordinatesChanged();
        }

        private void CHCoordinatesLostFocus(object sender, RoutedEventArgs e)
        {
            CHCoordinatesChanged();
        }

        private void AltitudeOrTimezoneLostFocus(object sender, RoutedEventArgs e)
        {
            if (!(DataContext is LocationUserDefined))
                return;

            var selectedLocation = DataContext as LocationUserDefined;
            // If either field is blank, both values are looked up again from the stored
            // coordinates.
            if (string.IsNullOrWhiteSpace(AltitudeTextBox.Text) || string.IsNullOrWhiteSpace(TimezoneTextBox.Text))
            {
                UpdateLocationAltitudeAndTimzone(selectedLocation.Coordinates.Latitude, selectedLocation.Coordinates.Longitude);
            }
        }

        private void Window_Loaded(object sender, RoutedEventArgs e)
        {
            // The sunrise window is available only when the location's data is marked as
            // calculated.
            SunsetButton.IsEnabled = _originalLocation.Data.IsCalculated;
        }
    }

    /// <summary>
    /// Carries both lookup values from the worker thread to the completion handler; Altitude is
    /// nullable so it can be assigned to Coordinates.Altitude directly.
    /// </summary>
    public class AltitudeFinderResult
    {
        public float? Altitude;
        public float Timezone;
    }
}
