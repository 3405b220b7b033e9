/*
 * A window that shows, for one location, three columns of monthly turbidity: calculated,
 * nearest-station and custom. It also lets the user pick which of the three the location's data
 * uses and edit the custom values. The constructor fills 13 rows from data prepared by
 * PrepareTurbidity; row 13 holds the annual value. Only the custom column for months 1–12 can be
 * edited. Boxes are named "input_{column}_{row}", and OnTextChanged, SaveClick and
 * FetchCustomTurbidityFromGrid find them by that name. Each edit recomputes the custom average,
 * and Save writes 12 monthly values plus their average back to the location.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media;
using Meteonorm7.Helpers.Coordinates;
using Meteonorm7.Models;
using meteonorm7DllAccess;
using SelratorGUI.Translation;

namespace Meteonorm7.Windows
{
    /// <summary>
    /// Interaction logic for Turbidity.xaml
    /// </summary>
    public partial class Turbidity : Window
    {
        private const int Precision = 2;

        public Turbidity(Location l)
        {
            InitializeComponent();

            // The location's data must be prepared before the grid reads CalculatedTurbidity,
            // NearestStationTurbidity and NearestStation below.
            l.Data.PrepareTurbidity(l, ((App)Application.Current).State.AeronetStations);
            DataContext = l;

            Title = string.Format("Atmospheric turbidity for {0}".Translate(), l.name);

            // The distance is rounded to a whole number and written with the invariant culture.
            DistanceToLocation.Text = Math.Round(Coordinator.DistanceBetween(l.Coordinates.WGS, l.Data.NearestStation.Coordinates.WGS)).ToString(CultureInfo.InvariantCulture);

            // Index 0–11 are the months and index 12 is the annual value, shown in rows 1–13. In
            // column 3 only the annual row is disabled, because it is derived from the monthly
            // values.
            for (var month = 0; month <= 12; month++)
            {
                AddInputToGrid(TurbidityGrid, string.Format("{0:0.00}", Math.Round(l.Data.CalculatedTurbidity[month], Precision)), 1, (month + 1), false);
                AddInputToGrid(TurbidityGrid, string.Format("{0:0.00}", Math.Round(l.Data.NearestStationTurbidity[month], Precision)), 2, (month + 1), false);
                AddInputToGrid(TurbidityGrid, string.Format("{0:0.00}", Math.Round(l.Data.CustomTurbidity[month], Precision)), 3, (month + 1), month != 12);
            }

            // Centres the text blocks in the annual row 13 vertically.
            foreach (var t in TurbidityGrid.Children.OfType<TextBlock>().Where(t => Grid.GetRow(t) == 13))
            {
                t.VerticalAlignment = VerticalAlignment.Center;
            }

            foreach (var choice in new[] { InterpolatedChoice, AeronetChoice, CustomChoice })
            {
                // The radio buttons' Tags hold TurbidityType values, so the button whose tag
                // matches the stored type is the one checked.
                choice.IsChecked = (TurbidityType)choice.Tag == l.Data.TurbidityType;
            }

            // Called with a null sender it only recolours the labels for the current type and does
            // not change the stored type.
            SelectionChanged(null, null);
        }

        private void AddInputToGrid(Grid grid, string text, int column, int row, bool enabled)
        {
            // The name encodes column and row; for example, column 3, row 13 gives "input_3_13",
            // the custom annual box.
            var i = new TextBox
                     {
                         Text = text,
                         HorizontalAlignment = HorizontalAlignment.Center,
                         HorizontalContentAlignment = HorizontalAlignment.Right,
                         Width = 40,
                         Height = 25,
                         IsEnabled = enabled,
                         Name = string.Format("input_{0}_{1}", column, row)
                     };

            // Only editable boxes refresh the average, so the disabled annual box does not trigger
            // itself.
            if (enabled)
            {
                i.TextChanged += OnTextChanged;
            }

            grid.Children.Add(i);

            Grid.SetColumn(i, column);
            Grid.SetRow(i, row);
        }

        /// <summary>
        /// Runs after any edit in the custom column and rewrites the annual box: the average of the
        /// 12 parsed months to two decimals, or empty if any month fails to parse.
        /// </summary>
        private void OnTextChanged(object sender, TextChangedEventArgs textChangedEventArgs)
        {
            float[] customTurbidity;
            TextBox t = null;

            // Find the current monthly average text box.
            foreach (var child in TurbidityGrid.Children.OfType<TextBox>())
            {
                t = child;

                if (t.Name == "input_3_13")
                {
                    break;
                }
            }

            if (t == null)
            {
                return;
            }

            // Trigger update of the monthly average.
            t.Text = FetchCustomTurbidityFromGrid(out customTurbidity) ? string.Format("{0:0.00}", Math.Round(customTurbidity.Average(), Precision)) : "";
        }

        /// <summary>
        /// Stores the type from the radio button's Tag when a button is the sender, then paints the
        /// label of the active type orange and the other two black.
        /// </summary>
        private void SelectionChanged(object sender, RoutedEventArgs e)
        {
            var black = new SolidColorBrush(Colors.Black);
            var orange = new SolidColorBrush(Colors.DarkOrange);

            var l = DataContext as Location;
            if (l == null)
            {
                return;
            }

            var choice = sender as RadioButton;
            if (choice != null)
            {
                l.Data.TurbidityType = (TurbidityType)choice.Tag;
            }

            InterpolatedText.Foreground = l.Data.TurbidityType == TurbidityType.Interpolated ? orange : black;
            AeronetText.Foreground = l.Data.TurbidityType == TurbidityType.NearestSite ? orange : black;
            CustomText.Foreground = l.Data.TurbidityType == TurbidityType.Custom ? orange : black;
        }

        /// <summary>
        /// Saving needs all 12 monthly values to parse; otherwise the window stays open and the
        /// stored data is unchanged.
        /// </summary>
        private void SaveClick(object sender, RoutedEventArgs e)
        {
            float[] customTurbidity;

            var l = DataContext as Location;
            if (l == null)
            {
                return;
            }

            if (!FetchCustomTurbidityFromGrid(out customTurbidity))
            {
                return;
            }

            // Stored layout: months at indexes 0–11 and the average at index 12; for example,
            // twelve values of 0.5 store 0.5 at index 12.
            var toStore = new float[13];

            customTurbidity.CopyTo(toStore, 0);
            toStore[12] = customTurbidity.Average();

            l.Data.CustomTurbidity = toStore;

            Close();
        }

        /// <summary>
        /// Reads the custom boxes for months 1–12 into a 12-element array. The loop keeps going
        /// after a failure, so every box that cannot be parsed is cleared. It returns false if any
        /// month is missing or invalid.
        /// </summary>
        private bool FetchCustomTurbidityFromGrid(out float[] custom)
        {
            var success = true;
            custom = new float[12];

            for (int month = 1; month <= 12; month++)
            {
                var name = string.Format("input_3_{0}", month);

                TextBox t = null;
                foreach (var tt in TurbidityGrid.Children.OfType<TextBox>())
                {
                    t = tt;
                    if (t.Name == name)
                    {
                        break;
                    }
                }

                if (t == null)
                {
                    success = false;
                    continue;
                }

                try
                {
                    // float.Parse uses the current culture, so the decimal separator follows the
                    // user's settings.
                    custom[month - 1] = float.Parse(t.Text);
                }
                catch (Exception)
                {
                    t.Text = "";
                    success = false;
                }
            }

            return success;
        }
    }
}
