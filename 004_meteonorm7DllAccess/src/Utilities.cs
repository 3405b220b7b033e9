using System;
using System.Collections.Generic;
using System.Reflection;
using System.IO;
using meteonorm7DllAccess.Calculations;
using meteonorm7DllAccess.Calculations.Helpers;
 
namespace meteonorm7DllAccess
{
    public class Utilities
    {
        /// <summary>
        /// Gets the altitude for use in Meteonorm.
        /// </summary>
        /// <param name="latitude">The latitude in decimal-degrees format.</param>
        /// <param name="longitude">The longitude in decimal-degrees format. Southern latitudes are negative.</param>
        /// <param name="dataDirectory">The perl-directory to check for the location of the ETOPO2 file.</param>
        /// <param name="checkOnline">If true, the ETOPO database will be checked; otherwise the synthetic method will be used.</param>
        /// <returns>Returns null if the altitude calculation fails for some reason.</returns>
        public static float? GetAltitude(double latitude, double longitude, string dataDirectory, bool checkOnline = true)
        {
            if (latitude > 90 || latitude < -90 || Math.Abs(longitude) > 180)
                return null;
            return ((float)ModelData.MathHelpers.AltitudeX(dataDirectory + "\\", (float)latitude, (float)longitude, checkOnline)).AsNullable();
        }
 
        /// <summary>
        /// Gets the mean altitude of an area covering a 2x2km square.
        /// </summary>
        /// <param name="latitude">The latitude in decimal-degrees format.</param>
        /// <param name="longitude">The longitude in decimal-degrees format. Southern latitudes are negative.</param>
        /// <param name="dataDirectory">The perl-directory to check for the location of the ETOPO2 file.</param>
        /// <returns>Returns null if the altitude calculation fails for some reason.</returns>
        public static float? Get2KmMeanAltitude(double latitude, double longitude, string dataDirectory)
        {
            if (latitude > 90 || latitude < -90 || Math.Abs(longitude) > 180)
                return null;
            return ModelData.MathHelpers.Altitude_europe_2km((float)latitude, (float)longitude, dataDirectory + "\\").AsNullable();
        }
 
        /// <summary>
        /// Gets the timezone of the provided location.
        /// </summary>
        /// <param name="latitude">The latitude in decimal-degrees format.</param>
        /// <param name="longitude">The longitude in decimal-degrees format.Southern latitudes are negative.</param>
        /// <param name="dataDirectory">The perl-directory to check for the location of the hs_pol.dat file.</param>
        public static float GetTimezone(double latitude, double longitude, string dataDirectory)
        {
            return ModelData.InterPolation.calc_timezone(dataDirectory + "\\", (float)latitude, (float)longitude);
        }
 
        /// <summary>
        /// Gets the horizon line (elevation and azimuth values) of the given location
        /// </summary>
        /// <param name="latitude">The latitude of the location</param>
        /// <param name="longitude">The longitude of the location</param>
        /// <param name="altitude">The altitude of the location</param>
        /// <param name="dataDirectory">The data directory</param>
        /// <param name="minElevation">The minimum elevation above the horizon to be evaluated in degrees (Horizon is only valid for elevation larger or equal to minElevation)</param>
        /// <returns>A list of horizon points from azimuth 0 to 360 in degrees, increased by 1 degree at each point.</returns>
        public static List<HorizonPoint> GetHorizon(double latitude, double longitude, double altitude, string dataDirectory, int minElevation = 2)
        {
            return Horizon.CalculateHorizonLine(latitude, longitude, altitude, dataDirectory, minElevation);
        }
 
        /// <summary>
        /// Gets an array of hourly elevation and azimuth angles for a given year.
        /// </summary>
        /// <param name="latitude"></param>
        /// <param name="longitude"></param>
        /// <param name="altitude"></param>
        /// <param name="year"></param>
        /// <param name="timezone"></param>
        /// <param name="timereference"></param>
        /// <param name="acknowledgeTimeReference"></param>
        public static DoublePoint[] GetHourlySunPosition(double latitude, double longitude, double? altitude, int year, double timezone, double timereference, bool acknowledgeTimeReference)
        {
            int hoursInYear = ((DateTime.IsLeapYear(year)) ? 366 : 365) * 24;
            DoublePoint[] results = new DoublePoint[hoursInYear];
            ModelData.mnd_class1.get_sp_data values = ModelData.mnd_module2.get_solar_position(latitude, longitude, altitude.AsNonNullable(), timezone, timereference, year, acknowledgeTimeReference);
 
            for (int i = 0; i < hoursInYear; i++)
            {
                results[i] = new DoublePoint(Helpers.RadiansToDegrees(values.fd[0, i]), Helpers.RadiansToDegrees(values.fd[1, i]));
            }
            return results;
        }
 
