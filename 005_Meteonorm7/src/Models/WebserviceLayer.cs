/*
 * Performs the program's HTTP calls. It builds service URLs from the WebserviceLayerUrls format
 * strings and a location's coordinates, downloads them through FetchURL, and parses the XML, JSON
 * or tab-separated replies into HorizonPoint lists, ImportedData, UpdateInfo and SubscriptionInfo.
 * FetchURL tries each request twice with a proxy chosen from settings and returns null if both
 * attempts fail. Error handling differs by caller: the horizon and current-data wrappers swallow
 * exceptions and return an empty list or false, update and subscription lookups return objects
 * that may be only partly filled, and the Convert methods throw on malformed input.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Net;
using System.Xml.Linq;
using meteonorm7DllAccess;
using meteonorm7DllAccess.Calculations.Helpers;
using Meteonorm7.Helpers.Misc;
using Newtonsoft.Json.Linq;

namespace Meteonorm7.Models
{
    public static class WebserviceLayer
    {
        public static IWebProxy Proxy()
        {
            // Default: the system proxy with the current user's credentials.
            IWebProxy proxy = WebRequest.GetSystemWebProxy();
            proxy.Credentials = CredentialCache.DefaultCredentials;

            if (Properties.Settings.Default.proxyEnabled)
            {
                try
                {
                    // With proxyEnabled, an explicit proxy replaces the default. If the port is
                    // not an integer or the constructor throws, the error is logged and the system
                    // proxy is kept.
                    proxy = new WebProxy(Properties.Settings.Default.proxyServer, int.Parse(Properties.Settings.Default.proxyPort))
                    {
                        Credentials = new NetworkCredential(Properties.Settings.Default.proxyUsername, Properties.Settings.Default.proxyPassword)
                    };
                }
                catch (Exception ex)
                {
                    Logger.Exception(ex);
                }
            }
            return proxy;
        }

        public static List<HorizonPoint> FetchTopographicalHorizon(Location l)
        {
            var response = new List<HorizonPoint>();

            try
            {
                // A null download, a parse error or a bad number all end in the catch, so callers
                // get an empty list and cannot tell a failure from a horizon with no points.
                response = ConvertResponseToTopographicalHorizon(FetchURL(FetchTopographicalHorizonURL(l)));
            }
            catch (Exception ex)
            {
                Logger.Exception(ex);
            }

            return response;
        }

        public static string FetchTopographicalHorizonURL(Location l)
        {
            // Invariant culture keeps '.' as the decimal separator, so 46.5 never becomes "46,5"
            // in the URL.
            return String.Format(CultureInfo.InvariantCulture, WebserviceLayerUrls.HorizonService, l.Coordinates.Latitude, l.Coordinates.Longitude, Properties.Settings.Default.MDXKey);
        }

        public static List<HorizonPoint> ConvertResponseToTopographicalHorizon(string response)
        {
            var points = new List<HorizonPoint>();
            XElement doc = XElement.Parse(response);
            IEnumerable<XElement> rows = doc.Descendants("row");
            foreach (XElement element in rows)
            {
                XElement xAzimuth = element.Element("value_azimuth");
                XElement xElevation = element.Element("value_elevation");
                // A row is skipped if it lacks either value. int.Parse throws on a fractional
                // value such as "12.5", which aborts the whole conversion.
                if (xAzimuth != null && xElevation != null)
                {
                    points.Add(new HorizonPoint(int.Parse(xAzimuth.Value, CultureInfo.InvariantCulture), int.Parse(xElevation.Value, CultureInfo.InvariantCulture)));
                }
            }
            return points;
        }

        public static bool FetchCurrentData(Location l, int year, int month, out ImportedData data)
        {
            // data is assigned before the try so the out parameter has a value even when false is
            // returned.
            data = new ImportedData();
            data.Year = year;

            try
            {
                data = ConvertResponseToImportedData(FetchURL(FetchCurrentDataURL(l, year, month)));
                // Year is set again because the converter builds a new ImportedData without
                // setting Year.
                data.Year = year;
            }
            catch (Exception ex)
            {
                Logger.Exception(ex);
                return false;
            }

            return true;
        }

        public static string FetchCurrentDataURL(Location l, int year, int month)
        {
            // The range spans twelve months starting with the requested one and always ends on the
            // 28th. Example: year 2020, month 3 gives "2020-03-01,2021-02-28", and month 1 gives
            // "2020-01-01,2020-12-28".
            string dateRange = String.Format("{0}-{1:00}-01,{2}-{3:00}-28", year, month, (month == 1) ? year : year + 1, (month == 1) ? 12 : month - 1);
            // A null altitude formats as an empty string.
            return String.Format(CultureInfo.InvariantCulture, WebserviceLayerUrls.MonthlyDataService, l.Coordinates.Latitude, l.Coordinates.Longitude, l.Coordinates.Altitude, dateRange);
        }

        public static string FetchTimeSeriesDataURL(Location l, int year, int month, string periodicity, string serial)
        {

            // Example: year 2020, month 3 gives "01-03-2020 to 01-03-2021".
            string dateRange = String.Format("01-{0:00}-{1} to 01-{2:00}-{3}", month, year, month, year+1);
            return String.Format(CultureInfo.InvariantCulture, WebserviceLayerUrls.TimeseriesService, l.Coordinates.Latitude, l.Coordinates.Longitude, dateRange, periodicity, serial, month, year);
        }

        public static ImportedData ConvertResponseToImportedData(string response)
        {
            var importedData = new ImportedData();

            XElement doc = XElement.Parse(response);
            // Every results element is processed. If several are present, later ones overwrite the
            // same month slots.
            IEnumerable<XElement> rows = doc.Descendants("results");
            foreach (XElement element in rows)
            {
                // Element names carry the month as a suffix, for example temperature_1 through
                // temperature_12. Missing elements leave that slot untouched.
                for (int i = 1; i <= 12; i++)
                {
                    XElement xTemp = element.Element("temperature_" + i);
                    if (xTemp != null)
                    {
                        importedData.SetValue(ImportedDataHeaders.tt, i, float.Parse(xTemp.Value, CultureInfo.InvariantCulture));
                    }

                    XElement xGHRad = element.Element("radiation_" + i);
                    if (xGHRad != null)
                    {
                        importedData.SetValue(ImportedDataHeaders.gh, i, float.Parse(xGHRad.Value, CultureInfo.InvariantCulture));
                    }

                    XElement xTMinV = element.Element("temp_min_" + i);
                    if (xTMinV != null)
                    {
                        importedData.SetValue(ImportedDataHeaders.tddmin, i, float.Parse(xTMinV.Value, CultureInfo.InvariantCulture));
                    }

                    XElement xTMaxV = element.Element("temp_max_" + i);
                    if (xTMaxV != null)
                    {
                        importedData.SetValue(ImportedDataHeaders.tddmax, i, float.Parse(xTMaxV.Value, CultureInfo.InvariantCulture));
                    }

                    XElement xTMinAbs = element.Element("temp_absmin_" + i);
                    if (xTMinAbs != null)
                    {
                        importedData.SetValue(ImportedDataHeaders.thmin, i, float.Parse(xTMinAbs.Value, CultureInfo.InvariantCulture));
                    }

                    XElement xTMaxAbs = element.Element("temp_absmax_" + i);
                    if (xTMaxAbs != null)
                    {
                        importedData.SetValue(ImportedDataHeaders.thmax, i, float.Parse(xTMaxAbs.Value, CultureInfo.InvariantCulture));
                    }

                    XElement xRR = element.Element("rr_" + i);
                    if (xRR != null)
                    {
                        importedData.SetValue(ImportedDataHeaders.rr, i, float.Parse(xRR.Value, CultureInfo.InvariantCulture));
                    }

                    XElement xRD = element.Element("rd_" + i);
                    if (xRD != null)
                    {
                        importedData.SetValue(ImportedDataHeaders.rd, i, float.Parse(xRD.Value, CultureInfo.InvariantCulture));
                    }
                }

                var xRadDataQuality = element.Element("quality_gh");
                if (xRadDataQuality != null)
                {
                    // The integer code is cast directly to the enum, so an unknown number produces
                    // an unnamed enum value rather than an error.
                    importedData.RadiationDataQuality = (ImportedDataQuality)int.Parse(xRadDataQuality.Value);
                }

                var xAirDataQuality = element.Element("quality_tt");
                if (xAirDataQuality != null)
                {
                    importedData.TemperatureDataQuality = (ImportedDataQuality)int.Parse(xAirDataQuality.Value);
                }
            }
            return importedData;
        }

        public static ImportedData ConvertCSVResponseToImportedData(string response)
        {
            string[] responses = response.Split(new[] { "\r\n", "\r", "\n" }, StringSplitOptions.None);
            // Case-sensitive comparison of the first 15 characters, which is exactly the length of
            // the marker text.
            if (responses[0].Truncate(15) != "mn7 import file")
            {
                throw new Exception(string.Format("Not a valid Meteonorm 7 import file, first line was: {0}", responses[0]));
            }

            var importedData = new ImportedData();

            foreach (string part in responses[0].Split(';'))
            {
                string[] key_value = part.Split('=');
                // Parts without exactly one '=', including the marker itself, are ignored. Keys
                // are matched case-insensitively.
                if (key_value.Length != 2)
                {
                    continue;
                }

                string key = key_value[0];
                string value = key_value[1];

                switch (key.ToLower())
                {
                    case "year":
                        importedData.Year = int.Parse(value, CultureInfo.InvariantCulture);
                        break;
                    case "qa_gh_m":
                        importedData.RadiationDataQualityPercentage = float.Parse(value, CultureInfo.InvariantCulture);
                        break;
                    case "qa_ta_m":
                        importedData.TemperatureDataQualityPercentage = float.Parse(value, CultureInfo.InvariantCulture);
                        break;
                }
            }


            string[] headers = responses[1].Split('\t');

            const int firstDataLine = 2;

            for (int i = 1; i <= 12; i++)
            {
                string[] values = responses[firstDataLine + i - 1].Split('\t');
                // A row may have at most one more field than there are headers. Wider rows are
                // skipped entirely, and the extra field of an accepted row is dropped because j
                // stays below headers.Length.
                if (values.Length <= headers.Length + 1) // Sometimes there is an additional \t at the end of the data, don't know why
                {
                    var d = new Dictionary<string, string>();
                    for (int j = 0; j < values.Length && j < headers.Length; j++)
                    {
                        string key = headers[j].ToLowerInvariant();
                        // Header names are lower-cased, so two headers that differ only in case
                        // make Add throw ArgumentException.
                        d.Add(key, values[j]);
                    }
                    // The month comes from the m column, not from the row position, so rows may
                    // appear in any order. A row whose m cannot be parsed is ignored.
                    if (d.ContainsKey("y") && d.ContainsKey("m"))
                    {
                        float? y = ParseToNumber.ToNullableFloat(d["y"]);
                        int? month = ParseToNumber.ToNullableInt(d["m"]);
                        if (month != null)
                        {
                            importedData.SetValue(ImportedDataHeaders.y, (int)month, y);
                            foreach (KeyValuePair<string, string> entry in d)
                            {
                                float? val = ParseToNumber.ToNullableFloat(entry.Value);

                                // "tt" and "ta" both fill the temperature slot. Unknown headers,
                                // including y and m themselves, fall through, and an unparseable
                                // cell stores null.
                                switch (entry.Key)
                                {
                                    case "tt":
                                    case "ta":
                                        importedData.SetValue(ImportedDataHeaders.tt, (int)month, val);
                                        break;
                                    case "gh":
                                        importedData.SetValue(ImportedDataHeaders.gh, (int)month, val);
                                        break;
                                    case "td":
                                        importedData.SetValue(ImportedDataHeaders.td, (int)month, val);
                                        break;
                                    case "ff":
                                        importedData.SetValue(ImportedDataHeaders.ff, (int)month, val);
                                        break;
                                    case "rr":
                                        importedData.SetValue(ImportedDataHeaders.rr, (int)month, val);
                                        break;
                                }
                            }
                        }
                    }
                }
            }

            return importedData;
        }

        public static UpdateInfo FetchCurrentUpdateInformation()
        {
            return FetchUpdateInformation(false);
        }

        public static UpdateInfo FetchCurrentBetaUpdateInformation()
        {
            return FetchUpdateInformation(true);
        }

        public static UpdateInfo FetchUpdateInformation(bool beta)
        {
            string uri;

            if (beta)
            {
                uri = $"{WebserviceLayerUrls.UpdateService}?action=currentbeta&channel={Properties.Settings.Default.VersionChannel}";
            }
            else
            {
                uri = $"{WebserviceLayerUrls.UpdateService}?action=currentversion&channel={Properties.Settings.Default.VersionChannel}";
            }

            var ret = new UpdateInfo();

            // FetchURL does not throw but can return null. JObject.Parse then throws inside the
            // try, and ret is returned with its default values.
            var response = FetchURL(uri);
            try
            {
                // Fields are assigned in order, so a missing or unconvertible field stops the
                // sequence. Fields assigned before it keep their values and later ones stay at
                // their defaults.
                JObject versioninfo = JObject.Parse(response);
                ret.Version = new Version((string)versioninfo["version"]);
                ret.URL = (string)versioninfo["url"];
                ret.Size = (int)versioninfo["filesize"];
                ret.ReleaseDate = DateTime.Parse((string)versioninfo["releasedate"], CultureInfo.InvariantCulture);
                ret.SHA256Hash = (string)versioninfo["sha256hash"];
                ret.InfoUrl = (string)versioninfo["infourl"];
            }
            catch (Exception ex)
            {
                Logger.Exception(ex);
            }

            return ret;
        }

        public static SubscriptionInfo FetchSubscriptionInformation(string subscriptionName, string serial)
        {
            var ret = new SubscriptionInfo();
            ret.SubscriptionName = subscriptionName;
            // Starts as not allowed, so any failure below leaves requesting denied.
            ret.RequestingAllowed = false;
            var response = FetchURL(String.Format(WebserviceLayerUrls.SubscriptionCheckService, "subscriptionstatus", subscriptionName, serial));

            try
            {
                JObject subs = JObject.Parse(response);
                if (subs == null)
                {
                    return ret;
                }

                ret.SubscriptionName = (string)subs["subscriptionname"];
                ret.RequestCounter = (int)subs["requestcounter"];
                ret.RequestLimit = (int)subs["requestlimit"];
                ret.RequestingAllowed = (bool)subs["requestingallowed"];
                // A missing expiration date is stored as null instead of causing a parse failure.
                if ((string)subs["expirationdate"] != null)
                {
                    ret.Expiration = DateTime.Parse((string)subs["expirationdate"], CultureInfo.InvariantCulture);
                }
                else
                {
                    ret.Expiration = null;
                }                
            }
            catch (Exception ex)
            {
                Logger.Exception(ex);
            }             

            return ret;
        }

        public static string FetchURL(string url)
        {
            string response;
            // Makes two attempts, each with a fresh WebClient and a freshly built proxy. Both
            // failures are logged, and null is returned after the second one, so every caller must
            // handle null.
            try
            {
                using (var client = new WebClient())
                {
                    client.Proxy = Proxy();
                    response = client.DownloadString(url);
                }
            }
            catch (Exception ex)
            {
                Logger.Exception(ex);
                try
                {
                    using (var client = new WebClient())
                    {
                        client.Proxy = Proxy();
                        response = client.DownloadString(url);
                    }
                }
                catch (Exception e)
                {
                    Logger.Exception(e);
                    response = null;
                }
            }

            return response;
        }
    }
}
