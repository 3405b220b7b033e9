/*
 * Fills the About window's texts with the application's version and the library version and build
 * date that Utilities reports.
 */
using Meteonorm7.Models;
using meteonorm7DllAccess;

namespace Meteonorm7.Windows
{
    /// <summary>
    /// Interaction logic for About.xaml
    /// </summary>
    public partial class About
    {
        public About()
        {
            InitializeComponent();
            VersionText.Text = UpdateManager.GetApplicationVersion().ToString();
            LibraryVersionText.Text = Utilities.GetMeteonormVersion();
            LibraryBuildDateText.Text = Utilities.GetMetenormBuildDate();
        }
    }
}
