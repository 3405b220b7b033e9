/*
 * Reads a list of batch-mode locations from an XML file or from a delimited text file and builds
 * one LocationBatchMode per row or location element. ImportLocationsFromBatchFile picks the parser
 * by file extension. The delimited parser first counts leading "form"/"save" lines and then maps
 * each field by its lowercased header name. It converts large x/y values from CH1903 to WGS and
 * fills a missing timezone or altitude through DllHelper. A row with a start date also gets
 * monthly data through FetchMonthlyData, which uses stored data or a licensed web request. The XML
 * parser skips incomplete elements and logs errors, while the delimited parser throws
 * FormatException at the first bad row.
 */
using Meteonorm7.Helpers;
using Meteonorm7.Helpers.Coordinates;
using Meteonorm7.Helpers.Misc;
using Meteonorm7.Models;
using meteonorm7DllAccess;
using Microsoft.VisualBasic.FileIO;
using System;
using System.Collections.Concurrent;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Net;
using System.Windows;
using System.Xml;
using System.Xml.Linq;

namespace Meteonorm7.Models.Importers
{
    static class BatchModeLocationsImporter
    {
        // entry point for .csv, .tsv or .xml batch mode file format
        public static ObservableCollection<LocationBatchMode> ImportLocationsFromBatchFile(string filename, out int? formatType)
        {
            // formatType is set only on the delimited path; XML files and unknown extensions leave
            // it null.
            formatType = null;
            var extension = Path.GetExtension(filename);

           

            // Path.GetExtension gives null only for a null path; a file with no extension gets an
            // empty string and reaches the default case below.
            if (extension == null)
                return new ObservableCollection<LocationBatchMode>();

            // The extension is lowercased, so ".CSV" also matches. .txt and .tsv files use the
            // same parser as .csv because tab is one of its delimiters.
            switch (extension.ToLower())
            {
                case @".xml":
                   
                    return ImportLocationsFromXML(filename);
                case @".csv":
                case @".txt":
                case @".tsv":
                    return ImportLocationsFromCSV(filename, out formatType);
                default:
                    // An unsupported extension gives an empty collection, not an error.
                    return new ObservableCollection<LocationBatchMode>();
            }
        }

