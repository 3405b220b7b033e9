/*
 * Holds three small enums: how the horizon is set (Automatic is shown as Topographical), which
 * correction is applied to it, and which time system is used. Each value is mapped to display text
 * through Description.
 */
using System.ComponentModel;

namespace meteonorm7DllAccess
{
    public enum HorizonType
    {
        [Description("None")]
        None = 0,
        [Description("Topographical")]
        Automatic = 1,
        [Description("Custom")]
        Custom = 2
    }

	public enum Horizoncorrections
	{
		[Description("Standard")]
		Standard = 0,
		[Description("Replace high horizons")]
		ReplaceHighHorizons = 1
	}

    // from PeC_hTypes.h
    public enum TimesystemsSp
    {
        [Description("Legal")]      Legal = 0,
        [Description("Local Apparent Time")]
        LocalApparenttime = 1,
        [Description("Solar")]      Solar = 2
    };
   
}
