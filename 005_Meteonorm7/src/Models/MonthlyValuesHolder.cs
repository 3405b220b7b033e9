/*
 * One month's climate values as nullable floats, with null marking a missing value. ImportedData
 * converts twelve of these, January first, to and from its per-parameter arrays.
 */
namespace Meteonorm7.Models
{
    public class MonthlyValuesHolder
    {
        public float? Gh { get; set; }
        public float? Dh { get; set; }
        public float? Ta { get; set; }
        public float? Td { get; set; }
        public float? RR { get; set; }
        public float? Rd { get; set; }
        public float? FF { get; set; }
        public float? Tadmin { get; set; }
        public float? Tadmax { get; set; }
        public float? Tamin { get; set; }
        public float? Tamax { get; set; }
        public float? Year { get; set; }
    }
}
