/*
 * How turbidity is obtained: interpolated, from the nearest site, or custom, as values 0 to 2.
 */
namespace meteonorm7DllAccess
{
    public enum TurbidityType
    {
        Interpolated = 0,
        NearestSite = 1,
        Custom = 2
    }
}
