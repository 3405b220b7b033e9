/*
 * Holds the application's shared model state: the location catalog, selected and favorite
 * locations, user-defined and batch-mode locations, output formats, Aeronet stations, settings and
 * the calculation queue. The constructor fills these in a fixed order, because some importers read
 * collections loaded before them. The lookup methods resolve locations from ID strings and WMO
 * codes across the separate collections. The Add, Remove and Toggle methods keep each location's
 * isSelected and isFavorite flags in step with the collections. SaveStateToDisk writes back only
 * the favorites and the custom locations.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.IO;
using System.Linq;
using Meteonorm7.Models.Importers;
using meteonorm7DllAccess;

namespace Meteonorm7.Models
{
    public sealed class State
    {
        public ObservableCollection<Location> Locations { get; private set; }
        public ObservableCollection<Location> SelectedLocations { get; private set; }
        public ObservableCollection<Location> Favorites { get; private set; }
        public ObservableCollection<LocationUserDefined> CustomLocations { get; private set; }
        public ObservableCollection<LocationBatchMode> BatchModeLocations { get; set; } 

        public ObservableCollection<CustomOutputformat> CustomFormats { get; private set; }
        public ObservableCollection<OutputformatParameter> CustomFormatsParameters { get; private set; }
        public List<OutputformatParameter> CustomFormatsInitialParameters { get; set; }
        
        public List<SystemOutputFormat> SystemOutputFormats { get; set; }
        public List<string> SystemOutputFormatsGroups { get; set; }

        public List<AeronetStation> AeronetStations { get; set; }

        public DataSettings DataSettings { get; set; }
        public LocationFilter LocationFilter { get; set; }

        public CalculationQueue Queue { get; private set; }

        /// <summary>
        /// The constructor never sets this value, so it stays 0 until assigned. While it is 0,
        /// AddLocationToSelected rejects every location.
        /// </summary>
        public int MaximumNumberOfSelectedLocations { get; set; }

        public readonly string FavoritesFileName = Directories.UserFile("favorites.xml");
        public readonly string CustomLocationsFileName = Directories.UserFile("custom.xml");

        private readonly string AeronetStationsFileName = Directories.DataFile("tl_aeronet_mean_v7.txt");

        private readonly string SystemFormatsFileName = Directories.Resource("Settings\\Formats.xml");
        private readonly string CustomFormatsParametersFileName = Directories.Resource("Settings\\OutputParameters.xml");

        public State()
        {
            Locations = LocationsImporter.ImportLocationsFromDatabase();
            CustomLocations = CustomLocationImporter.ImportLocationsFromXML(CustomLocationsFileName);
            // Favorites are resolved against both Locations and CustomLocations, so both must be
            // loaded before this line.
            Favorites = FavoritesImporter.ImportFavoritesFromXML(FavoritesFileName, Locations, CustomLocations);

            CustomFormatsParameters = CustomFormatsImporter.ReadParametersFromDisk(CustomFormatsParametersFileName);
            // This is derived from the parameter list read on the line above.
            CustomFormatsInitialParameters = CustomFormatsImporter.ReturnInitialParametersInOrder(CustomFormatsParameters);

            // Custom formats requires CustomFormatsParameters to be filled
            CustomFormats = CustomFormatsImporter.ReadFormatsFromDisk(Directories.CustomFormatsDirectory);

            AeronetStations = AeronetImporter.ImportStationsFromTextFile(AeronetStationsFileName);

            // Backup Outputparameters in case the program crashes on startup
            if (File.Exists(CustomFormatsParametersFileName) && CustomLocations.Count == 0)
            {
                Directories.Backup(CustomFormatsParametersFileName);
            }

            // The importer receives this object before SelectedLocations, BatchModeLocations,
            // DataSettings, LocationFilter and Queue are assigned, so those are still null during
            // this call.
            MonthlyDataImporter.LoadDataFromUserStorageForAllLocations(this);

            List<string> systemOutputFormatsGroups;
            // The group names come back through the out parameter and are copied to the property
            // on the next line.
            SystemOutputFormats = SystemFormatsImporter.ImportSystemFormatsFromXML(SystemFormatsFileName, out systemOutputFormatsGroups);
            SystemOutputFormatsGroups = systemOutputFormatsGroups;

            SelectedLocations = new ObservableCollection<Location>();
            BatchModeLocations = new ObservableCollection<LocationBatchMode>();

            DataSettings = new DataSettings();

            LocationFilter = new LocationFilter();

            Queue = new CalculationQueue();
        }

        /// <summary>
        /// IDs have the form "&lt;objecttype&gt; &lt;id&gt;" with exactly one space, for example
        /// "LocationUserDefined abc". An ID containing a second space throws. SingleOrDefault
        /// returns null when nothing matches and throws when several do.
        /// </summary>
        public Location FindLocation(string locationID)
        {
            var parts = locationID.Split(' ');
            if (parts.Length != 2)
            {
                throw new Exception(string.Format("Invalid location ID format: '{0}'", locationID));
            }

            switch (parts[0])
            {
                case "LocationUserDefined":
                    return CustomLocations.SingleOrDefault(l => l.id == parts[1]);
                case "LocationBatchMode":
                    return BatchModeLocations.SingleOrDefault(l => l.id == parts[1]);
                default:
                    // Catalog locations must match on both objecttype and id, because only the
                    // pair is unique here.
                    return Locations.SingleOrDefault(l => l.id == parts[1] && l.objecttype == parts[0]);
            }
        }

        public Location FindLocationByWMO(string wmo)
        {
            // Only the catalog is searched. The first match wins, and null comes back when there
            // is none.
            return Locations.FirstOrDefault(l => l.GetWmo() == wmo);
        }

        public Location FindLocationByWMOFirstThenGUID(string wmoOrGuid)
        {
            var wmoLocation = FindLocationByWMO(wmoOrGuid);
            // If no catalog location has this WMO, the string is treated as a custom location's
            // id.
            return wmoLocation ?? CustomLocations.FirstOrDefault(l => l.id == wmoOrGuid);
        }

        public void DeleteUserDefinedLocation(LocationUserDefined location)
        {
            CustomLocations.Remove(location);
            SelectedLocations.Remove(location);
        }

        /// <summary>
        /// Each candidate's uniqueID goes through FindLocation, so it must be in the "type id"
        /// format. A location already present is skipped, and the return value counts only the ones
        /// actually added.
        /// </summary>
        public int AddLocationsToCustomLocations(ObservableCollection<LocationUserDefined> newLocations)
        {
            var numberOfAddedLocations = 0;

            foreach (var newLocation in newLocations)
            {
                if (FindLocation(newLocation.uniqueID) == null)
                {
                    CustomLocations.Add(newLocation);
                    numberOfAddedLocations++;
                }
            }

            return numberOfAddedLocations;
        }

        /// <summary>
        /// New selections are inserted at index 0, so the newest is first. The method returns
        /// false, and changes nothing, when the location is already selected or the limit is
        /// reached.
        /// </summary>
        public bool AddLocationToSelected(Location location)
        {
            if (SelectedLocations.Contains(location)) return false;
            if (SelectedLocations.Count >= MaximumNumberOfSelectedLocations) return false;
            
            SelectedLocations.Insert(0, location);
            location.isSelected = true;

            return true;
        }

        public void RemoveLocationFromSelected(Location location)
        {
            if (!SelectedLocations.Contains(location)) return;

            SelectedLocations.Remove(location);
            location.isSelected = false;
        }

        public void ToggleIsFavorite(Location myData)
        {
            if (!Favorites.Contains(myData))
            {
                Favorites.Insert(0, myData);
            }
            else
            {
                Favorites.Remove(myData);
            }

            // The flag is flipped rather than set from membership, so it stays correct only if it
            // already matched the collection.
            myData.isFavorite = !myData.isFavorite;
        }

        public void SaveStateToDisk()
        {
            // The file names already come from Directories.UserFile and are combined with
            // UserDirectory again here.
            FavoritesImporter.ExportFavoritesToXML(Path.Combine(Directories.UserDirectory, FavoritesFileName), Favorites);
            CustomLocationImporter.ExportLocationsToXML(Path.Combine(Directories.UserDirectory, CustomLocationsFileName), CustomLocations);
        }

        public IEnumerable<Location> GetLocationsByType(LocationTypes type)
        {
            // User-defined and batch-mode locations live in their own collections. Every other
            // type is filtered lazily from the catalog.
            switch (type)
            {
                case LocationTypes.Userdefined:
                    return CustomLocations;
                case LocationTypes.BatchMode:
                    return BatchModeLocations;
                default:
                    return Locations.Where(l => l.type == type);
            }
        }

        public int AddBatchLocationsToSelected()
        {
            // Count with this predicate calls AddLocationToSelected on every batch location and
            // counts the true results. Because each one is inserted at the front, the last batch
            // location ends up first. Once the limit is reached, the remaining calls return false.
            return BatchModeLocations.Count(AddLocationToSelected);
        }

        public bool AllSelectedLocationsAreUrbanHeatLocations()
        {
            // An empty selection returns false, where All would otherwise return true.
            if (SelectedLocations.Count == 0)
            {
                return false;
            }

            return SelectedLocations.All(location => location.HasUrbanHeat);
        }
    }
}
