/*
 * Lets the user pick one of six time resolutions for exporting data, each with its own editable
 * file name, and choose an output directory. File names are prefilled from the location's
 * SaneName, or the LOCATIONNAME token when no location is given. The monthly file always ends in
 * .txt; the others take the output format's extension. Clicking a resolution button records Choice
 * and that box's file name and closes the dialog. Filename then combines the name with
 * OutputDirectory. Overwrite indicators are refreshed whenever the directory or a file name
 * changes, so the user can see which target already exists.
 */
using System.IO;
using System.Windows;
using System.Windows.Controls;
using Meteonorm7.Models;
using SelratorGUI.Translation;
using meteonorm7DllAccess;
using Misc = Meteonorm7.Helpers.Misc;

namespace Meteonorm7.Windows
{
    /// <summary>
    /// Interaktionslogik für SaveDataDialog.xaml
    /// </summary>
    public partial class SaveDataDialog
    {
        public OutputDataTimeFormatCodes Choice { get; set; }
        public string OutputDirectory { get; set; }
        private string _filename;
        /// <summary>
        /// The getter always joins OutputDirectory with the stored name, so it depends on a button
        /// click having set _filename first.
        /// </summary>
        public string Filename { get { return DetermineFilename(); } set { _filename = value; } }
        private readonly SystemOutputFormat _currentFormat;
        private readonly Location _location;
        /// <summary>
        /// Serves as a placeholder in file names when the dialog is built without a location.
        /// </summary>
        public const string LocationNameToken = "LOCATIONNAME";
        public const string AzimuthToken = "AZIMUTH";
        public const string InclinationToken = "INCLINATION";

        public SaveDataDialog(SystemOutputFormat format)
            : this(format, null) { }

        public SaveDataDialog(SystemOutputFormat format, Location location)
        {
            _location = location;
            InitializeComponent();
            // The format object serves both as the binding source for the XAML and as the source
            // of the file extension.
            this.DataContext = _currentFormat = format;
            Choice = OutputDataTimeFormatCodes.None;
            // Set before the file name boxes are filled so that any existence check triggered by
            // their changes already has a directory to combine with.
            OutputDirectoryTextBox.Text = OutputDirectory = Directories.OutputDirectory;
            var name = _location == null ? LocationNameToken : _location.SaneName;
            MonthFilename.Text = name + "-mon.txt";
            DayFilename.Text = name + "-day." + _currentFormat.Extension;
            HourFilename.Text = name + "-hour." + _currentFormat.Extension;
            FifteenMinutesFilename.Text = name + "-15min." + _currentFormat.Extension;
            TenMinutesFilename.Text = name + "-10min." + _currentFormat.Extension;
            MinutesFilename.Text = name + "-min." + _currentFormat.Extension;
            CheckForExistingFiles();

            Title += " (" + format.Name + ")";
        }

        private string DetermineFilename()
        {
            // For example, an OutputDirectory of C:\out and a name of X-hour.csv give
            // C:\out\X-hour.csv. After the default branch stores an empty name, the result is just
            // the directory.
            return Path.Combine(OutputDirectory, _filename);
        }

        private void ButtonClick(object sender, RoutedEventArgs e)
        {
            var btn = (Button)sender;

            // Relies on each button's Name matching a case label exactly. Any other sender resets
            // the choice and closes the dialog with a false result.
            switch (btn.Name)
            {
                case "Month":
                    Choice = OutputDataTimeFormatCodes.Month;
                    _filename = MonthFilename.Text;
                    DialogResult = true;
                    break;
                case "Day":
                    Choice = OutputDataTimeFormatCodes.Day;
                    _filename = DayFilename.Text;
                    DialogResult = true;
                    break;
                case "Hour":
                    Choice = OutputDataTimeFormatCodes.Hour;
                    _filename = HourFilename.Text;
                    DialogResult = true;
                    break;
                case "FifteenMinutes":
                    Choice = OutputDataTimeFormatCodes.FifteenMinutes;
                    _filename = FifteenMinutesFilename.Text;
                    DialogResult = true;
                    break;
                case "TenMinutes":
                    Choice = OutputDataTimeFormatCodes.TenMinutes;
                    _filename = TenMinutesFilename.Text;
                    DialogResult = true;
                    break;
                case "Minutes":
                    Choice = OutputDataTimeFormatCodes.Minutes;
                    _filename = MinutesFilename.Text;
                    DialogResult = true;
                    break;
                default:
                    Choice = OutputDataTimeFormatCodes.None;
                    _filename = string.Empty;
                    DialogResult = false;
                    break;
            }
        }

        private void ChooseNewOutputDirectoryClick(object sender, RoutedEventArgs e)
        {
            string path;
            // Returns early if the user cancels the chooser, leaving the current directory and
            // indicators unchanged.
            if (!Misc.Chooser.ChooseDirectoryModal("Select the output directory:".Translate(), OutputDirectoryTextBox.Text, out path, this))
                return;

            // Updates the text box and the property together so the displayed path and the path
            // used by Filename stay the same.
            OutputDirectoryTextBox.Text = OutputDirectory = path;
            CheckForExistingFiles();
        }

        private void CheckForExistingFiles()
        {
            // File.Exists returns false rather than throwing for a missing directory or an
            // unusable path, so such names simply show no overwrite warning.
            MonthOverwriteIndicator.Visibility = File.Exists(Path.Combine(OutputDirectory, MonthFilename.Text)) ? Visibility.Visible : Visibility.Hidden;
            DayOverwriteIndicator.Visibility = File.Exists(Path.Combine(OutputDirectory, DayFilename.Text)) ? Visibility.Visible : Visibility.Hidden;
            HourOverwriteIndicator.Visibility = File.Exists(Path.Combine(OutputDirectory, HourFilename.Text)) ? Visibility.Visible : Visibility.Hidden;
            FifteenMinutesOverwriteIndicator.Visibility = File.Exists(Path.Combine(OutputDirectory, FifteenMinutesFilename.Text)) ? Visibility.Visible : Visibility.Hidden;
            TenMinutesOverwriteIndicator.Visibility = File.Exists(Path.Combine(OutputDirectory, TenMinutesFilename.Text)) ? Visibility.Visible : Visibility.Hidden;
            MinutesOverwriteIndicator.Visibility = File.Exists(Path.Combine(OutputDirectory, MinutesFilename.Text)) ? Visibility.Visible : Visibility.Hidden;
        }

        private void FilenameChanged(object sender, TextChangedEventArgs e)
        {
            CheckForExistingFiles();
        }
    }
}
