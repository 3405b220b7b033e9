using System.ComponentModel;

namespace meteonorm7DllAccess
{
    // Type of quality of import data
    public enum ImportedDataQuality
    {
        [Description("n/a")]        NA = 0,
        [Description("Low")]        Low = 1,
        [Description("Medium")]     Medium = 2,
        [Description("High")]       High = 3,
    }
}
