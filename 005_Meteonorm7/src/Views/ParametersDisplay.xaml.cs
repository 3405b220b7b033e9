/*
 * Code-behind for a parameters view whose constructor only loads its XAML layout.
 */
using System.Windows.Controls;
using meteonorm7DllAccess;
using Meteonorm7.Properties;

namespace Meteonorm7.Views
{
    /// <summary>
    /// Interaction logic for ParametersDisplay.xaml
    /// </summary>
    public partial class ParametersDisplay
    {
        public ParametersDisplay()
        {
            InitializeComponent();
        }
    }
}
