using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.IO;
using System.Linq;
using System.Net;
using System.Windows;
using Meteonorm7.Helpers.Misc;
using Meteonorm7.Models;
using meteonorm7DllAccess;
using SelratorGUI.Translation;
using WPFCustomMessageBox;

namespace Meteonorm7.Windows
{
    /// <summary>
    /// Interaction logic for DryDownloadWindow.xaml: downloads the missing design reference year
    /// files to the directory that the calculation reads them from
    /// </summary>
    public partial class DryDownloadWindow
    {
        private IList<LocationDesignReferenceYear> _locationsWithoutFile;

        public DryDownloadWindow(IList<LocationDesignReferenceYear> locationsWithoutFile)
        {
            InitializeComponent();
            DryDirectoryText.Text = Directories.CommonDryDataDirectory;
            DryLocationsList.ItemsSource = _locationsWithoutFile = locationsWithoutFile;
        }

        /// <summary>
        /// Downloads all missing files; the window closes with true once none is missing any more.
        /// </summary>
        private void DownloadClick(object sender, RoutedEventArgs e)
        {
            var toDownload = _locationsWithoutFile;
            var worker = new BackgroundWorker { WorkerSupportsCancellation = false };
            worker.DoWork += (o, args) => DownloadFiles(toDownload);
            new PleaseWait(worker, "Downloading...".Translate()) { Owner = this }.ShowDialog();

            _locationsWithoutFile = DryFileAccess.FilesToDownload(toDownload.Cast<Location>().ToList()).ToList();
            if (!_locationsWithoutFile.Any())
            {
                DialogResult = true;
                return;
            }

            DryLocationsList.ItemsSource = _locationsWithoutFile;
            CustomMessageBox.Show("These files could not be downloaded. Make sure you are online and try again, or place them in the directory shown.".Translate(),
                "Download failed".Translate(), MessageBoxButton.OK, MessageBoxImage.Warning);
        }

        private static void DownloadFiles(IEnumerable<LocationDesignReferenceYear> locations)
        {
            using (var client = new WebClient { Proxy = WebserviceLayer.Proxy() })
            {
                foreach (var location in locations)
                {
                    try
                    {
                        // the address of a design reference year file, as the access library gives it for a missing one
                        var data = client.DownloadData(new TMY3Exception(location.wmo).Url);
                        File.WriteAllBytes(Path.Combine(Directories.CommonDryDataDirectory, location.DryFilename), data);
                    }
                    catch (Exception ex)
                    {
                        Logger.Exception(ex);
                    }
                }
            }
        }
    }
}
