/// This file should contain methods regarding the Meteonorm dll acces

using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.IO;
using System.Linq;
using Meteonorm7.Helpers.Misc;
using Meteonorm7.Models.Importers;
using meteonorm7DllAccess;

namespace Meteonorm7.Models
{
    /// <summary>
    /// Builds one CalculationSettings object from a Location and DataSettings, hands it to the
    /// DLLAccess library for calculation, and later asks that library to write the stored result to
    /// disk. Calculate has to run before SaveOutput, because SaveOutput reads
    /// location.CalculationResult and returns without writing while it is null.
    /// </summary>
    public static class Dlllayer
    {
        /// <summary>
        /// Calculate weatherfile with given settings
        /// </summary>
        public static void Calculate(Location myLocation, DataSettings settings, bool multipleLocationsInQueue, ObservableCollection<OutputformatParameter> allCustomFormatsParameters, IEnumerable<AeronetStation> aeronetStations)
        {
            // c is filled field by field and passed once to DLLAccess.Calculate at the end. Later
            // blocks overwrite earlier assignments, so the order of the data-source steps below
            // decides which DataSourceSpecific value is passed.
            CalculationSettings c = new CalculationSettings();

            // Common Settings
            c.LocationType = myLocation.type;
            c.WMO = myLocation.GetWmoAsInt();
            var locationDRY = myLocation as LocationDesignReferenceYear;
            // int.Parse throws if a design reference year's id is not an integer. Every other
            // location gets 0 and an empty DRY file path.
            c.DRYID = locationDRY != null ? int.Parse(locationDRY.id) : 0;
            c.DRYFilePath = locationDRY != null ? DryFileAccess.PathToDryFile(locationDRY) : "";
            c.LocationName = myLocation.name;
            c.Latitude = (float)myLocation.Coordinates.Latitude;
            c.Longitude = (float)myLocation.Coordinates.Longitude;
            c.Altitude = (float)myLocation.Coordinates.Altitude.AsNonNullable();
            c.Timezone = (float)myLocation.timezone;
            c.Timereference = (int)myLocation.timereference;
            c.Situation = myLocation.situation;
            c.HasUrbanHeat = myLocation.HasUrbanHeat;

            DLLResult result;

            // Design reference years take both measurement periods from their own BaseDataRange.
            // Every other type picks them from the periods chosen in settings.
            switch (myLocation.type)
            {
                case LocationTypes.DRY:
                    // This cast expects every location typed DRY to be a
                    // LocationDesignReferenceYear; any other object of that type makes it throw.
                    c.MeasurementPeriodGlobalRadiation = c.MeasurementPeriodTemperature = ((LocationDesignReferenceYear)myLocation).BaseDataRange;
                    break;
                default:
                    // For the two past periods the location's own date range is used when it has
                    // one, falling back to the description text of the chosen enum value. Future
                    // uses the future period's description. Any other value leaves the field as
                    // CalculationSettings holds it.
                    switch (settings.radiationTimeperiod)
                    {
                        case GlobalRadiationTimeperiods.Period1990:
                            c.MeasurementPeriodGlobalRadiation = myLocation.GlobalRadiationPeriodOneDateRange ?? settings.radiationTimeperiod.Description();
                            break;
                        case GlobalRadiationTimeperiods.Period2000:
                            c.MeasurementPeriodGlobalRadiation = myLocation.GlobalRadiationPeriodTwoDateRange ?? settings.radiationTimeperiod.Description();
                            break;
                        case GlobalRadiationTimeperiods.Future:
                            c.MeasurementPeriodGlobalRadiation = settings.futurePeriod.Description();
                            break;
                    }

                    // Temperature follows the same pattern as radiation, with Period2005 as its
                    // second period.
                    switch (settings.temperatureTimeperiod)
                    {
                        case TemperatureTimeperiods.Period1990:
                            c.MeasurementPeriodTemperature = myLocation.TemperaturePeriodOneDateRange ?? settings.temperatureTimeperiod.Description();
                            break;
                        case TemperatureTimeperiods.Period2005:
                            c.MeasurementPeriodTemperature = myLocation.TemperaturePeriodTwoDateRange ?? settings.temperatureTimeperiod.Description();
                            break;
                        case TemperatureTimeperiods.Future:
                            c.MeasurementPeriodTemperature = settings.futurePeriod.Description();
                            break;
                    }
                    break;
            }

            // With several locations queued, per-location albedo is not used: a custom albedo of
            // 0.2 is forced. Only batch-mode locations keep their own inclination and azimuth;
            // every other type gets 0 for both.
            if (multipleLocationsInQueue)
            {
                c.AlbedoType = AlbedoType.Custom;
                c.Albedo = 0.2f;
                if (myLocation.type == LocationTypes.BatchMode)
                {
                    c.Inclination = (float)myLocation.Data.Inclination;
                    c.Azimuth = (float)myLocation.Data.Azimuth;
                }
                else
                {
                    c.Inclination = 0;
                    c.Azimuth = 0;
                }
            }
            else
            {
                c.AlbedoType = myLocation.Data.AlbedoType;
                c.Albedo = myLocation.Data.Albedo;
                c.Inclination = (float)myLocation.Data.Inclination;
                c.Azimuth = (float)myLocation.Data.Azimuth;
            }

            // Data Source
            c.DataSource = settings.DataSource;
            // Precedence of the specific data source: Meteonorm by default, imported monthly data
            // when present, an hourly import file when a filename is set, and finally batch mode
            // with monthly data. Example: a batch location with both ImportedData and an hourly
            // file ends as ImportedMonthlyData, with DataSource set to ImportedData.
            c.DataSourceSpecific = DataSourceSpecific.Meteonorm;

            c.ImportPeriodStringLocalized = myLocation.Data.ImportDataPeriodStringLocalized;
            if (myLocation.Data.ImportedData != null)
            {
                c.DataSourceSpecific = DataSourceSpecific.ImportedMonthlyData;
                c.MonthlyImportedData = myLocation.Data.ImportedData.ConvertToMonthlyImportedData();
                c.MonthlyImportedDataQualityGh = myLocation.Data.ImportedData.RadiationDataQualityExact;
                c.MonthlyImportedDataQualityTa = myLocation.Data.ImportedData.TemperatureDataQualityExcact;
            }
            else
            {
                // Cleared explicitly so that no monthly data is passed when none was imported.
                c.MonthlyImportedData = null;
            }

            c.HourlyImportFilename = myLocation.Data.ImportDataFile;
            c.HourlyImportYear = myLocation.Data.ImportDataFileYear;
            c.HourlyImportMonth = myLocation.Data.ImportDataFileMonth;
            c.HourlyImportQualityGh = myLocation.Data.ImportDataFileGhQuality;
            c.HourlyImportQualityTa = myLocation.Data.ImportDataFileTaQuality;
            // An hourly file replaces the monthly quality values set above with the file's own
            // monthly qualities.
            if (!string.IsNullOrEmpty(c.HourlyImportFilename))
            {
                c.DataSourceSpecific = DataSourceSpecific.ImportedHourlyData;
                c.MonthlyImportedDataQualityGh = myLocation.Data.ImportDataFileGhQualityMonthly;
                c.MonthlyImportedDataQualityTa = myLocation.Data.ImportDataFileTaQualityMonthly;
            }

            // Checked last, so for batch mode with monthly data it overrides the hourly choice
            // made just above.
            if (myLocation.type == LocationTypes.BatchMode && myLocation.Data.ImportedData != null)
            {
                c.DataSource = meteonorm7DllAccess.DataSource.ImportedData;
                c.DataSourceSpecific = DataSourceSpecific.ImportedMonthlyData;
            }

            // Horizon and Turbidity
            c.HorizonType = myLocation.Data.HorizonType;
            c.HorizonFile = myLocation.Data.HorizonFile;

            // Turbidity is prepared from the location and the Aeronet stations before the current
            // value, type and variance are read into c.
            myLocation.Data.PrepareTurbidity(myLocation, aeronetStations);
            c.Turbidity = myLocation.Data.GetCurrentTurbidity();
            c.TurbidityType = myLocation.Data.TurbidityType;
            c.TurbidityVariance = myLocation.Data.TurbidityVariance;

            // Meteonorm Settings
            c.HighHorizonCorrection = Horizoncorrections.Standard;
            // Locations without a high horizon always use Standard. With one, queued runs force
            // ReplaceHighHorizons and single runs use the user's choice.
            if (myLocation.HasHighHorizon)
            {
                c.HighHorizonCorrection = multipleLocationsInQueue ? Horizoncorrections.ReplaceHighHorizons : settings.horizonCorrection;
            }

            c.DataDirectory = Directories.DataDirectory;
            c.UserDirectory = Directories.UserDirectory;
            c.OutputDirectory = Directories.OutputDirectory;
            c.TemporaryDirectory = Directories.TempDirectory;

            c.TemperatureTimeperiod = settings.temperatureTimeperiod;
            c.GlobalRadiationTimeperiod = settings.radiationTimeperiod;

            c.FutureScenario = settings.futureScenario;
            c.FutureScenarioName = settings.futureScenario.Description();
            c.FuturePeriod = settings.futurePeriod;

            c.Timesystem = settings.timesystem;

            c.TiltModel = settings.tiltModel;
            c.DiffuseRadiationModel = settings.diffuseRadiationModel;
            c.RadiationModel = settings.radiationModel;
            c.TemperatureModel = settings.temperatureModel;
            c.ClearSkyModel = settings.clearSkyModel;
            c.RandomSeed = settings.randomSeed;

            c.TemperatureExtremes = settings.temperatureExtreme;
            c.TemperatureExtremesSummer = settings.temperatureExtremeSummer;
            c.TemperatureExtremesWinter = settings.temperatureExtremeWinter;
            c.RadiationExtremes = settings.radiationExtreme;
            c.RadiationExtremesSummer = settings.radiationExtremeSummer;
            c.RadiationExtremesWinter = settings.radiationExtremeWinter;
            // Batch mode replaces the tilt model taken from settings with the location's own
            // override.
            if (myLocation.type == LocationTypes.BatchMode)
            {
                c.TiltModel = myLocation.Data.BatchModeOverrideTiltModel;
            }

            // Output Formats
            c.OutputFormat = settings.GetOutputFormatID();
            // Format ID and custom file name come from settings first. PrepareCustomFormatFile may
            // then reset both to the standard format.
            c.CustomOutputFormatFile = settings.customOutputformat?.Filename;
            PrepareCustomFormatFile(settings, c, allCustomFormatsParameters);

            //PHPP Settings
            c.PHPPColdDays = settings.phppColdDays;
            c.PHPPHotDays = settings.phppHotDays;
            c.PHPPColdOuterTemperature = settings.phppColdOuterTemp;
            c.PHPPColdInnerTemperature = settings.phppColdInnerTemp;
            c.PHPPHotMinimumTemperature = settings.phppHotMinTemp;
            c.PHPPColdHourAverage = settings.phppColdHourAverage;
            c.PHPPHotNightOuterTemperature = settings.phppHotNightOuterTemp;
            c.PHPPHotNightHumidity = settings.phppHotNightHumidity;

            c.CCMIndex = DllHelper.GetCCMIndex(settings);

            // The result is stored on the location, where SaveOutput later reads it. The daily
            // sunrise and sunset values in the result are converted using the result's year and
            // the location's time zone.
            result = meteonorm7DllAccess.DLLAccess.Calculate(c);
            myLocation.CalculationResult = result;

            myLocation.SunriseSunsets = SunriseSunset.CreateYearFromLegacy(result.SAUDaily, (int)result.Year, c.Timezone);
        }


