/*
 * Reads and writes twelve-month climate tables as delimited text. It also keeps the matching
 * per-location CSV files and interpolation rows in the user database. ImportDataFromFile parses a
 * header plus twelve value lines into ImportedData, and SaveDataToFile writes the same columns
 * back in a form that function reads again. The user-storage methods name files as "{uniqueID}
 * {year}.csv", and batch mode names them from latitude, longitude, year and month. The save and
 * load sides must build identical names. The interpolation region mirrors only user-defined
 * locations' monthly global radiation into the KS_USER table, opening a fresh connection on each
 * call and logging rather than throwing on failure.
 */
using System;
using System.Collections.Generic;
using System.Data.SQLite;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Text.RegularExpressions;
using Meteonorm7.Helpers.Climatology;
using Meteonorm7.Helpers.Misc;
using meteonorm7DllAccess;
using Microsoft.VisualBasic.FileIO;
using mn7_dataconnection;

namespace Meteonorm7.Models.Importers
{
    public static class MonthlyDataImporter
    {
        /// <summary>
        /// Header names are matched case-insensitively and trimmed. Exactly twelve value lines are
        /// read and anything after them is ignored. Unknown columns are skipped, but their cells
        /// must still be numeric or blank.
        /// </summary>
        public static ImportedData ImportDataFromFile(String filename)
        {
            var data = new ImportedData();
            // Humidity is held aside, indexed by month minus one, and used only after parsing to
            // derive a missing dew point.
            var relativeHumidities = new float?[12];

            // Fields may be split by comma, semicolon or tab, in any mix. The parser is not in a
            // using block, so each error path closes it before throwing.
            var parser = new TextFieldParser(filename)
            {
                Delimiters = new[] { ",", ";", "\t" },
                TextFieldType = FieldType.Delimited
            };

            // An empty file makes ReadFields return null, which is rejected below.
            var headerLine = parser.ReadFields();

            if (headerLine == null)
            {
                parser.Close();
                throw new FormatException("Header line invalid.");
            }

            var headers = new Dictionary<int, string>();

            var col = 0;
            var isMonthly = false;
            var monthIdx = 0;

            foreach (var item in headerLine)
            {
                var lowerCaseItem = item.ToLowerInvariant().Trim();
                // Keyed by column position, so repeated header names are allowed. The later
                // column's value overwrites the earlier one for the same month.
                headers.Add(col, lowerCaseItem);
                if (lowerCaseItem == "m" || lowerCaseItem == "month")
                {
                    isMonthly = true;
                    monthIdx = col;
                }
                col++;
            }

            // Parse the value lines
            for (var row = 1; row <= 12; row++)
            {
                var month = row;
                var currentLine = parser.ReadFields();
                if (currentLine == null)
                {
                    parser.Close();
                    throw new FormatException(String.Format("Value line {0} invalid.", row));
                }

                // Every value line must have exactly as many fields as the header, blank fields
                // included.
                if (headers.Count != currentLine.Length)
                {
                    parser.Close();
                    throw new FormatException(String.Format("Value lines {0} content doesn't correspond to the header line.", row));
                }

                if (isMonthly)
                {
                    // A non-numeric month such as "Jan" fails TryParse, leaves month 0, and is
                    // rejected by the range check. Two lines with the same month overwrite each
                    // other, leaving some other month empty.
                    int.TryParse(currentLine[monthIdx], out month);
                    if (month < 1 || month > 12)
                    {
                        parser.Close();
                        throw new Exception(String.Format("Monthy number on line {0} column {1} needs to be between 1 and 12.", row, monthIdx));
                    }
                }

                col = 0;
                foreach (var item in currentLine)
                {
                    // The column counter still advances on blank cells, keeping later values
                    // aligned with their headers. Blank cells leave that month's value untouched.
                    if (String.IsNullOrWhiteSpace(item))
                    {
                        col++;
                        continue;
                    }
                    float value;
                    // Invariant culture with NumberStyles.Float, so "12.5" and "1.2e1" parse. The
                    // month column itself is parsed here too, then falls through the switch
                    // unused.
                    if (!Single.TryParse(item, NumberStyles.Float, CultureInfo.InvariantCulture, out value))
                    {
                        parser.Close();
                        throw new Exception(String.Format("Value on line {0} column {1} invalid.", row, col + 1));
                    }

                    // "ta" and "tt" both fill tt. The tadmin/tadmax headers map to tddmin/tddmax
                    // and tamin/tamax to thmin/thmax. "year"/"y" is stored per month.
                    switch (headers[col])
                    {
                        case "gh":
                            data.SetValue(ImportedDataHeaders.gh, month, value.AsNullable());
                            break;
                        case "tt":
                        case "ta":
                            data.SetValue(ImportedDataHeaders.tt, month, value.AsNullable());
                            break;
                        case "ff":
                            data.SetValue(ImportedDataHeaders.ff, month, value.AsNullable());
                            break;
                        case "rd":
                            data.SetValue(ImportedDataHeaders.rd, month, value.AsNullable());
                            break;
                        case "rr":
                            data.SetValue(ImportedDataHeaders.rr, month, value.AsNullable());
                            break;
                        case "rh":
                            relativeHumidities[month - 1] = value.AsNullable(); // used for td.
                            break;
                        case "td":
                            data.SetValue(ImportedDataHeaders.td, month, value.AsNullable());
                            break;
                        case "dh":
                            data.SetValue(ImportedDataHeaders.dh, month, value.AsNullable());
                            break;
                        case "tadmin":
                            data.SetValue(ImportedDataHeaders.tddmin, month, value.AsNullable());
                            break;
                        case "tadmax":
                            data.SetValue(ImportedDataHeaders.tddmax, month, value.AsNullable());
                            break;
                        case "tamin":
                            data.SetValue(ImportedDataHeaders.thmin, month, value.AsNullable());
                            break;
                        case "tamax":
                            data.SetValue(ImportedDataHeaders.thmax, month, value.AsNullable());
                            break;
                        case "year":
                        case "y":
                            data.SetValue(ImportedDataHeaders.y, month, value.AsNullable());
                            break;
                    }
                    col++;
                }
            }

            parser.Close();

            // Dew point is derived only for months that have humidity, no explicit td and an air
            // temperature. An explicit td column always wins. Example: month 3 with ta 10 and rh
            // 70 but no td gets td = DewPoint(10, 70).
            for (var i = 1; i <= 12; i++)
            {
                var relativeHumidity = relativeHumidities[i - 1];
                if (!relativeHumidity.HasValue)
                {
                    continue;
                }
                if (!data.GetValue(ImportedDataHeaders.td, i).HasValue)
                {
                    var airTemperature = data.GetValue(ImportedDataHeaders.tt, i);
                    if (airTemperature.HasValue)
                    {
                        data.SetValue(ImportedDataHeaders.td, i, (float) Temperature.DewPoint(airTemperature.Value, relativeHumidity.Value));
                    }
                }
            }

            return data;
        }

