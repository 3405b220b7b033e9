/*
 * Reads a whitespace-separated station list into AeronetStation objects, one per line, and returns
 * them in file order. Each line must split into exactly 17 fields. A malformed line or a number
 * that does not parse aborts the whole import with an exception, so no partial list is returned.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Text.RegularExpressions;
using System.Windows.Ink;
using Meteonorm7.Helpers.Misc;

namespace Meteonorm7.Models.Importers
{
    public static class AeronetImporter
    {
		public static List<AeronetStation> ImportStationsFromTextFile(string filename)
        {
            var returnValues = new List<AeronetStation>();

            // execute a loop over all lines
            // parse line by line and add the Stations
			using (var reader = new StreamReader(filename))
			{
			    string line;
			    int linenr = 0;
			    while ((line = reader.ReadLine()) != null)
			    {
			        linenr++;
                    // split the line at runs of spaces
			        var columns = Regex.Split(line.Trim(), @"[ ]+");
                    // An empty line also fails here, because trimming it leaves a single empty
                    // field.
                    if (columns.Length != 17)
                    {
                        // wrong file format
                        throw new Exception(string.Format("Illformated line in file {0} on line {1}", filename, linenr));
                    }
			        var station = new AeronetStation {Name = columns[0].Replace("_", " ")};
			        // Column 2 is passed as the first WGS84 argument and column 1 as the second;
			        // all three are parsed with invariant culture.
			        station.Coordinates = new Coordinates(new Helpers.Coordinates.WGS84(double.Parse(columns[2], CultureInfo.InvariantCulture),
			                                                                            double.Parse(columns[1], CultureInfo.InvariantCulture),
																			            double.Parse(columns[3], CultureInfo.InvariantCulture)));
			        station.Turbidity = new float[13];
			        // Columns 4 to 16 fill the 13 turbidity values.
			        for(int i = 0; i < 13; i++)
			            station.Turbidity[i] = float.Parse(columns[i + 4], CultureInfo.InvariantCulture);
			        returnValues.Add(station);
			    }
			}

            return returnValues;
        }
	}
}
