/*
 * Shows a window with a tile map on which stored locations appear as coloured markers grouped by
 * location type, with checkboxes choosing which groups are visible. Each group's markers are
 * created the first time that type is shown and are afterwards only hidden or shown again, and
 * _markersByType records which groups have been loaded. The user can move the map by typing
 * coordinates, double-clicking, picking a region or searching for an address through the Mapbox
 * geocoding service, and can turn the current map centre into a new user-defined location. Extra
 * system-menu entries, handled by a window message hook, clear the tile cache or switch the tile
 * provider.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Globalization;
using System.Linq;
using System.Net;
using System.Runtime.InteropServices;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Controls.Primitives;
using System.Windows.Input;
using System.Windows.Interop;
using System.Windows.Media;
using System.Windows.Navigation;
using System.Windows.Shapes;
using GMap.NET;
using GMap.NET.MapProviders;
using GMap.NET.WindowsPresentation;
using Meteonorm7.Helpers.Imaging;
using Meteonorm7.Helpers.Misc;
using Meteonorm7.Models;
using Meteonorm7.Models.MapProviders;
using Meteonorm7.Views;
using meteonorm7DllAccess;
using SelratorGUI.Translation;
using Newtonsoft.Json.Linq;

namespace Meteonorm7.Windows
{
    public partial class Map : Window
    {
        #region Members

        private readonly App _myApp;

        /// <summary>
        /// A single client is reused for all address searches, so only one geocoding request can
        /// run at a time; its completion handler is attached once in the constructor.
        /// </summary>
        private readonly WebClient _mapBoxWebClient;

        /// <summary>
        /// The {0} placeholder receives the search term after URI escaping in
        /// SearchForCurrentAddress.
        /// </summary>
        private const string MapBoxGeocoderURL = @"https://api.mapbox.com/geocoding/v5/mapbox.places/{0}.json?autocomplete=false&access_token=YOUR_MAPBOX_ACCESS_TOKEN";

        #endregion

        #region Context Menu

        [DllImport("user32.dll")]
        private static extern IntPtr GetSystemMenu(IntPtr hWnd, bool bRevert);

        [DllImport("user32.dll")]
        private static extern bool InsertMenu(IntPtr hMenu, int wPosition, int wFlags, int wIDNewItem, string lpNewItem);

        public const int WmSyscommand = 0x0112;
        public const int MfSeparator = 0x800;
        public const int MfByposition = 0x400;
        public const int MfString = 0x0;
        /// <summary>
        /// Command IDs for the added system-menu items; WndProc compares the WM_SYSCOMMAND wParam
        /// against these values.
        /// </summary>
        public const int ClearMapCacheID = 1000;
        public const int WatercolorizeID = 1001;
        public const int TonerID = 1010;

        public IntPtr Handle => new WindowInteropHelper(this).Handle;

        private void WindowLoaded(object sender, RoutedEventArgs e)
        {
            // Passing false returns the window's live system menu, so the inserted items appear in
            // the real title-bar menu. This needs a window handle, which is why it runs on Loaded
            // rather than in the constructor.
            var systemMenuHandle = GetSystemMenu(Handle, false);
            // The positions are absolute (MF_BYPOSITION), so the separator goes to slot 5 and the
            // three items follow it in slots 6 to 8.
            InsertMenu(systemMenuHandle, 5, MfByposition | MfSeparator, 0, string.Empty); // <-- Add a menu seperator
            InsertMenu(systemMenuHandle, 6, MfByposition, ClearMapCacheID, "Clear map cache".Translate());
            InsertMenu(systemMenuHandle, 7, MfByposition, WatercolorizeID, "Watercolors (Provided by Stamen)".Translate());
            InsertMenu(systemMenuHandle, 8, MfByposition, TonerID, "Toner (Provided by Stamen)".Translate());
            // The hook is what lets the new menu commands reach WndProc at all; without it the
            // items would show but do nothing.
            var source = HwndSource.FromHwnd(Handle);
            if (source != null) source.AddHook(WndProc);
        }

        /// <summary>
        /// Static because it is registered as a raw hook; it recovers the Map instance from the
        /// HWND's root visual. Setting handled stops default processing for the custom IDs only,
        /// and every other message passes through untouched.
        /// </summary>
        private static IntPtr WndProc(IntPtr hwnd, int msg, IntPtr wParam, IntPtr lParam, ref bool handled)
        {
            if (msg == WmSyscommand)
            {
                var source = HwndSource.FromHwnd(hwnd);
                if (source != null)
                {
                    var visualRoot = (Map) source.RootVisual;
                    switch (wParam.ToInt32())
                    {
                        case ClearMapCacheID:
                            GMapHelper.ClearMapCache(visualRoot.MainMap);
                            handled = true;
                            break;
                        case WatercolorizeID:
                            visualRoot.MainMap.MapProvider = (GMapProvider)StamenWatercolorProvider.Instance;
                            handled = true;
                            break;
                        case TonerID:
                            visualRoot.MainMap.MapProvider = (GMapProvider)StamenTonerProvider.Instance;
                            handled = true;
                            break;
                    }
                }
            }

            return IntPtr.Zero;
        }


        #endregion
        /// <summary>
        /// Holds the markers added per location type. A key that is present means that type's
        /// markers are already on the map, even if they are currently hidden.
        /// </summary>
        private readonly Dictionary<LocationTypes, Collection<GMapMarker>> _markersByType = new Dictionary<LocationTypes, Collection<GMapMarker>>();

        private readonly Dictionary<LocationTypes, SolidColorBrush> _locationBrushes;
        private string _lastLocationSearched = "";
        /// <summary>
        /// Centre of the most recent successful address search; AddLocationClick uses it to decide
        /// whether to reuse the search text as the new location's name.
        /// </summary>
        private PointLatLng _lastLocationSearchedLocation = new PointLatLng(0,0);

        public Map()
        {
            InitializeComponent();
            Loaded += WindowLoaded;
            _myApp = (App) Application.Current;

            // Set up the Map
            GMapHelper.SetUpMapPropertiesGlobal(MainMap);
            // Fills the latitude and longitude boxes from the map's initial position.
            MapChanged(new PointLatLng());

            _mapBoxWebClient = new WebClient
            {
                Proxy = WebserviceLayer.Proxy()
            };
            _mapBoxWebClient.DownloadStringCompleted += MapBoxWebClientOnSearchAddressCompleted;

            _locationBrushes = PrepareLocationBrushes();
            PaintCheckboxes();
            // Watches the region combo box's selected item, so ZoomToRegion runs on every
            // selection change.
            DependencyPropertyDescriptor.FromProperty(Selector.SelectedItemProperty, typeof(ComboBox))
                .AddValueChanged(choose_cd, ZoomToRegion);
        }

        private void MapLoaded(object sender, RoutedEventArgs e)
        {
            ShowCurrentMarkers();
        }

        private void PaintCheckboxes()
        {
            // Indexing cannot miss because PrepareLocationBrushes creates a brush for every
            // LocationTypes value.
            citiesCheckBoxEllipse.Fill = _locationBrushes[LocationTypes.City];
            weatherstationsCheckBoxEllipse.Fill = _locationBrushes[LocationTypes.Weatherstation];
            weatherstationsWOglobalRadiationCheckBoxEllipse.Fill = _locationBrushes[LocationTypes.WeatherstationWithoutGlobalRadiation];
            userdefinedCheckBoxEllipse.Fill = _locationBrushes[LocationTypes.Userdefined];
            dryCheckboxEllipse.Fill = _locationBrushes[LocationTypes.DRY];
            batchModeCheckBoxEllipse.Fill = _locationBrushes[LocationTypes.BatchMode];
        }


        private void ShowCurrentMarkers()
        {
            ToggleMarkersByType(LocationTypes.City, citiesCheckBox.IsChecked); // Cities
            ToggleMarkersByType(LocationTypes.Weatherstation, weatherstationsCheckBox.IsChecked); // Novalinfo
            ToggleMarkersByType(LocationTypes.WeatherstationWithoutGlobalRadiation, weatherstationsWOglobalRadiationCheckBox.IsChecked); // Novalinfo
            ToggleMarkersByType(LocationTypes.DRY, dryCheckbox.IsChecked); // Statistik
            ToggleMarkersByType(LocationTypes.Userdefined, userdefinedCheckBox.IsChecked); // User Defined
            ToggleMarkersByType(LocationTypes.BatchMode, batchModeCheckBox.IsChecked); // Batch Mode
        }

        private void ToggleMarkersByType(LocationTypes type, bool? visible)
        {
            var isMarkerDisplayed = _markersByType.ContainsKey(type);
            // Check of we haven't added the Markers yet, but we also don't want them displayed => do nothing
            if (!isMarkerDisplayed && visible != true)
                return;

            // If the markers aren't already displayed, display them
            if (!isMarkerDisplayed)
            {
                // The key must exist before AddMarkersToMap runs, because AddLocationToMap appends
                // to this collection and would otherwise throw.
                _markersByType[type] = new Collection<GMapMarker>();
                AddMarkersToMap(_myApp.State.GetLocationsByType(type));
            }

            foreach (var m in _markersByType[type])
            {
                // Markers are hidden instead of removed, so unticking and ticking a box again does
                // not reload the locations.
                m.Shape.Visibility = visible == true ? Visibility.Visible : Visibility.Hidden;
            }

        }

        private Dictionary<LocationTypes, SolidColorBrush> PrepareLocationBrushes()
        {
            var brushDict = new Dictionary<LocationTypes, SolidColorBrush>();
            foreach (LocationTypes type in Enum.GetValues(typeof (LocationTypes)))
            {
                // Each brush comes from the enum member's name, so every type gets its own entry
                // without a hand-kept colour table.
                brushDict[type] = ColorGenerator.ColorFromString(Enum.GetName(typeof (LocationTypes), type));
            }
            return brushDict;
        }

        private void AddMarkersToMap(IEnumerable<Location> locations)
        {
            foreach (var l in locations)
            {
                AddLocationToMap(l);
            }
        }

        private void AddLocationToMap(Location l)
        {
            var color = _locationBrushes[l.type];
            var shape = Round.FilledCircle(color);
            shape.ToolTip = l.name;
 
            // The helper builds the marker; the popup handler later reads the Location from the
            // marker shape's DataContext.
            var marker = GMapHelper.GenerateMarkerFromLocation(l);

            marker.Shape.MouseLeftButtonUp += ShowMarkerPopupOnLeftClick;
            MainMap.Markers.Add(marker);
            
            // Filed under the location's own type, which requires _markersByType to already hold
            // that key.
            _markersByType[l.type].Add(marker);
        }

        #region Click Events

        private void WindowClosing(object sender, CancelEventArgs e)
        {
            GMapHelper.DestroyMap(MainMap);
            // Cancelling keeps a pending search from completing against a window that is already
            // closing.
            if (_mapBoxWebClient.IsBusy)
                _mapBoxWebClient.CancelAsync();
        }

        private void CloseButtonClick(object sender, RoutedEventArgs e)
        {
            Close();
        }

        private void TypeChecked(object sender, RoutedEventArgs e)
        {
            ShowCurrentMarkers();
        }

        private void ZoomToRegion(object sender, EventArgs e)
        {
            var selected = choose_cd.SelectedItem as ComboBoxItem;
            if (selected == null) return;
            var id = selected.Name;
            switch (id)
            {
                case "europe":
                    // RectLatLng takes the top-left latitude and longitude, then the width in
                    // longitude degrees and the height in latitude degrees. For "switzerland" the
                    // view spans latitudes 45.75 to 47.86 and longitudes 5.91 to 10.71.
                    MainMap.SetZoomToFitRect(new RectLatLng(70, -25, 83, 34));
                    break;
                case "switzerland":
                    MainMap.SetZoomToFitRect(new RectLatLng(47.86, 5.91, 4.8, 2.11));
                    break;
                case "north_america":
                    MainMap.SetZoomToFitRect(new RectLatLng(64, -144, 111, 50));
                    break;
                case "central_america":
                    MainMap.SetZoomToFitRect(new RectLatLng(32, -100, 30, 30));
                    break;
                case "south_america":
                    MainMap.SetZoomToFitRect(new RectLatLng(10, -94, 60, 60));
                    break;
                case "asia":
                    MainMap.SetZoomToFitRect(new RectLatLng(70, 21, 142, 81));
                    break;
                case "australia_oceania":
                    MainMap.SetZoomToFitRect(new RectLatLng(-8.5, 103, 77, 40));
                    break;
                case "africa":
                    MainMap.SetZoomToFitRect(new RectLatLng(22, -12, 70, 40));
                    break;

            }
        }


        private void ZoomInClick(object sender, RoutedEventArgs e)
        {
            MainMap.Zoom += 1;
        }

        private void ZoomOutClick(object sender, RoutedEventArgs e)
        {
            MainMap.Zoom -= 1;
        }

        private void AddLocationClick(object sender, RoutedEventArgs e)
        {

            var userDefinedLocationName = "";
            // The search name is reused only if the map is still within 0.1 degree of the searched
            // point on both axes. For example, after searching and panning from latitude 46.95 to
            // 47.00 the name is kept, but after panning to 47.10 the name is left empty.
            if (Math.Abs(MainMap.Position.Lat - _lastLocationSearchedLocation.Lat) < 0.1 &&
                Math.Abs(MainMap.Position.Lng - _lastLocationSearchedLocation.Lng) < 0.1)
            {
                userDefinedLocationName = _lastLocationSearched;
            }
            
           
            // Coordinates are rounded to four decimals; the altitude is left unset.
            var l = new LocationUserDefined
            {
                Coordinates =
                {
                    Latitude = Math.Round(MainMap.Position.Lat, 4),
                    Longitude = Math.Round(MainMap.Position.Lng, 4),
                    Altitude = null
                },
                name = userDefinedLocationName
            };

            var lw = new LocationInformation(l) {Owner = this};
            lw.ShowDialog();
            // The map's user-defined markers are rebuilt only when the dialog returns false.
            if (lw.DialogResult == false)
                UpdateUserDefinedLocations();
        }

        private void UpdateUserDefinedLocations()
        {
            // Remove all user defined locations
            if (_markersByType.ContainsKey(LocationTypes.Userdefined))
                foreach (var m in _markersByType[LocationTypes.Userdefined])
                {
                    MainMap.Markers.Remove(m);
                }
           
            // Reset the custom locations
            _markersByType[LocationTypes.Userdefined] = new Collection<GMapMarker>();
            // The Userdefined key is recreated first, so AddLocationToMap can append the fresh
            // markers to it.
            AddMarkersToMap(_myApp.State.CustomLocations);
            // If the user defined locations are shown, refresh them
            if (userdefinedCheckBox.IsChecked == true)
                ShowCurrentMarkers();
            else
                userdefinedCheckBox.IsChecked = true;
        }


        private void MapChanged(PointLatLng point)
        {
            // The text is written with the current culture, which is the same culture
            // UpdateMapPositionFromTextBoxes uses to parse it back.
            LatText.Text = MainMap.Position.Lat.ToString("F3");
            LonText.Text = MainMap.Position.Lng.ToString("F3");
        }

        private void ShowMarkerPopupOnLeftClick(object sender, MouseButtonEventArgs e)
        {
            // Only single clicks open the popup, so a double-click on a marker does not open it
            // twice.
            if (e.ClickCount != 1) return;
            var shape = sender as Shape;
            if (shape == null) return;
            // Clicks on shapes that carry no Location are ignored.
            var l = shape.DataContext as Location;
            if (l == null) return;

            // Create Information Popup
            var popup = new Popup();

            popup.PlacementTarget = shape;
            popup.IsOpen = true;
            // With StaysOpen false, the popup closes when the user clicks anywhere outside it.
            popup.StaysOpen = false;
            popup.AllowsTransparency = true;
            popup.HorizontalOffset = 5;
            popup.VerticalOffset = -5;
            var mli = new MapLocationInformation();
            // The popup content's DataContext is the Location, which is how ZoomToMarker finds it
            // again from the sender.
            mli.DataContext = l;
            mli.ZoomClick += ZoomToMarker;
            popup.Child = mli;
        }

        private void ZoomToMarker(object sender, RoutedEventArgs e)
        {
            var fe = (FrameworkElement) sender;
            var l = fe.DataContext as Location;
            if (l == null) return;
            ZoomOntoLocation(l);
        }
        private void UpdateMapPositionFromTextBoxes()
        {
            double lat, lon;
            // If either value fails to parse, the map position stays unchanged and the invalid
            // text remains in the box.
            var latParsed = double.TryParse(LatText.Text, out lat);
            var lonParsed = double.TryParse(LonText.Text, out lon);
            if (latParsed && lonParsed)
                MainMap.Position = new PointLatLng(lat, lon);
        }

        #endregion

        internal void ZoomOntoLocation(Location l)
        {
            MainMap.Position = new PointLatLng(l.Coordinates.Latitude, l.Coordinates.Longitude);
            MapChanged(new PointLatLng(l.Coordinates.Latitude, l.Coordinates.Longitude));
            // A fixed close-up zoom level is used for every location, whatever its type.
            MainMap.Zoom = 12;

            // Ticking the matching checkbox makes sure the marker being zoomed to is visible.
            switch (l.type)
            {
                case LocationTypes.City:
                    citiesCheckBox.IsChecked = true;
                    break;
                case LocationTypes.Weatherstation:
                    weatherstationsCheckBox.IsChecked = true;
                    break;
                case LocationTypes.WeatherstationWithoutGlobalRadiation:
                    weatherstationsWOglobalRadiationCheckBox.IsChecked = true;
                    break;
                case LocationTypes.DRY:
                    dryCheckbox.IsChecked = true;
                    break;
                case LocationTypes.Userdefined:
                    userdefinedCheckBox.IsChecked = true;
                    break;
            }
        }

        private void MapDoubleClick(object sender, MouseButtonEventArgs e)
        {
            var point = Mouse.GetPosition(MainMap);
            // The mouse position in map pixels is converted to geographic coordinates, so the map
            // re-centres on the spot under the pointer before zooming in (left) or out (right).
            var latlng = MainMap.FromLocalToLatLng((int)point.X, (int)point.Y);
            switch (e.ChangedButton)
            {
                case MouseButton.Left:
                    MainMap.Position = latlng;
                    ZoomInClick(null, null);
                    break;
                case MouseButton.Right:
                    MainMap.Position = latlng;
                    ZoomOutClick(null, null);
                    break;
            }
        }

        private void CoordinatesTextBoxKeyUp(object sender, KeyEventArgs e)
        {
            if (e.Key == Key.Return)
                UpdateMapPositionFromTextBoxes();
        }

        private void CoordinatesTextBoxLostFocus(object sender, RoutedEventArgs e)
        {
            UpdateMapPositionFromTextBoxes();
        }

        private void SearchForAddressButtonClicked(object sender, RoutedEventArgs e)
        {
            SearchForCurrentAddress();
        }

        private void SearchBoxKeyUp(object sender, KeyEventArgs e)
        {
            // Typing resets the colour set by the previous search result.
            SearchBox.Background = Brushes.White;
            if (e.Key == Key.Return)
                SearchForCurrentAddress();
        }

        private void SearchForCurrentAddress()
        {
            var searchTerm = SearchBox.Text;
            if (String.IsNullOrWhiteSpace(searchTerm)) return;
            SearchBox.IsEnabled = false;
            // A new search is not started while one is already running.
            if (_mapBoxWebClient.IsBusy)
                return;
            _mapBoxWebClient.DownloadStringAsync(new Uri(String.Format(MapBoxGeocoderURL, Uri.EscapeDataString(searchTerm))));
        }

        private void MapBoxWebClientOnSearchAddressCompleted(object sender, DownloadStringCompletedEventArgs downloadStringCompletedEventArgs)
        {
            SearchBox.IsEnabled = true;
            // Coral is the default result, so it remains when the request was cancelled, failed,
            // returned nothing or found no features. Only a successful parse changes it to green,
            // and a parsing exception changes it to yellow.
            SearchBox.Background = Brushes.LightCoral;

            if (downloadStringCompletedEventArgs.Cancelled) return;
            if (downloadStringCompletedEventArgs.Error != null) return;
            var result = downloadStringCompletedEventArgs.Result;
            if (result == null) return;
            try
            {
                var ja = JObject.Parse(result)["features"] as JArray;
                if (ja != null && ja.Count > 0)
                {
                    // Only the first feature is used, on the assumption that it is the best match.
                    var jo = ja.First as JObject;
                    // [lon, lat]
                    var lat = float.Parse(jo["center"][1].ToString(), CultureInfo.InvariantCulture);
                    var lon = float.Parse(jo["center"][0].ToString(), CultureInfo.InvariantCulture);
                    // The point is also stored, so AddLocationClick can recognise that the map is
                    // still at the searched place.
                    MainMap.Position = _lastLocationSearchedLocation = new PointLatLng(lat, lon);
                    // Zoom 15 applies when the feature has no bbox; otherwise the fit below
                    // replaces it.
                    MainMap.Zoom = 15;
                    JToken jt;
                    if (jo.TryGetValue("bbox", out jt))
                    {
                        var bbox = jt as JArray;
                        if (bbox != null)
                        {
                            var left = float.Parse(bbox[0].ToString(), CultureInfo.InvariantCulture);
                            var top = float.Parse(bbox[1].ToString(), CultureInfo.InvariantCulture);
                            var right = float.Parse(bbox[2].ToString(), CultureInfo.InvariantCulture);
                            var bottom = float.Parse(bbox[3].ToString(), CultureInfo.InvariantCulture);
                            // The bbox is ordered as minimum longitude, minimum latitude, maximum
                            // longitude, maximum latitude. Max and Min pick the north and west
                            // edges whatever the order, so for example [5.9, 45.8, 10.5, 47.8]
                            // gives a top-left of (47.8, 5.9) with a width of 4.6 and a height of
                            // 2.0.
                            RectLatLng rect = new RectLatLng(Math.Max(top, bottom), Math.Min(left, right),
                                Math.Abs(left - right), Math.Abs(top - bottom));
                            MainMap.SetZoomToFitRect(rect);
                        }
                    }
                    // The search text is stored only after a successful hit, so failed searches
                    // never supply a name for a new location.
                    _lastLocationSearched = SearchBox.Text;
                    SearchBox.Background = Brushes.PaleGreen;
                    SearchBox.Focus();
                }
            }
            catch (Exception e)
            {
                Logger.Exception(e);
                SearchBox.Background = Brushes.LightYellow;
            }
        }

        private void HyperlinkRequestNavigate(object sender, RequestNavigateEventArgs e)
        {
            // Opens the link target in an external application, outside the window.
            Files.OpenFileInExternalApplication(e.Uri.ToString());
        }
    }
}
