/*
 * A WPF dialog for viewing and editing one location's horizon. The constructor fills a horizon
 * editor control with sun paths for the location's year, the cached topographic and user horizons,
 * and the topographic-enabled flag. On load, a missing topographic horizon is looked up on disk
 * first and then, if licensed, requested from a web service. The user can load, save, clear or
 * replace the user horizon, and can pick or generate a background panorama and adjust its
 * brightness and contrast. On close, the editor's horizons and flag are written back into the
 * location's data, so they are reused the next time the window opens.
 */
using Meteonorm7.Models;
using Meteonorm7.Helpers;
using MeteotestGUI.Translation;
using Microsoft.Win32;
using meteonorm7DllAccess.Calculations.Helpers;
using meteonorm7DllAccess;
using System;
using System.ComponentModel;
using System.Windows;
using System.Net;
using C1.WPF;
using WPFCustomMessageBox;
using Meteonorm7.Models.Importers;
using System.Collections.Generic;
using BriteFen;
using Misc = Meteonorm7.Helpers.Misc;

namespace Meteonorm7.Windows
{
	public partial class Horicatcher : Window
	{
		/// <summary>
		/// The location whose Data object seeds the editor in the constructor and receives the
		/// edited horizons in WindowClosing.
		/// </summary>
		private readonly Location _location;
        private readonly App _myApp;

		public Horicatcher(Location location)
		{
			InitializeComponent();
            _myApp = (App)App.Current;
			DataContext = _location = location;
			Title = string.Format("Horizon for {0}".Translate(), location.name);
			this.ReflectionCheckbox.ToolTip = this.ReflectionLegend.ToolTip = string.Format("Sun path reflections based on the currently set plane orientation. (Azimuth: {0}°, Inclination: {1}°)".Translate(), location.Data.Azimuth, location.Data.Inclination);
			// Edits made inside the editor raise this event, which clears the record of an
			// unmodified loaded horizon file.
			HorizonEditor.UserHasModifiedHorizon += HorizonEditor_userHasModifiedHorizon;

            // Sun paths depend on the year that the data settings choose for this location.
            var year = _myApp.State.DataSettings.GetYear(location);
            var sunPaths = SunPaths.CalculateSunPaths(location, year);
            HorizonEditor.SummerSunPath = sunPaths[SunPaths.SunPath.Summer];
            HorizonEditor.WinterSunPath = sunPaths[SunPaths.SunPath.Winter];
            HorizonEditor.EquinoxSunPath = sunPaths[SunPaths.SunPath.Equinox];
            HorizonEditor.SummerReflectionPath = sunPaths[SunPaths.SunPath.ReflexSummer];
            HorizonEditor.WinterReflectionPath = sunPaths[SunPaths.SunPath.ReflexWinter];
            HorizonEditor.EquinoxReflectionPath = sunPaths[SunPaths.SunPath.ReflexEquinox];
            // A non-null cached topographic horizon makes both fetch methods return at once on
            // load, so no disk lookup or download happens.
            HorizonEditor.TopographicalHorizon = location.Data.TopographicalHorizonCache;
			HorizonEditor.UserHorizon = location.Data.UserHorizonCache;
			HorizonEditor.TopographicalHorizonEnabled = !location.Data.TopographicalHorizonDisabled;
		    // When no user horizon was cached, the editor's own clear routine runs instead of
		    // keeping a null.
		    if (HorizonEditor.UserHorizon == null)
		        HorizonEditor.ClearUserHorizon();
		}

		void HorizonEditor_userHasModifiedHorizon(object sender, EventArgs args)
		{
			_location.Data.UnmodifiedLoadedHorizonFile = null;
		}

		private void WindowLoaded(object sender, RoutedEventArgs e)
		{
			// Disk comes first; the web service fetch returns immediately if the disk lookup
			// produced a horizon, so the network is only a fallback.
			FetchTopographicalHorizonFromDisc();
			if(_myApp.LicenseManager.IsAllowedToUseWebservices())
				FetchTopographicalHorizonFromWebservice();
			else
			{
				CustomMessageBox.Show("Please register Meteonorm 7 for automatical download of topographical horizons.".Translate(),
								 "Demo mode".Translate(),
								 MessageBoxButton.OK,
								 MessageBoxImage.Asterisk);
				this.UseTopographicalHorizonCheckBox.IsChecked = false;
				this.UseTopographicalHorizonCheckBox.IsEnabled = false;
			}
            // The stored value is assigned as is, while SelectBackgroundImage passes a newly
            // chosen file through Directories.GetFileURL first.
            this.HorizonEditor.BackgroundImage = _location.Data.HorizonBackgroundImage;
		}

