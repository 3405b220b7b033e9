using System.Linq;
using System.Windows;

namespace Meteonorm7.Models
{
    public static class OutputFormatsHelper
    {
        public const int IDForStandardOutputFormat = 1;
        public const int IDForCustomOutputFormats = 5;
        public const int IDForMinuteOutputFormat = 98;

        /// <summary>
        /// Returns an outputFormat with a given ID from the list of all output formats. If the ID is not found a new one is returned
        /// </summary>
        /// <param name="id">ID of the outputformat</param>
        public static SystemOutputFormat GetOutputFormatByID(int id)
        {
            var app = (App)Application.Current;

            if (app.State.SystemOutputFormats.Any(f => f.ID == id))
            {
                return app.State.SystemOutputFormats.First(f => f.ID == id);
            }
            else
            {
                return new SystemOutputFormat { HasDayOutput = false, Extension = "dat", Name = "User defined" };
            }
        }
    }
}
