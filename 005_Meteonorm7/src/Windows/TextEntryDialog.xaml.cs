/*
 * Asks the user for one line of text and returns it through Entry once OK is pressed with
 * non-blank text.
 */
using System;
using System.Windows;
using System.Windows.Controls;

namespace Meteonorm7.Windows
{
    /// <summary>
    /// Interaktionslogik für TextEntryDialog.xaml
    /// </summary>
    public partial class TextEntryDialog
    {
        public string Entry { get; private set; }

        public TextEntryDialog(string title, string message)
        {
            InitializeComponent();
            Title = title;
            Message.Text = message;
            EntryBox.Focus();
        }

        private void OkButtonClicked(object sender, RoutedEventArgs e)
        {
            this.DialogResult = true;
            // Entry keeps the text exactly as typed, including any leading or trailing spaces.
            Entry = EntryBox.Text;
            this.Close();
        }

        private void TextChanged(object sender, TextChangedEventArgs e)
        {
            // Keeps OK disabled while the box is empty or whitespace only.
            OkButton.IsEnabled = !String.IsNullOrWhiteSpace(EntryBox.Text);
        }
    }
}