		private void FetchTopographicalHorizonFromDisc()
		{
			if (HorizonEditor.TopographicalHorizon != null)
				return;
			// A missing altitude is passed as 0.
			var altitude = _location.Coordinates.Altitude == null? 0 : _location.Coordinates.Altitude.Value;
			try
			{
				HorizonEditor.TopographicalHorizon = Utilities.GetHorizon(_location.Coordinates.Latitude, _location.Coordinates.Longitude, altitude,
																		 Directories.DataDirectory, 2);
			}
			catch(Exception e)
			{
				HorizonEditor.TopographicalHorizon = null;
				Misc.Logger.Exception(e);
			}
			// Redraw only matters when the topographic horizon is shown.
			if (HorizonEditor.TopographicalHorizonEnabled)
				HorizonEditor.Redraw();
		}

		private void FetchTopographicalHorizonFromWebservice()
		{
			if (HorizonEditor.TopographicalHorizon != null)
				return;
			// The client is disposed once the modal wait dialog returns.
			using (var client = new WebClient())
			{
				client.Proxy = WebserviceLayer.Proxy();
				//asynchronuous call of data
				client.DownloadStringCompleted += (sender, args) => DataReturnedFromTopographicalWebservice(args);
				new PleaseWait(client, WebserviceLayer.FetchTopographicalHorizonURL(_location))
				{
					ActivityText = { Text = "Downloading topographical horizon...".Translate() },
					Owner = this
				}.ShowDialog();
			}
		}

		private void DataReturnedFromTopographicalWebservice(DownloadStringCompletedEventArgs args)
		{
			// On cancellation, the topographic horizon is switched off and its checkbox disabled,
			// so the user cannot enable a horizon that was never loaded.
			if(args.Cancelled)
			{
				HorizonEditor.TopographicalHorizonEnabled = false;
				UseTopographicalHorizonCheckBox.IsEnabled = false;
				return;
			}
			// Download errors are logged and treated like cancellation.
			if(args.Error != null)
			{
				Misc.Logger.Exception(args.Error);
				HorizonEditor.TopographicalHorizonEnabled = false;
				UseTopographicalHorizonCheckBox.IsEnabled = false;
				return;
			}
			// Result is read only after both checks, because reading it on a cancelled or failed
			// download throws.
			HorizonEditor.TopographicalHorizon = WebserviceLayer.ConvertResponseToTopographicalHorizon(args.Result);
			// Unlike the disk path, this redraws whether or not the topographic horizon is
			// enabled.
			HorizonEditor.Redraw();
		}

		private void SelectBackgroundImage(object sender, RoutedEventArgs e)
		{
			var openFileDialog = new OpenFileDialog
			                              	{
			                              		Title = "Select background image".Translate(),
			                              		Filter = "Images|*.jpg;*.png|All Files|*.*".Translate(),
			                              		FileName = _location.Data.HorizonBackgroundImage,
			                              		RestoreDirectory = true,
			                              		CheckPathExists = true,
			                              		CheckFileExists = true,
			                              	};
			if (openFileDialog.ShowDialog() == true)
			{
				// The plain path is kept in the location, and the editor gets the URL form.
				_location.Data.HorizonBackgroundImage = openFileDialog.FileName;
                HorizonEditor.BackgroundImage = null; // Invalidate and force panorama image refetching
				HorizonEditor.BackgroundImage = Directories.GetFileURL(openFileDialog.FileName);
			}
		}

		private void ClearBackgroundImage(object sender, RoutedEventArgs e)
		{
			_location.Data.HorizonBackgroundImage = null;
            HorizonEditor.BackgroundImage = null;
		}
     	
		private void RemoveUserHorizonClick(object sender, RoutedEventArgs e)
		{
            _location.Data.UnmodifiedLoadedHorizonFile = null;
			HorizonEditor.ClearUserHorizon();
		}

		private void SaveHorizonClick(object sender, RoutedEventArgs e)
		{
		    // The default name rounds the coordinates to three decimals with the invariant
		    // culture, so a dot is always the separator. For example, latitude 46.94812 and
		    // longitude 7.44744 give dtmh_46.948_7.447.hor.
		    var saveFileDialog = new SaveFileDialog
		                             {
		                                 Filter = "Horizon file|*.hor|Horizon file (Each degree)|*.hor|Tab-separated values|*.tsv|Tab-separated values (Each degree)|*.tsv".Translate(),
		                                 Title = "Save horizon".Translate(),
		                                 DefaultExt = ".hor",
		                                 CheckPathExists = true,
		                                 RestoreDirectory = true,
		                                 InitialDirectory = Directories.OutputDirectory,
		                                 FileName = string.Format(System.Globalization.CultureInfo.InvariantCulture, "dtmh_{0}_{1}.hor", Math.Round(_location.Coordinates.Latitude, 3), Math.Round(_location.Coordinates.Longitude, 3))
		                             };
			if (saveFileDialog.ShowDialog() != true)
				return;
            // FilterIndex is 1-based (1 .hor, 2 .hor each degree, 3 .tsv, 4 .tsv each degree) and
            // is cast directly to the format enum. Reordering either the filter or the enum
            // therefore changes which format gets written.
            HorizonImporter.SaveToDisk(HorizonEditor.FinalHorizonClean, saveFileDialog.FileName, (HorizonImporter.HorizonFileFormat)(saveFileDialog.FilterIndex));
            // The editor now matches the saved file, so that file becomes the unmodified-file
            // record.
            _location.Data.UnmodifiedLoadedHorizonFile = saveFileDialog.FileName;
		}

