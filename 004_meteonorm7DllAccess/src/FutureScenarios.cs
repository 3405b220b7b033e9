/*
 * Lists the climate scenario choices as values 0 to 5 with display labels. None is 0, which makes
 * it the enum's default value.
 */
using System.ComponentModel;

namespace meteonorm7DllAccess
{
    public enum FutureScenarios
    {
        [Description("None")]                   None = 0,
        [Description("IPCC AR4 B1")]            B1 = 1,
        [Description("IPCC AR4 A1B")]           A1B = 2,
        [Description("IPCC AR4 A2")]            A2 = 3,
        [Description("Climate-fit.city RCP 4.5")]     ClimateFitCityRCP45 = 4,
        [Description("Climate-fit.city RCP 8.5")]     ClimateFitCityRCP85 = 5
     }
}
