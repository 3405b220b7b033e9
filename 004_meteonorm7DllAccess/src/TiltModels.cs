using System.ComponentModel;

namespace meteonorm7DllAccess
{
    // Type of tilt model in Meteonorm
    public enum TiltModels
    {
        [Description("Perez")]  Perez = 0,
        [Description("Hay")]  Hay = 1,
        [Description("Gueymard")]  Gueymard = 2,
        [Description("Skartveit & Olseth")]  Skartveit = 3
    }
}
