/*
 * A welcome window whose title gets the short application version appended; Register closes it
 * with DialogResult true.
 */
using System.Windows;
using Meteonorm7.Models;

namespace Meteonorm7.Windows
{
    /// <summary>
    /// Interaction logic for Welcome.xaml
    /// </summary>
    public partial class Welcome
    {
        public Welcome()
        {
            InitializeComponent();
            Title = string.Format("{0} V{1}", Title, UpdateManager.GetApplicationVersionStringShort());
        }

        private void RegisterClick(object sender, RoutedEventArgs e)
        {
            DialogResult = true;
        }
    }
}
