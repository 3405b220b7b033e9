/*
 * Loads an image from a path or URI into a WPF BitmapImage that is fully decoded when EndInit
 * runs.
 */
using System;
using System.Windows.Media.Imaging;

namespace Meteonorm7.Helpers.Imaging
{
    public static class Image
    {
        public static BitmapImage LoadBitmapImage(string url)
        {
            BitmapImage bmi = new BitmapImage();
            bmi.BeginInit();
            bmi.CacheOption = BitmapCacheOption.OnLoad; // needed in order to stop file from getting locked
            // Colour profiles embedded in the file are ignored during decoding, so pixels are used
            // as stored.
            bmi.CreateOptions = bmi.CreateOptions | BitmapCreateOptions.IgnoreColorProfile;
            bmi.UriSource = new Uri(url);
            bmi.EndInit();

            return bmi;
        }
    }
}
