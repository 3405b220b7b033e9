/*
 * Shows the details of a newly registered license through data binding and lists its options, then
 * closes with a true result when the user clicks Start.
 */
using System.Windows;
using Meteonorm7.Models;
using Misc = Meteonorm7.Helpers.Misc;
namespace Meteonorm7.Windows
{
    /// <summary>
    /// Interaktionslogik für ThankYou.xaml
    /// </summary>
    public partial class ThankYou
    {
        public ThankYou(License license)
        {
            InitializeComponent();
            DataContext = license;
            if (license.Type != LicenseType.Tutorial)
            {
                // Collapses the expiration row to zero height for every license type except
                // Tutorial.
                ExpirationRow.Height = new GridLength(0);
            }

            if (license.Options != null && license.Options.Count > 0)
            {
                foreach (var option in license.Options)
                {
                    // Each option is shown by its description attribute text in bold, one line per
                    // option.
                    OptionsStack.Children.Add(new System.Windows.Controls.TextBlock { Text = Misc.Attributes.Description(option), FontWeight = FontWeights.Bold });
                }
            }
        }

        private void StartClick(object sender, RoutedEventArgs e)
        {
            DialogResult = true;
        }
    }
}
