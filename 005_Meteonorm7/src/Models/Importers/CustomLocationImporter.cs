/*
 * Reads user-defined locations from XML, CSV or Access database files and writes them back as XML
 * or CSV, choosing the reader or writer by file extension. Missing altitudes and timezones are
 * filled in by lookups in the native meteonorm library, and missing ids get a new GUID. The
 * readers treat bad input differently: CSV throws a FormatException naming the line and field, XML
 * skips incomplete entries, and the database reader logs and skips bad rows. The writers use the
 * same field names the readers look for, so exported files can be read back.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Data.OleDb;
using System.Globalization;
using System.IO;
using System.Text;
using System.Xml.Linq;
using Microsoft.VisualBasic.FileIO;
using Meteonorm7.Helpers.Misc;
using meteonorm7DllAccess;

namespace Meteonorm7.Models.Importers
{
    internal static class CustomLocationImporter
    {
        public static ObservableCollection<LocationUserDefined> ImportLocationsFromFile(string filename)
        {
            // The extension is compared in lower case, so ".XML" and ".xml" both match; a path
            // without a recognised extension yields an empty collection rather than an error.
            switch (Path.GetExtension(filename)?.ToLower())
            {
                case ".xml":
                    return ImportLocationsFromXML(filename);
                case ".csv":
                    return ImportLocationsFromCSV(filename);
                case ".mdb":
                    return ImportLocationsFromMDB(filename);

                default:
                    // file format not supported
                    return new ObservableCollection<LocationUserDefined>();
            }
        }

        private static ObservableCollection<LocationUserDefined> ImportLocationsFromMDB(string filename)
        {
            var returnValue = new ObservableCollection<LocationUserDefined>();

            // Connect to the Access Database. (KS_USER)
            // and obtain the locations from there.
            OleDbConnection connection = new OleDbConnection(string.Format(@"Provider=Microsoft.Jet.OLEDB.4.0; Data Source={0}", filename));

            try
            {
                // If opening the connection or running the query fails, the error is logged and
                // the rows read so far are returned; the finally block closes the connection
                // either way.
                connection.Open();

                OleDbCommand locationReader = new OleDbCommand(@"SELECT * FROM KS_USER", connection);
                OleDbDataReader locationData = locationReader.ExecuteReader();
                if (locationData == null) return returnValue;
                while (locationData.Read())
                {
                    try
                    {
                        // The numeric columns are unboxed as float, so a column stored as another
                        // numeric type throws an InvalidCastException here; the catch below logs
                        // it and skips only that row.
                        double lat = (float) locationData["lat"];
                        double lon = (float) locationData["lon"];
                        double alt = (float) locationData["alt"];
                        double izrm = (float) locationData["IZRMdb"];
                        double izzone = (float) locationData["Izzonedb"];

                        returnValue.Add(new LocationUserDefined
                                            {
                                                name = locationData["SNamedb"].ToString(),
                                                Coordinates = new Coordinates(lat,
                                                                              lon,
                                                                              alt),
                                                situation = (LocationSituations)(int)locationData["Lokaldb"],
                                                timereference = izrm,
                                                timezone = izzone
                                            });
                    }
                    catch (Exception e)
                    {
                        Logger.Exception(e);
                    }
                }
                locationData.Close();
            }
            catch (Exception e)
            {
                Logger.Exception(e);
            }
            finally
            {
                connection.Close();
            }
            return returnValue;
        }

        private static ObservableCollection<LocationUserDefined> ImportLocationsFromCSV(string filename)
        {
            var returnValue = new ObservableCollection<LocationUserDefined>();

            // Create an instance of the CSV Reader
            TextFieldParser csvReader = new TextFieldParser(filename);
            // Comma, semicolon and tab are all accepted as separators, which lets files written by
            // ExportLocationsToCSV with semicolons be read back.
            csvReader.SetDelimiters(",", ";", "\t");
            csvReader.TextFieldType = FieldType.Delimited;

            // Read the first line which is the header line!
            var headerLine = csvReader.ReadFields();
            // An empty file has no header and is rejected before any row is read.
            if (headerLine == null)
            {
                csvReader.Close();
                throw new FormatException("Header line invalid.");
            }

            // Get the sequence of the values, just in case they are different in the csv file
            Dictionary<int, string> fieldSequence = new Dictionary<int, string>();
            int i = 0;
            foreach (string header in headerLine)
            {
                fieldSequence.Add(i, header.ToLowerInvariant().Trim());
                i++;
            }

            // Step through the file
            int j = 1;
            while (!csvReader.EndOfData)
            {
                // Read the fields for this value row
                var fields = csvReader.ReadFields();

                if (fields == null)
                {
                    csvReader.Close();
                    throw new FormatException(string.Format("Location line {0} invalid.", j));
                }

                // Every data row must have exactly as many fields as the header; a short or long
                // row aborts the whole import.
                if (fieldSequence.Count != fields.Length)
                {
                    csvReader.Close();
                    throw new FormatException(string.Format("Location line {0} content doesn't correspond to the header line.", j));
                }

                // The nested initializer sets properties on the Coordinates object the location
                // already holds rather than replacing it. These defaults (latitude 0, longitude 0,
                // no altitude, name "n/a") remain for any column that is absent or blank.
                LocationUserDefined locationUserDefined = new LocationUserDefined
                                                              {
                                                                  Coordinates =
                                                                      {
                                                                          Latitude = 0d,
                                                                          Longitude = 0d,
                                                                          Altitude = null
                                                                      },
                                                                  name = "n/a"
                                                              };

                bool timezoneFound = false;
                bool uniqueIdFound = false;

                int k = 0;
                foreach (var fieldValue in fields)
                {
                    // Blank fields are skipped, so an empty altitude or timezone cell is treated
                    // like a missing column and filled in by lookup afterwards.
                    if (!string.IsNullOrWhiteSpace(fieldValue))
                    {
                        try
                        {
                            switch (fieldSequence[k])
                            {
                                case "name":
                                    locationUserDefined.name = fieldValue;
                                    break;
                                case "id":
                                    locationUserDefined.id = fieldValue;
                                    uniqueIdFound = true;
                                    break;
                                case "longitude":
                                    locationUserDefined.Coordinates.Longitude = double.Parse(fieldValue, CultureInfo.InvariantCulture);
                                    break;
                                case "latitude":
                                    locationUserDefined.Coordinates.Latitude = double.Parse(fieldValue, CultureInfo.InvariantCulture);
                                    break;
                                case "altitude":
                                    locationUserDefined.Coordinates.Altitude = double.Parse(fieldValue, CultureInfo.InvariantCulture);
                                    break;
                                case "situation":
                                    // Situation names are matched ignoring case.
                                    locationUserDefined.situation = (LocationSituations)Enum.Parse(typeof(LocationSituations), fieldValue, true);
                                    break;
                                case "timezone":
                                    locationUserDefined.timezone = double.Parse(fieldValue, CultureInfo.InvariantCulture);
                                    timezoneFound = true;
                                    break;
                                case "timereference":
                                    locationUserDefined.timereference = double.Parse(fieldValue, CultureInfo.InvariantCulture);
                                    break;
                            }
                        }
                        catch
                        {
                            // Close the csv file!
                            csvReader.Close();

                            throw new FormatException(string.Format("Location line {0}, value field {1} could not be understood.", j, k + 1));
                        }
                    }
                    k++;
                }

                // if we didn't understand the altitude, fetch it from the altitude file
                if (locationUserDefined.Coordinates.Altitude == null)
                {
                    locationUserDefined.Coordinates.Altitude = DllHelper.GetAltitude(locationUserDefined);
                }

                // if we didn't understand the timezone, compute it from the coordinates
                if (timezoneFound == false)
                {
                    locationUserDefined.timezone = DllHelper.GetTimezone(locationUserDefined);
                }
                // if no id was given, add a unique identifier
                if (!uniqueIdFound)
                {
                    // Rows without an id get a fresh GUID, so every imported location has one even
                    // when the file has none.
                    locationUserDefined.id = System.Guid.NewGuid().ToString();
                }

                returnValue.Add(locationUserDefined);

                j++;
            }

            // Be nice: close the csv file.
            csvReader.Close();

            return returnValue;
        }

        public static ObservableCollection<LocationUserDefined> ImportLocationsFromXML(string filename)
        {
            var returnValue = new ObservableCollection<LocationUserDefined>();

            // A missing file gives an empty collection instead of an exception.
            if (!File.Exists(filename)) return returnValue;
            try
            {
                var doc = XElement.Load(filename);
                var locs = doc.Descendants("location");

                // An entry is skipped silently if it lacks a name, latitude or longitude, or if
                // its latitude or longitude does not parse as an invariant-culture number.
                foreach (var l in locs)
                {
                    var nameElement = l.Element("name");
                    if (nameElement == null)
                    {
                        continue;
                    }
                    var name = nameElement.Value;

                    var latitudeElement = l.Element("latitude");
                    if (latitudeElement == null)
                    {
                        continue;
                    }
                    double latitude;
                    if (!double.TryParse(latitudeElement.Value, NumberStyles.Float, CultureInfo.InvariantCulture, out latitude))
                    {
                        continue;
                    }

                    var longitudeElement = l.Element("longitude");
                    if (longitudeElement == null)
                    {
                        continue;
                    }
                    double longitude;
                    if (!double.TryParse(longitudeElement.Value, NumberStyles.Float, CultureInfo.InvariantCulture, out longitude))
                    {
                        continue;
                    }
                    var coordinates = new Coordinates(latitude, longitude);

                    var uniqueIdAttribute = l.Attribute("id");
                    // The id is read from an attribute rather than a child element, which matches
                    // what ExportLocationsToXML writes; when it is absent a new GUID is generated.
                    var id = uniqueIdAttribute == null ? Guid.NewGuid().ToString() : uniqueIdAttribute.Value;

                    var situation = default(LocationSituations);
                    var situationElement = l.Element("situation");
                    if (situationElement != null)
                    {
                        // This Enum.TryParse call is case-sensitive and leaves the default
                        // situation when the text does not match.
                        Enum.TryParse(situationElement.Value, out situation);
                    }

                    var altitudeElement = l.Element("altitude");
                    if (altitudeElement == null)
                    {
                        // A missing altitude element is looked up from the data directory by
                        // coordinates. An altitude that is present but unparsable becomes 0,
                        // because TryParse sets its output to 0 on failure.
                        coordinates.Altitude = meteonorm7DllAccess.Utilities.GetAltitude(latitude, longitude, Directories.DataDirectory, true);
                    }
                    else
                    {
                        double altitude;
                        double.TryParse(altitudeElement.Value, NumberStyles.Float, CultureInfo.InvariantCulture, out altitude);
                        coordinates.Altitude = altitude;
                    }

                    var timezoneElement = l.Element("timezone");
                    double timezone;
                    if (timezoneElement == null)
                    {
                        // Timezone follows the same rule as altitude: it is looked up when the
                        // element is missing and becomes 0 when it cannot be parsed.
                        timezone = meteonorm7DllAccess.Utilities.GetTimezone(latitude, longitude, Directories.DataDirectory);
                    }
                    else
                    {
                        double.TryParse(timezoneElement.Value, NumberStyles.Float, CultureInfo.InvariantCulture, out timezone);
                    }

                    var timereferenceElement = l.Element("timereference");

                    double timereference;
                    if (timereferenceElement == null)
                    {
                        // Without a timereference element the value -30 is used.
                        timereference = -30;
                    }
                    else
                    {
                        double.TryParse(timereferenceElement.Value, NumberStyles.Float, CultureInfo.InvariantCulture, out timereference);
                    }

                    returnValue.Add(new LocationUserDefined
                                        {
                                            id = id,
                                            name = name,
                                            Coordinates = coordinates,
                                            situation = situation,
                                            timezone = timezone,
                                            timereference = timereference
                                        });
                }
            }
            catch (Exception e)
            {
                // Errors such as malformed XML are logged, and locations added before the failure
                // are still returned.
                Logger.Exception(e);
            }
            return returnValue;
        }

        public static void ExportLocationsToFile(string filename, IEnumerable<LocationUserDefined> locations)
        {
            // Only .xml and .csv are written; any other extension returns without writing
            // anything.
            switch (Path.GetExtension(filename)?.ToLower())
            {
                case ".xml":
                    ExportLocationsToXML(filename, locations);
                    break;
                case ".csv":
                    ExportLocationsToCSV(filename, locations);
                    break;
            }

        }

        private static void ExportLocationsToCSV(string filename, IEnumerable<LocationUserDefined> locations)
        {
            // Open a file stream on disk
            using (StreamWriter outputFile = new StreamWriter(filename, false, Encoding.UTF8))
            {
                // Create the header-line
                outputFile.WriteLine(string.Format("name;latitude;longitude;altitude;situation;timezone;timereference;id"));

                // Create one line per location
                foreach (LocationUserDefined location in locations)
                {
                    // Each line follows the semicolon header written above, and the file is
                    // overwritten rather than appended to. Invariant culture keeps decimal points,
                    // so ImportLocationsFromCSV can parse the numbers. The name is quoted so
                    // separators inside it survive. Situation is written as its enum name, which
                    // the reader matches ignoring case. A null altitude becomes an empty field,
                    // which the reader later fills by lookup.
                    outputFile.WriteLine(string.Format(CultureInfo.InvariantCulture,
                        "\"{0}\";{1};{2};{3};{4};{5};{6};{7}",
                        location.name,
                        location.Coordinates.Latitude,
                        location.Coordinates.Longitude,
                        location.Coordinates.Altitude,
                        location.situation,
                        location.timezone,
                        location.timereference,
                        location.id
                        ));
                }
            }
        }

        public static void ExportLocationsToXML(string filename, IEnumerable<LocationUserDefined> locations)
        {
            var doc = new XElement("userdefinedlocations");
            foreach (LocationUserDefined location in locations)
            {
                // The element names match those ImportLocationsFromXML looks for; XElement writes
                // the numbers in XML's culture-independent format, which the reader's invariant
                // parsing accepts.
                var locationElement = new XElement("location",
                                                   new XElement("name", location.name),
                                                   new XElement("latitude", location.Coordinates.Latitude),
                                                   new XElement("longitude", location.Coordinates.Longitude),
                                                   new XElement("altitude", location.Coordinates.Altitude),
                                                   new XElement("timezone", location.timezone),
                                                   new XElement("timereference", location.timereference),
                                                   new XElement("situation", location.situation)
                    );
                // The id goes into an attribute, where the XML reader expects it.
                locationElement.SetAttributeValue("id", location.id);

                doc.Add(locationElement);
            }
            // Save replaces any existing file of that name.
            doc.Save(filename);
        }
    }
}
