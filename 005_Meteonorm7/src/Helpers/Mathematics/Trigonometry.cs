/*
 * Converts angles between degrees and radians; for example, 90 degrees gives pi/2, about 1.5708.
 */
namespace Meteonorm7.Helpers.Mathematics
{
    public class Trigonometry
    {
        public static double DegreesToRadians(double degrees)
        {
            return System.Math.PI * (degrees / 180.0);
        }

        public static double RadiansToDegrees(double radians)
        {
            return radians * (180.0 / System.Math.PI);
        }
    }
}
