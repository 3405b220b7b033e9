/*
 * Describes an output format as plain settable values: its identity and text, its file extension,
 * and flags for which orientation inputs and time resolutions it supports. A new instance defaults
 * to hour, day and month output with the extension "dat". The minute, ten-minute, orientation,
 * albedo and inclination flags start false.
 */
namespace Meteonorm7.Models
{
    /// <summary>
    /// This class represents savable output formats like meteonorm or user defined ones
    /// </summary>
    public class SystemOutputFormat
    {
        public int ID { get; set; }

        public string Name { get; set; }

        public string Group { get; set; }

        public string Parameter { get; set; }

        public string Info { get; set; }

        public string Extension { get; set; }

        public bool IgnoresInclination { get; set; }

        public bool HasOrientation { get; set; }

        public bool HasAlbedo { get; set; }

        public bool HasMinutesOutput { get; set; }

        public bool HasTenMinutesOutput { get; set; }

        public bool HasHourOutput { get; set; }

        public bool HasDayOutput { get; set; }

        public bool HasMonthOutput { get; set; }

        public SystemOutputFormat()
        {
            HasHourOutput = true;
            HasDayOutput = true;
            HasMonthOutput = true;
            Extension = "dat";
        }
    }
}
