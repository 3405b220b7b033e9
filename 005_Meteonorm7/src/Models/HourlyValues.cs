/*
 * Stores and lists hourly data results for each location on disk. StoreHourlyValuesFile writes a
 * result text into HourlyValuesDirectory/<location uniqueID> and names the file after the year,
 * month and four quality figures read from the text's first line. GetHourlyValuesForLocation later
 * scans that folder and rebuilds HourlyValuesFile objects from the file names alone, without
 * opening the files. Between the two calls, the file name is the only place this metadata is kept.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using Meteonorm7.Helpers.Misc;
using Meteonorm7.Properties;
using SelratorGUI.Translation;
using meteonorm7DllAccess;

namespace Meteonorm7.Models
{
    public static class HourlyValuesStorage
    {
        /// <summary>
        /// Returns an empty list when the location folder does not exist. Files whose names do not
        /// parse are skipped.
        /// </summary>
        public static List<HourlyValuesFile> GetHourlyValuesForLocation(Location location)
        {
            List<HourlyValuesFile> values = new List<HourlyValuesFile>();
            string ownPath = Path.Combine(Directories.HourlyValuesDirectory, location.uniqueID);
            if (Directory.Exists(ownPath))
            {
                foreach (var csv in Directory.GetFiles(ownPath, "*.tsv"))
                {
                    var hourlyValuesFile = IdentifyHourlyValueFile(csv);
                    if (hourlyValuesFile != null)
                    {
                        values.Add(hourlyValuesFile);
                    }
                }
            }
            return values;
        }

        /// <summary>
        /// Expects six underscore-separated parts in the order year, month, qualityGh, qualityTa,
        /// qualityGhMonthly, qualityTaMonthly, e.g. "2009_1_5_1.2_3_0.8", which is the pattern
        /// StoreHourlyValuesFile writes. A wrong part count or an unparseable number gives null,
        /// and parse errors are also logged.
        /// </summary>
        private static HourlyValuesFile IdentifyHourlyValueFile(string csv)
        {
            var hourlyValue = new HourlyValuesFile();
            var split = Path.GetFileNameWithoutExtension(csv).Split('_');
            if (split.Length != 6)
            {
                return null;
            }
            try
            {
                hourlyValue.filename = csv;
                hourlyValue.year = int.Parse(split[0]);
                hourlyValue.month = int.Parse(split[1]);
                hourlyValue.qualityGh = int.Parse(split[2]);
                hourlyValue.qualityTa = float.Parse(split[3]);
                hourlyValue.qualityGhMonthly = int.Parse(split[4]);
                hourlyValue.qualityTaMonthly = float.Parse(split[5]);
            }
            catch (Exception e)
            {
                Logger.Exception(e);
                return null;
            }

            return hourlyValue;
        }

        public static HourlyValuesFile StoreHourlyValuesFile(Location location, string result)
        {
            var fileObject = new HourlyValuesFile();
            var locationFolder = location.uniqueID;

            var pathToData = Path.Combine(Directories.HourlyValuesDirectory, locationFolder);
            if (!Directory.Exists(pathToData))
            {
                Directory.CreateDirectory(pathToData);
            }
            // Creates an empty marker file named after the location's SaneName. Its .info
            // extension keeps it out of the *.tsv scan, and a failure to create it is only logged.
            string infoFileName = string.Format("_{0}.info", location.SaneName);
            var pathToInfoFile = Path.Combine(pathToData, infoFileName);
            if (!File.Exists(pathToInfoFile))
            {
                try
                {
                    File.Create(pathToInfoFile).Dispose();
                }
                catch (Exception e)
                {
                    Logger.Exception(e);
                }
            }

            // Accepts Windows, old Mac and Unix line endings. Fewer than three lines returns null
            // before anything is written.
            var splitted = result.Split(new String[] { "\r\n", "\r", "\n" }, StringSplitOptions.None);
            if (splitted.Length < 3)
            {
                return null;
            }

            // The first line holds semicolon-separated key=value pairs, matched without regard to
            // case after trimming. Pairs without exactly one '=' and unknown keys are ignored,
            // while a malformed number throws out of this method.
            var firstLineValues = splitted[0].Split(';');
            foreach (var first in firstLineValues)
            {
                var value = first.Split('=');
                if (value.Length != 2)
                    continue;

                string key = value[0].Trim().ToLowerInvariant();
                string val = value[1].Trim().ToLowerInvariant();

                switch (key)
                {
                    case "year":
                        fileObject.year = int.Parse(val);
                        break;
                    case "month":
                        fileObject.month = int.Parse(val);
                        break;
                    case "qa_gh_h":
                        fileObject.qualityGh = int.Parse(val);
                        break;
                    case "qa_ta_h":
                        fileObject.qualityTa = float.Parse(val);
                        break;
                    case "qa_gh_m":
                        fileObject.qualityGhMonthly = int.Parse(val);
                        break;
                    case "qa_ta_m":
                        fileObject.qualityTaMonthly = float.Parse(val);
                        break;
                }
            }

            // All four quality values are needed for the file name. Year and month stay 0 if their
            // keys are absent.
            if (fileObject.qualityGh == null || fileObject.qualityTa == null || fileObject.qualityGhMonthly == null || fileObject.qualityTaMonthly == null)
            {
                return null;
            }

            // With the first line "year=2009;month=1;qa_gh_h=5;qa_ta_h=1.2;qa_gh_m=3;qa_ta_m=0.8",
            // the file becomes 2009_1_5_1.2_3_0.8.tsv, overwriting any earlier file with the same
            // figures.
            string outName = string.Format("{0}_{1}_{2}_{3}_{4}_{5}.tsv", fileObject.year, fileObject.month, fileObject.qualityGh, fileObject.qualityTa, fileObject.qualityGhMonthly, fileObject.qualityTaMonthly);
            fileObject.filename = Path.Combine(pathToData, outName);
            File.WriteAllText(fileObject.filename, result);

            return fileObject;
        }
    }

    public class HourlyValuesFile
    {
        public string filename { get; set; }
        public int year { get; set; }
        public int month { get; set; }
        public int? qualityGh { get; set; }
        public float? qualityTa { get; set; }
        public int? qualityGhMonthly { get; set; }
        public float? qualityTaMonthly { get; set; }



        public override string ToString()
        {
            // Shows only the year, month and the two hourly qualities. The format string is passed
            // through Translate before the values are filled in.
            return String.Format("Hourly data from {0}-{1}, uncertainty Gh: {2}%, uncertainty Ta: {3}°C".Translate(), year, month, qualityGh, qualityTa);
        }
    }
}
