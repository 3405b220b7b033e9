using System;
using ModelData;

namespace meteonorm7DllAccess
{
    /// <summary>
    /// API for Meteo70.dll
    /// </summary>
    static class DLLAccess
    {
        /// <summary>
        /// Performs the calculation of the data
        /// </summary>
        /// <returns>data computed by meteonorm70.dll</returns>
        public static DLLResult Calculate(CalculationSettings calculationSettings) 
        {
            var result = new DLLResult { 
                CalculationSettings = calculationSettings,
                MeteonormVersion = Utilities.GetMeteonormVersion(),
                MeteonormBuildDate = Utilities.GetMetenormBuildDate()
            };

            LegacyAccess.PutSettingsIntoGlobaldefinitions(calculationSettings);
            LegacyAccess.StartCalculation();
            LegacyAccess.GetResultsFromGlobaldefinitions(result);
            return result;
        }
        /// <summary>
        /// Outputs ascii files
        /// </summary>
        /// <param name="result"></param>
        public static void Output(DLLResult result) {
            LegacyAccess.PutResultsIntoGlobaldefinitions(result);
            LegacyAccess.SaveOutput(result);
        }

        public static float[] CalculateTurbidity(double latitude, double longitude, double altitude, string dataDirectory)
        {
            var result = new float[13];
            float yearSum = 0;
            for (int n = 0; n < 12; n++)
            {
                result[n] = Turbidity.TLxx_scs(dataDirectory+ "\\", n, latitude, longitude, altitude);
                yearSum += result[n];
            }
            result[12] = yearSum / 12;
            return result;
        }

        /// <summary>
        /// Returns the sun azimuth 
        /// </summary>
        /// <param name="latitude">The latitude  </param>
        /// <param name="longitude"></param>
        /// <param name="altitude"></param>
        /// <param name="time"></param>
        /// <param name="timezone"></param>
        /// <returns>Sun azimuth in degrees</returns>
        public static double GetSunAzimuth(double latitude, double longitude, double altitude, DateTime time, double timezone) {
            return Helpers.RadiansToDegrees(Sonne.azs_spez((float)latitude, (float)longitude, (float)altitude, (float)timezone, 0, (short)time.Year, (short)(time.DayOfYear - 1), (float)(time.Hour + time.Minute / 60.0), false));
        }
        /// <summary>
        /// Return the solar height 
        /// </summary>
        /// <param name="latitude"></param>
        /// <param name="longitude"></param>
        /// <param name="altitude"></param>
        /// <param name="time"></param>
        /// <param name="timezone"></param>
        /// <returns>Sun altidude in degrees</returns>
        public static double GetSunAltitude(double latitude, double longitude, double altitude, DateTime time, double timezone)
        {
            return Helpers.RadiansToDegrees(Sonne.hs_spez((float)latitude, (float)longitude, (float)altitude, (float)timezone, 0, (short)time.Year, (short)(time.DayOfYear - 1), (float)(time.Hour + time.Minute / 60.0), false));
        }

        public static DoublePoint GetReflection(double azimuth, double inclination, DoublePoint sunPosition) {
            mnd_class1.pa2 reflection = Sonne.reflex(Helpers.DegreesToRadians(sunPosition.X), Helpers.DegreesToRadians(sunPosition.Y), Helpers.DegreesToRadians(azimuth), Helpers.DegreesToRadians(inclination));
            if (!(reflection.fd[2] > 0) || !(sunPosition.Y > 0)) return null;
            return new DoublePoint(reflection.fd[0], reflection.fd[1]);
        }
    }
}
