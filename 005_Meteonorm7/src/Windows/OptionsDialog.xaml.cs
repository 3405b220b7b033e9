/*
 * Lets the user edit the application settings: the constructor copies the proxy fields, the
 * translation language, the default output directory and three option flags from Settings.Default
 * into the controls, and OkClick copies them back, switches the language and saves. Nothing is
 * stored before OK, so a dialog closed any other way leaves the settings as they were.
 */
using System.Globalization;
using System.Windows;
using Meteonorm7.Helpers.Misc;
using Meteonorm7.Properties;
using SelratorGUI.Translation;

namespace Meteonorm7.Windows
{
    /// <summary>
    /// Interaction logic for OptionsDialog.xaml: the settings that no other window writes
    /// </summary>
    public partial class OptionsDialog
    {
        public OptionsDialog()
        {
            InitializeComponent();
            ProxyEnabledCheckBox.IsChecked = Settings.Default.proxyEnabled;
            ProxyServerTextBox.Text = Settings.Default.proxyServer;
            ProxyPortTextBox.Text = Settings.Default.proxyPort;
            ProxyUsernameTextBox.Text = Settings.Default.proxyUsername;
            ProxyPasswordBox.Password = Settings.Default.proxyPassword;
            // The item list is set before the selection so that the current language can be found
            // among the items; a language that is not in the list leaves nothing selected.
            LanguageSelector.ItemsSource = TranslationManager.Instance.Languages;
            LanguageSelector.SelectedItem = TranslationManager.Instance.CurrentLanguage;
            OutputDirectoryTextBox.Text = Settings.Default.defaultOutputDirectory;
            PersistOutputFormatCheckBox.IsChecked = Settings.Default.persistOutputFormat;
            SaveHorizonFileCheckBox.IsChecked = Settings.Default.saveHorizonFile;
            OpenInfoUrlCheckBox.IsChecked = Settings.Default.openInfoUrl;
        }

        private void ChooseOutputDirectoryClick(object sender, RoutedEventArgs e)
        {
            string path;
            // Only a confirmed choice replaces the text, so cancelling keeps whatever path the box
            // already holds.
            if (Chooser.ChooseDirectory("Select the output directory:".Translate(), OutputDirectoryTextBox.Text, out path))
            {
                OutputDirectoryTextBox.Text = path;
            }
        }

        private void OkClick(object sender, RoutedEventArgs e)
        {
            // IsChecked is nullable; comparing it with true turns an unset box into false.
            Settings.Default.proxyEnabled = ProxyEnabledCheckBox.IsChecked == true;
            Settings.Default.proxyServer = ProxyServerTextBox.Text;
            Settings.Default.proxyPort = ProxyPortTextBox.Text;
            Settings.Default.proxyUsername = ProxyUsernameTextBox.Text;
            Settings.Default.proxyPassword = ProxyPasswordBox.Password;

            var language = LanguageSelector.SelectedItem as CultureInfo;
            // With no language selected, both the active language and the stored language name
            // stay unchanged.
            if (language != null)
            {
                TranslationManager.Instance.CurrentLanguage = language;
                Settings.Default.currentLanguage = language.Name;
            }

            Settings.Default.defaultOutputDirectory = OutputDirectoryTextBox.Text;
            Settings.Default.persistOutputFormat = PersistOutputFormatCheckBox.IsChecked == true;
            Settings.Default.saveHorizonFile = SaveHorizonFileCheckBox.IsChecked == true;
            Settings.Default.openInfoUrl = OpenInfoUrlCheckBox.IsChecked == true;
            Settings.Default.Save();
            DialogResult = true;
        }
    }
}