        /// <summary>
        /// Runs Calculate and then SaveOutput for random seeds 1 to 10, writing each run to its own
        /// file. Property-change handling on settings is suspended for the loop and turned back on
        /// after the tenth save.
        /// </summary>
        public static void CalculateAndSaveTenTimes(OutputDataTimeFormatCodes choice, string filename, Location myLocation, DataSettings settings, bool multipleLocationsInQueue, ObservableCollection<OutputformatParameter> customFormatsParameters, List<AeronetStation> aeronetStations)
        {
            settings.suspendPropertyChanges = true;
            for (int seed = 1; seed <= 10; seed++)
            {
                // The seed goes between the base name and the extension. Example:
                // "C:\out\site.dat" with seed 3 gives "C:\out\site-3.dat".
                string currentFilename = Path.Combine(Path.GetDirectoryName(filename), $"{Path.GetFileNameWithoutExtension(filename)}-{seed}{Path.GetExtension(filename)}");

                // The loop counter is cast straight to RandomSeeds, so seed n becomes the enum
                // value whose underlying number is n.
                settings.randomSeed = (RandomSeeds)seed;
                Calculate(myLocation, settings, multipleLocationsInQueue, customFormatsParameters, aeronetStations);
                SaveOutput(myLocation, choice, currentFilename);
            }
            settings.suspendPropertyChanges = false;
        }

