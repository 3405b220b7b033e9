/*
 * Integer codes 0 to 13 for the kind of surroundings at a site, such as valleys, slopes or
 * summits; no display text is attached.
 */
namespace meteonorm7DllAccess
{
    // Location environment situations
    public enum LocationSituations
    {
        Open = 0,
        Depression = 1,
        ColdAirLake = 2,
        Sea = 3,
        City = 4,
		SlopeS = 5,
		SlopeWE = 6,
		Valley = 7,
        InneralpineValley = 8,
        FoehnValley = 9,
        PrealpineValley = 10,
        ValleysideS = 11,
        ValleysideWE = 12,
        Summit = 13
    }
    
}
