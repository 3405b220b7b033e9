using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Text.RegularExpressions;
using Meteonorm7.Helpers.Misc;
using meteonorm7DllAccess.Calculations.Helpers;

namespace Meteonorm7.Models.Importers
{
    public static class HorizonImporter
    {
        public enum HorizonFileFormat
        {
            /// <summary>
            /// Points are separated by a space: '-180.0 5.0'
            /// </summary>
            HorFile = 1,

            /// <summary>
            /// Points are separated by a space: '-180.0 5.0'. Points will be every degree.
            /// </summary>
            HorFileEachDegree = 2,

            /// <summary>
            /// Points are separated by a tab: '-180.0	 5.0'
            /// </summary>
            TabSeparated, 

            /// <summary>
            /// Points are separated by a tab: '-180.0	 5.0'. Points will be every degree.
            /// </summary>
            TabSeparatedEachDegree, 
        }

        /// <summary>
        /// Loads a horizon from a file. 
        /// File must contain pair wise double values that can be interpreted as PointF values.
        /// </summary>
        /// <param name="filename"></param>
        /// <returns></returns>
        public static List<HorizonPoint> LoadFromDisk(string filename)
        {
            var horizon = new List<HorizonPoint>();

            using (StreamReader reader = new StreamReader(filename))
            {
                string line;

                int linenr = 0;
                while ((line = reader.ReadLine()) != null)
                {
                    linenr++;
                    // split the line at spaces, tabs, commas or semicolons
                    var columns = Regex.Split(line.Trim(), @"[ ]+|\t|,|;");
                    if (columns.Length != 2)
                    {
                        // wrong file format
                        throw new Exception(string.Format("Invalid line format in file {0} on line {1}", filename, linenr));
                    }
                    double x, y;
                    if (Double.TryParse(columns[0], NumberStyles.Float, CultureInfo.InvariantCulture, out x) &&
                        Double.TryParse(columns[1], NumberStyles.Float, CultureInfo.InvariantCulture, out y))
                    {
                        horizon.Add(new HorizonPoint(Math.Round(x), Math.Round(y)));
                        continue;
                    }
                    throw new Exception(string.Format("Invalid values in file {0} on line {1}", filename, linenr));
                }
            }
            return horizon;
        }

        /// <summary>
        /// Saves a horizon to a file (as HOR file). 
        /// </summary>
        /// <param name="horizon"></param>
        /// <param name="filename"></param>
        public static void SaveToDisk(List<HorizonPoint> horizon, string filename, HorizonFileFormat fileFormat = HorizonFileFormat.HorFile)
        {
            if (horizon == null) return;

            // interpolate horizon (=every 45 degrees for horizon files)

            var temp = new List<HorizonPoint>();
            HorizonPoint last = null;

            double lastSavedPoint = -180;
            // by what are the intermediate interpolated points seperated?
            double stepping;
            if (fileFormat == HorizonFileFormat.HorFileEachDegree || fileFormat == HorizonFileFormat.TabSeparatedEachDegree)
            {
                stepping = 1;
            }
            else
            {
                stepping = 45;
            }
            foreach (var current in horizon)
            {
                if (last == null)
                {
                    last = current;
                    temp.Add(current);
                }
                else
                {
                    // interpolate a point every 45/1 deg
                    // interpolate linearly between the two points

                    for (double next = lastSavedPoint; next < current.X; next += stepping)
                    {
                        if (last.X >= next) continue;
                        // fraction on x
                        double frac = (next - last.X) / (current.X - last.X);
                        double dy = last.Y + frac * (current.Y - last.Y);

                        temp.Add(new HorizonPoint(next, dy));

                        // store the last saved value - important, because current.X can be a wrapped value over -180 deg azimuth
                        lastSavedPoint = next;
                    }

                    last = current;
                    temp.Add(current);
                }
            }

            // write file
            using (var file = new StreamWriter(filename))
            {
                foreach (var point in temp)
                {
                    file.WriteLine(PointToString(point, fileFormat));
                }
            }
        }

        public static string SaveToDiskTemporary(List<HorizonPoint> horizon)
        {
            var filename = Path.GetTempFileName();
            SaveToDisk(horizon, filename);
            return filename;
        }

        private static string PointToString(HorizonPoint point, HorizonFileFormat fileFormat)
        {
            if (fileFormat == HorizonFileFormat.HorFile || fileFormat == HorizonFileFormat.HorFileEachDegree)
            {
                return string.Format(CultureInfo.InvariantCulture, "{0} {1:0.##}", point.X, Math.Round(point.Y, 2));
            }
            else
            {
                return string.Format(CultureInfo.InvariantCulture, "{0}\t{1:0.##}", point.X, Math.Round(point.Y, 2));
            }
        }
    }
}
