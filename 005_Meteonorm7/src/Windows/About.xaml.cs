using Meteonorm7.Models;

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
            DataDirectoryText.Text = Directories.DataDirectory;
        }
    }
}
