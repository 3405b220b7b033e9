/*
 * Radiation model choices with gaps in the numbering: 6 and 8 to 10 are unused, so the values are
 * not contiguous. Minute is labelled TimeSeries.
 */
using System.ComponentModel;

namespace meteonorm7DllAccess
{
    // Type of radiation model in Meteonorm
    public enum RadiationModels
    {
        [Description("Dummy")]          Dummy = 0,
        [Description("Standard")]       Standard = 1,
        [Description("TimeSeries")]     Minute = 2,
        [Description("Clear sky")] Clearsky = 3,
        [Description("10 years")]      TenYears = 4,
        [Description("Monthly variations")]     MonthlyVariations = 5,
        [Description("Skartveit & Olseth")]    MinuteSkartveit = 7,
        [Description("Hofmann")]        MinuteHofmann = 11
    }
}
