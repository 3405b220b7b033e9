/*
 * Reads city-limit rectangles from a tab-separated text file. The header line names the columns,
 * each later line is loaded into a DataTable row, and each row's Latmin, Latmax, Lonmin and Lonmax
 * values become a Rect. Rows whose values cannot be read are logged and skipped.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Globalization;
using System.IO;
using System.Windows;
using Meteonorm7.Helpers.Misc;

namespace Meteonorm7.Models.Importers
{
    internal class UrbanHeatCityLimitsImporter
    {

        /// <summary>
        /// Parses with "." as the decimal separator whatever the current culture: "47.5" gives
        /// 47.5, while "47,5" fails and throws.
        /// </summary>
        internal static float CrossRegionalParse(string s)
        {
            float res;
            NumberFormatInfo ni = new NumberFormatInfo();
            ni.NumberDecimalSeparator = ".";
            if (Single.TryParse(s, NumberStyles.Float, ni, out res))
                return res;

            throw new SystemException(string.Format("Strange number format '{0}'", s));
        }


        internal static List<Rect> ImportLimitsFromTextFile(string urbanHeatLimitsFileName)
        {
            List<Rect> res = new List<Rect>();

            #region Read The Txt File
            DataTable table = new DataTable();
            StreamReader reader = new StreamReader(urbanHeatLimitsFileName);

            char[] seperator = new char[]{'\t'};
            string[] splitedColumns = reader.ReadLine().Split(seperator);

            foreach (string column in splitedColumns)
            {
                table.Columns.Add(column);
            }

            while (reader.Peek() > 0)
            {
                DataRow row = table.NewRow();
                // A line with more fields than the header makes this assignment throw; that
                // happens outside the per-row catch, so it ends the whole import.
                row.ItemArray = reader.ReadLine().Split(seperator);
                table.Rows.Add(row);
            }
            #endregion

            #region Interpret the Text File
            foreach (DataRow row in table.Rows)
            {
                try
                {
                    float latMin = CrossRegionalParse(row["Latmin"].ToString());
                    float latMax = CrossRegionalParse(row["Latmax"].ToString());
                    float lonMin = CrossRegionalParse(row["Lonmin"].ToString());
                    float lonMax = CrossRegionalParse(row["Lonmax"].ToString());

                    // X holds latitude and Y holds longitude. Rect orders the two corners itself,
                    // so swapped minimum and maximum values give the same rectangle.
                    Point southWest = new Point(latMin, lonMin);
                    Point northEast = new Point(latMax, lonMax);

                    var thisCityLimitRect = new Rect(southWest, northEast);
                    
                    res.Add(thisCityLimitRect);
                }
                catch (Exception except)
                {
                    Logger.Exception(except);
                }
            }
            #endregion
            return res;
        }
    }
}
