/*
 * Computes sun paths over the horizon for one location and year, for 21 June, 21 December and 21
 * March, plus a reflection path for each. CalculateSunPositions asks the DLL once for the whole
 * year's 15-minute sun positions and keys them by GMT timestamp. GetSunPathForDay then picks the
 * 96 slots of one day from that dictionary. CalculateReflectionPath maps each point through the
 * DLL reflection using the location's Data azimuth and inclination. The separate azimuth and
 * altitude helpers query the DLL for a single instant.
 */
using System;
using System.Collections.Generic;
using Meteonorm7.Helpers.Misc;
using meteonorm7DllAccess;
using meteonorm7DllAccess.Calculations.Helpers;

namespace Meteonorm7.Models
{
    public static class SunPaths
    {
        /// <summary>
        /// Each Reflex value holds the reflection of the path of the same season.
        /// </summary>
        public enum SunPath
        {
            Summer,
            Winter,
            Equinox,
            ReflexSummer,
            ReflexWinter,
            ReflexEquinox
        }

        public static Dictionary<SunPath, List<HorizonPoint>> CalculateSunPaths(Location location, int year)
        {
            // Positions are computed once for the whole year and reused for all three dates.
            var positionsPerInterval = CalculateSunPositions(location, year);

            var result = new Dictionary<SunPath, List<HorizonPoint>>();

            result[SunPath.Summer] = GetSunPathForDay(positionsPerInterval, year, 6, 21);
            result[SunPath.ReflexSummer] = CalculateReflectionPath(location, result[SunPath.Summer]);
            result[SunPath.Winter] = GetSunPathForDay(positionsPerInterval, year, 12, 21);
            result[SunPath.ReflexWinter] = CalculateReflectionPath(location, result[SunPath.Winter]);
            result[SunPath.Equinox] = GetSunPathForDay(positionsPerInterval, year, 3, 21);
            result[SunPath.ReflexEquinox] = CalculateReflectionPath(location, result[SunPath.Equinox]);

            return result;
        }

        public static List<HorizonPoint> GetSunPathForDay(Dictionary<DateTime, HorizonPoint> positions, int year, int month, int day)
        {
            var result = new List<HorizonPoint>();

            // The day starts at midnight of the key timeline, which is GMT, so the path covers the
            // GMT day, not the local day.
            var dayBegin = new DateTime(year, month, day);

            // 96 values with a 15 min interval in a day
            for (var i = 0; i < 96; i++)
            {
                var time = dayBegin.AddMinutes(i * 15);

                // A missing slot is only logged and skipped, so a returned path can hold fewer
                // than 96 points.
                if (positions.ContainsKey(time))
                {
                    result.Add(positions[time]);
                }
                else
                {
                    Logger.Information(string.Format("Sun position not found for {0}", time));
                }
            }

            return result;
        }

        /// <summary>
        /// The result has the same count and order as the input path.
        /// </summary>
        public static List<HorizonPoint> CalculateReflectionPath(Location location, List<HorizonPoint> sunPath)
        {
            var result = new List<HorizonPoint>();

            foreach (var point in sunPath)
            {
                result.Add(CalculateReflection(location, point));
            }

            return result;
        }

        public static Dictionary<DateTime, HorizonPoint> CalculateSunPositions(Location location, int year)
        {
            var positions = new Dictionary<DateTime, HorizonPoint>();

            // time is in GMT
            var polarPositions =
                Utilities.Get15MinSunPosition(location.Coordinates.Latitude, location.Coordinates.Longitude,
                    location.Coordinates.Altitude, year,
                    location.timezone, location.timereference, false);

            // Four 15-minute intervals per hour. polarPositions must hold at least this many
            // entries, or indexing it throws.
            var count15MinIntervals = Time.HoursInAYear(year) * 4;

            var reference = new DateTime(year, 1, 1);

            for (var i = 0; i < count15MinIntervals; i++)
            {
                // Index i maps to Jan 1 00:00 plus 15·i minutes. For example, i = 4 gives 01:00
                // and i = 96 gives Jan 2 00:00.
                var time = reference.AddMinutes(i * 15);

                // this is a cartesian coordinate system with y pointing north and the x axis pointing east
                var sunPosition = new HorizonPoint(polarPositions[i].X, polarPositions[i].Y);

                // GMT time
                positions.Add(time, sunPosition);
            }

            return positions;
        }

        public static double CalculateSunAzimuth(Location location, DateTime time)
        {
            // A missing altitude is passed to the DLL as 0.
            var altitude = location.Coordinates.Altitude != null ? (double) location.Coordinates.Altitude : 0;

            return DLLAccess.GetSunAzimuth(location.Coordinates.Latitude, location.Coordinates.Longitude, altitude, time,
                location.timezone);
        }

        public static double CalculateSunAltitude(Location location, DateTime time)
        {
            var altitude = location.Coordinates.Altitude != null ? (double)location.Coordinates.Altitude : 0;

            return DLLAccess.GetSunAltitude(location.Coordinates.Latitude, location.Coordinates.Longitude, altitude, time,
                location.timezone);
        }

        public static HorizonPoint CalculateReflection(Location location, HorizonPoint sunPosition)
        {
            // The point is converted to the DLL's double-point type and back, so the caller always
            // gets a HorizonPoint.
            var position = sunPosition.AsDoublePoint();

            return DLLAccess.GetReflection(location.Data.Azimuth, location.Data.Inclination, position).AsHorizonPoint();
        }
    }
}
