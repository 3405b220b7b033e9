/*
 * Code-behind for the application's main window. It binds the location lists, filters, data
 * settings and output-format radio buttons to the shared state on the App instance, and turns user
 * actions into changes of that state. The constructor wires the list boxes to State collections
 * and builds one radio button per system output format, grouped into GroupBoxes. It also restores
 * a persisted format choice and subscribes to queue, selection and settings events. Expanding the
 * output expander queues the selected locations for calculation; the queue's completed, failed and
 * changed events then advance a progress bar and redraw the charts for the location picked in the
 * output list. Other handlers open dialogs for editing, importing and saving, run saves on a
 * BackgroundWorker behind a wait dialog, and handle license registration and revocation, both of
 * which end in a restart.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Collections.Specialized;
using System.ComponentModel;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Controls.Primitives;
using System.Windows.Documents;
using System.Windows.Input;
using System.Windows.Media;
using System.Windows.Media.Imaging;
using Meteonorm7.Helpers.Misc;
using Meteonorm7.Models;
using Meteonorm7.Models.Importers;
using Meteonorm7.Properties;
using WPFCustomMessageBox;
using C1.WPF;
using C1.WPF.C1Chart;
using MeteotestGUI.Translation;
using Microsoft.Win32;
using System.Windows.Data;
using System.Windows.Shell;
using System.Windows.Threading;
using System.Xml.Serialization;
using Location = Meteonorm7.Models.Location;
using meteonorm7DllAccess;
using Meteonorm7.Views;
using Meteonorm7.Windows;

namespace Meteonorm7
{
    /// <summary>
    /// The central Window of the application
    ///
    /// We did not follow 100% the MVVM paradigm here....
    /// </summary>
    public partial class MainWindow
    {
        /// <summary>
        /// Cached App instance. Every handler reads and writes the shared State, DataSettings and
        /// LicenseManager through it, so it is set in the constructor before any list is bound.
        /// </summary>
        private readonly App _myApp;
        /// <summary>
        /// Service whose ServiceCallCompleted event is routed to RevocationCompleted.
        /// RevokeRegistrationClick starts a revocation through it.
        /// </summary>
        private readonly LicensingService _licensingService;

        /// <summary>
        /// Horizon window kept between calls and, being static, shared by every MainWindow
        /// instance. HorizonEditClick and PreviewLocationClick store it, and a change of the
        /// selected locations sets it back to null.
        /// </summary>
        private static Horicatcher _hori;
        /// <summary>
        /// Location the cached horizon window was last tied to. PreviewLocationClick reuses _hori
        /// only when the previewed location is this same object (reference equality).
        /// </summary>
        private Location _loc;
        /// <summary>
        /// Radio buttons keyed by their Name, built as "outputFormat_" plus the format ID; for
        /// example, ID 3 gives "outputFormat_3". UpdateQuickinfo and the batch import use it to
        /// check the radio that matches the current format.
        /// </summary>
        private readonly Dictionary<string, RadioButton> _outputFormatRadios;
        /// <summary>
        /// Radios of formats that have minute output. They start disabled, and
        /// MinuteModelCheckChange enables them only while the radiation model supports minute
        /// output.
        /// </summary>
        private readonly List<RadioButton> _minutesOutputFormatRadios = new List<RadioButton>();

        /// <summary>
        /// Builds the window in a fixed order. Bindings and filters come first, then the persisted
        /// output format ID, then the radio buttons, whose IsChecked is derived from that ID. The
        /// event subscriptions and the first UpdateQuickinfo run last, because UpdateQuickinfo
        /// needs _outputFormatRadios to be filled.
        /// </summary>
        public MainWindow()
        {
            InitializeComponent();
            DataContext = new Views.MainWindowViewModel();

            _myApp = (App)Application.Current;

            // Invariant culture keeps the number free of locale-specific digit grouping.
            MaxLocationsCount.Text = _myApp.State.MaximumNumberOfSelectedLocations.ToString(CultureInfo.InvariantCulture);

            using (_licensingService = new LicensingService())
            {
                // RevocationCompleted runs when a revocation started from RevokeRegistrationClick
                // finishes.
                _licensingService.ServiceCallCompleted += RevocationCompleted;
            }

            if (_myApp.LicenseManager.IsInDemoMode())
            {
                // The version suffix is appended to this title at the end of the constructor, so
                // demo mode shows both.
                Title = "Meteonorm 7 - Demo mode".Translate();
            }

            LocationsListBox.ItemsSource = _myApp.State.Locations;
            // Sorts the view on the location's name property, ascending. The selected-location
            // boxes get no sort, so they list locations in the order they were added.
            LocationsListBox.Items.SortDescriptions.Add(new SortDescription("name", ListSortDirection.Ascending));

            // The selection, modifications and output boxes all share the same SelectedLocations
            // collection, so adding or removing a location updates all three at once.
            SelectedLocationsBox.ItemsSource = _myApp.State.SelectedLocations;

            FavoriteLocationsBox.ItemsSource = _myApp.State.Favorites;
            FavoriteLocationsBox.Items.SortDescriptions.Add(new SortDescription("name", ListSortDirection.Ascending));

            ModificationsLocationsListBox.ItemsSource = _myApp.State.SelectedLocations;

            OutputLocationsBox.ItemsSource = _myApp.State.SelectedLocations;

            UserDefinedLocations.ItemsSource = _myApp.State.CustomLocations;
            UserDefinedLocations.Items.SortDescriptions.Add(new SortDescription("name", ListSortDirection.Ascending));

            // Each combo box lists every value of its enum; the selected value is expected to come
            // from the DataExpander binding set below.
            futureTimePeriod.ItemsSource = Enum.GetValues(typeof(FuturePeriods));
            randomSeedBox.ItemsSource = Enum.GetValues(typeof(RandomSeeds));
            temperatureExtremeSummerBox.ItemsSource = Enum.GetValues(typeof(TemperatureExtremesSummer));
            temperatureExtremeWinterBox.ItemsSource = Enum.GetValues(typeof(TemperatureExtremesWinter));
            radiationExtremeSummerBox.ItemsSource = Enum.GetValues(typeof(RadiationExtremesSummer));
            radiationExtremeWinterBox.ItemsSource = Enum.GetValues(typeof(RadiationExtremesWinter));
            // Both the data expander and the horizon options bind to the current DataSettings
            // object. ResetDataSettingsClick must reassign these contexts when it replaces that
            // object.
            DataExpander.DataContext = _myApp.State.DataSettings;
            HorizonCorrectionOptions.DataContext = _myApp.State.DataSettings;

            // A single filter object backs the filter button, the popup and the list filter
            // predicate built below, so popup changes reach the list through it.
            var filter = _myApp.State.LocationFilter;
            FilterButton.DataContext = filter;
            FilterPopup.DataContext = filter;

            OutputFormatsComboBox.DataContext = _myApp.State.CustomFormats;

            // With at least one favorite stored, the window opens on the favorites tab.
            if (_myApp.State.Favorites.Count > 0)
            {
                FavoritesTabItem.IsSelected = true;
            }

            new TextSearchFilter(CollectionViewSource.GetDefaultView(LocationsListBox.ItemsSource), SearchBox);
            // Reads the predicate the view holds once TextSearchFilter has been constructed on it.
            // This step must come after that construction.
            var textSearch = CollectionViewSource.GetDefaultView(LocationsListBox.ItemsSource).Filter;
            // Replaces the view's filter with a combined one: a location is shown only if it
            // matches the search text and LocationFilter.Shows accepts it.
            CollectionViewSource.GetDefaultView(LocationsListBox.ItemsSource).Filter = l => textSearch(l) && _myApp.State.LocationFilter.Shows((Location)l);
            // The user-defined list gets only the text search, not the location filter.
            new TextSearchFilter(CollectionViewSource.GetDefaultView(UserDefinedLocations.ItemsSource), SearchUserDefinedBox);

            // The inner assignment enables revocation exactly when the license is valid, and the
            // outer one sets registration to the opposite, so only one of the two menu items is
            // enabled at a time.
            RegistrationMenuItem.IsEnabled = !(RevokeRegistrationMenuItem.IsEnabled = _myApp.LicenseManager.LicenseIsValid());

            // Defaults to the standard format; the persisted setting may override it below, and
            // the radio buttons are checked from this local value.
            var outputFormatID = OutputFormatsHelper.IDForStandardOutputFormat;
            if (Settings.Default.persistOutputFormat)
            {
                // The assignment inside the call updates both DataSettings and the local ID used
                // to check the radios.
                _myApp.State.DataSettings.SetOutputFormatByID(outputFormatID = Settings.Default.outputFormatID);
                // For the custom-format ID, the custom radio is checked and the combo box is
                // pointed at the saved format name. FirstOrDefault yields null when no custom
                // format has that name, which leaves the combo box without a selection.
                if (Settings.Default.outputFormatID == OutputFormatsHelper.IDForCustomOutputFormats)
                {
                    if (_myApp.State.CustomFormats.Count > 0)
                    {
                        outputFormat_5.IsChecked = true;
                        OutputFormatsComboBox.SelectedItem = _myApp.State.CustomFormats.FirstOrDefault(c => c.Name == Settings.Default.customOutputFormatName);
                    }
                    else
                    {
                        // With no custom formats left, both DataSettings and the local ID fall
                        // back to the standard format.
                        _myApp.State.DataSettings.SetOutputFormatByID(outputFormatID = OutputFormatsHelper.IDForStandardOutputFormat);
                    }
                }
                // Looks up the saved ID, not the local ID that may have fallen back above. When
                // that format has minute output, the radiation model is set to Minute.
                if (OutputFormatsHelper.GetOutputFormatByID(Settings.Default.outputFormatID).HasMinutesOutput)
                {
                    _myApp.State.DataSettings.radiationModel = RadiationModels.Minute;
                }
            }

            _outputFormatRadios = new Dictionary<string, RadioButton>();

            // Index at which each group box is inserted. Inserting at 0, 1, 2 … keeps the groups
            // in the order of SystemOutputFormatsGroups and places them ahead of any children
            // FormatPanel already has.
            var i = 0;
            foreach (string groupname in _myApp.State.SystemOutputFormatsGroups)
            {
                GroupBox groupBox = new GroupBox();
                StackPanel stackPanel = new StackPanel();
                groupBox.Header = groupname.Translate();
                groupBox.Content = stackPanel;
                groupBox.Style = (Style)FindResource("FourInARowGroupBoxDataStyle");
                // Formats are placed into the group box whose name matches their Group; a format
                // whose group is not in the group list gets no radio.
                foreach (SystemOutputFormat f in _myApp.State.SystemOutputFormats.Where(f => f.Group == groupname))
                {
                    var radioName = $"outputFormat_{f.ID}";
                    // The shared GroupName makes all these radios mutually exclusive, even though
                    // they sit in different group boxes.
                    RadioButton r = new RadioButton
                    {
                        IsChecked = (outputFormatID == f.ID),
                        Name = radioName,
                        Content = f.Name,
                        ToolTip = f.Info,
                        GroupName = "OutputFormatSelection"
                    };
                    // Checking a radio writes its Name into DataSettings through
                    // OutputFormatSelectionChanged.
                    r.Checked += OutputFormatSelectionChanged;
                    stackPanel.Children.Add(r);
                    if (f.HasMinutesOutput)
                    {
                        _minutesOutputFormatRadios.Add(r);
                        // Starts disabled; MinuteModelCheckChange enables it once a radiation
                        // model with minute output is selected.
                        r.IsEnabled = false;
                    }
                    // Dictionary.Add throws ArgumentException on a duplicate key, so format IDs
                    // must be unique.
                    _outputFormatRadios.Add(radioName, r);
                }
                FormatPanel.Children.Insert(i, groupBox);
                i++;
            }

            _myApp.State.Queue.CalculationCompleted += CalculationComplete;
            _myApp.State.Queue.CalculationFailed += CalculationFailed;
            _myApp.State.Queue.CalculationQueueChanged += CalculationQueueChanged;
            _myApp.State.SelectedLocations.CollectionChanged += SelectedLocationsCollectionChanged;
            // Any property change on this DataSettings instance refreshes the summary. The
            // subscription is bound to this object only, so ResetDataSettingsClick adds it again
            // for its replacement.
            _myApp.State.DataSettings.PropertyChanged += (sender, args) => UpdateQuickinfo();

            UpdateQuickinfo();

            // Brings the urban heat radios into line with the initial selection.
            CheckUrbanHeatSelection();
            this.Title = $"{this.Title} v{UpdateManager.GetApplicationVersionStringShort()}";
        }

        /// <summary>
        /// Enables the two urban heat scenario radios only when State reports that all selected
        /// locations are urban heat locations. Otherwise it disables them, and if one of them was
        /// checked it resets futureScenario to None so no disabled scenario stays active.
        /// </summary>
        private void CheckUrbanHeatSelection()
        {
            if (_myApp.State.AllSelectedLocationsAreUrbanHeatLocations())
            {
                UrbanHeatRadio45.IsEnabled = true;
                UrbanHeatRadio85.IsEnabled = true;
            }
            else
            {
                UrbanHeatRadio45.IsEnabled = false;
                UrbanHeatRadio85.IsEnabled = false;
                if (UrbanHeatRadio45.IsChecked == true || UrbanHeatRadio85.IsChecked == true)
                {
                    _myApp.State.DataSettings.futureScenario = FutureScenarios.None;
                }
            }
        }

        /// <summary>
        /// Refreshes the three summary texts: location count, data source and output format. For
        /// example, three selected locations give "3 locations", and one location shows its name.
        /// </summary>
        private void UpdateQuickinfo()
        {
            switch (_myApp.State.SelectedLocations.Count)
            {
                case 0:
                    QuickinfoLocations.Text = "None".Translate();
                    break;
                case 1:
                    QuickinfoLocations.Text = _myApp.State.SelectedLocations.First().name;
                    break;
                default:
                    QuickinfoLocations.Text = _myApp.State.SelectedLocations.Count + " " + "locations".Translate();
                    break;
            }
            // Any DataSource value other than the two handled here leaves the data summary text
            // unchanged.
            switch (_myApp.State.DataSettings.DataSource)
            {
                case DataSource.Meteonorm:
                    // Non-future periods show their Description as is, while the future period's
                    // description is run through Translate.
                    if (_myApp.State.DataSettings.radiationTimeperiod != GlobalRadiationTimeperiods.Future)
                    {
                        QuickinfoData.Text = _myApp.State.DataSettings.radiationTimeperiod.Description();
                    }
                    else
                    {
                        QuickinfoData.Text =
                            GlobalRadiationTimeperiods.Future.Description().Translate();
                    }
                    break;
                case DataSource.ImportedData:
                    QuickinfoData.Text = "Imported data".Translate();
                    break;
            }
            SystemOutputFormat format = _myApp.State.DataSettings.GetOutputFormat(_myApp.State.SystemOutputFormats);
            QuickinfoFormat.Text = format.Name;
            var radioName = $"outputFormat_{format.ID}";
            // The guard skips formats without a radio, such as one not present in
            // SystemOutputFormats at build time. Otherwise the matching radio is checked, which in
            // turn fires OutputFormatSelectionChanged.
            if (_outputFormatRadios.ContainsKey(radioName))
            {
                _outputFormatRadios[radioName].IsChecked = true;
            }
        }

        /// <summary>
        /// Runs on every add, remove or clear of the selected locations. The location-specific
        /// modification panel is shown only when exactly one location is selected, and it is then
        /// bound to that location's data.
        /// </summary>
        private void SelectedLocationsCollectionChanged(object sender, NotifyCollectionChangedEventArgs e)
        {
            if (_myApp.State.SelectedLocations.Count != 1)
            {
                ModificationLocationSpecifics.Visibility = Visibility.Collapsed;
                ModificationLocationSpecificText.Visibility = Visibility.Visible;
            }
            else
            {
                ModificationLocationSpecifics.Visibility = Visibility.Visible;
                ModificationLocationSpecificText.Visibility = Visibility.Collapsed;
                Location loc = _myApp.State.SelectedLocations[0];
                ModificationLocationSpecifics.DataContext = loc.Data;
                // The horizon correction options follow the single location's HasHighHorizon flag;
                // with zero or several locations their enabled state is left as it was.
                HorizonCorrectionOptions.IsEnabled = loc.HasHighHorizon;
            }
            ShowCurrentResults();
            UpdateQuickinfo();
            CheckUrbanHeatSelection();
            // Resets the horizon cache: _loc becomes the output box's current selection (possibly
            // null) and _hori is dropped, so the next preview builds a new horizon window.
            _loc = OutputLocationsBox.SelectedItem as Location;
            _hori = null;
        }

        private void ExitClick(object sender, RoutedEventArgs e)
        {
            _myApp.Shutdown();
        }

        /// <summary>
        /// Keeps an expander shut while the queue is calculating by collapsing it again as soon as
        /// it opens.
        /// </summary>
        private void ExpanderExpanded(object sender, RoutedEventArgs e)
        {
            if (_myApp.State.Queue.IsCalculating())
            {
                ((Expander)sender).IsExpanded = false;
            }
        }

        /// <summary>
        /// Expanding the output step starts the calculation. If any selected location still lacks
        /// its design reference year file, a download dialog comes first, and closing or cancelling
        /// it returns without queuing anything.
        /// </summary>
        private void OutputExpanderExpanded(object sender, RoutedEventArgs e)
        {
            if (_myApp.State.SelectedLocations.Count > 0)
            {
                var filesToDownload = DryFileAccess.FilesToDownload(_myApp.State.SelectedLocations);
                // The "as" cast reuses the sequence when it already is a list; otherwise ToList
                // materializes it once, so Any and the dialog do not enumerate it twice.
                IList<LocationDesignReferenceYear> dryLocationsWithoutFile = filesToDownload as IList<LocationDesignReferenceYear> ?? filesToDownload.ToList();
                if (dryLocationsWithoutFile.Any())
                {
                    var dryDownloadWindow = new DryDownloadWindow(dryLocationsWithoutFile);
                    var result = dryDownloadWindow.ShowDialog();
                    // ShowDialog returns a nullable bool; both null and false count as a refusal.
                    if (result == null || result == false)
                    {
                        return;
                    }
                }
            }

            if (_myApp.State.SelectedLocations.Count > 0 && !_myApp.State.Queue.IsCalculating())
            {
                // Each location contributes 2 steps, plus 1 step that is filled at the start. With
                // 3 locations the maximum is 7 and the value starts at 1; each completed or failed
                // task adds 2, so the bar reaches 7 after the third task, and
                // ProgressBarValueChanged then hides it.
                OutputProgress.Maximum = _myApp.State.SelectedLocations.Count * 2 + 1;
                OutputProgress.Value = 1;
                _myApp.State.Queue.EnqueueList(_myApp.State.SelectedLocations, _myApp.State.DataSettings);
                _myApp.State.Queue.StartCranking();
                // Picks the first location so its results appear without a manual selection.
                if (OutputLocationsBox.SelectedIndex == -1)
                {
                    OutputLocationsBox.SelectedIndex = 0;
                }
            }
            else if (!_myApp.State.Queue.IsCalculating())
            {
                // A zero maximum and zero value make ProgressBarValueChanged hide the bar.
                OutputProgress.Maximum = 0;
                OutputProgress.Value = 0;
            }
        }

        /// <summary>
        /// Lets the output step collapse freely when nothing is calculating. During a calculation,
        /// it asks whether to abort; Yes aborts and lets the collapse stand, and No re-expands the
        /// expander and reselects it in the accordion.
        /// </summary>
        private void OutputExpanderCollapsed(object sender, RoutedEventArgs e)
        {
            if (!_myApp.State.Queue.IsCalculating())
            {
                return;
            }
            MessageBoxResult messageBoxResult = WPFCustomMessageBox.CustomMessageBox.Show(
                "Do you wish to abort the current calculations?".Translate(),
                "Calculation pending".Translate(),
                MessageBoxButton.YesNo,
                MessageBoxImage.Question);
            if (messageBoxResult == MessageBoxResult.Yes)
            {
                AbortCalcuations();
                return;
            }
            var expander = sender as Expander;
            if (expander != null)
            {
                expander.IsExpanded = true;
            }
            // Runs even when the cast above yields null, which then clears the accordion's
            // selection.
            MainAccordion.SelectedItem = expander;
        }

        private void AbortCalcuations()
        {
            _myApp.State.Queue.Abort();
        }

        private void CalculationComplete(CalculationTask task)
        {
            // only called if calculation has been successful
            OutputProgress.Value += 2;
        }

        /// <summary>
        /// Shows the queue's error message for the failed location when it can still be found in
        /// State. The progress advances by 2 in either case, so the bar still reaches its maximum
        /// after all tasks.
        /// </summary>
        private void CalculationFailed(CalculationTask task)
        {
            Location loc = _myApp.State.FindLocation(task.LocationID);
            if (loc != null)
            {
                WPFCustomMessageBox.CustomMessageBox.Show(string.Format("Calculation of location {0} failed with the following error message:\n\n{1}".Translate(),
                    loc.name, task.ErrorMessage.Translate()), "Calculation failed".Translate(), MessageBoxButton.OK, MessageBoxImage.Hand);
            }
           
            OutputProgress.Value += 2;
        }

        /// <summary>
        /// Raised when the queue's content changes. It redraws the current results, allows saving
        /// all results only while the queue is idle, and flashes the window once it becomes idle.
        /// </summary>
        private void CalculationQueueChanged()
        {
            ShowCurrentResults();
            var busy = _myApp.State.Queue.IsCalculating();
            SaveAllResultsButton.IsEnabled = !busy;
            if (!busy)
            {
                // Calculation done => Flash
                WPFUtilities.FlashWindowEx(this);
            }
        }

        /// <summary>
        /// Draws the results of the location selected in the output list, or empties the charts
        /// when none is selected.
        /// </summary>
        private void ShowCurrentResults()
        {
            Location l = OutputLocationsBox.SelectedItem as Location;
            if (l != null)
            {
                ShowResults(l);
            }
            else
            {
                ClearCharts();
            }
        }

        /// <summary>
        /// Fills the six charts, their legends, the monthly data grid and the information panel
        /// from the location's CalculationResult. A location that is not yet calculated gets empty
        /// charts instead.
        /// </summary>
        private void ShowResults(Location location)
        {
            CurrentlyOutputtedStationTitle.Text = location.name;
            if (location.Data.IsCalculated)
            {
                DLLResult result = location.CalculationResult;

                GraphGenerator.FillRadiationChart(RadiationChart, result);
                RadiationLegend.DataContext = RadiationChart;
                GraphGenerator.FillTemperatureChart(TemperatureChart, result);
                GraphGenerator.FillPrecipitationChart(PrecipitationChart, result);
                PrecipitationLegend.DataContext = PrecipitationChart;
                GraphGenerator.FillSunshineChart(SunshineChart, result);
                SunshineLegend.DataContext = SunshineChart;
                GraphGenerator.FillDailyGlobalRadiationChart(DailyGlobalRadiationChart, result);
                GraphGenerator.FillDailyTemperatureChart(DailyTemperatureChart, result);
                DailyTempereatureLegend.DataContext = DailyTemperatureChart;

                OutputDataGrid.ItemsSource = DllHelper.GetInterestingParameters(result);
                // Column 1 is shown only for a result with a high horizon on a horizontal plane
                // (inclination 0 or less).
                OutputDataGrid.Columns[1].Visibility = result.HighHorizon ? (location.Data.Inclination > 0 ? Visibility.Collapsed : Visibility.Visible) : Visibility.Collapsed;
                // On an inclined plane exactly one of columns 2 and 3 is shown: column 3 when a
                // horizon type is set, column 2 otherwise. For example, inclination 30 with
                // HorizonType.None shows column 2. A horizontal plane hides both.
                if (location.Data.Inclination > 0)
                {
                    if (location.Data.HorizonType != HorizonType.None)
                    {
                        OutputDataGrid.Columns[2].Visibility = Visibility.Collapsed;
                        OutputDataGrid.Columns[3].Visibility = Visibility.Visible;
                    }
                    else
                    {
                        OutputDataGrid.Columns[2].Visibility = Visibility.Visible;
                        OutputDataGrid.Columns[3].Visibility = Visibility.Collapsed;
                    }
                }
                else
                {
                    OutputDataGrid.Columns[2].Visibility = Visibility.Collapsed;
                    OutputDataGrid.Columns[3].Visibility = Visibility.Collapsed;
                }
                OutputDataGrid.Items.Refresh();
                ResultInformationsPanel.Visibility = Visibility.Visible;
                ResultInformationsPanel.DataContext = DllHelper.GetResultInformations(result);
            }
            else
            {
                ClearCharts();
            }
        }

        /// <summary>
        /// Empties every chart and the data grid. The title falls back to a translated "No location
        /// selected" text only when the output list has no selection, and each chart is cleared
        /// between BeginUpdate and EndUpdate.
        /// </summary>
        private void ClearCharts()
        {
            var l = OutputLocationsBox.SelectedItem as Location;
            CurrentlyOutputtedStationTitle.Text = l != null ? l.name : "No location selected".Translate();

            RadiationChart.BeginUpdate();
            RadiationChart.Data.Children.Clear();
            RadiationChart.EndUpdate();

            TemperatureChart.BeginUpdate();
            TemperatureChart.Data.Children.Clear();
            TemperatureChart.EndUpdate();

            PrecipitationChart.BeginUpdate();
            PrecipitationChart.Data.Children.Clear();
            PrecipitationChart.EndUpdate();

            SunshineChart.BeginUpdate();
            SunshineChart.Data.Children.Clear();
            SunshineChart.EndUpdate();

            DailyGlobalRadiationChart.BeginUpdate();
            DailyGlobalRadiationChart.Data.Children.Clear();
            DailyGlobalRadiationChart.EndUpdate();

            DailyTemperatureChart.BeginUpdate();
            DailyTemperatureChart.Data.Children.Clear();
            DailyTemperatureChart.EndUpdate();

            OutputDataGrid.ItemsSource = null;
            OutputDataGrid.Items.Refresh();

            // Hidden rather than Collapsed, so the panel keeps its layout space.
            this.ResultInformationsPanel.Visibility = Visibility.Hidden;
        }

        private void MapOpenButtonClick(object sender, RoutedEventArgs e)
        {
            new Map { Owner = this }.ShowDialog();
        }

        /// <summary>
        /// Takes the location from the clicked element's DataContext and opens the map zoomed onto
        /// it; any non-location context is ignored.
        /// </summary>
        private void ShowLocationOnMap(object sender, RoutedEventArgs e)
        {
            Location l = ((FrameworkElement)sender).DataContext as Location;
            if (l == null)
            {
                return;
            }
            Map m = new Map { Owner = this };
            m.ZoomOntoLocation(l);
            m.ShowDialog();
        }

        /// <summary>
        /// Moves the accordion one step forward when a next item exists. Exceptions raised while
        /// switching steps are logged and not rethrown.
        /// </summary>
        private void NextClick(object sender, RoutedEventArgs e)
        {
            if (MainAccordion.Items.Count > MainAccordion.SelectedIndex + 1)
            {
                try
                {
                    MainAccordion.SelectedIndex++;
                }
                catch (Exception ex)
                {
                    Logger.Exception(ex);
                }
            }
        }

        /// <summary>
        /// Moves one step back when not already on the first item, logging rather than rethrowing
        /// any exception raised by the switch.
        /// </summary>
        private void BackClick(object sender, RoutedEventArgs e)
        {
            if (MainAccordion.SelectedIndex - 1 >= 0)
            {
                try
                {
                    MainAccordion.SelectedIndex--;
                }
                catch (Exception ex)
                {
                    Logger.Exception(ex);
                }
            }
        }

        /// <summary>
        /// Adds the clicked element's location to the selection through State, then rechecks
        /// whether the urban heat scenarios are still allowed.
        /// </summary>
        private void AddLocationToSelected(object sender, RoutedEventArgs e)
        {
            var l = (Location)((FrameworkElement)sender).DataContext;
            if (l == null)
            {
                return;
            }
            _myApp.State.AddLocationToSelected(l);
            CheckUrbanHeatSelection();
        }

        /// <summary>
        /// Besides removing the location, this resets the data source to DataSource.Meteonorm, so
        /// imported data has to be chosen again afterwards.
        /// </summary>
        private void RemoveLocationFromSelected(object sender, RoutedEventArgs e)
        {
            var l = (Location)((FrameworkElement)sender).DataContext;
            if (l == null)
            {
                return;
            }
            _myApp.State.RemoveLocationFromSelected(l);
            _myApp.State.DataSettings.DataSource = DataSource.Meteonorm;
            CheckUrbanHeatSelection();
        }

        private void ShowAboutClick(object sender, RoutedEventArgs e)
        {
            new About { Owner = this }.ShowDialog();
        }

        private void OptionsOpenClick(object sender, RoutedEventArgs e)
        {
            new OptionsDialog { Owner = this }.ShowDialog();
        }

        /// <summary>
        /// Opens the editor for the selected custom format. If the combo box has no selection
        /// afterwards, the code falls back to the standard format when no custom formats remain,
        /// and to the first custom format otherwise.
        /// </summary>
        private void OutputFormatsEditClick(object sender, RoutedEventArgs e)
        {
            CustomOutputformat format = OutputFormatsComboBox.SelectedItem as CustomOutputformat;
            if (format == null)
            {
                return;
            }
            new EditUserFormatsDialog(format) { Owner = this }.ShowDialog();
            if (OutputFormatsComboBox.SelectedItem == null)
            {
                if (OutputFormatsComboBox.Items.Count == 0)
                {
                    _myApp.State.DataSettings.SetOutputFormatByID(OutputFormatsHelper.IDForStandardOutputFormat);
                }
                else
                {
                    OutputFormatsComboBox.SelectedIndex = 0;
                }
            }
        }

        /// <summary>
        /// Creates a custom format from the initial parameters, but adds it only when the name
        /// dialog returns true with a name that is not blank after trimming. The new format is then
        /// selected and opened in the editor.
        /// </summary>
        private void OutputFormatsNewClick(object sender, RoutedEventArgs e)
        {
            var newOutputFormat = new CustomOutputformat();
            newOutputFormat.Initialize(_myApp.State.CustomFormatsInitialParameters);
            var textEntryDialog = new TextEntryDialog("Create new output format".Translate(), "Please enter a name for the new output format:".Translate()) { Owner = this };
            var result = textEntryDialog.ShowDialog();
            if (result == true && textEntryDialog.Entry.Trim() != "")
            {
                newOutputFormat.Name = textEntryDialog.Entry.Trim();
                _myApp.State.CustomFormats.Add(newOutputFormat);
                outputFormat_5.IsChecked = true;
                OutputFormatsComboBox.SelectedItem = newOutputFormat;
                new EditUserFormatsDialog(newOutputFormat) { Owner = this }.ShowDialog();
                //if user pressed cancel in EditUserFormatsDialog, the new  OutputFormat will not have any texts and is of no use
                if (OutputFormatsComboBox.SelectedItem == null) { OutputFormatsComboBox.SelectedIndex = 0; }
                // With no custom formats left, the output format returns to the standard one.
                if (OutputFormatsComboBox.Items.Count == 0) { _myApp.State.DataSettings.SetOutputFormatByID(OutputFormatsHelper.IDForStandardOutputFormat); }

            }
        }

        /// <summary>
        /// Selecting a custom format also checks the custom-format radio and writes the format's
        /// name to the settings. The name is saved even when persistOutputFormat is off, while
        /// OutputFormatSelectionChanged saves only when it is on.
        /// </summary>
        private void CustomFormatSelectionChangend(object sender, SelectionChangedEventArgs e)
        {
            CustomOutputformat format = OutputFormatsComboBox.SelectedItem as CustomOutputformat;
            if (format == null)
            {
                return;
            }
            outputFormat_5.IsChecked = true;
            _myApp.State.DataSettings.customOutputformat = format;
            Settings.Default.customOutputFormatName = format.Name;
            Settings.Default.Save();
        }

        /// <summary>
        /// The popup's closing is handled in FilterPopupClosed, which re-applies the filter.
        /// </summary>
        private void OpenFilterPopupClick(object sender, RoutedEventArgs e)
        {
            FilterPopup.IsOpen = true;
        }

        private void ToggleLocationIsFavorite(object sender, RoutedEventArgs e)
        {
            var loc = (Location)((FrameworkElement)sender).DataContext;
            if (loc == null)
            {
                return;
            }
            _myApp.State.ToggleIsFavorite(loc);
        }

        /// <summary>
        /// An empty selection leaves the previously drawn results on screen.
        /// </summary>
        private void OutputSelectionChanged(object sender, SelectionChangedEventArgs e)
        {
            Location l = ((ListBox)sender).SelectedItem as Location;
            if (l == null)
            {
                return;
            }
            ShowResults(l);
        }

        /// <summary>
        /// Backs up the favorites file before anything is removed. Each favorite's isFavorite flag
        /// is cleared before the list is emptied, because after Clear the locations can no longer
        /// be reached through Favorites.
        /// </summary>
        private void ClearFavoritesClick(object sender, RoutedEventArgs e)
        {
            MessageBoxResult messageBoxResult = CustomMessageBox.ShowOKCancel("Do you want to permanently empty your list of favorite locations?".Translate(), "Clear favorite locations".Translate(),
                "Clear Favorites".Translate(), "Cancel".Translate(),
                MessageBoxImage.Exclamation);
            if (messageBoxResult == MessageBoxResult.OK)
            {
                Directories.Backup(_myApp.State.FavoritesFileName);
                foreach (Location favorite in _myApp.State.Favorites)
                {
                    favorite.isFavorite = false;
                }
                _myApp.State.Favorites.Clear();
            }
        }

        private void ClearUserDefinedLocationsClick(object sender, RoutedEventArgs e)
        {
            MessageBoxResult messageBoxResult = CustomMessageBox.ShowOKCancel("Do you want to permanently empty your list of user defined locations?".Translate(), "Clear user defined locations".Translate(),
                "Delete".Translate(), "Cancel".Translate(),
                MessageBoxImage.Exclamation);
            if (messageBoxResult == MessageBoxResult.OK)
            {
                // The backup is made before the in-memory list is emptied.
                Directories.Backup(_myApp.State.CustomLocationsFileName);
                _myApp.State.CustomLocations.Clear();
            }
        }

        private void ClearFiltersClick(object sender, RoutedEventArgs e)
        {
            // The "Clear" handlers check every filter box and the "Full" handlers uncheck them.
            checkChildrensCheckboxes(filtersByType, true);
            checkChildrensCheckboxes(filtersByLocation, true);
        }

        private void FullFiltersClick(object sender, RoutedEventArgs e)
        {
            checkChildrensCheckboxes(filtersByType, false);
            checkChildrensCheckboxes(filtersByLocation, false);
        }

        private void ClearTypeFiltersClick(object sender, RoutedEventArgs e)
        {
            checkChildrensCheckboxes(filtersByType, true);
        }

        private void FullTypeFiltersClick(object sender, RoutedEventArgs e)
        {
            checkChildrensCheckboxes(filtersByType, false);
        }

        private void ClearRegionFiltersClick(object sender, RoutedEventArgs e)
        {
            checkChildrensCheckboxes(filtersByLocation, true);
        }

        private void FullRegionFiltersClick(object sender, RoutedEventArgs e)
        {
            checkChildrensCheckboxes(filtersByLocation, false);
        }

        /// <summary>
        /// Sets IsChecked on the direct CheckBox children of the panel only; checkboxes nested in
        /// child panels are not touched.
        /// </summary>
        private void checkChildrensCheckboxes(Panel node, bool check)
        {
            foreach (var c in node.Children.OfType<CheckBox>())
            {
                c.IsChecked = check;
            }
        }

        private void ToggleAdvancedSettingsClick(object sender, RoutedEventArgs e)
        {
            this.AdvancedSettingsPanel.Visibility = this.AdvancedSettingsPanel.Visibility == Visibility.Collapsed
                ? Visibility.Visible
                : Visibility.Collapsed;
        }

        /// <summary>
        /// Replaces DataSettings with a fresh default object but carries over the output format ID
        /// and the chosen custom format. Because the bindings and the PropertyChanged handler were
        /// attached to the old object, both DataContexts and the subscription are set again on the
        /// new one.
        /// </summary>
        private void ResetDataSettingsClick(object sender, RoutedEventArgs e)
        {
            int outputFormatID = _myApp.State.DataSettings.GetOutputFormatID();
            var customOutputformat = _myApp.State.DataSettings.customOutputformat;
            _myApp.State.DataSettings = new DataSettings();
            _myApp.State.DataSettings.SetOutputFormatByID(outputFormatID);
            _myApp.State.DataSettings.customOutputformat = customOutputformat;
            DataExpander.DataContext = _myApp.State.DataSettings;
            HorizonCorrectionOptions.DataContext = _myApp.State.DataSettings;
            _myApp.State.DataSettings.PropertyChanged += (s, args) => UpdateQuickinfo();
            UpdateQuickinfo();
        }

        private void CreateUserLocationButtonClick(object sender, RoutedEventArgs e)
        {
            // ReallyNewLocation marks the location passed to the information dialog as one that
            // does not exist yet.
            ShowLocationEditDialog(new LocationUserDefined { ReallyNewLocation = true });
        }

        private void ShowLocationEditDialog(Location newLocation)
        {
            new LocationInformation(newLocation)
            {
                Owner = this
            }.ShowDialog();
            // After the dialog, the user-defined tab is selected so a newly created location can
            // be seen there.
            UserdefinedTabItem.IsSelected = true;
        }

        private void ShowLocationInformation(object sender, RoutedEventArgs e)
        {
            Location l = (Location)((FrameworkElement)sender).DataContext;
            new LocationInformation(l)
            {
                Owner = this
            }.ShowDialog();
        }

        private void ClearSearchClick(object sender, RoutedEventArgs e)
        {
            SearchBox.Text = "";
            SearchBox.Focus();
        }

        private void ClearSearchUserDefinedClick(object sender, RoutedEventArgs e)
        {
            SearchUserDefinedBox.Text = "";
            SearchUserDefinedBox.Focus();
        }

        /// <summary>
        /// Scrolls the filtered list back to the top after each edit of the search text. It does
        /// nothing when the list is empty or has no ScrollViewer in its visual tree.
        /// </summary>
        private void SearchBoxChanged(object sender, TextChangedEventArgs e)
        {
            if (LocationsListBox.Items.Count <= 0)
            {
                return;
            }
            ScrollViewer sv = LocationsListBox.FindVisualChild<ScrollViewer>();
            if (sv == null)
            {
                return;
            }
            sv.ScrollToTop();
        }

        private void SearchUserDefinedBoxChanged(object sender, TextChangedEventArgs e)
        {
            if (UserDefinedLocations.Items.Count <= 0)
            {
                return;
            }
            ScrollViewer sv = UserDefinedLocations.FindVisualChild<ScrollViewer>();
            if (sv == null)
            {
                return;
            }
            sv.ScrollToTop();
        }

        /// <summary>
        /// Couples the temperature model to the clear-sky radiation option: unchecking selects the
        /// standard model, and checking selects clear sky.
        /// </summary>
        private void RadiationModelClearSkyUnchecked(object sender, RoutedEventArgs e)
        {
            _myApp.State.DataSettings.temperatureModel = TemperatureModels.Standard;
        }

        private void RadiationModelClearSkyChecked(object sender, RoutedEventArgs e)
        {
            _myApp.State.DataSettings.temperatureModel = TemperatureModels.Clearsky;
        }

        /// <summary>
        /// The checked radio's Name, such as "outputFormat_5", is stored as
        /// DataSettings.outputFormat, and GetOutputFormatID derives the numeric ID from it.
        /// Choosing the custom-format radio while no custom format is selected picks the first one,
        /// if any exists.
        /// </summary>
        private void OutputFormatSelectionChanged(object sender, RoutedEventArgs e)
        {
            _myApp.State.DataSettings.outputFormat = ((FrameworkElement)sender).Name;
            int outputFormatID = _myApp.State.DataSettings.GetOutputFormatID();
            SystemOutputFormat format = OutputFormatsHelper.GetOutputFormatByID(outputFormatID);
            if (outputFormatID == OutputFormatsHelper.IDForCustomOutputFormats && OutputFormatsComboBox.Items.Count > 0 && !(OutputFormatsComboBox.SelectedItem is CustomOutputformat))
            {
                OutputFormatsComboBox.SelectedIndex = 0;
            }

            if (!Settings.Default.persistOutputFormat)
            {
                // Returning here also skips the radiation-model reset at the end of this method.
                return;
            }

            Settings.Default.outputFormatID = outputFormatID;
            if (outputFormatID == OutputFormatsHelper.IDForCustomOutputFormats)
            {
                CustomOutputformat customformat = OutputFormatsComboBox.SelectedItem as CustomOutputformat;
                if (customformat != null)
                {
                    Settings.Default.customOutputFormatName = customformat.Name;
                }
            }
            Settings.Default.Save();

            // A format without minute output cannot stay combined with a radiation model that
            // supports minute output, so the model returns to Standard.
            if (!format.HasMinutesOutput && _myApp.State.DataSettings.CurrentlySelectedRadiationModelSupportsMinuteOutput())
            {
                _myApp.State.DataSettings.radiationModel = RadiationModels.Standard;
            }
        }

        /// <summary>
        /// Returns the selected location of the modifications list, selecting the first entry when
        /// there is no selection. It returns null only when the list is empty.
        /// </summary>
        private Location GetCurrentSingleLocationFromModificationsLocationsListBox()
        {
            Location currentLocation = ModificationsLocationsListBox.SelectedItem as Location;
            if (currentLocation == null && ModificationsLocationsListBox.Items.Count > 0)
            {
                ModificationsLocationsListBox.SelectedIndex = 0;
                currentLocation = ModificationsLocationsListBox.SelectedItem as Location;
            }
            return currentLocation;
        }

        /// <summary>
        /// Opens the horizon editor for the current modification location and stores it as _hori.
        /// _loc is replaced only when there is none yet or its coordinates differ. The custom
        /// horizon radio is checked afterwards, whatever the dialog returned.
        /// </summary>
        private void HorizonEditClick(object sender, RoutedEventArgs e)
        {
            var horicatcher = new Horicatcher(GetCurrentSingleLocationFromModificationsLocationsListBox())
            { Owner = this };
            if (_loc == null || !GetCurrentSingleLocationFromModificationsLocationsListBox().Coordinates.Equals(_loc.Coordinates))
            {
                _loc = GetCurrentSingleLocationFromModificationsLocationsListBox();
            }
            _hori = horicatcher;
            horicatcher.ShowDialog();
            HorizonCustom.IsChecked = true;
        }

        private void TurbidityEditClick(object sender, RoutedEventArgs e)
        {
            Location loc = GetCurrentSingleLocationFromModificationsLocationsListBox();
            if (loc == null)
            {
                return;
            }
            new Turbidity(loc)
            {
                Owner = this
            }.ShowDialog();
        }

        /// <summary>
        /// After the hourly import dialog closes, the data source follows the location's import
        /// file: imported data when a path is set, the built-in source when it is blank.
        /// </summary>
        private void HourlyValuesImportClick(object sender, RoutedEventArgs e)
        {
            Location loc = GetCurrentSingleLocationFromModificationsLocationsListBox();
            if (loc == null)
            {
                return;
            }
            new HourlyValues(loc)
            {
                Owner = this
            }.ShowDialog();
            _myApp.State.DataSettings.DataSource = string.IsNullOrWhiteSpace(loc.Data.ImportDataFile) ? DataSource.Meteonorm : DataSource.ImportedData;
        }

        private void MonthlyValuesImportClick(object sender, RoutedEventArgs e)
        {
            Location loc = GetCurrentSingleLocationFromModificationsLocationsListBox();
            if (loc == null)
            {
                return;
            }
            MonthlyValues mv = new MonthlyValues(loc)
            {
                Owner = this
            };
            mv.ShowDialog();
            // The data source switches only when the dialog returned true; cancelling leaves it
            // unchanged.
            if (mv.DialogResult == true)
            {
                _myApp.State.DataSettings.DataSource = DataSource.ImportedData;
            }
        }

        /// <summary>
        /// Saves the results of all calculated selected locations with one file name pattern.
        /// Cancelling the dialog or choosing no time format aborts, and the license check runs only
        /// after the dialog has returned.
        /// </summary>
        private void SaveAllStationsClick(object sender, RoutedEventArgs e)
        {
            var sdd = new SaveDataDialog(_myApp.State.DataSettings.GetOutputFormat(_myApp.State.SystemOutputFormats))
            {
                Owner = this
            };
            if (sdd.ShowDialog() != true || sdd.Choice == OutputDataTimeFormatCodes.None)
            {
                return;
            }

            // Every location needs its own file name, so a pattern without the location token gets
            // the token prepended and loses its directory part. For example, a chosen path ending
            // in data.csv becomes the token, a dash and data.csv.
            if (!sdd.Filename.Contains(SaveDataDialog.LocationNameToken))
            {
                sdd.Filename = $"{SaveDataDialog.LocationNameToken}-{Path.GetFileName(sdd.Filename)}";
            }

            if (!_myApp.LicenseManager.IsAllowedToSaveOutputData())
            {
                WPFCustomMessageBox.CustomMessageBox.Show(
                            "You are running in demo mode. Please register Meteonorm 7 in order to save output data.".Translate(),
                            "Demo mode".Translate(),
                            MessageBoxButton.OK,
                            MessageBoxImage.Asterisk);
                return;
            }

            // One worker gets one DoWork handler per calculated location. The handlers run one
            // after another on the worker thread, in the order they were added; locations without
            // results are skipped.
            var worker = new BackgroundWorker { WorkerSupportsCancellation = false };
            foreach (Location loc in _myApp.State.SelectedLocations)
            {
                // Per-iteration locals captured by the DoWork lambdas, so each handler keeps its
                // own location and file name.
                Location myLocation = loc;
                if (myLocation.Data.IsCalculated)
                {
                    // Replaces the tokens with the location's SaneName and the azimuth and
                    // inclination of its calculation settings; ToString formats them with the
                    // current culture.
                    string myFilename = sdd.Filename.Replace(SaveDataDialog.LocationNameToken, loc.SaneName);
                    myFilename = myFilename.Replace(SaveDataDialog.AzimuthToken, loc.CalculationResult.CalculationSettings.Azimuth.ToString());
                    myFilename = myFilename.Replace(SaveDataDialog.InclinationToken, loc.CalculationResult.CalculationSettings.Inclination.ToString());
                    // The TenYears model recalculates and saves through CalculateAndSaveTenTimes,
                    // telling it whether more than one location is selected. Every other model
                    // saves the existing result.
                    switch (_myApp.State.DataSettings.radiationModel)
                    {
                        case RadiationModels.Standard:
                        default:
                            worker.DoWork += (o, args) => Dlllayer.SaveOutput(myLocation, sdd.Choice, myFilename);
                            break;
                        case RadiationModels.TenYears:
                            worker.DoWork += (o, args) =>
                                                Dlllayer.CalculateAndSaveTenTimes(sdd.Choice, myFilename,
                                                    myLocation, _myApp.State.DataSettings,
                                                    _myApp.State.SelectedLocations.Count > 1,
                                                    _myApp.State.CustomFormatsParameters,
                                                    _myApp.State.AeronetStations);
                            break;
                    }
                }
            }
            // The wait dialog is modal and receives the worker with all handlers attached.
            new PleaseWait(worker, "Saving...".Translate()) { Owner = this }.ShowDialog();
        }


        /// <summary>
        /// Opens a non-modal preview window first and fills it with the report afterwards. For a
        /// location with a horizon type, the cached horizon window is reused when _loc is this
        /// location; otherwise a hidden one is built and becomes the new _hori, while _loc keeps
        /// its value.
        /// </summary>
        private void PreviewLocationClick(object sender, RoutedEventArgs e)
        {
            var l = (Location)((FrameworkElement)sender).DataContext;
            if (l == null || !l.Data.IsCalculated)
            {
                return;
            }
            PreviewViewer pv = new PreviewViewer(l)
            {
                Title = string.Format("Preview for {0}".Translate(), l.name)
            };
            pv.Show();
            DLLResult result = l.CalculationResult;
            Horicatcher h = null;
            if (l.Data.HorizonType != HorizonType.None)
            {
                if (_hori != null && _loc == l)
                {
                    h = _hori;
                }
                else
                {
                    h = GetHoricatcher(true, l);
                    _hori = h;
                }
            }

            // With saveHorizonFile enabled, a user horizon is written to a temporary file once.
            // The stored path is then non-null, so later previews skip this step.
            if (Settings.Default.saveHorizonFile)
            {
                //Save imported horizon file, if any
                if (l.Data.HasUserHorizon && l.Data.UnmodifiedLoadedHorizonFile == null)
                {
                    l.Data.UnmodifiedLoadedHorizonFile = HorizonImporter.SaveToDiskTemporary(l.Data.FinalHorizonClean);
                }
            }

            // The report receives the demo-mode flag, the result information and the horizon
            // window, which is null when the location has no horizon type.
            pv.OriginalDocument = ReportGenerator.GenerateDefaultReport(l, result.MonTempPrn, pv,
                _myApp.LicenseManager.IsInDemoMode(), DllHelper.GetResultInformations(result), h);
            pv.documentViewer.Document = pv.OriginalDocument.FixedDocumentSequence;

        }

        /// <summary>
        /// Creates a borderless horizon window for the location, hides it and its editor, then
        /// calls Show and Close right away so the window goes through its loading without being
        /// seen. The caller uses the closed instance.
        /// </summary>
        public Horicatcher GetHoricatcher(bool isCustomHorizon, Location location)
        {
            Horicatcher hori = new Horicatcher(location)
            {
                Owner = this,
                Visibility = Visibility.Hidden
            };
            hori.HorizonEditor.Visibility = Visibility.Hidden;
            hori.WindowStyle = WindowStyle.None;
            hori.Show();
            hori.Close();
            return hori;
        }

        /// <summary>
        /// Saves one calculated location with the file name exactly as chosen, without token
        /// replacement. The license check is made for this location.
        /// </summary>
        private void SaveLocationClick(object sender, RoutedEventArgs e)
        {
            var location = (Location)((FrameworkElement)sender).DataContext;
            if (location == null || !location.Data.IsCalculated)
            {
                return;
            }

            var saveDataDialog = new SaveDataDialog(_myApp.State.DataSettings.GetOutputFormat(_myApp.State.SystemOutputFormats), location)
            {
                Owner = this
            };
            if (saveDataDialog.ShowDialog() != true || saveDataDialog.Choice == OutputDataTimeFormatCodes.None)
            {
                return;
            }

            if (!_myApp.LicenseManager.IsAllowedToSaveOutputDataForLocation(location))
            {
                WPFCustomMessageBox.CustomMessageBox.Show(
                            "You are running in demo mode. Please register Meteonorm 7 in order to save output data.".Translate(),
                            "Demo mode".Translate(),
                            MessageBoxButton.OK,
                            MessageBoxImage.Asterisk);
                return;
            }

            // Same model switch as SaveAllStationsClick, with one DoWork handler for this single
            // location.
            var worker = new BackgroundWorker { WorkerSupportsCancellation = false };
            switch (_myApp.State.DataSettings.radiationModel)
            {
                case RadiationModels.Standard:
                default:
                    worker.DoWork += (o, args) => Dlllayer.SaveOutput(location, saveDataDialog.Choice, saveDataDialog.Filename);
                    break;
                case RadiationModels.TenYears:
                    worker.DoWork += (o, args) =>
                                     Dlllayer.CalculateAndSaveTenTimes(saveDataDialog.Choice, saveDataDialog.Filename,
                                                                       location, _myApp.State.DataSettings,
                                                                       _myApp.State.SelectedLocations.Count > 1,
                                                                       _myApp.State.CustomFormatsParameters,
                   _myApp.State.AeronetStations);
                    break;
            }
            new PleaseWait(worker, "Saving...".Translate()) { Owner = this }.ShowDialog();
        }

        /// <summary>
        /// A double click, or a press of the middle button, adds the location.
        /// </summary>
        private void LocationClick(object sender, MouseButtonEventArgs e)
        {
            if (e.ClickCount >= 2 || (e.ChangedButton == MouseButton.Middle && e.ButtonState == MouseButtonState.Pressed))
            {
                AddLocationToSelected(sender, e);
            }
        }

        /// <summary>
        /// A double click, or a press of the middle button, removes the location from the
        /// selection.
        /// </summary>
        private void SelectedLocationClick(object sender, MouseButtonEventArgs e)
        {
            if (e.ClickCount >= 2 || (e.ChangedButton == MouseButton.Middle && e.ButtonState == MouseButtonState.Pressed))
            {
                RemoveLocationFromSelected(sender, e);
            }
        }

        /// <summary>
        /// The chart to save arrives through the menu item's CommandParameter, and the suggested
        /// file name is the chart's Name plus ".png".
        /// </summary>
        private void SaveChartImageClick(object sender, RoutedEventArgs e)
        {
            var menuItem = sender as MenuItem;
            if (menuItem != null)
            {
                var chart = menuItem.CommandParameter as C1.WPF.C1Chart.C1Chart;
                if (chart != null)
                {
                    var saveFileDialog = new SaveFileDialog
                    {
                        Filter = "PNG image|*.png".Translate(),
                        Title = "Save graph image".Translate(),
                        DefaultExt = ".png",
                        CheckPathExists = true,
                        InitialDirectory = Settings.Default.defaultOutputDirectory,
                        FileName = chart.Name + ".png"
                    };
                    if (saveFileDialog.ShowDialog() == true)
                    {
                        SaveChartImage(saveFileDialog.FileName, chart);
                    }
                }
            }
        }

        /// <summary>
        /// Renders the chart to a 96 DPI bitmap that is 5 pixels taller than the chart. The size is
        /// truncated to whole pixels, so a 400.7 × 300.2 chart gives 400 × 305. A rectangle
        /// covering the whole bitmap is drawn first, then the chart over it.
        /// </summary>
        private void SaveChartImage(string filename, C1.WPF.C1Chart.C1Chart chart)
        {
            RenderTargetBitmap rtb = new RenderTargetBitmap((int)chart.ActualWidth, (int)chart.ActualHeight + 5, 96d, 96d, System.Windows.Media.PixelFormats.Default);
            DrawingVisual dv = new DrawingVisual();
            using (DrawingContext dc = dv.RenderOpen())
            {
                VisualBrush vb = new VisualBrush();
                dc.DrawRectangle(vb, null, new Rect(new Point(), new Size(rtb.Width, rtb.Height)));
            }

            rtb.Render(dv);
            rtb.Render(chart);

            PngBitmapEncoder png = new PngBitmapEncoder();
            png.Frames.Add(BitmapFrame.Create(rtb));
            // FileMode.Create overwrites an existing file of the same name.
            System.IO.FileStream fs = new System.IO.FileStream(filename, System.IO.FileMode.Create);
            png.Save(fs);
            fs.Close();
        }

        /// <summary>
        /// Builds the same bitmap as SaveChartImage and puts it on the clipboard instead of in a
        /// file.
        /// </summary>
        private void CopyChartImageClick(object sender, RoutedEventArgs e)
        {
            var menuItem = sender as MenuItem;
            if (menuItem == null) return;
            var chart = menuItem.CommandParameter as C1Chart;
            if (chart == null) return;
            RenderTargetBitmap rtb = new RenderTargetBitmap((int)chart.ActualWidth, (int)chart.ActualHeight + 5, 96d, 96d, System.Windows.Media.PixelFormats.Default);
            DrawingVisual dv = new DrawingVisual();
            using (DrawingContext dc = dv.RenderOpen())
            {
                VisualBrush vb = new VisualBrush();
                dc.DrawRectangle(vb, null, new Rect(new Point(), new Size(rtb.Width, rtb.Height)));
            }

            rtb.Render(dv);
            rtb.Render(chart);

            // Clipboard.SetImage can throw while another process holds the clipboard, so the copy
            // is tried up to 10 times. Each failure is logged, the loop stops at the first
            // success, and after 10 failures it gives up without a message.
            for (int i = 0; i < 10; i++)
            {
                try
                {
                    Clipboard.SetImage(rtb);
                }
                catch (Exception ex)
                {
                    Logger.Exception(ex);
                    continue;
                }
                break;
            }
        }

        /// <summary>
        /// Enables the minute-output radios only while the radiation model supports minute output,
        /// and keeps the format consistent with it. A supporting model moves a format without
        /// minute output to the minute format, and a model without support moves a minute format
        /// back to the standard one.
        /// </summary>
        private void MinuteModelCheckChange(object sender, RoutedEventArgs e)
        {
            bool radioEnabled = _myApp.State.DataSettings.CurrentlySelectedRadiationModelSupportsMinuteOutput();

            foreach (RadioButton rb in _minutesOutputFormatRadios)
            {
                rb.IsEnabled = radioEnabled;
            }

            SystemOutputFormat currentlyUsedOutputFormat =
                OutputFormatsHelper.GetOutputFormatByID(_myApp.State.DataSettings.GetOutputFormatID());

            if (radioEnabled)
            {
                if (!currentlyUsedOutputFormat.HasMinutesOutput)
                {
                    _myApp.State.DataSettings.SetOutputFormatByID(OutputFormatsHelper.IDForMinuteOutputFormat);
                }
            }
            else
            {
                if (currentlyUsedOutputFormat.HasMinutesOutput)
                {
                    _myApp.State.DataSettings.SetOutputFormatByID(OutputFormatsHelper.IDForStandardOutputFormat);
                }
            }
        }

        /// <summary>
        /// While calculating, the modifications step is refused like any other expander. Otherwise
        /// the first location is selected if there is no selection, which binds its data through
        /// ModificationSelectionChanged.
        /// </summary>
        private void ModificationExpanded(object sender, RoutedEventArgs e)
        {
            if (_myApp.State.Queue.IsCalculating())
            {
                ExpanderExpanded(sender, e);
                return;
            }
            if (ModificationsLocationsListBox.Items.Count > 0 && ModificationsLocationsListBox.SelectedIndex == -1)
            {
                ModificationsLocationsListBox.SelectedIndex = 0;
            }
        }

        /// <summary>
        /// Rebinds the location-specific panel to the newly selected location's data. No selection,
        /// or a location without data, leaves the binding unchanged.
        /// </summary>
        private void ModificationSelectionChanged(object sender, SelectionChangedEventArgs e)
        {
            if (ModificationsLocationsListBox.SelectedIndex == -1)
            {
                return;
            }
            Location l = ModificationsLocationsListBox.SelectedItem as Location;
            if (l == null || l.Data == null)
            {
                return;
            }
            ModificationLocationSpecifics.DataContext = l.Data;
        }

        private void OutputDataRowLoading(object sender, DataGridRowEventArgs e)
        {
            // Each row's header is a translated month or year label derived from its index.
            e.Row.Header = Time.MonthOrYearFromRowIndex(e.Row.GetIndex()).Translate();
        }

        /// <summary>
        /// Imports a custom format definition file. A null result from the importer is reported as
        /// an invalid file; a valid format is appended to CustomFormats.
        /// </summary>
        private void ImportCustomOutputFormat(object sender, RoutedEventArgs e)
        {
            OpenFileDialog ofd = new OpenFileDialog
            {
                FileName = "",
                DefaultExt = ".muf",
                Filter = "Custom format definition|*.muf".Translate(),
                CheckPathExists = true,
                CheckFileExists = true
            };

            if (ofd.ShowDialog() == true)
            {
                var format = CustomFormatsImporter.ImportFormatFileFromDisk(ofd.FileName);
                if (format == null)
                {
                    WPFCustomMessageBox.CustomMessageBox.Show(string.Format("Import of '{0}' failed: This is not a valid custom format definition file.".Translate(), ofd.FileName),
                        "Import failed".Translate(), MessageBoxButton.OK, MessageBoxImage.Hand);
                    return;
                }
                _myApp.State.CustomFormats.Add(format);
            }
        }

        private void ShowTheoryHandbookClick(object sender, RoutedEventArgs e)
        {
            // Resource paths are resolved through Directories.Resource and opened with the
            // application associated with the file type.
            Files.OpenFileInExternalApplication(Directories.Resource("Docs\\mn73_theory.pdf"));
        }

        private void ShowSoftwareHandbookClick(object sender, RoutedEventArgs e)
        {
            Files.OpenFileInExternalApplication(Directories.Resource("Docs\\mn73_software.pdf"));
        }

        private void ShowExampleFilesClick(object sender, RoutedEventArgs e)
        {
            Files.OpenFileInExternalApplication(Directories.Resource("Examples\\"));
        }

        private void ShowExceptionsLog(object sender, RoutedEventArgs e)
        {
            // When the log file is missing, a FileNotFoundException is handed to Logger.Exception
            // before the file is opened in Notepad.
            string logfile = Path.Combine(Directories.UserDirectory, "exceptions.log");
            //If the file does not exist, Notepad will create one.
            if (!File.Exists(logfile))
            {
                Logger.Exception(new FileNotFoundException("Exception log did not yet exist."));
            }

            Files.OpenFileInNotepad(logfile);
        }

        private void ProgressBarValueChanged(object sender, RoutedPropertyChangedEventArgs<double> e)
        {
            var progressBar = sender as ProgressBar;
            if (progressBar != null)
            {
                //somehow the bar does not disappear completely if the value is == Maximum,
                //anyway it's only used as a fancy indicator for "downloading" or "precalculating".
                progressBar.Visibility = Math.Abs(progressBar.Value - progressBar.Maximum) < 0.1 ? Visibility.Hidden : Visibility.Visible;
            }
        }

        /// <summary>
        /// Confirmation is asked only when some selected location has imported data attached.
        /// Cancel switches the source back to imported data and marks the event handled; OK keeps
        /// DataSource.Meteonorm.
        /// </summary>
        private void DataSourceImportUnchecked(object sender, RoutedEventArgs e)
        {
            if (_myApp.State.SelectedLocations.Any(l => l.Data.HasImportedDataAttached))
            {
                var messageBoxResult = WPFCustomMessageBox.CustomMessageBox.ShowOKCancel("Are you sure you want to ignore the imported data for these locations and exclusively use the data provided by Meteonorm 7?".Translate(), "Ignore imported data".Translate(),
                    "Use Meteonorm 7 data".Translate(), "Use imported data".Translate(), MessageBoxImage.Question);
                if (messageBoxResult == MessageBoxResult.Cancel)
                {
                    _myApp.State.DataSettings.DataSource = DataSource.ImportedData;
                    e.Handled = true;
                    return;
                }
                _myApp.State.DataSettings.DataSource = DataSource.Meteonorm;
            }
        }

        /// <summary>
        /// Selecting the future period moves both the radiation and the temperature period to
        /// Future.
        /// </summary>
        private void FuturePeriodSelected(object sender, RoutedEventArgs e)
        {
            _myApp.State.DataSettings.radiationTimeperiod = GlobalRadiationTimeperiods.Future;
            _myApp.State.DataSettings.temperatureTimeperiod = TemperatureTimeperiods.Future;
        }

        /// <summary>
        /// Deselecting resets only those periods still set to Future, to Period2000 for radiation
        /// and Period2005 for temperature.
        /// </summary>
        private void FuturePeriodDeselected(object sender, RoutedEventArgs e)
        {
            if (_myApp.State.DataSettings.radiationTimeperiod == GlobalRadiationTimeperiods.Future)
            {
                _myApp.State.DataSettings.radiationTimeperiod = GlobalRadiationTimeperiods.Period2000;
            }
            if (_myApp.State.DataSettings.temperatureTimeperiod == TemperatureTimeperiods.Future)
            {
                _myApp.State.DataSettings.temperatureTimeperiod = TemperatureTimeperiods.Period2005;
            }
        }

        /// <summary>
        /// A2, B1 and the two urban heat scenarios allow choosing the future period. A1B fixes it
        /// to Period2020 and locks the combo box, and None just locks it; any other value leaves
        /// the combo box as it is.
        /// </summary>
        private void FutureScenarioChanged(object sender, RoutedEventArgs e)
        {
            switch (_myApp.State.DataSettings.futureScenario)
            {
                case FutureScenarios.A2:
                case FutureScenarios.B1:
                case FutureScenarios.ClimateFitCityRCP45:
                case FutureScenarios.ClimateFitCityRCP85:
                    this.futureTimePeriod.IsEnabled = true;
                    break;
                case FutureScenarios.A1B:
                    _myApp.State.DataSettings.futurePeriod = FuturePeriods.Period2020;
                    this.futureTimePeriod.IsEnabled = false;
                    break;
                case FutureScenarios.None:
                    this.futureTimePeriod.IsEnabled = false;
                    break;
                default:
                    break;
            }
        }

        private void FilterPopupClosed(object sender, System.EventArgs e)
        {
            // Refreshes the filter icon from its binding source and re-runs the list filter. The
            // view does not re-evaluate its predicate by itself when LocationFilter changes.
            var be = this.FilterIcon.GetBindingExpression(Image.SourceProperty);

            if (be != null)
                be.UpdateTarget();
            CollectionViewSource.GetDefaultView(LocationsListBox.ItemsSource).Refresh();
        }

        /// <summary>
        /// Imports user-defined locations from an XML, CSV or MDB file. The message reports both
        /// the number read from the file and the number AddLocationsToCustomLocations actually
        /// added; any exception is logged and shown with the file name.
        /// </summary>
        private void ImportUserDefinedLocationsClick(object sender, RoutedEventArgs e)
        {
            OpenFileDialog ofd = new OpenFileDialog
            {
                FileName = "",
                DefaultExt = ".xml",
                Filter = "Locationfiles|*.xml;*.csv;*.mdb".Translate(),
                CheckPathExists = true,
                CheckFileExists = true
            };

            if (ofd.ShowDialog() != true)
            {
                return;
            }

            try
            {
                ObservableCollection<LocationUserDefined> importedLocations = CustomLocationImporter.ImportLocationsFromFile(ofd.FileName);
                var importedLocationsAdded = _myApp.State.AddLocationsToCustomLocations(importedLocations);
                UserdefinedTabItem.IsSelected = true;
                WPFCustomMessageBox.CustomMessageBox.Show(string.Format("{0} valid locations imported.".Translate() + Environment.NewLine + Environment.NewLine + "{1} new locations added.".Translate(), importedLocations.Count, importedLocationsAdded),
                    "User defined locations import".Translate(), MessageBoxButton.OK, MessageBoxImage.Asterisk);
            }
            catch (Exception ex)
            {
                Logger.Exception(ex);
                WPFCustomMessageBox.CustomMessageBox.Show(string.Format("There was a problem reading the file '{0}':\n\n{1}".Translate(), ofd.FileName, ex.Message),
                    "Import failed".Translate(), MessageBoxButton.OK, MessageBoxImage.Exclamation);
            }
        }

        private void ExportUserDefinedLocationsClick(object sender, RoutedEventArgs e)
        {
            SaveFileDialog saveFileDialog = new SaveFileDialog
            {
                Filter = "XML files|*.xml|CSV files|*.csv".Translate(),
                Title = "Export user defined locations".Translate(),
                DefaultExt = ".xml",
                CheckPathExists = true,
                InitialDirectory = Settings.Default.defaultOutputDirectory,
                FileName = "custom.xml"
            };
            if (saveFileDialog.ShowDialog() != true)
            {
                return;
            }
            // The export format follows the chosen file name; both XML and CSV are offered.
            CustomLocationImporter.ExportLocationsToFile(saveFileDialog.FileName, _myApp.State.CustomLocations);
        }

        /// <summary>
        /// Replaces the current selection with the locations of a batch file. A file that also
        /// names an output format switches DataSettings to it and checks the matching radio.
        /// </summary>
        private void ImportLocationsForBatchMode(object sender, RoutedEventArgs e)
        {
            OpenFileDialog ofd = new OpenFileDialog
            {
                FileName = "",
                DefaultExt = ".txt",
                Filter = "Batch mode lists|*.txt;*.csv;*.xml".Translate(),
                CheckPathExists = true,
                CheckFileExists = true
            };

            if (ofd.ShowDialog() != true)
            {
                return;
            }

            try
            {
                int? outputFormat;
                _myApp.State.BatchModeLocations = BatchModeLocationsImporter.ImportLocationsFromBatchFile(ofd.FileName, out outputFormat);
                // The selection is cleared first so that it holds only what
                // AddBatchLocationsToSelected adds.
                _myApp.State.SelectedLocations.Clear();
                var batchLocationsAdded = _myApp.State.AddBatchLocationsToSelected();

                if (outputFormat.HasValue)
                {
                    _myApp.State.DataSettings.SetOutputFormatByID(outputFormat.Value);
                    // The radio name is read back from DataSettings after SetOutputFormatByID, so
                    // it has the same "outputFormat_" form as the dictionary keys.
                    var radioName = _myApp.State.DataSettings.outputFormat;
                    if (_outputFormatRadios.ContainsKey(radioName))
                    {
                        _outputFormatRadios[radioName].IsChecked = true;
                    }
                }

                WPFCustomMessageBox.CustomMessageBox.Show(string.Format("{0} valid locations imported.".Translate() + Environment.NewLine + Environment.NewLine + "{1} new locations added.".Translate(), _myApp.State.BatchModeLocations.Count, batchLocationsAdded),
                    "User defined locations import".Translate(), MessageBoxButton.OK, MessageBoxImage.Asterisk);
            }
            catch (Exception ex)
            {
                Logger.Exception(ex);
                WPFCustomMessageBox.CustomMessageBox.Show(string.Format("There was a problem reading the file '{0}':\n\n{1}".Translate(), ofd.FileName, ex.Message),
                    "Import failed".Translate(), MessageBoxButton.OK, MessageBoxImage.Exclamation);
            }
        }

        private void ShowImportValuesUsedForInterpolation(object sender, RoutedEventArgs e)
        {
            new InterpolationMonthlyValues
            {
                Owner = this
            }.ShowDialog();
        }

        /// <summary>
        /// On a true dialog result, saves the new license, swaps the enabled states of the
        /// registration and revocation menu items, shows a thank-you dialog and restarts the
        /// application.
        /// </summary>
        private void RegistrationClick(object sender, RoutedEventArgs e)
        {
            var registrationDialog = new RegistrationDialog();
            registrationDialog.Owner = this;

            registrationDialog.ShowDialog();

            if (registrationDialog.DialogResult == true)
            {
                _myApp.LicenseManager.SaveLicense(registrationDialog.NewLicense);
                Logger.Information("New registration successfull.");
                RegistrationMenuItem.IsEnabled = false;
                RevokeRegistrationMenuItem.IsEnabled = true;

                new ThankYou(_myApp.LicenseManager.CurrentLicense) { Owner = this }.ShowDialog();

                WPFCustomMessageBox.CustomMessageBox.Show("License updated. Meteonorm 7 will now restart.".Translate(),
                    "Registration complete".Translate(), MessageBoxButton.OK, MessageBoxImage.Asterisk);
                this.Restart();
            }
        }

        /// <summary>
        /// Revocation runs asynchronously after confirmation; its outcome arrives in
        /// RevocationCompleted.
        /// </summary>
        private void RevokeRegistrationClick(object sender, RoutedEventArgs e)
        {
            if (WPFCustomMessageBox.CustomMessageBox.ShowOKCancel(
                    "Are you sure you want to revoke the current license on this computer?".Translate(),
                    "License revocation".Translate(), "Revoke registration".Translate(), "Cancel".Translate(), MessageBoxImage.Hand) == MessageBoxResult.OK)
            {
                Logger.Information("Attempting license revocation.");
                _licensingService.Revoke(_myApp.LicenseManager.CurrentLicense);
            }
        }

        /// <summary>
        /// Only the status LicenseErrorCodes.Revoked counts as success. The stored license is then
        /// cleared with SaveLicense(null) and the application restarts; any other status leaves the
        /// license in place and shows an error.
        /// </summary>
        private void RevocationCompleted(object sender, AsyncCompletedEventArgs e)
        {
            if (_licensingService.LicenseStatus == LicenseErrorCodes.Revoked)
            {
                _myApp.LicenseManager.SaveLicense(null);
                Logger.Information("License revoked");
                WPFCustomMessageBox.CustomMessageBox.Show(
                    "License revoked. Meteonorm 7 will now restart to run in demo mode.".Translate(),
                    "License revocation".Translate(), MessageBoxButton.OK, MessageBoxImage.Asterisk);
                RegistrationMenuItem.IsEnabled = true;
                RevokeRegistrationMenuItem.IsEnabled = false;
                this.Restart();
            }
            else
            {
                Logger.Information("License revocation failed.");
                WPFCustomMessageBox.CustomMessageBox.Show(
                    "There was a problem revoking the license. Please try again or contact our support if the problem persists.".Translate(),
                    "License revocation".Translate(), MessageBoxButton.OK, MessageBoxImage.Exclamation);
            }
        }

        /// <summary>
        /// Opens the subscription information page through the system's default handler for web
        /// addresses.
        /// </summary>
        private void SubscriptionInformationClick(object sender, RoutedEventArgs e)
        {
            System.Diagnostics.Process.Start(new System.Diagnostics.ProcessStartInfo("https://info.example/timeseries-information"));
        }

        /// <summary>
        /// Launches a new process from the application's assembly location before shutting the
        /// current one down.
        /// </summary>
        private void Restart()
        {
            System.Diagnostics.Process.Start(Application.ResourceAssembly.Location);
            Application.Current.Shutdown();
        }

        /// <summary>
        /// Throws an exception every time it runs; nothing in this method catches it.
        /// </summary>
        private void Crash(object sender, RoutedEventArgs e)
        {
            throw new Exception("This happened on purpose...");
        }

        /// <summary>
        /// When the location has no cleaned horizon points, a click is raised on the edit button so
        /// the horizon editor opens through HorizonEditClick.
        /// </summary>
        private void CustomHorizonChecked(object sender, RoutedEventArgs e)
        {
            Location l = GetCurrentSingleLocationFromModificationsLocationsListBox();
            if ((l.Data.FinalHorizonClean == null || l.Data.FinalHorizonClean.Count == 0))
            {
                EditHorizonButton.RaiseEvent(new RoutedEventArgs(Button.ClickEvent));
            }
        }

        private void OpenOutputFolderClick(object sender, RoutedEventArgs e)
        {
            Files.OpenFileInExternalApplication(Directories.OutputDirectory);
        }

        private void ClearCurrentlySelectedLocationsClick(object sender, RoutedEventArgs e)
        {
            // Clearing raises CollectionChanged, so SelectedLocationsCollectionChanged updates the
            // panels, the summary and the horizon cache.
            _myApp.State.SelectedLocations.Clear();
        }
    }
}
