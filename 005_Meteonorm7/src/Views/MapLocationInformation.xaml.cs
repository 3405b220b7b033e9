/*
 * Code-behind for a map location card whose click handlers read the Location from the clicked
 * element's data context. They add it to the app state's selection, toggle its favorite flag, open
 * a modal information window, or raise a bubbling ZoomClick event for an enclosing element to
 * handle.
 */
using System.Windows;
using Meteonorm7.Models;
using Meteonorm7.Properties;

namespace Meteonorm7.Views {
    /// <summary>
    ///     Interaction logic for MapLocationInformation.xaml
    /// </summary>
    public partial class MapLocationInformation {
        /// <summary>
        /// Registered with Button as owner type; listeners attach through the ZoomClick event
        /// below.
        /// </summary>
        private static readonly RoutedEvent ZoomClickEvent = EventManager.RegisterRoutedEvent(
            "ZoomClick",
            RoutingStrategy.Bubble,
            typeof(RoutedEventHandler),
            typeof(System.Windows.Controls.Button));

        private readonly App _myApp;

        public MapLocationInformation() {
            InitializeComponent();
            // Kept so the handlers can reach the shared State; the cast throws unless
            // Application.Current is an App.
            _myApp = (App) Application.Current;
        }

        public event RoutedEventHandler ZoomClick {
            add { AddHandler(ZoomClickEvent, value); }
            remove { RemoveHandler(ZoomClickEvent, value); }
        }

        private void ZoomToLocationOnMap(object sender, RoutedEventArgs e) {
            RaiseEvent(new RoutedEventArgs(ZoomClickEvent));
        }

        private void AddLocationToSelected(object sender, RoutedEventArgs e) {

            if (!(((FrameworkElement) sender).DataContext is Location itemDataContext))
                return;

            _myApp.State.AddLocationToSelected(itemDataContext);
        }

        private void ShowLocationInformation(object sender, RoutedEventArgs e) {

            // This direct cast throws for a non-Location data context; only null returns early.
            var itemDataContext = (Location) ((FrameworkElement) sender).DataContext;
            if (itemDataContext == null)
                return;

            var locationInformation = new Windows.LocationInformation(itemDataContext);
            // ShowDialog blocks until the information window is closed.
            locationInformation.ShowDialog();
        }

        private void ToggleLocationIsFavorite(object sender, RoutedEventArgs e) {
            if (!(((FrameworkElement) sender).DataContext is Location itemDataContext))
                return;

            _myApp.State.ToggleIsFavorite(itemDataContext);
        }
    }
}
