using Meteonorm7.Models.Importers;
using System.Collections.Generic;
using System.Windows;

namespace Meteonorm7.Models
{
    /// <summary>
    /// Loads the urban-heat city rectangles from a data file the first time they are needed and
    /// caches them. Contains then tests a point or coordinate against every rectangle.
    /// </summary>
    static class UrbanHeatCityLimits
    {
        private static readonly string _urbanHeatCityLimitsFileName = "urban_cities_limits.txt";
        private static List<Rect> _urbanHeatCityLimits;

        public static List<Rect> GetLimits()
        {
            // The file is read only once. Later calls reuse the cached list, so edits to the file
            // afterwards are not picked up.
            if (_urbanHeatCityLimits == null)
            {
                _urbanHeatCityLimits = UrbanHeatCityLimitsImporter.ImportLimitsFromTextFile(Directories.DataFile(_urbanHeatCityLimitsFileName));
            }

            return _urbanHeatCityLimits;
        }

        /// <summary>
        /// The test returns true at the first rectangle containing the point, and false when the
        /// list is empty. WPF Rect.Contains counts points on an edge as inside.
        /// </summary>
        public static bool Contains(Point p)
        {
            foreach (var rect in GetLimits())
            {
                if (rect.Contains(p))
                {
                    return true;
                }
            }
            return false;
        }

        public static bool Contains(Coordinates c)
        {
            return Contains(c.ToPoint());
        }
    }
}