        /// <summary>
        /// Prepares all needed settings for output and saves resulting file
        /// </summary>
        /// <param name="location">Location from which to save data</param>
        /// <param name="dataTime">Time parameter to save with data</param>
        /// <param name="filename">Filename without extension</param>
        public static void SaveOutput(Location location, OutputDataTimeFormatCodes dataTime, string filename)
        {
            // Returns without writing anything when Calculate has not yet stored a result.
            var locationCalculationResult = location.CalculationResult;
            if (locationCalculationResult == null)
            {
                return;
            }

            // The horizon is written next to the output only when the setting is on and the
            // location has a user horizon. The location's UnmodifiedLoadedHorizonFile is pointed
            // at the new path, for example "out\site" becomes "out\site.hor".
            if (Properties.Settings.Default.saveHorizonFile && location.Data.HasUserHorizon)
            {
                var currentFilepath = filename + ".hor";
                location.Data.UnmodifiedLoadedHorizonFile = currentFilepath;
                HorizonImporter.SaveToDisk(location.Data.FinalHorizonClean, currentFilepath, HorizonImporter.HorizonFileFormat.HorFile);
            }

            // Time resolution and file name are written into the stored result's settings, so
            // repeated saves of one result can use different names and resolutions.
            locationCalculationResult.CalculationSettings.OutputDataTime = dataTime;
            locationCalculationResult.CalculationSettings.OutputFileName = filename;
            DLLAccess.Output(locationCalculationResult);
            // For format ID 26 at minute resolution, the written file is also converted into a
            // second file whose name is the given name with ".sw-simu.dat" appended.
            if (locationCalculationResult.CalculationSettings.OutputFormat == 26 && dataTime == OutputDataTimeFormatCodes.Minutes)
            {
                Asc2SimuHelper.ConvertOutputForSWSimu(filename, $"{filename}.sw-simu.dat");
            }
        }

