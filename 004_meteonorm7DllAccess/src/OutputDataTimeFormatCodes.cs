/*
 * Output time resolution runs from monthly (0) down to minutes (5). None is -1, outside that
 * range, so default(OutputDataTimeFormatCodes) is Month and not None.
 */
using System.ComponentModel;

namespace meteonorm7DllAccess
{
    // Output time settings
    public enum OutputDataTimeFormatCodes
    {
        [Description("None")]           None = -1,
        [Description("Monthly")]        Month = 0,
        [Description("Daily")]          Day = 1,
        [Description("Hourly")]         Hour = 2,
        [Description("Fifteen Minutes")] FifteenMinutes = 3,
        [Description("Ten Minutes")]    TenMinutes = 4,
        [Description("Minutes")]        Minutes = 5
    }
}
