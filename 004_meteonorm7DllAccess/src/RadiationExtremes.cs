/*
 * Chooses whether radiation values are averages, or yearly or monthly minima or maxima; value 5
 * stands for a summer/winter split. Two smaller enums alongside it choose averages, minima or
 * maxima separately for summer and for winter.
 */
using System.ComponentModel;

namespace meteonorm7DllAccess
{
    // Type of expected radiation
    public enum RadiationExtremes
    {
        [Description("Averages")]      Averages = 0,
        [Description("Yearly minima")]      YearlyMinima = 1,
        [Description("Yearly maxima")]      YearlyMaxima = 2,
        [Description("Monthly minima")]      MonthlyMinima = 3,
        [Description("Monthly maxima")]      MonthlyMaxima = 4,
        [Description("Summer/Winter")] SummerWinter = 5
    }
    public enum RadiationExtremesSummer
    {
        [Description("Averages")]      Averages = 0,
        [Description("Minima")]      Minima = 1,
        [Description("Maxima")]      Maxima = 2
    }
    public enum RadiationExtremesWinter
    {
        [Description("Averages")]      Averages = 0,
        [Description("Minima")]      Minima = 1,
        [Description("Maxima")]      Maxima = 2
    }
}
