using System.Windows;
using Meteonorm7.Models;

namespace Meteonorm7.Windows
{
    /// <summary>
    /// Interaction logic for EditUserFormatsDialog.xaml
    /// </summary>
    public partial class EditUserFormatsDialog
    {
        private readonly CustomOutputformat _format;
        private readonly State _state;

        public EditUserFormatsDialog(CustomOutputformat format)
        {
            InitializeComponent();
            _state = ((App)Application.Current).State;
            DataContext = _format = format;
        }

        private void SaveClick(object sender, RoutedEventArgs e)
        {
            _format.Save(_state.CustomFormatsParameters);
            DialogResult = true;
        }

        private void DeleteClick(object sender, RoutedEventArgs e)
        {
            _format.DeleteMyself();
            _state.CustomFormats.Remove(_format);
            DialogResult = false;
        }

        /// <summary>
        /// A format that was never saved has no file and is of no use: it is removed again.
        /// </summary>
        private void CancelClick(object sender, RoutedEventArgs e)
        {
            if (_format.Filename == null)
            {
                _state.CustomFormats.Remove(_format);
            }
            DialogResult = false;
        }
    }
}
