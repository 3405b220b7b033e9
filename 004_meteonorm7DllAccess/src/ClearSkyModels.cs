using System.ComponentModel;

namespace meteonorm7DllAccess
{
    // Type of clear sky model in Meteonorm
    public enum ClearSkyModels
    {
        [Description("ESRA")]
        ESRA = 0,
        [Description("Solis 2017")]
        Solis2017 = 1
    }
}