        /// <summary>
        /// Semicolon-separated output in the invariant culture. Every header here lowercases to a
        /// name ImportDataFromFile maps, so a saved file reads back into the same fields. Null
        /// values format as empty fields, which the importer skips.
        /// </summary>
        public static void SaveDataToFile(ImportedData data, String filename)
        {
            using (var writer = new StreamWriter(filename))
            {
                writer.WriteLine(String.Format("month;year;Gh;Ta;FF;Rd;RR;Td;Dh;Tadmin;Tadmax;Tamin;Tamax"));
                // Month numbers come from row position in ConvertToHolderList, not from the items,
                // so that list's order decides which month each row claims.
                int i = 1;
                foreach (var item in data.ConvertToHolderList())
                {
                    writer.WriteLine(
                        String.Format(
                            CultureInfo.InvariantCulture,
                            "{0};{1};{2};{3};{4};{5};{6};{7};{8};{9};{10};{11};{12}",
                            i,
                            item.Year,
                            item.Gh,
                            item.Ta,
                            item.FF,
                            item.Rd,
                            item.RR,
                            item.Td,
                            item.Dh,
                            item.Tadmin,
                            item.Tadmax,
                            item.Tamin,
                            item.Tamax
                        )
                    );
                    i++;
                }
            }
        }

        /// <summary>
        /// Does nothing when the location has no imported data. Write errors are logged, not
        /// thrown. The "{uniqueID} {year}.csv" name is what LoadDataFromUserStorageForAllLocations
        /// parses back.
        /// </summary>
        public static void SaveDataToUserStorage(Location location)
        {
            if (location.Data.ImportedData == null)
            {
                return;
            }

            try
            {
                SaveDataToFile(location.Data.ImportedData, Path.Combine(Directories.MonthlyValuesDirectory, $"{location.uniqueID} {location.Data.ImportedData.Year}.csv"));
            }
            catch (Exception ex)
            {
                Logger.Exception(ex);
            }
        }

