/*
 * Loads and saves favourite locations as XML through LocationsImporter and flags every loaded
 * location as a favourite.
 */
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.IO;

namespace Meteonorm7.Models.Importers
{
    public static class FavoritesImporter
    {
        public static ObservableCollection<Location> ImportFavoritesFromXML(string filename, ObservableCollection<Location> allLocations, ObservableCollection<LocationUserDefined> userDefinedLocations)
        {
            if (!File.Exists(filename))
            {
                // When the user's file does not exist, the bundled default list is read instead.
                filename = Directories.Resource(@"Settings\favorites.xml");
            }

            var myFavoriteLocations = LocationsImporter.ImportLocationsFromXML(filename, allLocations, userDefinedLocations);

            foreach (var myFavoriteLocation in myFavoriteLocations)
            {
                // The flag is set here, after loading, and not by LocationsImporter itself.
                myFavoriteLocation.isFavorite = true;
            }

            return myFavoriteLocations;
        }

        public static void ExportFavoritesToXML(string filename, IEnumerable<Location> myFavorites)
        {
            LocationsImporter.ExportLocationsToXML(filename, myFavorites);
        }
    }
}
