/*
 * Shows a table of each day's first sunrise and last sunset for a location and can export it as
 * tab-separated text. The constructor defines four unsortable columns and wraps every
 * SunriseSunset entry in a SauRow. SauRow turns its three DateTimeOffset values into display
 * strings. The save handler reads the rows back from the grid. The filter chosen in the save
 * dialog decides between month/day with local times and full UTC timestamps.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Data;
using Meteonorm7.Models;
using SelratorGUI.Translation;

namespace Meteonorm7.Windows
{
    /// <summary>
    /// Interaction logic for SunriseWindow.xaml
    /// </summary>
    public partial class SunriseWindow
    {
        /// <summary>
        /// Used only to build the default export file name from its latitude and longitude.
        /// </summary>
        private readonly Coordinates _locationCoord;

        public SunriseWindow(List<SunriseSunset> sunriseSunsets, Coordinates locationCoord)
        {
            InitializeComponent();
            _locationCoord = locationCoord;
            Title = "Sunrise/-set".Translate();
            // Columns are added by hand so that only the four display properties appear, with
            // translated headers.
            sunriseDg.AutoGenerateColumns = false;
            sunriseDg.Columns.Add(new DataGridTextColumn { Header = "Month".Translate(), Binding = new Binding("Month"), CanUserSort = false });
            sunriseDg.Columns.Add(new DataGridTextColumn { Header = "Day".Translate(), Binding = new Binding("Day"), CanUserSort = false });
            sunriseDg.Columns.Add(new DataGridTextColumn { Header = "Sunrise".Translate(), Binding = new Binding("Sunrise"), CanUserSort = false });
            sunriseDg.Columns.Add(new DataGridTextColumn { Header = "Sunset".Translate(), Binding = new Binding("Sunset"), CanUserSort = false });
            sunriseDg.ItemsSource = PrepareItemsSource(sunriseSunsets);
        }

        public List<SauRow> PrepareItemsSource(List<SunriseSunset> sunriseSunsets)
        {
            // Keeps the input order, since sorting is switched off on every column.
            return sunriseSunsets.Select(day => new SauRow(day.Date, day.FirstSunrise, day.LastSunset)).ToList();
        }

        private void btnSave_Click(object sender, RoutedEventArgs e)
        {
            var saveFileDialog = new Microsoft.Win32.SaveFileDialog
            {
                Filter = "Standard Sunrise/Sunset Format (TSV)|*.tsv|Sunrise/Sunset in UTC (TSV)|*.tsv",
                Title = "Sunrise/-set".Translate(),
                DefaultExt = ".tsv",
                CheckPathExists = true,
                RestoreDirectory = true,
                InitialDirectory = Directories.OutputDirectory,
                FileName = "sunrise-set_" + _locationCoord.Latitude + "-" + _locationCoord.Longitude
            };

            var proceed = saveFileDialog.ShowDialog();
            // ShowDialog returns a nullable bool, so both null and false mean the user cancelled
            // and nothing is written.
            if (proceed == null || !proceed.Value)
                return;

            var sb = new StringBuilder();

            // FilterIndex is 1-based: 1 is the standard month/day export matching the grid, and 2
            // is the UTC export.
            if (saveFileDialog.FilterIndex == 1)
            {
                sb.AppendLine("month\tday\tsunrise\tsunset");
                foreach (SauRow day in sunriseDg.Items)
                {
                    sb.AppendLine(day.Month + "\t" + day.Day + "\t" + day.Sunrise + "\t" + day.Sunset);
                }
            }
            else
            {
                sb.AppendLine("date\tsunrise UTC\tsunset UTC");
                foreach (SauRow day in sunriseDg.Items)
                {
                    // The date uses the current culture's short pattern ("d"). Times use the
                    // universal sortable pattern ("u"), which has the form yyyy-MM-dd HH:mm:ssZ
                    // after conversion to UTC.
                    sb.AppendLine(day.Date.UtcDateTime.ToString("d") + "\t" + day.SunriseDateTime.UtcDateTime.ToString("u") + "\t" + day.SunsetDateTime.UtcDateTime.ToString("u"));
                }
            }

            // WriteAllText creates the file or replaces an existing one completely.
            System.IO.File.WriteAllText(saveFileDialog.FileName, sb.ToString());
        }
    }


    /// <summary>
    /// Immutable row for the grid. The string properties feed the columns, and the DateTimeOffset
    /// properties keep full values for the UTC export.
    /// </summary>
    public class SauRow
    {
        private readonly DateTimeOffset _date;
        /// <summary>
        /// Month and Day use invariant culture, so the exported numbers do not depend on the user's
        /// locale.
        /// </summary>
        public string Month { get { return _date.Month.ToString(System.Globalization.CultureInfo.InvariantCulture); } }
        public string Day { get { return _date.Day.ToString(System.Globalization.CultureInfo.InvariantCulture); } }
        private readonly DateTimeOffset _sunrise;
        /// <summary>
        /// "t" is the current culture's short time, shown in the offset stored with the value
        /// rather than in UTC.
        /// </summary>
        public string Sunrise { get { return _sunrise.ToString("t"); } }
        private readonly  DateTimeOffset   _sunset;
        public string Sunset { get { return _sunset.ToString("t"); } }

        public DateTimeOffset SunsetDateTime { get { return _sunset; } }
        public DateTimeOffset SunriseDateTime { get { return _sunrise; } }
        public DateTimeOffset Date { get { return _date; } }

        public SauRow(DateTimeOffset date, DateTimeOffset sunrise, DateTimeOffset sunset)
        {
            _date = date;
            _sunrise = sunrise;
            _sunset = sunset;
        }
    }
}
