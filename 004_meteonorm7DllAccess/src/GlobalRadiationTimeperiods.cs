/*
 * Selects the period for global radiation. The Description labels, not the member names, give the
 * year spans.
 */
using System.ComponentModel;

namespace meteonorm7DllAccess
{
    // Time periods for global radiation
    public enum GlobalRadiationTimeperiods
    {
        [Description("1981-1990")]
        Period1990 = 0,
        [Description("1991-2010")]
        Period2000 = 1,
        [Description("Future")]
        Future = 2
    }
}