        static ObservableCollection<LocationBatchMode> ImportLocationsFromCSV(string filename, out int? formatType)
        {

            var locationsFromBatchFile = new ObservableCollection<LocationBatchMode>();
           
            formatType = null;

            // This counts the preamble. Lines are read lazily, and the loop stops at the first
            // line that does not start with "form" or "save", so only a leading block is counted.
            // For example, "format=1", "save=…" and then "name;lat;lon" give offset 2, so two
            // lines are skipped before the header.
            var lines = File.ReadLines(filename);
            var offset = 0;
            foreach (var line in lines)
            {
                bool break_all = false;
                // Each line is compared by its truncated, lowercased start; any other prefix ends
                // the preamble.
                switch (line.Truncate(4).ToLower())
                {
                    #region Format I

                    case @"form":
                        try
                        {
                            var keyAndValue = line.Split('='); //e.g. format=1
                            if (keyAndValue.Length == 2)
                            {
                                // A value that is not a number, such as "format=abc", is only
                                // logged. The line still counts toward offset, and a line with two
                                // '=' signs leaves formatType unchanged.
                                formatType = int.Parse(keyAndValue[1]);
                            }
                        }
                        catch (Exception ex)
                        {
                            Logger.Exception(ex);
                        }
                        offset++;
                        break;
                    #endregion
                    // A "save" line only advances offset; its content is not used here.
                    case @"save":
                        offset++;
                        break;
                    default:
                        break_all = true;
                        break;
                }
                if(break_all)
                    break;
            }
            // The file is opened a second time with TextFieldParser. Any of comma, semicolon or
            // tab separates fields, so an unquoted name that contains a comma is split into two
            // fields.
            var csvReader = new TextFieldParser(filename);
            csvReader.SetDelimiters(new string[] {@",", @";", "\t"});
            csvReader.TextFieldType = FieldType.Delimited;
            // This skips the preamble lines counted above, so the next ReadFields call reads the
            // header row.
            for (var i = 0; i < offset; i++)
            {
                csvReader.ReadLine();
            }
            // ReadFields returns null at end of data, for example when the file holds only
            // preamble lines, and that case is rejected as an invalid header.
            var headers = csvReader.ReadFields();

            if (headers == null)
            {
                csvReader.Close();
                throw new FormatException("Header line invalid.");
            }

            // Keys are column positions, so duplicate header names do no harm. A header that
            // matches no case below has its values ignored.
            var headerDictionary = new Dictionary<int, string>();

            var counter = 0;
            foreach (var header in headers)
            {
                headerDictionary.Add(counter, header.ToLowerInvariant().Trim());
                counter++;
            }

            // rowcounter is 1 for the first data row; rowcounter + offset is the line number shown
            // in error messages.
            var rowcounter = 1;
            while (!csvReader.EndOfData)
            {
                var fields = csvReader.ReadFields();
                if (fields == null)
                {
                    csvReader.Close();
                    throw new FormatException(string.Format("Location line {0} invalid.", rowcounter + offset));
                } 
                // Every row must have exactly as many fields as the header. One missing or extra
                // column stops the whole import, and the parser is closed first.
                if (headerDictionary.Count != fields.Length)
                {
                    csvReader.Close();
                    throw new FormatException(string.Format("Location line {0} content doesn't correspond to the header line.", rowcounter + offset));
                }
               

                // These are the defaults: coordinates 0/0, no altitude, name "n/a" and the Perez
                // tilt model. A non-empty matching field overwrites them.
                LocationBatchMode lbm = new LocationBatchMode
                {
                    Coordinates = {Latitude = 0, Longitude = 0, Altitude = null},
                    name = "n/a"
                };
                
                lbm.Data.BatchModeOverrideTiltModel = TiltModels.Perez;

                // Collects suffixes that are added to the name after the row is parsed: first the
                // tilt model description, then the imported year and month.
                var addToName = "";

                var hasTimeZone = false;
                // x and y are kept raw because the code decides only after the whole row whether
                // they are degrees or CH1903 grid values.
                var x = 0d;
                var y = 0d;
                // Stays null unless a start date column has a value; only then is monthly data
                // fetched for this row.
                var startdate = default(string);
                var fieldcounter = 0;
                foreach (var field in fields)
                {
                    // A blank field keeps the default, but the counter still advances so later
                    // fields stay aligned with their headers.
                    if (string.IsNullOrWhiteSpace(field))
                    {
                        fieldcounter++;
                        continue;
                    }
                    // Any failure on one field is replaced by a FormatException that gives the row
                    // and the 1-based field position, and the original exception is dropped.
                    // Causes include a bad number, an unknown situation, a failed horizon load or
                    // an unknown tilt model.
                    try
                    {
                        switch (headerDictionary[fieldcounter])
                        {
                            case "name":
                                lbm.name = field;
                                break;
                            case "id":
                                lbm.id = field;
                                break;
                            case "lat":
                            case "latitude":
                            case "y":
                                // Parsing uses the invariant culture, so only a point is accepted
                                // as the decimal separator.
                                y = double.Parse(field, CultureInfo.InvariantCulture);
                                break;
                            case "long":
                            case "longitude":
                            case "lon":
                            case "x":
                                x = double.Parse(field, CultureInfo.InvariantCulture);
                                break;
                            case "alt":
                            case "altitude":
                                lbm.Coordinates.Altitude = double.Parse(field, CultureInfo.InvariantCulture);
                                break;
                            case "lage":
                            case "lokal":
                            case "situation":
                                // Enum.Parse is called with ignoreCase true, so "city" and "CITY"
                                // both match.
                                lbm.situation = (LocationSituations)Enum.Parse(typeof(LocationSituations), field, true);
                                break;
                            case "timezone":
                                lbm.timezone = double.Parse(field, CultureInfo.InvariantCulture);
                                // Marks that an explicit timezone was given, so the DllHelper
                                // timezone lookup after the row is skipped.
                                hasTimeZone = true;
                                break;
                            case "timereference":
                                lbm.timereference = double.Parse(field, CultureInfo.InvariantCulture);
                                break;
                            case "hor":
                                // Only the exact lowercase "auto" selects the automatic horizon;
                                // any other text is used as a file path for HorizonImporter.
                                if (field == "auto")
                                {
                                    lbm.Data.HorizonType = HorizonType.Automatic;
                                }
                                else
                                {
                                    lbm.Data.HorizonType = HorizonType.Custom;
                                    lbm.Data.FinalHorizonClean = HorizonImporter.LoadFromDisk(field);
                                }
                                break;
                            case "azimuth":
                            case "azi":
                                // Azimuth and inclination must be whole numbers; a value like
                                // "12.5" fails int.Parse and stops the import.
                                lbm.Data.Azimuth = int.Parse(field, CultureInfo.InvariantCulture);
                                break;
                            case "ele":
                            case "inclination":
                                lbm.Data.Inclination = int.Parse(field, CultureInfo.InvariantCulture);
                                break;
                            case "tilt":
                            case "tiltmodel":
                            case "model gk":
                                // Accepts either the index 0–3 or the model name in any case;
                                // anything else throws and becomes the FormatException above.
                                var tf = field.ToLowerInvariant();
                                switch (tf)
                                {
                                    case "0":
                                    case "perez":
                                        lbm.Data.BatchModeOverrideTiltModel = TiltModels.Perez;
                                        break;
                                    case "1":
                                    case "hay":
                                        lbm.Data.BatchModeOverrideTiltModel = TiltModels.Hay;
                                        break;
                                    case "2":
                                    case "gueymard":
                                        lbm.Data.BatchModeOverrideTiltModel = TiltModels.Gueymard;
                                        break;
                                    case "3":
                                    case "skartveit":
                                        lbm.Data.BatchModeOverrideTiltModel = TiltModels.Skartveit;
                                        break;
                                    default:
                                        throw new Exception($"Unknown tilt model: {field}");
                                }
                                // The suffix is added only when the tilt column has a value, so
                                // rows that keep the default Perez model get no suffix.
                                addToName = $" ({lbm.Data.BatchModeOverrideTiltModel.Description()})";
                                break;
                            case "start date":
                            case "startdate":
                                startdate = field;
                                break;
                        }
                    }
                    catch
                    {
                        csvReader.Close();
                        throw new FormatException(string.Format("Location line {0}, value field {1} could not be understood.", rowcounter + offset, fieldcounter + 1));
                    }
                    fieldcounter++;
                    
                }
                // Values above degree range are read as CH1903 grid values. For example, x=600000,
                // y=200000 is converted to WGS, while x=7.42, y=46.95 is used as longitude and
                // latitude. Negative values never trigger the conversion.
                if (y > 360 || x > 180)
                {
                    lbm.Coordinates = new Coordinates(Coordinator.CH2WGS(new CH1903(x, y, lbm.Coordinates.Altitude)));
                }
                else
                {
                    lbm.Coordinates = new Coordinates(y, x, lbm.Coordinates.Altitude);
                }

                // The timezone lookup runs only after the coordinates above are final, because it
                // is given the location itself.
                if (!hasTimeZone)
                    lbm.timezone = DllHelper.GetTimezone(lbm);

                // The altitude lookup likewise uses the final coordinates; an altitude given in
                // the file is kept.
                if (!lbm.Coordinates.Altitude.HasValue)
                {
                    lbm.Coordinates.Altitude = DllHelper.GetAltitude(lbm);
                }

                // The urban-heat flag is computed once here from the final coordinates.
                lbm.HasUrbanHeat = UrbanHeatCityLimits.Contains(lbm.Coordinates);
               
                
                // Monthly data is fetched row by row, so each row with a start date may cause its
                // own lookup or web request.
                if (startdate != null)
                {
                    // FetchMonthlyData also stores a successful result on the location. This
                    // assignment repeats that, or sets null when nothing could be fetched.
                    lbm.Data.ImportedData = FetchMonthlyData(lbm, startdate);

                    if (lbm.Data.ImportedData != null)
                    {
                        // For example, a year of 2015 and month 6 add " (2015-6)"; the month is
                        // not zero-padded.
                        addToName += $" ({lbm.Data.ImportedData.Year}-{lbm.Data.ImportedData.Month})";
                    }
                }

                // The final name is the original name, then the tilt suffix, then the date suffix.
                lbm.name += addToName;

                locationsFromBatchFile.Add(lbm);
                rowcounter++;
            }
            // The error paths above close the parser before throwing; this closes it after a
            // complete read.
            csvReader.Close();
            return locationsFromBatchFile;
        }

