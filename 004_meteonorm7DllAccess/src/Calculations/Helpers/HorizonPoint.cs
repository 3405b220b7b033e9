/*
 * Holds one horizon sample, X as azimuth and Y as elevation in degrees; ToString prints both
 * without decimals.
 */
namespace meteonorm7DllAccess.Calculations.Helpers
{
    public class HorizonPoint
    {
        public HorizonPoint(double x, double y)
        {
            X = x;
            Y = y;
        }

        public double X { get; set; }
        public double Y { get; set; }

        public override string ToString()
        {
            return $"{X:#}° / {Y:#}°";
        }
    }
}
