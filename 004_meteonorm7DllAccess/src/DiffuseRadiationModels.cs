using System.ComponentModel;

namespace meteonorm7DllAccess
{
    // Type of diffuse model in Meteonorm
    public enum DiffuseRadiationModels
    {
        [Description("Perez")]
        Perez = 0,
        [Description("Boland/Ridley/Lauret")]
        Brl = 1
    }
}