        /// <summary>
        /// Acts only when settings select the custom format ID. The .muf file is read and then
        /// rewritten with the full parameter list. If there is no format or file name, or if
        /// reading or writing throws, the error is logged (exceptions only) and the output falls
        /// back to the standard format with an empty custom file name.
        /// </summary>
        private static void PrepareCustomFormatFile(DataSettings settings, CalculationSettings calculationSettings, ObservableCollection<OutputformatParameter> allCustomFormatsParameters)
        {
            // This is done only for custom formats

            if (settings.GetOutputFormatID() != OutputFormatsHelper.IDForCustomOutputFormats)
            {
                return;
            }

            if (settings.customOutputformat != null && settings.customOutputformat.Filename != null)
            {
                calculationSettings.CustomOutputFormatFile = settings.customOutputformat.Filename;
                try
                {
                    //Save muf. Ensure correct reading for arrays
                    settings.customOutputformat.Load(allCustomFormatsParameters);
                    // Load followed by Save rewrites the file in the layout Save produces. Load
                    // throws on a malformed file, and the catch below handles that.
                    settings.customOutputformat.Save(allCustomFormatsParameters);
                }
                catch (Exception ex)
                {
                    Logger.Exception(ex);
                    // Output: Text Space delimited = default
                    calculationSettings.OutputFormat = OutputFormatsHelper.IDForStandardOutputFormat;
                    calculationSettings.CustomOutputFormatFile = "";
                }
            }
            else
            {
                // Output: Text Space delimited = default
                calculationSettings.OutputFormat = OutputFormatsHelper.IDForStandardOutputFormat;
                calculationSettings.CustomOutputFormatFile = "";
            }
        }
    }
}
