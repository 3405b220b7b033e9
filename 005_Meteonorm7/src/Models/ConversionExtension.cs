/*
 * Extension methods that convert nullable temperature and radiation values between units, handing
 * the arithmetic to the Temperature and Radiation helpers. Each converter first maps missing input
 * to null, so the legacy sentinel value never reaches a conversion and results stay nullable. The
 * rounded variants reuse the plain converters and round their result to one decimal.
 */
using System;
using Meteonorm7.Helpers.Climatology;
using meteonorm7DllAccess;

namespace Meteonorm7.Models
{
    public static class ConversionExtension
    {
        private const double Epsilon = 0.00001;

        public static float? ToCelcius(this float? fahrenheit)
        {
            // A value matching LegacyValueExtensions.NullValue within Epsilon is treated as
            // missing and returned as null instead of being converted.
            if (fahrenheit - LegacyValueExtensions.NullValue < Epsilon)
                return null;

            return Temperature.FahrenheitToCelcius(fahrenheit);
        }

        public static float? ToFahrenheit(this float? celcius)
        {
            if (celcius - LegacyValueExtensions.NullValue < Epsilon)
                return null;

            return Temperature.CelciusToFahrenheit(celcius);
        }

        public static float? ToCelciusRounded(this float? fahrenheit)
        {
            var celcius = fahrenheit.ToCelcius();

            if (celcius.HasValue)
            {
                // Math.Round with one digit turns 21.66 into 21.7; a null from ToCelcius passes
                // through unchanged.
                return (float)Math.Round(celcius.Value, 1);
            }

            return null;
        }

        public static float? ToFahrenheitRounded(this float? celcius)
        {
            var fahrenheit = celcius.ToFahrenheit();
            if (fahrenheit.HasValue)
            {
                return (float)Math.Round(fahrenheit.Value, 1);
            }

            return null;
        }

        public static float? FromMJm2(this float? MJm2, int month)
        {
            // The explicit null test comes first so that .Value is read only on a non-null input.
            if (MJm2 == null || MJm2 - LegacyValueExtensions.NullValue < Epsilon)
                return null;

            // The month argument is handed on unchanged to Radiation.ConvertMJperMtoW.
            return Radiation.ConvertMJperMtoW(MJm2.Value, month);
        }

        public static float? FromkWhm2Daily(this float? kwhm2Daily)
        {
            if (kwhm2Daily == null || kwhm2Daily - LegacyValueExtensions.NullValue < Epsilon)
                return null;

            return Radiation.ConvertKWhperDToW(kwhm2Daily.Value);
        }

        public static float? FromkWhm2Monthly(this float? kwhm2Monthly, int month)
        {
            if (kwhm2Monthly == null || kwhm2Monthly - LegacyValueExtensions.NullValue < Epsilon)
                return null;

            return Radiation.ConvertKWhperMToW(kwhm2Monthly.Value, month);
        }

        public static float? ToMJm2(this float? wm2, int month)
        {
            if (wm2 == null || wm2 - LegacyValueExtensions.NullValue < Epsilon)
                return null;

            return Radiation.ConvertWtoMjperM(wm2.Value, month);
        }

        public static float? TokWhm2Daily(this float? wm2)
        {
            if (wm2 == null || wm2 - LegacyValueExtensions.NullValue < Epsilon)
                return null;

            return Radiation.ConvertWtoKWhperD(wm2.Value);
        }

        public static float? TokWhm2Monthly(this float? wm2, int month)
        {
            if (wm2 == null || wm2 - LegacyValueExtensions.NullValue < Epsilon)
                return null;

            return Radiation.ConvertWtoKWhperM(wm2.Value, month);
        }
    }
}
