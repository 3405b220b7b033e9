/*
 * Maps ten decade labels to consecutive values 0 to 9. The year exists only in the Description
 * text, so the stored integer is an index and not a year.
 */
using System.ComponentModel;

namespace meteonorm7DllAccess
{
    // Future periods for climate change scenarios
    public enum FuturePeriods
    {
        [Description("2010")]
        Period2010 = 0,
        [Description("2020")]
        Period2020 = 1,
        [Description("2030")]
        Period2030 = 2,
        [Description("2040")]
        Period2040 = 3,
        [Description("2050")]
        Period2050 = 4,
        [Description("2060")]
        Period2060 = 5,
        [Description("2070")]
        Period2070 = 6,
        [Description("2080")]
        Period2080 = 7,
        [Description("2090")]
        Period2090 = 8,
        [Description("2100")]
        Period2100 = 9
    }
}
