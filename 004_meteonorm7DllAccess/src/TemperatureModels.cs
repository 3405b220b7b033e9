/*
 * Three temperature model choices, numbered 0 to 2, each with display text.
 */
using System.ComponentModel;

namespace meteonorm7DllAccess
{
       
    public enum TemperatureModels
    {
        [Description("Standard")]       Standard = 0,
        [Description("10 year extremes")]     TenYearExtremes = 1,
        [Description("Clear sky")]  Clearsky = 2
    }
}
