/*
 * Code-behind for a details view whose constructor only loads the XAML-defined layout and adds no
 * logic or state of its own.
 */
using System.Windows;
using C1.WPF.C1Chart;
using meteonorm7DllAccess;
using Meteonorm7.Helpers.Climatology;
using Meteonorm7.Models;
using Meteonorm7.Properties;
using Application = System.Windows.Application;
using ListBox = System.Windows.Controls.ListBox;
using UserControl = System.Windows.Controls.UserControl;

namespace Meteonorm7.Views {
    /// <summary>
    ///     Interaction logic for LocationPArameterDetails.xaml
    /// </summary>
    public partial class LocationParameterDetails {
        public LocationParameterDetails() { InitializeComponent(); }
    }
}
