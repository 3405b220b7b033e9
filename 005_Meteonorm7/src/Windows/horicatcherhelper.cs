/*
 * Persists horicatcher settings as one indented JSON object in Directories.HoricatcherConfigFile,
 * keyed by the input file string. HoricatcherConfig carries the circle center and radius, the
 * output path, the north-south deviation, the camera, the time and an optional date. getConfig and
 * saveConfig both go through _getConfig, which rereads the whole file on each call, so nothing is
 * cached between calls.
 */
using Meteonorm7.Helpers.Misc;
using Meteonorm7.Models;
using Newtonsoft.Json;
using System;
using System.Collections.Generic;

namespace Meteonorm7.Windows {
    internal struct HoricatcherConfig {
        public string inputfile;
        public double centerX;
        public double centerY;
        public double radius;
        public string outputfile;
        public int northSouthDeviation;
        public HoricatcherCamera cameraModel;
        public int hour;
        public int minute;
        public DateTime? date;

        public HoricatcherConfig(string inputfile, double centerX, double centerY, double radius, string outputfile, int northSouthDev, HoricatcherCamera cameraModel, int hour, int minute, DateTime? date) {
            this.inputfile = inputfile;
            this.centerX = centerX;
            this.centerY = centerY;
            this.radius = radius;
            this.outputfile = outputfile;
            this.northSouthDeviation = northSouthDev;
            this.cameraModel = cameraModel;
            this.hour = hour;
            this.minute = minute;
            this.date = date;
        }
    }

    /// <summary>
    /// Wrapper class for loading and saving config details of horicatcher to more easily 
    /// use for other software and to make future changes easier
    /// </summary>
    internal static class HoricatcherConfigHelper {

        /// <summary>
        /// Looks the key up with exact, case-sensitive string matching. A missing entry, including
        /// one lost because the file could not be read or parsed, raises
        /// ConfigDoesNotExistException.
        /// </summary>
        public static HoricatcherConfig getConfig(string inputfile) {
            var config = _getConfig();
            if (config.ContainsKey(inputfile)) {
                return config[inputfile];

            } else {
                throw new ConfigDoesNotExistException();
            }
        }

        /// <summary>
        /// Read-modify-write: loads all entries, adds or replaces the one for inputfile, and
        /// rewrites the whole file (append is false). Errors are logged and swallowed, so callers
        /// get no signal of failure. If the existing file could not be parsed, it is replaced by
        /// one holding only this entry.
        /// </summary>
        public static void saveConfig(string inputfile, HoricatcherConfig config) {
            var loadedConfig = _getConfig();
            loadedConfig[inputfile] = config;
            string jsonContents;
            try {
                jsonContents = JsonConvert.SerializeObject(loadedConfig, Formatting.Indented);
            } catch (Exception err) {
                Logger.Exception(err);
                return;
            }
            try {
                using (System.IO.StreamWriter file = new System.IO.StreamWriter(Directories.HoricatcherConfigFile, false)) {
                    file.Write(jsonContents);
                }
            } catch (Exception err) {
                Logger.Information("error while saving horicatcher config: " + err.ToString());
            }
        }
        /// <summary>
        /// Returns an empty dictionary when the file is missing or cannot be read. On a parse error
        /// the assignment never happens, so the empty dictionary created first is returned.
        /// </summary>
        private static Dictionary<string, HoricatcherConfig> _getConfig() {
            Dictionary<string, HoricatcherConfig> loadedConfig = new Dictionary<string, HoricatcherConfig>();
            

            if (System.IO.File.Exists(Directories.HoricatcherConfigFile)) {
                string data;
                try {
                    data = System.IO.File.ReadAllText(Directories.HoricatcherConfigFile);
                } catch (Exception err) {
                    Logger.Information("Error while reading horicatcher config file: " + err.ToString());
                    return loadedConfig;
                }

                try {
                    loadedConfig = JsonConvert.DeserializeObject<Dictionary<string, HoricatcherConfig>>(data);
                } catch(Exception err) {
                    Logger.Information("Error: unable to parse horicatcher config file.");
                    Logger.Exception(err);
                }
            }
            return loadedConfig;
        }
    }
}
