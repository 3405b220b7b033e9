/*
 * Edits a CustomOutputformat in a dialog. The constructor loads a format that has a file, copies
 * its parameter list into a working collection and fills each unit and separator selector from its
 * enum. The add, remove and move buttons change only that working collection; SaveClick copies it
 * and every selector's choice into the format and saves it with the shared parameter list from
 * State. Closing drops a format that has no file left from State.CustomFormats.
 */
using System;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.IO;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using Meteonorm7.Helpers.Misc;
using Meteonorm7.Models;
using SelratorGUI.Translation;
using WPFCustomMessageBox;

namespace Meteonorm7.Windows
{
    /// <summary>
    /// Interaction logic for EditUserFormatsDialog.xaml: the columns, units, separator and header
    /// line of a custom output format (.muf file)
    /// </summary>
    public partial class EditUserFormatsDialog
    {
        private readonly CustomOutputformat _format;
        private readonly State _state;
        private readonly ObservableCollection<OutputformatParameter> _chosenParameters;

        public EditUserFormatsDialog(CustomOutputformat format)
        {
            InitializeComponent();
            _state = ((App)Application.Current).State;
            _format = format;

            // a format read from disk has only its name and file until it is loaded
            if (format.Filename != null)
            {
                try
                {
                    // If loading fails, a warning is shown and the dialog still opens with
                    // whatever the format already held.
                    format.Load(_state.CustomFormatsParameters);
                }
                catch (Exception ex)
                {
                    CustomMessageBox.Show(ex.Message, "Output format".Translate(), MessageBoxButton.OK, MessageBoxImage.Warning);
                }
            }

            // A copy, so list edits reach format.MyParameters only through SaveClick.
            _chosenParameters = new ObservableCollection<OutputformatParameter>(format.MyParameters);
            AvailableParameters.ItemsSource = _state.CustomFormatsParameters;
            ChosenParameters.ItemsSource = _chosenParameters;

            ShowChoices(HyphenSelector, format.Hyphen);
            HyphenFreeEntryTextBox.Text = format.HyphenFreeEntry;
            ShowChoices(HeadersSelector, format.Headers);
            ShowChoices(UnitMonthlyValuesSelector, format.UnitMonthlyValues);
            ShowChoices(UnitHourlyValuesSelector, format.UnitHourlyValues);
            ShowChoices(UnitTemperatureSelector, format.UnitTemperature);
            ShowChoices(UnitWindSelector, format.UnitWind);
            ShowChoices(UnitAirPressureSelector, format.UnitAirPressure);
            ExtensionTextBox.Text = format.Extension;

            DataContext = format;
        }

        /// <summary>
        /// Offers all values of the setting's enum, with the format's current one selected.
        /// </summary>
        private static void ShowChoices(ComboBox selector, Enum current)
        {
            // Items are the boxed enum values, so SaveClick can unbox SelectedItem straight to the
            // enum type.
            selector.ItemsSource = Enum.GetValues(current.GetType());
            selector.SelectedItem = current;
        }

        private void AddParameterClick(object sender, RoutedEventArgs e)
        {
            // Parameters already chosen are skipped, so each appears at most once, as judged by
            // Contains.
            foreach (var parameter in AvailableParameters.SelectedItems.Cast<OutputformatParameter>().Where(p => !_chosenParameters.Contains(p)))
            {
                _chosenParameters.Add(parameter);
            }
        }

        private void RemoveParameterClick(object sender, RoutedEventArgs e)
        {
            // With nothing selected the argument is null and nothing is removed.
            _chosenParameters.Remove(ChosenParameters.SelectedItem as OutputformatParameter);
        }

        private void MoveParameterUpClick(object sender, RoutedEventArgs e)
        {
            var index = ChosenParameters.SelectedIndex;
            // SelectedIndex is -1 with no selection; index > 0 also keeps the top item in place.
            if (index > 0)
            {
                _chosenParameters.Move(index, index - 1);
            }
        }

        private void MoveParameterDownClick(object sender, RoutedEventArgs e)
        {
            var index = ChosenParameters.SelectedIndex;
            // Excludes no selection (-1) and the last item; with 5 items, only indexes 0 to 3 move
            // down.
            if (index >= 0 && index < _chosenParameters.Count - 1)
            {
                _chosenParameters.Move(index, index + 1);
            }
        }

        private void SaveClick(object sender, RoutedEventArgs e)
        {
            _format.MyParameters = _chosenParameters.ToList();
            // These unboxing casts rely on every selector having a selection, which ShowChoices
            // set.
            _format.Hyphen = (Hyphen)HyphenSelector.SelectedItem;
            _format.HyphenFreeEntry = HyphenFreeEntryTextBox.Text;
            _format.Headers = (Headers)HeadersSelector.SelectedItem;
            _format.UnitMonthlyValues = (UnitMonthlyValues)UnitMonthlyValuesSelector.SelectedItem;
            _format.UnitHourlyValues = (UnitHourlyValues)UnitHourlyValuesSelector.SelectedItem;
            _format.UnitTemperature = (UnitTemperature)UnitTemperatureSelector.SelectedItem;
            _format.UnitWind = (UnitWind)UnitWindSelector.SelectedItem;
            _format.UnitAirPressure = (UnitAirPressure)UnitAirPressureSelector.SelectedItem;
            _format.Extension = ExtensionTextBox.Text;
            // If saving fails the dialog stays open; the format keeps the new values in memory.
            try
            {
                _format.Save(_state.CustomFormatsParameters);
            }
            catch (Exception ex)
            {
                Logger.Exception(ex);
                CustomMessageBox.Show(ex.Message, "Output format".Translate(), MessageBoxButton.OK, MessageBoxImage.Error);
                return;
            }
            DialogResult = true;
        }

        private void DeleteClick(object sender, RoutedEventArgs e)
        {
            // Setting DialogResult closes the window, so WindowClosing runs next and removes the
            // format from the list if its file is gone.
            _format.DeleteMyself();
            DialogResult = false;
        }

        /// <summary>
        /// A format without a file (new and never saved, or deleted) is of no use: it leaves the list
        /// of custom formats, and the caller selects another one.
        /// </summary>
        private void WindowClosing(object sender, CancelEventArgs e)
        {
            if (_format.Filename == null || !File.Exists(_format.Filename))
            {
                _state.CustomFormats.Remove(_format);
            }
        }
    }
}
