/*
 * Two-value enum telling whether meteorological data come from the built-in dataset or from an
 * import; each value carries display text.
 */
using System.ComponentModel;

namespace meteonorm7DllAccess
{
    // Source of original meteorological data
    public enum DataSource
    {
        [Description("Meteonorm 7 data")]
        Meteonorm = 0,
        [Description("Imported data")]
        ImportedData = 1
    }
}
