using System.Collections.Generic;
using System.Windows;
using Meteonorm7.Models;

namespace Meteonorm7.Windows
{
    /// <summary>
    /// Interaction logic for DryDownloadWindow.xaml
    /// </summary>
    public partial class DryDownloadWindow
    {
        public DryDownloadWindow(IList<LocationDesignReferenceYear> locationsWithoutFile)
        {
            InitializeComponent();
            DryDirectoryText.Text = Directories.CommonDryDataDirectory;
            DryLocationsList.ItemsSource = locationsWithoutFile;
        }

        private void ContinueClick(object sender, RoutedEventArgs e)
        {
            DialogResult = true;
        }
    }
}