        /// <summary>
        /// Reads location elements at any depth. An element without a name, latitude or longitude,
        /// or with a coordinate that does not parse, is skipped without a message.
        /// </summary>
        static ObservableCollection<LocationBatchMode> ImportLocationsFromXML(string filename)
        {
            var locations = new ObservableCollection<LocationBatchMode>();
            // A missing file gives an empty collection and nothing is logged.
            if (!File.Exists(filename)) return locations;

            try
            {
                XElement root;
                // DTD processing is ignored and no resolver is set, so doctype declarations and
                // external references in the file are not processed.
                var readerSettings = new XmlReaderSettings { DtdProcessing = DtdProcessing.Ignore, XmlResolver = null };
                using (var reader = XmlReader.Create(filename, readerSettings))
                {
                    root = XElement.Load(reader);
                }
                IEnumerable<XElement> elements = root.Descendants("location");

                foreach (XElement element in elements)
                {
                    var nameElement = element.Element("name");
                    if (nameElement == null) continue;
                    var name = nameElement.Value;
                    var latitudeElement = element.Element("latitude");
                    if (latitudeElement == null) continue;
                    if (!double.TryParse(latitudeElement.Value, NumberStyles.Float, CultureInfo.InvariantCulture, out var latitude)) continue;

                    var longitudeElement = element.Element("longitude");
                    if (longitudeElement == null) continue;
                    if (!double.TryParse(longitudeElement.Value, NumberStyles.Float, CultureInfo.InvariantCulture, out var longitude)) continue;

                    // No grid conversion is done here: latitude and longitude are used as degrees
                    // exactly as given.
                    Coordinates coordinates = new Coordinates(latitude, longitude);

                    var idAttribute = element.Attribute("id");
                    // The id attribute is optional; without it a new GUID string is used.
                    var id = idAttribute == null ? Guid.NewGuid().ToString() : idAttribute.Value;

                    // Without a situation element the default is City. Enum.TryParse here is
                    // case-sensitive, unlike the CSV path, and an unrecognized value leaves the
                    // enum's zero value rather than City.
                    LocationSituations situation = LocationSituations.City;
                    var situationElement = element.Element("situation");
                    if (situationElement != null)
                    {
                        Enum.TryParse(situationElement.Value, out situation);
                    }

                    double? altitude;
                    var altitudeElement = element.Element("altitude");
                    if (altitudeElement != null)
                    {
                        // If the altitude element exists, no lookup is done; text that does not
                        // parse gives an altitude of 0.
                        double.TryParse(altitudeElement.Value, NumberStyles.Float, CultureInfo.InvariantCulture, out var tempAltitude);
                        altitude = tempAltitude;
                    }
                    else altitude = Utilities.GetAltitude(latitude, longitude, Directories.DataDirectory, true);

                    coordinates.Altitude = altitude;

                    var timezoneElement = element.Element("timezone");
                    double timezone;
                    if (timezoneElement == null)
                    {
                        // The timezone lookup uses Utilities and the data directory, not DllHelper
                        // as in the CSV path.
                        timezone = Utilities.GetTimezone(latitude, longitude, Directories.DataDirectory);

                    }
                    else
                    {
                        // A timezone that does not parse gives 0.
                        double.TryParse(timezoneElement.Value, NumberStyles.Float, CultureInfo.InvariantCulture, out timezone);
                    }
                    var timereferenceElement = element.Element("timereference");
                    double timereference;
                    if (timereferenceElement == null)
                    {
                        // Without the element the time reference is -30; a value that does not
                        // parse gives 0.
                        timereference = -30;
                    }
                    else
                    {
                        double.TryParse(timereferenceElement.Value, NumberStyles.Float, CultureInfo.InvariantCulture, out timereference);
                    }

                    var model = new LocationBatchMode
                    {
                        id = id,
                        name = name,
                        Coordinates = coordinates,
                        situation = situation,
                        timezone = timezone,
                        timereference = timereference
                    };
                    // There is no "auto" keyword here: any text in a hor element, including
                    // "auto", is loaded as a horizon file path.
                    var horElement = element.Element("hor");
                    if (horElement == null)
                    {
                        model.Data.HorizonType = HorizonType.Automatic;
                    }
                    else
                    {
                        model.Data.HorizonType = HorizonType.Custom;
                        model.Data.FinalHorizonClean = HorizonImporter.LoadFromDisk(horElement.Value);
                    }

                    model.HasUrbanHeat = UrbanHeatCityLimits.Contains(model.Coordinates);

                    locations.Add(model);
                }
            }
            catch (Exception exception)
            {
                // Any exception, such as malformed XML or a failed horizon load, is logged, and
                // the locations parsed up to that point are returned.
                Logger.Exception(exception);
            }
         
            return locations;
        }