        /// <summary>
        /// Gets an array of 15-min elevation and azimuth angles for a given year.
        /// </summary>
        /// <param name="latitude"></param>
        /// <param name="longitude"></param>
        /// <param name="altitude"></param>
        /// <param name="year"></param>
        /// <param name="timezone"></param>
        /// <param name="timereference"></param>
        /// <param name="acknowledgeTimeReference"></param>
        public static DoublePoint[] Get15MinSunPosition(double latitude, double longitude, double? altitude, int year, double timezone, double timereference, bool acknowledgeTimeReference)
        {
            int quarterHoursInYear = ((DateTime.IsLeapYear(year)) ? 366 : 365) * 24 * 4;
            DoublePoint[] results = new DoublePoint[quarterHoursInYear];
            ModelData.mnd_class1.get_sp_data15 values = ModelData.mnd_module2.get_solar_position_15min(latitude, longitude, altitude.AsNonNullable(), timezone, timereference, year, acknowledgeTimeReference);
 
            for (int i = 0; i < quarterHoursInYear; i++)
            {
                results[i] = new DoublePoint(Helpers.RadiansToDegrees(values.fd[0, i]), Helpers.RadiansToDegrees(values.fd[1, i]));
            }
            return results;
        }
 
        /// <summary>
        /// Gets a dictionary of dates and solar positions, in hourly resolution.
        /// </summary>
        /// <param name="latitude"></param>
        /// <param name="longitude"></param>
        /// <param name="altitude"></param>
        /// <param name="year"></param>
        /// <param name="timezone"></param>
        /// <param name="timereference"></param>
        /// <param name="acknowledgeTimeReference"></param>
        public static Dictionary<DateTime, DoublePoint> GetHourlySunPositionWithDates(double latitude, double longitude, double? altitude, int year, double timezone, double timereference, bool acknowledgeTimeReference)
        {
            DoublePoint[] sunPositions = GetHourlySunPosition(latitude, longitude, altitude, year, timezone, timereference, acknowledgeTimeReference);
            Dictionary<DateTime, DoublePoint> result = new Dictionary<DateTime, DoublePoint>(sunPositions.Length);
            DateTime begin = new DateTime(year,1,1);
 
            for (int i = 0; i < sunPositions.Length; i++)
            {
                result.Add(begin.AddHours(i), sunPositions[i]);
            }
 
            return result;
        }
 
        /// <summary>
        /// Gets the version number of Meteonorm.dll.
        /// </summary>
        public static string GetMeteonormVersion()
        {
            return Assembly.GetExecutingAssembly().GetName().Version.ToString();
        }
 
        /// <summary>
        /// Gets the build-date of Meteonorm.dll.
        /// </summary>
        public static string GetMetenormBuildDate()
        {
            return RetrieveLinkerTimestamp(Assembly.GetExecutingAssembly().Location).ToString("yyyy-MM-dd");
        }
 
        /// <summary>
        /// Gets the build-date of the Meteonorm.dll file referenced by the given filepath.
        /// </summary>
        /// <param name="filePath">The path to the meteonorm.dll file.</param>
        private static DateTime RetrieveLinkerTimestamp(string filePath)
        {
            byte[] d = new byte[2048];
            Stream s = null;
            try
            {
                s = new FileStream(filePath, FileMode.Open, FileAccess.Read);
                s.Read(d, 0, 2048);
            }
            finally
            {
                if (s != null)
                {
                    s.Close();
                }
            }
            int i = BitConverter.ToInt32(d, 0x3c);
            int secondsSince1970 = BitConverter.ToInt32(d, i + 8);
            DateTime dt = new DateTime(1970, 1, 1, 0, 0, 0, DateTimeKind.Utc);
            dt = dt.AddSeconds(secondsSince1970);
            dt = dt.ToLocalTime();
            return dt;
        }
    }
}
