/*
 * Shows a location's parameter panel: when the control's data context becomes a Location whose
 * type is Undefined, a new ParametersDisplay is added to ParameterDisplayZone.
 */
using System.Windows;
using System.Windows.Controls;
using meteonorm7DllAccess;
using Meteonorm7.Models;

namespace Meteonorm7.Views {
    /// <summary>
    ///     Interaction logic for LocationDisplay.xaml
    /// </summary>
    public partial class LocationDisplay {
        public LocationDisplay() {
            InitializeComponent();
            DataContextChanged += LocationDisplayDataContextChanged;
        }

        /// <summary>
        /// Returns early when the data context is null or is not a Location.
        /// </summary>
        private void LocationDisplayDataContextChanged(object sender, DependencyPropertyChangedEventArgs e) {
            if (DataContext == null)
                return;

            var itemDataContext = DataContext as Location;
            if (itemDataContext == null)
                return;

            var currentLocationType = itemDataContext.type;

            // Only the Undefined type is handled, so any other location type leaves the display
            // unchanged.
            switch (currentLocationType) {
                    
                case LocationTypes.Undefined:
                    ShowActiveParameters();
                    break;
            }
        }

        private void ShowActiveParameters() {
            ParameterDisplayZone.Children.Add(new ParametersDisplay());
        }
    }
}
