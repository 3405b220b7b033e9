using System.Windows;
using Meteonorm7.Helpers.Misc;
using Meteonorm7.Properties;
using SelratorGUI.Translation;

namespace Meteonorm7.Windows
{
    /// <summary>
    /// Interaction logic for OptionsDialog.xaml
    /// </summary>
    public partial class OptionsDialog
    {
        public OptionsDialog()
        {
            InitializeComponent();
            OutputDirectoryTextBox.Text = Settings.Default.defaultOutputDirectory;
        }

        private void ChooseOutputDirectoryClick(object sender, RoutedEventArgs e)
        {
            string path;
            if (Chooser.ChooseDirectoryModal("Select the output directory:".Translate(), OutputDirectoryTextBox.Text, out path, this))
            {
                OutputDirectoryTextBox.Text = path;
            }
        }

        private void OkClick(object sender, RoutedEventArgs e)
        {
            Settings.Default.defaultOutputDirectory = OutputDirectoryTextBox.Text;
            Settings.Default.Save();
            DialogResult = true;
        }
    }
}