       /// <summary>
       /// Accepts "YYYY" or "YYYY-MM". It clamps the values, tries stored monthly data first, falls
       /// back to a licensed web request, and stamps the year and month on
       /// location.Data.ImportedData when data is found.
       /// </summary>
       static ImportedData FetchMonthlyData(LocationBatchMode location, string startDate)
        {
            var startDateParts = startDate.Split('-');
            int year;
            int month;
            switch (startDateParts.Length)
            {
                case 1:
                    // A year alone means January. int.Parse throws on a non-numeric part, and that
                    // exception is not caught here.
                    year = int.Parse(startDateParts[0]);
                    month = 1;
                    break;
                case 0:
                    Logger.Information($"Unable to read start date string: '{startDate}'. Ignoring it.");
                    return null;

                default:
                    // Parts after the month are ignored, so "2015-06-15" gives year 2015 and month
                    // 6.
                    year = int.Parse(startDateParts[0]);
                    month = int.Parse(startDateParts[1]);
                   break;
            }

            // Years below 2009 are raised to 2009 and the month is clamped to 1–12, so "2005-14"
            // becomes 2009-12.
            year = Math.Max(2009, year);
            month = Math.Max(1, Math.Min(12, month));


            // The chosen month is kept only if the same month one year later starts before today.
            // Example: with today on the 10th of March in year Y, April of Y−1 is replaced by
            // March of Y−1, while March of Y−1 is kept.
            if (new DateTime(year + 1, month, 1) >= DateTime.Today)
            {
               
                //set it to the current month of the previous year.
                year = DateTime.Today.Year - 1;
                month = DateTime.Today.Month;
                Logger.Information($"Unable to request data for '{startDate}', too early. Setting it to {year}-{month}");
            }
            ImportedData datamonths;

            // Stored data is tried first; a null result leads to the web request.
            datamonths = MonthlyDataImporter.GetImportedDataForBatchLocation(location, year, month);

            if (datamonths == null)
            {
                // A web request needs a current license because its serial is part of the request
                // URL.
                var app = (App) Application.Current;
                if (app.LicenseManager.CurrentLicense == null)
                {
                    Logger.Information($"No license: monthly data for '{startDate}' cannot be requested.");
                    return null;
                }
                var url = WebserviceLayer.FetchTimeSeriesDataURL(location, year, month, @"monthly", app.LicenseManager.CurrentLicense.Serial);

                // The download uses the proxy from WebserviceLayer. DownloadString and conversion
                // errors are not caught here and reach the CSV import's caller.
                using (var wclient = new WebClient())
                {
                    wclient.Proxy = WebserviceLayer.Proxy();

                    datamonths =
                        WebserviceLayer.ConvertCSVResponseToImportedData(wclient.DownloadString(url));

                    // Only a successful conversion is stamped and saved to user storage, so a
                    // later import of the same location and month can use the stored data.
                    if (datamonths != null)
                    {
                        location.Data.ImportedData = datamonths;
                        location.Data.ImportedData.Year = year;
                        location.Data.ImportedData.Month = month;
                        MonthlyDataImporter.SaveDataToUserStorageForBatchLocations(location);
                    }
                }

            }
            else
            {
                // Data from storage is stamped with the clamped year and month but is not saved
                // again.
                location.Data.ImportedData = datamonths;
                location.Data.ImportedData.Year = year;
                location.Data.ImportedData.Month = month;
            }

            return datamonths;

        }
    }
}
