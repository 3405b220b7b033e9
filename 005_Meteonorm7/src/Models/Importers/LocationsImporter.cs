/*
 * Builds the full location list from the main SQLite database and saves or restores user
 * selections of locations as XML. ImportLocationsFromDatabase first reads the radiation table into
 * a per-station lookup of the newest data source. It then adds locations from one shared open
 * connection, in this order: weather stations with global radiation, stations without it, cities,
 * Swiss cities, and design reference year stations filtered by licence. Each row is mapped through
 * the FillCommonDataIntoLocation overloads, which set id, name, coordinates, sign-flipped timezone
 * and urban heat flag. The XML methods store only type and id, and importing resolves those pairs
 * against lists already loaded.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Data.SQLite;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Xml.Linq;
using Meteonorm7.Helpers.Coordinates;
using Meteonorm7.Helpers.Misc;
using mn7_dataconnection;
using Directories = Meteonorm7.Models.Directories;

namespace Meteonorm7.Models.Importers
{
    public static class LocationsImporter
    {

        /// <summary>
        /// Resolved once, when the class is first used. Each line of this file contributes its
        /// first whitespace-separated token as a station id.
        /// </summary>
        private static readonly String HighHorizonsFile = Directories.DataFile("station_hhor7.txt");

        public static ObservableCollection<Location> ImportLocationsFromDatabase()
        {
            // Used only to ask the licence manager which design reference year stations to
            // include.
            var app = (App) App.Current;

            var result = new ObservableCollection<Location>();
            // Read before the database is opened. A missing file throws out of this method before
            // any location is built.
            var stationIDsWithHighHorizons = FetchListOfHighHorizonStationsFromCSV(HighHorizonsFile);
            // Keyed by the numeric wmonr. For each station it keeps the source of the row with the
            // largest y2.
            var dataSourcePerLocationPerYear = new Dictionary<double, LocationDataSourceYear>();

            // One connection serves every query below, which run one after another on it.
            var mainRadConn = SQLiteMNConnectionFactory.Meteonorm7Connection(Directories.DataDirectory);
            mainRadConn.Open();

            // read meta-data for mn7 stations
            var radCommand = new SQLiteCommand("SELECT * FROM radiation", mainRadConn);
            var firstRadReader = radCommand.ExecuteReader();
            while (firstRadReader.Read())
            {
                var wmonr = firstRadReader.GetDouble(firstRadReader.GetOrdinal("wmonr"));
                var y2 = firstRadReader.GetDouble(firstRadReader.GetOrdinal("y2"));

                // Example: rows (wmonr 1, y2 2000, src 2) then (1, 2005, src 3) leave {2005, 3}. A
                // later row (1, 2003, …) is ignored because only a strictly larger y2 replaces the
                // entry, so on equal years the first row wins.
                if (!dataSourcePerLocationPerYear.ContainsKey(wmonr))
                {
                    dataSourcePerLocationPerYear.Add(wmonr,
                        new LocationDataSourceYear
                        {
                            Year = y2,
                            DataSource =
                                (LocationDataSource) firstRadReader.GetInt16(firstRadReader.GetOrdinal("src"))
                        });
                }
                else if (dataSourcePerLocationPerYear[wmonr].Year < y2)
                {
                    dataSourcePerLocationPerYear[wmonr] =
                        new LocationDataSourceYear
                        {
                            Year = y2,
                            DataSource =
                                (LocationDataSource) firstRadReader.GetInt16(firstRadReader.GetOrdinal("src"))
                        };
                }
            }
            
            // read stations, cities and dryyears
            var stationsWithGlobalRadiation = new SQLiteCommand("SELECT * FROM mn70_stations WHERE yn_gh1 = 1 OR yn_gh2 = 1", mainRadConn)
                .ExecuteReader();
            // Rows where either yn_gh flag is 1 become full weather stations. The next query takes
            // rows where both flags are 0, so a row with any other flag value falls into neither
            // set.
            while (stationsWithGlobalRadiation.Read())
            {
                var station = new LocationWeatherStation();
                ConvertStationRowToObject(stationsWithGlobalRadiation, station);
                // Matches on the string form of wmonr, so the file tokens must be written the way
                // Double.ToString with the invariant culture prints them.
                station.HasHighHorizon = stationIDsWithHighHorizons.Contains(station.wmo);
                // The radiation lookup uses the raw numeric wmonr, not the string wmo above.
                var stationId = (double) stationsWithGlobalRadiation["wmonr"];

                // Stations without a radiation row keep LocationWeatherStation's default
                // DataSource.
                if (dataSourcePerLocationPerYear.ContainsKey(stationId))
                {
                    station.DataSource = dataSourcePerLocationPerYear[stationId].DataSource;
                }

                result.Add(station);
            }

            // Stations without global radiation
            var stationsWithOutGlobalRadiation = new SQLiteCommand("SELECT * FROM mn70_stations WHERE yn_gh1 = 0 AND yn_gh2 = 0", mainRadConn)
                .ExecuteReader();
            while (stationsWithOutGlobalRadiation.Read())
            {
                var station = new LocationWeatherStationWithoutGlobalRadiation();
                ConvertStationRowToObject(stationsWithOutGlobalRadiation, station);
                result.Add(station);
            }

            // Cities
            var cityReader = new SQLiteCommand("SELECT * FROM mn50_cities", mainRadConn)
                .ExecuteReader();
            while (cityReader.Read())
            {
                var city = new LocationCity();
                // Cities unbox SIndexdb as long and Lokaldb as Double. These unboxing casts must
                // match the stored value types exactly, which is why Lokaldb is unboxed as Int64
                // for stations.
                FillCommonDataIntoLocation(city, cityReader, "SIndexdb");
                city.situation = (meteonorm7DllAccess.LocationSituations)((Double) cityReader["Lokaldb"]);
                result.Add(city);
            }

            // Swiss Cities
            cityReader = new SQLiteCommand("SELECT * FROM KS_TREG7", mainRadConn)
                .ExecuteReader();
            while (cityReader.Read())
            {
                var city = new LocationSwissCity();
                FillCommonDataIntoLocation(city, cityReader, "SIndexdb");
                city.situation = (meteonorm7DllAccess.LocationSituations)((Double) cityReader["Lokaldb"]);
                result.Add(city);
            }

            // Without either licence option only STypdb 1 is loaded. Sia2028P3 is checked first,
            // so if both options are present it wins and every DRY station is loaded.
            var sqlText = "SELECT * FROM DRY_Stations WHERE Stypdb = 1";
            if (app.LicenseManager.HasOption(LicenseOptions.Sia2028P3))
            {
                sqlText = "SELECT * FROM DRY_Stations";
            }
            else if (app.LicenseManager.HasOption(LicenseOptions.Sia2028P1))
            {
                sqlText = "SELECT * FROM DRY_Stations WHERE STypdb = 1 OR STypdb = 11";
            }

            // DRY stations
            var dryReader = new SQLiteCommand(sqlText, mainRadConn)
                .ExecuteReader();
            while (dryReader.Read())
            {
                var dryStation = new LocationDesignReferenceYear();
                // The file name is the lowercased Skuerzeldb plus a suffix chosen by SIndexdb.
                // Example: Skuerzeldb "BER" with SIndexdb 200 gives "berdry3.rdm", and with
                // SIndexdb 50 gives "berry2.rdm".
                var dryFile = ((Double) dryReader["SIndexdb"]) < 123 ? "ry2.rdm" : "dry3.rdm";
                // DRY rows store SIndexdb as a double, so the double-index overload is used. For
                // example, 50.0 becomes the id "50".
                FillCommonDataIntoLocationWithDoubleIndexField(dryStation, dryReader, "SIndexdb");
                dryStation.DryFilename = ((String) dryReader["Skuerzeldb"]).ToLower() + dryFile;
                // The double is truncated toward zero when cast to int.
                dryStation.DRYtype = (int) (double) dryReader["STypdb"];
                dryStation.situation = (meteonorm7DllAccess.LocationSituations)((Double) dryReader["Lokaldb"]);
                // FillCommonDataIntoLocation has already negated the database value, so this
                // second negation leaves DRY stations with the database's own sign.
                dryStation.timezone *= -1; // Timezone registry is the opposite of the database
                // DRY stations take wmo from the "wmo" column, while weather stations use "wmonr".
                dryStation.wmo = ((Double) (dryReader["wmo"])).ToString(CultureInfo.InvariantCulture);
                dryStation.BaseDataRange = (string) dryReader["MetBasdb"];
                result.Add(dryStation);
            }

            mainRadConn.Close();

            return result;
        }

        /// <summary>
        /// A parameterless Split breaks on whitespace, not commas. A blank line yields one empty
        /// token, which is added as an empty id.
        /// </summary>
        private static List<String> FetchListOfHighHorizonStationsFromCSV(string highHorizonsFile)
        {
            var list = new List<String>();

            foreach (var line in File.ReadLines(highHorizonsFile))
            {
                var parts = line.Split();
                list.Add(parts[0]);
            }

            return list;

        }

        /// <summary>
        /// Overload for tables whose id column is stored as an integer. The value is unboxed as
        /// long and printed with the invariant culture.
        /// </summary>
        static void FillCommonDataIntoLocation(Location myLocation, SQLiteDataReader reader, String idField)
        {
            FillCommonDataIntoLocation(myLocation,
                ((long) reader[idField]).ToString(CultureInfo.InvariantCulture),
                (String) reader["snamedb"],
                (double) reader["lat"],
                (double) reader["lon"],
                (double) reader["alt"],
                (double) reader["Izzonedb"]
                );
           
        }

        /// <summary>
        /// Same as the long-id overload, except the id column is unboxed as double.
        /// </summary>
        static void FillCommonDataIntoLocationWithDoubleIndexField(Location myLocation, SQLiteDataReader reader, String idField)
        {
            FillCommonDataIntoLocation(myLocation,
                ((double)reader[idField]).ToString(CultureInfo.InvariantCulture),
                (String)reader["snamedb"],
                (double)reader["lat"],
                (double)reader["lon"],
                (double)reader["alt"],
                (double)reader["Izzonedb"]
                );

        }

        /// <summary>
        /// Example: Izzonedb -1 becomes timezone 1. The urban heat flag is set from whether the new
        /// coordinates lie inside UrbanHeatCityLimits.
        /// </summary>
        static void FillCommonDataIntoLocation(Location myLocation, String id, String name, double lat, double lon, double altitude, double timezone)
        {
            myLocation.id = id;
            myLocation.name = name;
            myLocation.Coordinates = new Coordinates(new WGS84(lat, lon, altitude));
            myLocation.timezone = -timezone; // Timezone registry is the opposite of the database
            myLocation.HasUrbanHeat = UrbanHeatCityLimits.Contains(myLocation.Coordinates);

        }

        /// <summary>
        /// Maps one mn70_stations row onto a weather station. Its id comes from the integer "ID"
        /// column, not from wmonr.
        /// </summary>
        static void ConvertStationRowToObject(SQLiteDataReader station, LocationWeatherStation myStation)
        {
            // Common basic data
            FillCommonDataIntoLocation(myStation, station, "ID");

            // Additional basic data
            myStation.wmo = ((double)(station["wmonr"])).ToString(CultureInfo.InvariantCulture);
            // Lokaldb feeds both situation and localData.
            myStation.situation = (meteonorm7DllAccess.LocationSituations)((Int64)station["Lokaldb"]);
            // Stypdb is narrowed from long to int before being cast to the enum. No range check is
            // done, so unknown codes become undefined enum values.
            myStation.dbtype = (LocationDBTypes) (int) (long) station["Stypdb"];
            myStation.localData = Convert.ToInt32(station["Lokaldb"]);

            // Advanced data
            myStation.metaData.globalRadiationPeriodOneStart = Convert.ToInt32(station["g1yearbeg"]);
            myStation.metaData.globalRadiationPeriodOneEnd = Convert.ToInt32(station["g1yearend"]);
            myStation.metaData.globalRadiationPeriodTwoStart = Convert.ToInt32(station["g2yearbeg"]);
            myStation.metaData.globalRadiationPeriodTwoEnd = Convert.ToInt32(station["g2yearend"]);
            myStation.metaData.tempYearStart = Convert.ToInt32(station["tyearbeg"]);
            myStation.metaData.tempYearEnd = Convert.ToInt32(station["tyearend"]);
            myStation.metaData.measuresGlobalRadiationPeriodOne = GetBoolFromIntField(station, "yn_gh1");
            myStation.metaData.measuresGlobalRadiationPeriodTwo = GetBoolFromIntField(station, "yn_gh2");
            myStation.metaData.measuresAirTemperaturePeriodOne = GetBoolFromIntField(station, "yn_ta1");
            myStation.metaData.measuresAirTemperaturePeriodTwo = GetBoolFromIntField(station, "yn_ta2");
            myStation.metaData.measuresWindSpeedPeriodOne = GetBoolFromIntField(station, "yn_ff1");
            myStation.metaData.measuresWindSpeedPeriodTwo = GetBoolFromIntField(station, "yn_ff2");
            myStation.metaData.measuresWindDirection = GetBoolFromIntField(station, "yn_dd");
            myStation.metaData.measuresRainRatePeriodOne = GetBoolFromIntField(station, "yn_rr1");
            myStation.metaData.measuresRainRatePeriodTwo = GetBoolFromIntField(station, "yn_rr2");
            myStation.metaData.measuresDewPointTemperaturePeriodOne = GetBoolFromIntField(station, "yn_td1");
            myStation.metaData.measuresDewPointTemperaturePeriodTwo = GetBoolFromIntField(station, "yn_td2");
            myStation.metaData.measuresDaysWithPrecipitation = GetBoolFromIntField(station, "yn_rd");
            myStation.metaData.measuresSunShineDuration = GetBoolFromIntField(station, "yn_sd");
        }

        /// <summary>
        /// Any nonzero value counts as true. The column must hold a 64-bit integer or the unboxing
        /// cast throws.
        /// </summary>
        static bool GetBoolFromIntField(SQLiteDataReader reader, string field)
        {
            return ((Int64) reader[field]) != 0;
        }

        /// <summary>
        /// Rebuilds a saved selection. If the file can't be loaded, the error is logged and an
        /// empty list is returned. Each &lt;location&gt; anywhere in the file is looked up by id,
        /// and also by objecttype unless it is user-defined. The result follows document order.
        /// </summary>
        public static ObservableCollection<Location> ImportLocationsFromXML(String filename, ObservableCollection<Location> allLocations, ObservableCollection<LocationUserDefined> userDefinedLocations)
        {
            var result = new ObservableCollection<Location>();

            XElement xml;

            try
            {
                xml = XElement.Load(filename);
            }
            catch (Exception e)
            {
                Logger.Exception(e);
                return result;
            }

            foreach (var xmlLocation in xml.Descendants("location"))
            {
                try
                {
                    var id = xmlLocation.Attribute("id").Value;
                    var type = xmlLocation.Attribute("type").Value;

                    switch (type)
                    {
                        case "LocationUserDefined":
                            // Single throws on zero or several matches, as do missing attributes.
                            // Either way the catch below logs the entry and skips it, so one bad
                            // entry never aborts the import.
                            result.Add(userDefinedLocations.Single(l => l.id == id));
                            break;
                        default:
                            result.Add(allLocations.Single(l => l.id == id && l.objecttype == type));
                            break;
                    }
                }
                catch (Exception)
                {
                    Logger.Information(string.Format("Location not found in locations list: {0}", xmlLocation));
                }
            }

            return result;
        }

        /// <summary>
        /// Writes &lt;locations&gt;&lt;location type="…" id="…"/&gt;…&lt;/locations&gt;, the shape
        /// ImportLocationsFromXML reads. A user-defined location is only found again if its
        /// objecttype is exactly "LocationUserDefined".
        /// </summary>
        public static void ExportLocationsToXML(string filename, IEnumerable<Location> myLocations)
        {
            var xml = new XElement("locations");

            foreach (var location in myLocations)
            {
                var newElement = new XElement("location");
                newElement.SetAttributeValue("type", location.objecttype);
                newElement.SetAttributeValue("id", location.id);
                xml.Add(newElement);
            }

            try
            {
                // Save failures are logged and swallowed, so callers get no signal that the export
                // failed.
                xml.Save(filename);
            }
            catch (Exception e)
            {
                Logger.Exception(e);
            }

        }

    }

}
