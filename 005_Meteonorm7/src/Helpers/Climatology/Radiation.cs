using System;

namespace Meteonorm7.Helpers.Climatology
{
    /// <summary>
    /// Conversions between mean irradiance [W/m²] and irradiation sums of a day or of a month
    /// (months 0 to 11 of a year of 365 days; 12 is the whole year)
    /// </summary>
    public static class Radiation
    {
        private static readonly int[] DaysInMonth = { 31, 28, 31, 30, 31, 30, 31, 31, 30, 31, 30, 31, 365 };

        private static float Hours(int month)
        {
            return DaysInMonth[month] * 24f;
        }

        public static float ConvertWtoKWhperM(float w, int month)
        {
            return w * Hours(month) / 1000f;
        }

        public static float ConvertKWhperMToW(float kwh, int month)
        {
            return kwh * 1000f / Hours(month);
        }

        public static float ConvertWtoKWhperD(float w)
        {
            return w * 24f / 1000f;
        }

        public static float ConvertKWhperDToW(float kwh)
        {
            return kwh * 1000f / 24f;
        }

        /// <summary>
        /// W/m² to MJ/m² per month (1 Wh = 3600 J)
        /// </summary>
        public static float ConvertWtoMjperM(float w, int month)
        {
            return w * Hours(month) * 3600f / 1000000f;
        }

        public static float ConvertMJperMtoW(float mj, int month)
        {
            return mj * 1000000f / (Hours(month) * 3600f);
        }
    }

    public static class Temperature
    {
        public static float? FahrenheitToCelcius(float? fahrenheit)
        {
            return (fahrenheit - 32f) * 5f / 9f;
        }

        public static float? CelciusToFahrenheit(float? celcius)
        {
            return celcius * 9f / 5f + 32f;
        }

        /// <summary>
        /// Dew point [°C] from air temperature [°C] and relative humidity [%] (Magnus formula)
        /// </summary>
        public static double DewPoint(float ta, float rh)
        {
            const double a = 17.27, b = 237.7;
            double gamma = a * ta / (b + ta) + Math.Log(rh / 100.0);
            return b * gamma / (a - gamma);
        }
    }
}
