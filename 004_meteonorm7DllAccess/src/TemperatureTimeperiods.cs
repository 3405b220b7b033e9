/*
 * Temperature periods whose Description gives the year span; each member name holds one year
 * within that span.
 */
using System.ComponentModel;

namespace meteonorm7DllAccess
{
    // Time periods for temperature
    public enum TemperatureTimeperiods
    {
        [Description("1961-1990")]
        Period1990 = 0,
        [Description("2000-2009")]
        Period2005 = 1,
        [Description("Future")]
        Future = 2
    }
}