        /// <summary>
        /// Loads data from directory if no data is available already. Multiple years are replaced with the latest available year.
        /// </summary>
        public static void LoadDataFromUserStorageForAllLocations(State state)
        {
            // Sorting then reversing orders file names descending, so "abc 2015.csv" comes before
            // "abc 2010.csv". Because a location that already has data is skipped, the latest year
            // is loaded first and wins.
            var files = Directory.GetFiles(Directories.MonthlyValuesDirectory, "*.csv");

            var regex = new Regex(@"^(.*?) ([0-9]{4}).csv$");
            Array.Sort(files);
            Array.Reverse(files);

            foreach (var file in files)
            {
                var filename = Path.GetFileName(file);
                if (filename == null || !regex.IsMatch(filename))
                {
                    continue;
                }

                try
                {
                    // Example: "abc 2015.csv" has length 12, and removing nine characters (space,
                    // four-digit year, ".csv") leaves "abc" as the id to look up.
                    var location = state.FindLocation(filename.Truncate(filename.Length - 9));

                    if (location == null)
                    {
                        continue;
                    }

                    // Data already present, whether loaded earlier in this loop or set before the
                    // call, is never replaced from disk.
                    if (location.Data.ImportedData != null)
                    {
                        continue;
                    }

                    location.Data.ImportedData = ImportDataFromFile(file);
                    // Length minus 8 points at the year. For "abc 2015.csv", Substring(4, 4) gives
                    // "2015". If ImportDataFromFile throws, the location keeps no data and the
                    // error is only logged.
                    location.Data.ImportedData.Year = int.Parse(filename.Substring(filename.Length - 8, 4));
                }
                catch (Exception ex)
                {
                    Logger.Exception(ex);
                }
            }
        }

        #region Interpolation

        /// <summary>
        /// Returns false for non-user-defined locations, and also when the database query fails.
        /// Otherwise the result is true when KS_USER has a row with the location's guid.
        /// </summary>
        public static bool LocationIsUsedForInterpolation(Location location)
        {
            if (location.type != LocationTypes.Userdefined)
            {
                return false;
            }

            var exists = false;
            var guid = location.id; // the guid is stored in the id field.

            try
            {
                using (var userConn = SQLiteMNConnectionFactory.GenericConnection(Directories.UserDirectory, Directories.MonthlyValuesDatabaseFilename))
                {
                    userConn.Open();
                    var command = new SQLiteCommand("SELECT id FROM KS_USER WHERE guid=@guid", userConn);
                    command.Parameters.AddWithValue("@guid", guid);
                    var reader = command.ExecuteReader();
                    exists = reader.HasRows;
                    userConn.Close();
                }
            }
            catch (Exception ex)
            {
                Logger.Exception(ex);
            }
            return exists;
        }

        /// <summary>
        /// Returns every guid in KS_USER. On a failure partway through, the guids read so far are
        /// still returned after logging.
        /// </summary>
        public static List<string> LoadAllLocationsUsedForInterpolation()
        {
            var list = new List<string>();

            try
            {
                using (var userConn = SQLiteMNConnectionFactory.GenericConnection(Directories.UserDirectory, Directories.MonthlyValuesDatabaseFilename))
                {
                    userConn.Open();
                    var rows = new SQLiteCommand("SELECT guid FROM KS_USER", userConn).ExecuteReader();

                    while (rows.Read())
                    {
                        list.Add((String)rows["guid"]);
                    }

                    userConn.Close();
                }
            }
            catch (Exception ex)
            {
                Logger.Exception(ex);
            }
            return list;
        }