        private void LoadHorizonClick(object sender, RoutedEventArgs e)
        {
            var dialog = new OpenFileDialog
                         {
                             CheckPathExists = true,
                             CheckFileExists = true,
                             Filter = "Horizon file|*.hor|Tab-separated values|*.tsv".Translate(),
                             Title = "Open horizon file".Translate(),
                             DefaultExt = ".hor",
                             RestoreDirectory = true,
                             InitialDirectory = Directories.OutputDirectory
                         };
            if (dialog.ShowDialog() != true) return;
            try
            {
				// If LoadFromDisk throws, neither the user horizon nor the file record changes,
				// and the message box shows the exception text.
				HorizonEditor.UserHorizon = HorizonImporter.LoadFromDisk(dialog.FileName);
                _location.Data.UnmodifiedLoadedHorizonFile = dialog.FileName;
                HorizonEditor.Redraw();
            }
            catch (Exception ex)
            {
                CustomMessageBox.Show("The loading of the horizon file failed with the following error message:".Translate() + " " + ex.Message,
                             "Horizon file invalid".Translate(),
                             MessageBoxButton.OK,
                             MessageBoxImage.Exclamation);
            }
        }

		/// <summary>
		/// Accepting only closes the window; WindowClosing stores the edits, so closing the window
		/// any other way keeps them too.
		/// </summary>
		private void AcceptHorizonClick(object sender, RoutedEventArgs e)
		{
			Close();
		}

        private void OpenHoricatcherDewarp(object sender, RoutedEventArgs e)
        {
            // The dewarp dialog is modal. A null PanoramaFile afterwards means no panorama was
            // produced, and nothing changes.
            var horicatcherDewarp = new HoricatcherDewarp(_location) { Owner = this };
            horicatcherDewarp.ShowDialog();
            var panoramaFile = horicatcherDewarp.PanoramaFile;
            if (panoramaFile == null) return;
            // As in SelectBackgroundImage, the image is cleared first to force a refetch, but here
            // the path goes to the editor without URL conversion.
            _location.Data.HorizonBackgroundImage = panoramaFile;
            this.HorizonEditor.BackgroundImage = null; // Invalidate and force panorama image refetching
            this.HorizonEditor.BackgroundImage = panoramaFile;
        }

		private void WindowClosing(object sender, CancelEventArgs e)
		{
			// Writes the editor state back so the next Horicatcher for this location starts from
			// it and skips the fetches when a topographic horizon exists.
			_location.Data.UserHorizonCache = HorizonEditor.UserHorizon;
			_location.Data.TopographicalHorizonCache = HorizonEditor.TopographicalHorizon;
		    _location.Data.FinalHorizonClean = HorizonEditor.FinalHorizonClean;
			_location.Data.TopographicalHorizonDisabled = !HorizonEditor.TopographicalHorizonEnabled;
		}

		private void AddConstantHorizon(object sender, RoutedEventArgs e)
		{
			// The constant horizon is two points at azimuth -179 and 179 with the same altitude.
			// For example, a value of 5 gives a flat line at 5 across the whole range. The
			// topographic checkbox is unchecked first.
			var altitude = ConstantAngleNumerator.Value;
			this.UseTopographicalHorizonCheckBox.IsChecked = false;
			_location.Data.UnmodifiedLoadedHorizonFile = null;
			HorizonEditor.UserHorizon = new List<HorizonPoint>
			                                {
			                                    new HorizonPoint(-179, altitude),
			                                    new HorizonPoint(179, altitude)
			                                };
			HorizonEditor.Redraw();
		}

		/// <summary>
		/// Public counterpart of RemoveUserHorizonClick for callers outside the window; it also
		/// clears the loaded-file record.
		/// </summary>
		public void ClearUserHorizon()
		{
			_location.Data.UnmodifiedLoadedHorizonFile = null;
			HorizonEditor.ClearUserHorizon();
		}

        private void ImageBrightness_ValueChanged(object sender, RoutedPropertyChangedEventArgs<double> e)
        {
            // The slider runs from -1 to 1; the editor takes brightness as -255 to 255
            HorizonEditor.ImageBrightness = (int)(e.NewValue * 255);
            // The editor then applies brightness and contrast together. For example, a slider
            // value of 0.5 gives (int)127.5 = 127, because the cast truncates toward zero.
            HorizonEditor.ChangeImageBrightnessAndContrast();
        }

        private void ImageContrast_ValueChanged(object sender, RoutedPropertyChangedEventArgs<double> e)
        {
            // The slider runs from -1 to 1; the editor takes contrast as -100 to 100 percent
            HorizonEditor.ImageContrast = (int)(e.NewValue * 100);
            // For example, a slider value of -0.333 gives (int)-33.3 = -33, since truncation moves
            // toward zero for negative values too.
            HorizonEditor.ChangeImageBrightnessAndContrast();
        }
    }
}
