using System.ComponentModel;

namespace meteonorm7DllAccess
{
    // Type of albedo in Meteonorm
    public enum AlbedoType
    {
        // Albedo depends on climate; 
        // if too less information of snow is available, a site-independent constant value (0.16) is utilized:
        [Description("Automatic")]
        Automatic = 0, 
        [Description("Custom")]
        Custom = 1
    }
}
