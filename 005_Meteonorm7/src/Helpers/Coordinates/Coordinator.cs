using System;

namespace Meteonorm7.Helpers.Coordinates
{
    /// <summary>
    /// Geographic coordinates on the WGS84 ellipsoid, in degrees (east and north positive), altitude in m
    /// </summary>
    public class WGS84
    {
        public WGS84(double latitude, double longitude) : this(latitude, longitude, null)
        {
        }

        public WGS84(double latitude, double longitude, double? altitude)
        {
            Latitude = latitude;
            Longitude = longitude;
            Altitude = altitude;
        }

        public double Latitude { get; set; }
        public double Longitude { get; set; }
        public double? Altitude { get; set; }
    }

    /// <summary>
    /// Swiss grid coordinates (CH1903 / LV03) in m, named as swisstopo names them:
    /// X is the northing (about 200 000 at Bern), Y the easting (about 600 000)
    /// </summary>
    public class CH1903
    {
        public CH1903(double x, double y) : this(x, y, null)
        {
        }

        public CH1903(double x, double y, double? altitude)
        {
            X = x;
            Y = y;
            Altitude = altitude;
        }

        public double X { get; set; }
        public double Y { get; set; }
        public double? Altitude { get; set; }
    }

    /// <summary>
    /// Conversions between WGS84 and the Swiss grid (swisstopo's approximate formulas, accurate to about 1 m)
    /// and distances on the earth
    /// </summary>
    public static class Coordinator
    {
        private const double EarthRadiusKm = 6371.0;

        public static CH1903 WGS2CH(WGS84 wgs)
        {
            // auxiliary values: differences to Bern in units of 10000"
            double phi = (wgs.Latitude * 3600 - 169028.66) / 10000;
            double lambda = (wgs.Longitude * 3600 - 26782.5) / 10000;

            double y = 600072.37
                       + 211455.93 * lambda
                       - 10938.51 * lambda * phi
                       - 0.36 * lambda * phi * phi
                       - 44.54 * lambda * lambda * lambda;
            double x = 200147.07
                       + 308807.95 * phi
                       + 3745.25 * lambda * lambda
                       + 76.63 * phi * phi
                       - 194.56 * lambda * lambda * phi
                       + 119.79 * phi * phi * phi;
            double? altitude = wgs.Altitude - 49.55 + 2.73 * lambda + 6.94 * phi;

            return new CH1903(x, y, altitude);
        }

        public static WGS84 CH2WGS(CH1903 ch)
        {
            // auxiliary values: differences to Bern in units of 1000 km
            double y = (ch.Y - 600000) / 1000000;
            double x = (ch.X - 200000) / 1000000;

            double lambda = 2.6779094
                            + 4.728982 * y
                            + 0.791484 * y * x
                            + 0.1306 * y * x * x
                            - 0.0436 * y * y * y;
            double phi = 16.9023892
                         + 3.238272 * x
                         - 0.270978 * y * y
                         - 0.002528 * x * x
                         - 0.0447 * y * y * x
                         - 0.0140 * x * x * x;
            double? altitude = ch.Altitude + 49.55 - 12.60 * y - 22.64 * x;

            // units of 10000" to degrees
            return new WGS84(phi * 100 / 36, lambda * 100 / 36, altitude);
        }

        /// <summary>
        /// Great-circle distance in km (haversine formula on a sphere of the earth's mean radius)
        /// </summary>
        public static double DistanceBetween(WGS84 from, WGS84 to)
        {
            double lat1 = ToRadians(from.Latitude), lat2 = ToRadians(to.Latitude);
            double dLat = lat2 - lat1, dLon = ToRadians(to.Longitude - from.Longitude);
            double a = Math.Sin(dLat / 2) * Math.Sin(dLat / 2) + Math.Cos(lat1) * Math.Cos(lat2) * Math.Sin(dLon / 2) * Math.Sin(dLon / 2);
            return 2 * EarthRadiusKm * Math.Asin(Math.Min(1, Math.Sqrt(a)));
        }

        private static double ToRadians(double degrees)
        {
            return degrees * Math.PI / 180;
        }
    }
}