        /// <summary>
        /// Only user-defined locations are written. When saveData is true, ImportedData must be
        /// non-null. Otherwise the NullReferenceException is caught and only logged, and nothing is
        /// written.
        /// </summary>
        public static void SaveDataForInterpolation(Location location, bool saveData)
        {
            if (location.type != LocationTypes.Userdefined)
            {
                return;
            }

            try
            {
                using (var userConn = SQLiteMNConnectionFactory.GenericConnection(Directories.UserDirectory, Directories.MonthlyValuesDatabaseFilename))
                {
                    userConn.Open();

                    // INSERT OR REPLACE makes SQLite replace a row that would break a uniqueness
                    // constraint instead of failing, so saving again updates rather than errors.
                    // Only the twelve monthly gh values plus name and coordinates are stored.
                    if (saveData)
                    {
                        // write
                        var cmd = new SQLiteCommand(
                            "INSERT OR REPLACE INTO KS_USER " +
                            "(SNamedb, guid, lat, lon, alt, gh_1, gh_2, gh_3, gh_4, gh_5, gh_6, gh_7, gh_8, gh_9, gh_10, gh_11, gh_12) " +
                            "VALUES (@name, @guid, @lat, @lon, @alt, @gh_1, @gh_2, @gh_3, @gh_4, @gh_5, @gh_6, @gh_7, @gh_8, @gh_9, @gh_10, @gh_11, @gh_12)",
                            userConn
                        );
                        cmd.Parameters.AddWithValue("@name", location.name);
                        cmd.Parameters.AddWithValue("@guid", location.id);
                        cmd.Parameters.AddWithValue("@lat", location.Coordinates.Latitude);
                        cmd.Parameters.AddWithValue("@lon", location.Coordinates.Longitude);
                        cmd.Parameters.AddWithValue("@alt", location.Coordinates.Altitude);
                        var allValues = location.Data.ImportedData.GetValues(ImportedDataHeaders.gh);
                        // Array index 0..11 maps to parameters @gh_1..@gh_12, so GetValues must
                        // return at least twelve entries.
                        for (var i = 0; i < 12; i++)
                        {
                            cmd.Parameters.AddWithValue(String.Format("@gh_{0}", i + 1), allValues[i]);
                        }
                        cmd.ExecuteNonQuery();
                    }
                    else
                    {
                        // delete
                        var cmd = new SQLiteCommand("DELETE FROM KS_USER WHERE guid=@guid", userConn);
                        cmd.Parameters.AddWithValue("@guid", location.id);
                        cmd.ExecuteNonQuery();
                    }

                    userConn.Close();
                }
            }
            catch (Exception ex)
            {
                Logger.Exception(ex);
            }
        }

        /// <summary>
        /// Deletes by guid without checking the location type, unlike SaveDataForInterpolation.
        /// This allows removal when only the id is known.
        /// </summary>
        public static void RemoveLocationByIdFromInterpolation(string locationId)
        {
            try
            {
                using (var userConn = SQLiteMNConnectionFactory.GenericConnection(Directories.UserDirectory, Directories.MonthlyValuesDatabaseFilename))
                {
                    userConn.Open();

                    var cmd = new SQLiteCommand("DELETE FROM KS_USER WHERE guid=@guid", userConn);
                    cmd.Parameters.AddWithValue("@guid", locationId);
                    cmd.ExecuteNonQuery();


                    userConn.Close();
                }
            }
            catch (Exception ex)
            {
                Logger.Exception(ex);
            }
        }

        #endregion
        #region Batch calculation special file handling

        /// <summary>
        /// Batch locations are keyed by coordinates, year and month instead of uniqueID. The
        /// interpolated string formats latitude and longitude with the current culture, so this
        /// name must be built exactly as in GetImportedDataForBatchLocation to be found again.
        /// </summary>
        public static void SaveDataToUserStorageForBatchLocations(LocationBatchMode location)
        {
            if (location.Data.ImportedData == null)
            {
                return;
            }

            try
            {
                SaveDataToFile(location.Data.ImportedData, Path.Combine(Directories.MonthlyValuesDirectory, $"batchmode-lat-{location.Coordinates.Latitude}_lon-{location.Coordinates.Longitude}_year-{location.Data.ImportedData.Year}_month-{location.Data.ImportedData.Month}.csv"));
            }
            catch (Exception ex)
            {
                Logger.Exception(ex);
            }
        }

        /// <summary>
        /// Returns null when no matching file exists. Parse errors from ImportDataFromFile
        /// propagate to the caller. Year and Month are not set on the returned data here.
        /// </summary>
        public static ImportedData GetImportedDataForBatchLocation(LocationBatchMode location, int year, int month)
        {
            var filename =Path.Combine(Directories.MonthlyValuesDirectory, $"batchmode-lat-{location.Coordinates.Latitude}_lon-{location.Coordinates.Longitude}_year-{year}_month-{month}.csv");
            if (!File.Exists(filename))
            {
                return null;
            }

            return ImportDataFromFile(filename);
        }

        #endregion
    }
}
