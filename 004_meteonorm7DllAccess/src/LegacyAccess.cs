using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Text;
using ModelData;

namespace meteonorm7DllAccess
{
    /// <summary>
    /// This class contains static methods used to access MT_MID directly instead of via the MT_MID-Server interface
    /// </summary>
    class LegacyAccess
    {
        /// <summary>
        /// Writes every setting the calculation needs into globaldefinitions, turning enums into
        /// short codes and nullable values into the legacy sentinel form. Several globals are
        /// written more than once, so the order matters: STyp and yearx get defaults first and the
        /// data source branch may override them, and FutureScenarioModel is set to ClimateFit
        /// before the scenario switch may replace it. Utilities is consulted for altitude and time
        /// zone only when the settings leave them empty. StartCalculation takes no arguments, so
        /// this has to run before it.
        /// </summary>
        public static void PutSettingsIntoGlobaldefinitions(CalculationSettings settings)
        {
            // Batch mode has no counterpart in the legacy location type, so it is passed on as
            // Userdefined; every other LocationType is cast to its numeric value. The hourly
            // import branch below may replace this value again.
            globaldefinitions.STyp = (LocationTypes.BatchMode == settings.LocationType) ? (short)LocationTypes.Userdefined : (short)settings.LocationType;
            // DRY locations are identified by their DRYID, all others by their WMO number, so
            // SIndex holds whichever identifier fits the chosen location type.
            globaldefinitions.SIndex = (settings.LocationType == LocationTypes.DRY) ? settings.DRYID : settings.WMO;
            globaldefinitions.SName = settings.LocationName;
            globaldefinitions.latitude = settings.Latitude;
            globaldefinitions.longitude = settings.Longitude;
            globaldefinitions.IZRM = (short)settings.Timereference;
            globaldefinitions.lokal = (short)settings.Situation;
            globaldefinitions.FlNeigDeg = settings.Inclination;
            globaldefinitions.FlAziDeg = settings.Azimuth;
            // Only a Custom albedo type passes the user's value; any other type writes the
            // NullValue sentinel instead of a number.
            globaldefinitions.Fix_Albedo = settings.AlbedoType == AlbedoType.Custom ? settings.Albedo : LegacyValueExtensions.NullValue;
            // The DRY file path is set to an empty string for non-DRY locations, so a path from an
            // earlier call in the same process does not stay in the shared state.
            globaldefinitions.drypath = settings.LocationType == LocationTypes.DRY ? settings.DRYFilePath : "";

            // The nullable altitude is stored in its legacy non-nullable form; converting it back
            // and finding no value means the settings gave none, and only then is the altitude
            // looked up.
            globaldefinitions.altitude = settings.Altitude.AsNonNullable();
            if (!globaldefinitions.altitude.AsNullable().HasValue)
            {
                // The lookup uses latitude, longitude and the data directory; if it also finds
                // nothing, the altitude becomes 0 rather than staying unset.
                float? altitude = Utilities.GetAltitude(settings.Latitude, settings.Longitude, settings.DataDirectory, true);
                globaldefinitions.altitude = (altitude == null) ? 0 : altitude.Value;
            }

            // A missing time zone is derived from the coordinates through Utilities.GetTimezone; a
            // given one is used unchanged.
            globaldefinitions.IZZone = (settings.Timezone == null) ? Utilities.GetTimezone(settings.Latitude, settings.Longitude, settings.DataDirectory) : settings.Timezone.Value;

            // Both measurement period strings are cloned, so the settings must provide them: a
            // null string here throws a NullReferenceException.
            globaldefinitions.MeasurementPeriodGlobalRadiation = (string) settings.MeasurementPeriodGlobalRadiation.Clone();
            globaldefinitions.MeasurementPeriodTemperature = (string) settings.MeasurementPeriodTemperature.Clone();

            // 2005 is the default year; the Meteonorm future case and both import cases overwrite
            // it below, and GetResultsFromGlobaldefinitions later reports yearx as the result's
            // Year.
            globaldefinitions.yearx = 2005;
            // Only Meteonorm and ImportedData are handled; any other DataSource value leaves the
            // import-related globals as an earlier call set them.
            switch (settings.DataSource)
            {
                case DataSource.Meteonorm:
                    // For Meteonorm data the import record is rebuilt from an empty
                    // MonthlyImportedData and the import qualities, file name and period text are
                    // cleared, so nothing from an earlier import call carries over into this one.
                    globaldefinitions.imp2 = LegacyAccess.ConvertToImpdata(new MonthlyImportedData());
                    globaldefinitions.importfilename = "";
                    // The two adaptation periods carry the chosen time periods for temperature and
                    // global radiation as short codes; for imported data they are forced to 1
                    // further down.
                    globaldefinitions.Period_Adaption = (short) settings.TemperatureTimeperiod;
                    globaldefinitions.Period_AdaptionR = (short) settings.GlobalRadiationTimeperiod;
                    globaldefinitions.MonthlyImportDataQualityGh = 0;
                    globaldefinitions.MonthlyImportDataQualityTa = 0;
                    globaldefinitions.HourlyImportFileQualityGh = 0;
                    globaldefinitions.HourlyImportFileQualityTa = 0;
                    globaldefinitions.ImportDataPeriodLocalized = "";
                    globaldefinitions.DataSource = (globaldefinitions.DataSourceType.Meteonorm);

                    if (settings.GlobalRadiationTimeperiod == GlobalRadiationTimeperiods.Future)
                    {
                        // The future year is 2010 plus ten per FuturePeriod step: a FuturePeriod
                        // whose numeric value is 2 gives 2010 + 20 = 2030, cast to short.
                        globaldefinitions.yearx = (short) (2010 + 10 * (int) settings.FuturePeriod);
                    }
                    break;
                case DataSource.ImportedData:
                    // A missing monthly import still yields a record built from an empty
                    // MonthlyImportedData, so imp2 is always rewritten on this path and never left
                    // from a previous call.
                    globaldefinitions.imp2 = (settings.MonthlyImportedData == null) ? LegacyAccess.ConvertToImpdata(new MonthlyImportedData()) : LegacyAccess.ConvertToImpdata(settings.MonthlyImportedData);
                    // The quality values are nullable in the settings and are stored in the legacy
                    // non-nullable form.
                    globaldefinitions.MonthlyImportDataQualityGh = settings.MonthlyImportedDataQualityGh.AsNonNullable();
                    globaldefinitions.MonthlyImportDataQualityTa = settings.MonthlyImportedDataQualityTa.AsNonNullable();
                    globaldefinitions.ImportDataPeriodLocalized = settings.ImportPeriodStringLocalized;
                    // A null hourly file name becomes an empty string;
                    // GetResultsFromGlobaldefinitions later treats a non-empty importfilename as
                    // an hourly import.
                    globaldefinitions.importfilename = (settings.HourlyImportFilename == null) ? "" : settings.HourlyImportFilename;

                    // An hourly import file takes precedence over monthly import data: when both
                    // are present, year, start month and the data source type come from the hourly
                    // settings only.
                    if (!String.IsNullOrWhiteSpace(settings.HourlyImportFilename))
                    {
                        // Hourly imports override the location type written at the top with the
                        // fixed value 6, whatever LocationType the settings held.
                        globaldefinitions.STyp = 6;
                        globaldefinitions.yearx = (short) settings.HourlyImportYear;
                        globaldefinitions.ImportDataStartMonth = (short) settings.HourlyImportMonth;
                        globaldefinitions.HourlyImportFileQualityGh = settings.HourlyImportQualityGh.AsNonNullable();
                        globaldefinitions.HourlyImportFileQualityTa = settings.HourlyImportQualityTa.AsNonNullable();
                        globaldefinitions.DataSource = (globaldefinitions.DataSourceType.ImportedHourlyData);
                    }
                    else if (settings.MonthlyImportedData != null)
                    {
                        // Monthly import without an hourly file takes year and start month from
                        // the imported record itself; with neither, yearx keeps 2005 and
                        // DataSource keeps whatever value it already had.
                        globaldefinitions.yearx = (short) settings.MonthlyImportedData.Year;
                        globaldefinitions.ImportDataStartMonth = (short) settings.MonthlyImportedData.startingMonth;
                        globaldefinitions.DataSource = (globaldefinitions.DataSourceType.ImportedMonthlyData);
                    }

                    // Imported data always uses adaptation period 1 for both radiation and
                    // temperature, whatever time periods the settings hold.
                    globaldefinitions.Period_Adaption = globaldefinitions.Period_AdaptionR = 1;
                    break;
            }
            
            // SHHIF is true only for ReplaceHighHorizons; every other Horizoncorrections value
            // turns it off.
            globaldefinitions.SHHIF = settings.HighHorizonCorrection == Horizoncorrections.ReplaceHighHorizons;
            // The horizon is passed as a string: "-999" for none, "auto" for automatic, or the
            // custom file name. A HorizonType outside these three leaves horiname as it was.
            switch (settings.HorizonType)
            {
                case HorizonType.None:
                    globaldefinitions.horiname = "-999";
                    break;
                case HorizonType.Automatic:
                    globaldefinitions.horiname = "auto";
                    break;
                case HorizonType.Custom:
                    globaldefinitions.horiname = settings.HorizonFile;
                    break;
            }
            // Variable turbidity variance and the nearest-site turbidity type each become a
            // boolean; every other enum value maps to false.
            globaldefinitions.TL_varied = settings.TurbidityVariance == TurbidityVariance.Variable;
            globaldefinitions.TL_nearest = settings.TurbidityType == TurbidityType.NearestSite;
            globaldefinitions.tli = settings.Turbidity;
            // Each directory gets a backslash appended, so the settings should give these paths
            // without a trailing separator; GetResultsFromGlobaldefinitions later builds file
            // paths from outputdir with Path.Combine.
            globaldefinitions.datadir = settings.DataDirectory + "\\";
            globaldefinitions.userdir = settings.UserDirectory + "\\";
            globaldefinitions.outputdir = settings.OutputDirectory + "\\";
            globaldefinitions.tempdir = settings.TemporaryDirectory + "\\";
            // The model choices are passed as the numeric values of their enums cast to short, so
            // the enum numbering has to match the codes the calculation reads.
            globaldefinitions.timesys = (short) settings.Timesystem;
            globaldefinitions.Tilt_model = (short) settings.TiltModel;
            globaldefinitions.diffuse_model = (short) settings.DiffuseRadiationModel;
            globaldefinitions.clearsky_model = (short) settings.ClearSkyModel;
            globaldefinitions.gen_variante = (short) settings.RadiationModel;
            globaldefinitions.tempvariante = (short) settings.TemperatureModel;
            globaldefinitions.RandomSeed = (short) settings.RandomSeed;
            // ClimateFit is the default scenario model; the switch below replaces it with Mosaic
            // only for the two city scenarios when HasUrbanHeat is set.
            globaldefinitions.FutureScenarioModel = FutureScenarioModelType.ClimateFit;
            globaldefinitions.FutureScenarioName = settings.FutureScenarioName;
            switch (settings.FutureScenario)
            {
                    // The two city scenarios are passed with the fixed codes 2 and 3 instead of
                    // their own enum values.
                    case FutureScenarios.ClimateFitCityRCP45:
                        globaldefinitions.scenX = 2;
                        if (settings.HasUrbanHeat)
                        {
                            globaldefinitions.FutureScenarioModel = FutureScenarioModelType.Mosaic;
                        }
                        break;
                    case FutureScenarios.ClimateFitCityRCP85:
                        globaldefinitions.scenX = 3;
                        if (settings.HasUrbanHeat)
                        {
                            globaldefinitions.FutureScenarioModel = FutureScenarioModelType.Mosaic;
                        }
                        break;
                    default:
                        // Every other scenario is passed as its own enum value cast to short.
                        globaldefinitions.scenX = (short)settings.FutureScenario;
                        break;
            }
            // The extreme value codes for temperature and radiation are written in a separate
            // step; see DetermineExtremeValues.
            DetermineExtremeValues(settings);

            // userformatfile is cleared first so that only format 5 carries a custom format file
            // into the calculation.
            globaldefinitions.userformatfile = "";
            switch (settings.OutputFormat)
            {
                // Format 150 and 160 are passed on as 15 and 16, format 5 keeps its number and
                // adds the custom format file, and any other OutputFormat is cast directly, e.g. 3
                // stays 3.
                case 150:
                    globaldefinitions.Formattyp = 15;
                    break;
                case 160:
                    globaldefinitions.Formattyp = 16;
                    break;
                case 5:
                    globaldefinitions.Formattyp = 5;
                    globaldefinitions.userformatfile = settings.CustomOutputFormatFile;
                    break;
                default:
                    globaldefinitions.Formattyp = (short)settings.OutputFormat;
                    break;
            }
            // The PHPP day counts and temperature limits from the settings are narrowed to short
            // for the legacy globals.
            globaldefinitions.nr_cold_days = (short) settings.PHPPColdDays;
            globaldefinitions.nr_hot_days = (short) settings.PHPPHotDays;
            globaldefinitions.hdhcrit_low = (short) settings.PHPPColdOuterTemperature;
            globaldefinitions.hdhcrit_up = (short) settings.PHPPColdInnerTemperature;
            globaldefinitions.cdhcrit = (short) settings.PHPPHotMinimumTemperature;
            globaldefinitions.Timeperiod_coldest = (short) settings.PHPPColdHourAverage;
            globaldefinitions.nighttimecooling_tempmax = (short) settings.PHPPHotNightOuterTemperature;
            globaldefinitions.nighttimecooling_humidmax = (short) settings.PHPPHotNightHumidity;
            // The PHPP mean flags, type and run count, as well as SHF, SIF and Language, are
            // written with the same fixed values on every call, independent of the settings; only
            // CCMIndex among these lines comes from the settings. SHF is read back later as
            // HighHorizon.
            globaldefinitions.phpp_means_cold = true;
            globaldefinitions.phpp_means_hot = true;
            globaldefinitions.phpp_type = 1;
            globaldefinitions.phpp_runs = 5;
            globaldefinitions.CCMIndex = settings.CCMIndex;
            globaldefinitions.SHF = false;
            globaldefinitions.SIF = 0;
            globaldefinitions.Language = 2;
        }

        /// <summary>
        /// Runs the calculation chain on whatever globaldefinitions currently holds; because it
        /// takes no input, PutSettingsIntoGlobaldefinitions or PutResultsIntoGlobaldefinitions has
        /// to be called first.
        /// </summary>
        public static void StartCalculation()
        {
            mn70_mid.Chain_algorithms.load_result_sub();

            // The chain reports failure through globaldefinitions.errorcode rather than by
            // throwing, so the code is read right after the call.
            var error = globaldefinitions.errorcode;

            // Any nonzero code becomes a DLLException carrying that code; with zero the method
            // returns normally and the results in globaldefinitions can be read.
            if (error != 0)
            {
                throw new DLLException(error);
            }
        }

        /// <summary>
        /// Uses only OutputDataTime, narrowed to short, and OutputFileName from the result's
        /// settings; the result's data arrays are not passed to the save routine.
        /// </summary>
        public static void SaveOutput(DLLResult result)
        {
            mn70_mid.Chain_algorithms.cmd_save_sub((short) result.CalculationSettings.OutputDataTime,
                result.CalculationSettings.OutputFileName);
        }

        /// <summary>
        /// Copies the outcome of the last calculation out of globaldefinitions into result. Arrays
        /// are cloned so result keeps its own copies, month-based arrays are split into twelve
        /// monthly values and a yearly value from index 12, and a few derived figures such as the
        /// relative trend and the P10 and P90 percentages are computed here. Finally hourly sun
        /// positions are calculated from the result's coordinates, year and time zone and reshaped
        /// into day-by-hour arrays. result.CalculationSettings must be set, since it is read for
        /// the percentages and the sun position.
        /// </summary>
        public static void GetResultsFromGlobaldefinitions(DLLResult result)
        {
            // montemp.prn is read from the output directory only if it exists; when it is missing
            // MonTempPrn keeps whatever value result already had. The file is read with the system
            // default encoding.
            var pathMontemp = Path.Combine(globaldefinitions.outputdir, "montemp.prn");
            if (File.Exists(pathMontemp))
            {
                result.MonTempPrn = File.ReadAllText(pathMontemp, Encoding.Default);
            }
            // STyp is cast back to LocationTypes, so a batch-mode run reports Userdefined and an
            // hourly import reports the LocationTypes member numbered 6.
            result.LocationType = (LocationTypes) globaldefinitions.STyp;
            // imp_gh marks global radiation as imported; the import year, start month and period
            // text are then reported, and a non-empty importfilename separates hourly from monthly
            // imports.
            if (globaldefinitions.imp_gh)
            {
                result.GlobalRadiationDataSource = DataSource.ImportedData;
                result.GlobalRadiationImportedDataYear = globaldefinitions.yearx;
                result.GlobalRadiationImportedDataMonth = globaldefinitions.ImportDataStartMonth;
                result.GlobalRadiationImportedDataTimeperiodLocalized = globaldefinitions.ImportDataPeriodLocalized;
                if (globaldefinitions.importfilename != "")
                {
                    result.GlobalRadiationDataSourceSpecific = DataSourceSpecific.ImportedHourlyData;
                }
                else
                {
                    result.GlobalRadiationDataSourceSpecific = DataSourceSpecific.ImportedMonthlyData;
                }
            }
            else
            {
                // Without import the radiation source is Meteonorm and the adaptation period code
                // is turned back into GlobalRadiationTimeperiods; the import year and month fields
                // are not set in this branch.
                result.GlobalRadiationDataSource = DataSource.Meteonorm;
                result.GlobalRadiationDataSourceSpecific = DataSourceSpecific.Meteonorm;
                result.GlobalRadiationTimeperiod = (GlobalRadiationTimeperiods)globaldefinitions.Period_AdaptionR;
            }

            // Temperature follows the same rule as radiation, using imp_ta and Period_Adaption
            // instead, so the two quantities may report different sources in one result.
            if (globaldefinitions.imp_ta)
            {
                result.TemperatureDataSource = DataSource.ImportedData;
                result.TemperatureImportedDataYear = globaldefinitions.yearx;
                result.TemperatureImportedDataMonth = globaldefinitions.ImportDataStartMonth;
                result.TemperatureImportedDataTimeperiodLocalized = globaldefinitions.ImportDataPeriodLocalized;
                if (globaldefinitions.importfilename != "")
                {
                    result.TemperatureDataSourceSpecific = DataSourceSpecific.ImportedHourlyData;
                }
                else
                {
                    result.TemperatureDataSourceSpecific = DataSourceSpecific.ImportedMonthlyData;
                }
            }
            else
            {
                result.TemperatureDataSource = DataSource.Meteonorm;
                result.TemperatureDataSourceSpecific = DataSourceSpecific.Meteonorm;
                result.TemperatureTimeperiod = (TemperatureTimeperiods)globaldefinitions.Period_Adaption;
            }
            result.SnowdaysMorning = globaldefinitions.snowdaysMorning;
            // Clone gives result its own string arrays, so later writes into the global arrays do
            // not change it.
            result.GlobalRadiationInterpolationNearestStations = (string[]) globaldefinitions.NearestStationGh.Clone();
            result.GlobalRadiationInterpolationShareOfSatellite = globaldefinitions.Gh_share_satellite;
            result.GlobalRadiationNearestStationPeriodBeginning = globaldefinitions.nearestGh_y1;
            result.GlobalRadiationNearestStationPeriodEnding = globaldefinitions.nearestGh_y2;
            result.TemperatureInterpolationNearestStations = (string[]) globaldefinitions.NearestStationTa.Clone();
            result.HighHorizon = globaldefinitions.SHF;
            result.skuerzel = globaldefinitions.SKuerzel;

            // Minute arrays are short[,] except the temperature one, which is float[,], hence the
            // two different copy helpers.
            result.GhMinute = CopyTwoDimensionalArrayShort(globaldefinitions.ghmi);
            result.DhMinute = CopyTwoDimensionalArrayShort(globaldefinitions.dhmi);
            result.GkMinute = CopyTwoDimensionalArrayShort(globaldefinitions.gkmi);
            result.DkMinute = CopyTwoDimensionalArrayShort(globaldefinitions.dkmi);
            result.TaMinute = CopyTwoDimensionalArray(globaldefinitions.tami);
            result.GcsMinute = CopyTwoDimensionalArrayShort(globaldefinitions.gcsmi);
            result.PVMinute = CopyTwoDimensionalArrayShort(globaldefinitions.pvmi);

            // Hourly arrays are copied whole, whatever their dimensions; GkHel is
            // three-dimensional and uses the three-dimensional copy.
            result.G0Hourly = CopyTwoDimensionalArray(globaldefinitions.g0h);
            result.GhHourly = CopyTwoDimensionalArray(globaldefinitions.Gh);
            result.BnHourly = CopyTwoDimensionalArray(globaldefinitions.Bm);
            result.BnHorHourly = CopyTwoDimensionalArray(globaldefinitions.BMh);
            result.DhHourly = CopyTwoDimensionalArray(globaldefinitions.dh);
            result.LgHourly = CopyTwoDimensionalArray(globaldefinitions.ghlum);
            result.LdHourly = CopyTwoDimensionalArray(globaldefinitions.dhlum);
            result.NHourly = CopyTwoDimensionalArray(globaldefinitions.bew);
            result.TaHourly = CopyTwoDimensionalArray(globaldefinitions.ta);
            result.TdHourly = CopyTwoDimensionalArray(globaldefinitions.td);
            result.RhHourly = CopyTwoDimensionalArray(globaldefinitions.rh);
            result.PHourly = CopyTwoDimensionalArray(globaldefinitions.prs);
            result.DdHourly = CopyTwoDimensionalArray(globaldefinitions.dd);
            result.FfHourly = CopyTwoDimensionalArray(globaldefinitions.ff);
            result.FxHourly = CopyTwoDimensionalArray(globaldefinitions.ffx);
            result.GkHourly = CopyTwoDimensionalArray(globaldefinitions.Gkh);
            result.DkHourly = CopyTwoDimensionalArray(globaldefinitions.Dkh);
            result.RrHourly = CopyTwoDimensionalArray(globaldefinitions.ppt);
            result.MxHourly = CopyTwoDimensionalArray(globaldefinitions.mx);
            result.TpHourly = CopyTwoDimensionalArray(globaldefinitions.tatf);
            result.RHourly = CopyTwoDimensionalArray(globaldefinitions.rbil);
            result.LupHourly = CopyTwoDimensionalArray(globaldefinitions.iru);
            result.LinHourly = CopyTwoDimensionalArray(globaldefinitions.ird);
            result.LvHourly = CopyTwoDimensionalArray(globaldefinitions.irv);
            result.SdHourly = CopyTwoDimensionalArray(globaldefinitions.sd);
            result.TsHourly = CopyTwoDimensionalArray(globaldefinitions.tsurf);
            result.ParHourly = CopyTwoDimensionalArray(globaldefinitions.ghpar);
            result.DrHourly = CopyTwoDimensionalArray(globaldefinitions.drr);
            result.SnHourly = CopyTwoDimensionalArray(globaldefinitions.snta);
            result.GcHourly = CopyTwoDimensionalArray(globaldefinitions.Gcs);
            result.DcHourly = CopyTwoDimensionalArray(globaldefinitions.gdif);
            result.RhoHourly = CopyTwoDimensionalArray(globaldefinitions.albedo);
            result.GhmpHourly = CopyTwoDimensionalArray(globaldefinitions.ghmp);
            result.PVHourly = CopyTwoDimensionalArray(globaldefinitions.pv);
            result.Gn1Hourly = CopyTwoDimensionalArray(globaldefinitions.gn1);
            result.Gn2Hourly = CopyTwoDimensionalArray(globaldefinitions.gn2);
            result.GuvaHourly = CopyTwoDimensionalArray(globaldefinitions.Guva);
            result.GcuvaHourly = CopyTwoDimensionalArray(globaldefinitions.gcuva);
            result.DcuvaHourly = CopyTwoDimensionalArray(globaldefinitions.dcuva);
            result.GcuvbHourly = CopyTwoDimensionalArray(globaldefinitions.gcuvb);
            result.GcuveHourly = CopyTwoDimensionalArray(globaldefinitions.gcuve);
            result.DcuveHourly = CopyTwoDimensionalArray(globaldefinitions.dcuve);
            result.GuviHourly = CopyTwoDimensionalArray(globaldefinitions.guvi);
            result.GuvbHourly = CopyTwoDimensionalArray(globaldefinitions.guvb);
            result.GuveHourly = CopyTwoDimensionalArray(globaldefinitions.guve);
            result.GuvibHourly = CopyTwoDimensionalArray(globaldefinitions.guvib);
            result.DuvibHourly = CopyTwoDimensionalArray(globaldefinitions.duvib);
            result.DuvaHourly = CopyTwoDimensionalArray(globaldefinitions.duva);
            result.DuvbHourly = CopyTwoDimensionalArray(globaldefinitions.duvb);
            result.GkHelHourly = CopyThreeDimensionalArray(globaldefinitions.GkHel);
            result.DirHourly = CopyTwoDimensionalArray(globaldefinitions.bkz);
            result.PrecWaterHourly = CopyTwoDimensionalArray(globaldefinitions.precw);
            result.SkyTempHourly = CopyTwoDimensionalArray(globaldefinitions.tsky);

            // Daily arrays are one-dimensional float arrays cloned as a whole.
            result.TlDaily = (float[]) globaldefinitions.tl_daily.Clone();
            result.GhDaily = (float[]) globaldefinitions.ghdm.Clone();
            result.TaDaily = (float[]) globaldefinitions.taday.Clone();
            result.TaMaxDaily = (float[]) globaldefinitions.tamaxday.Clone();
            result.TaMinDaily = (float[]) globaldefinitions.taminday.Clone();
            // SAU is the one daily quantity held in a two-dimensional array, so it goes through
            // the two-dimensional copy.
            result.SAUDaily = CopyTwoDimensionalArray(globaldefinitions.SAU);
            result.GcuvaDaily = (float[]) globaldefinitions.gcuvad.Clone();
            result.DcuvaDaily = (float[]) globaldefinitions.duvad.Clone();
            result.GcuvbDaily = (float[]) globaldefinitions.gcuvbd.Clone();
            result.DcuvbDaily = (float[]) globaldefinitions.dcuvbd.Clone();
            result.GcuveDaily = (float[]) globaldefinitions.gcuved.Clone();
            result.DcuveDaily = (float[]) globaldefinitions.dcuved.Clone();
            result.GuvaDaily = (float[]) globaldefinitions.guvad.Clone();
            result.DuvaDaily = (float[]) globaldefinitions.duvad.Clone();
            result.GuvbDaily = (float[]) globaldefinitions.guvbd.Clone();
            result.DuvbDaily = (float[]) globaldefinitions.duvbd.Clone();
            result.GuveDaily = (float[]) globaldefinitions.guved.Clone();
            result.DuveDaily = (float[]) globaldefinitions.duved.Clone();
            result.GuviDaily = (float[]) globaldefinitions.Guvid.Clone();
            result.GuvibDaily = (float[]) globaldefinitions.guvibd.Clone();
            result.DuvibDaily = (float[]) globaldefinitions.duvibd.Clone();
            result.GkDaily = (float[]) globaldefinitions.gkday.Clone();
            result.TtDaily = (float[]) globaldefinitions.ttday.Clone();
            result.TdDaily = (float[]) globaldefinitions.tdday.Clone();
            result.RhDaily = (float[]) globaldefinitions.rhday.Clone();
            result.RrDaily = (float[]) globaldefinitions.rrday.Clone();

            // Month-based globals hold months at indices 0 to 11 and the yearly value at 12; only
            // the first twelve entries are copied here, and an array shorter than twelve makes
            // Array.Copy throw.
            result.GhMonthly = GetMonthlyValuesFromMonthArray(globaldefinitions.ghi);
            result.GhhorMonthly = GetMonthlyValuesFromMonthArray(globaldefinitions.ghhmonth);
            result.BnMonthly = GetMonthlyValuesFromMonthArray(globaldefinitions.BmMonth);
            result.BnHorMonthly = GetMonthlyValuesFromMonthArray(globaldefinitions.BmhMonth);
            result.DhMonthly = GetMonthlyValuesFromMonthArray(globaldefinitions.DhMonth);
            result.DhhMonthly = GetMonthlyValuesFromMonthArray(globaldefinitions.dhhmonth);
            result.LgMonthly = GetMonthlyValuesFromMonthArray(globaldefinitions.ghlumm);
            result.LdMonthly = GetMonthlyValuesFromMonthArray(globaldefinitions.dhlumm);
            result.NMonthly = GetMonthlyValuesFromMonthArray(globaldefinitions.bgi);
            result.TaMonthly = GetMonthlyValuesFromMonthArray(globaldefinitions.tti);
            result.TaMaxDMonthly = GetMonthlyValuesFromMonthArray(globaldefinitions.tamaxdm);
            result.TaMinDMonthly = GetMonthlyValuesFromMonthArray(globaldefinitions.tamindm);
            result.TaMaxMonthly = GetMonthlyValuesFromMonthArray(globaldefinitions.maxti);
            result.TaMinMonthly = GetMonthlyValuesFromMonthArray(globaldefinitions.minti);
            result.TdMonthly = GetMonthlyValuesFromMonthArray(globaldefinitions.tdi);
            result.RhMonthly = GetMonthlyValuesFromMonthArray(globaldefinitions.rhi);
            result.PMonthly = GetMonthlyValuesFromMonthArray(globaldefinitions.ppi);
            // Some month arrays are short[]; ConvertAll widens them to float because the monthly
            // helper only accepts float[].
            result.DdMonthly = GetMonthlyValuesFromMonthArray(Array.ConvertAll(globaldefinitions.ddi, element => (float) element));
            result.FfMonthly = GetMonthlyValuesFromMonthArray(globaldefinitions.ffi);
            result.GkMonthly = GetMonthlyValuesFromMonthArray(globaldefinitions.gkmonth);
            result.DkMonthly = GetMonthlyValuesFromMonthArray(globaldefinitions.DkMonth);
            result.RrMonthly = GetMonthlyValuesFromMonthArray(Array.ConvertAll(globaldefinitions.rri, element => (float) element));
            result.MxMonthly = GetMonthlyValuesFromMonthArray(globaldefinitions.mxmon);
            result.TpMonthly = GetMonthlyValuesFromMonthArray(globaldefinitions.tpsi);
            result.RMonthly = GetMonthlyValuesFromMonthArray(globaldefinitions.rbilmon);
            result.LupMonthly = GetMonthlyValuesFromMonthArray(globaldefinitions.irumon);
            result.LinMonthly = GetMonthlyValuesFromMonthArray(globaldefinitions.irdmon);
            result.LvMonthly = GetMonthlyValuesFromMonthArray(globaldefinitions.irvmon);
            result.SdMonthly = GetMonthlyValuesFromMonthArray(Array.ConvertAll(globaldefinitions.sdi, element => (float) element));
            result.SdcMonthly = GetMonthlyValuesFromMonthArray(globaldefinitions.sdic);
            result.SdaMonthly = GetMonthlyValuesFromMonthArray(Array.ConvertAll(globaldefinitions.sda, element => (float) element));
            result.TsMonthly = GetMonthlyValuesFromMonthArray(globaldefinitions.tsi);
            result.ParMonthly = GetMonthlyValuesFromMonthArray(globaldefinitions.ghparm);
            result.DrMonthly = GetMonthlyValuesFromMonthArray(Array.ConvertAll(globaldefinitions.drrmon, element => (float) element));
            result.GcMonthly = GetMonthlyValuesFromMonthArray(globaldefinitions.gcsi);
            result.TlMonthly = GetMonthlyValuesFromMonthArray(globaldefinitions.tli);
            result.RhoMonthly = GetMonthlyValuesFromMonthArray(globaldefinitions.rho);
            result.RdMonthly = GetMonthlyValuesFromMonthArray(Array.ConvertAll(globaldefinitions.rdi, element => (float) element));
            result.SnowMonthly = GetMonthlyValuesFromMonthArray(globaldefinitions.snowmon);
            result.G0hMonthly = GetMonthlyValuesFromMonthArray(globaldefinitions.ghex);
            result.PVMonthly = GetMonthlyValuesFromMonthArray(globaldefinitions.pvm);
            result.GuvaMonthly = GetMonthlyValuesFromMonthArray(globaldefinitions.Guvam);
            result.GcuvaMonthly = GetMonthlyValuesFromMonthArray(globaldefinitions.gcuvam);
            result.DcuvaMonthly = GetMonthlyValuesFromMonthArray(globaldefinitions.dcuvam);
            result.GcuvbMonthly = GetMonthlyValuesFromMonthArray(globaldefinitions.gcuvbm);
            result.DcuvbMonthly = GetMonthlyValuesFromMonthArray(globaldefinitions.dcuvbm);
            result.GcuveMonthly = GetMonthlyValuesFromMonthArray(globaldefinitions.gcuvem);
            result.DcuveMonthly = GetMonthlyValuesFromMonthArray(globaldefinitions.dcuvem);
            result.DuvaMonthly = GetMonthlyValuesFromMonthArray(globaldefinitions.duvam);
            result.GuvbMonthly = GetMonthlyValuesFromMonthArray(globaldefinitions.guvbm);
            result.DuvbMonthly = GetMonthlyValuesFromMonthArray(globaldefinitions.duvbm);
            result.GuveMonthly = GetMonthlyValuesFromMonthArray(globaldefinitions.guvem);
            result.DuveMonthly = GetMonthlyValuesFromMonthArray(globaldefinitions.duvem);
            result.GuviMonthly = GetMonthlyValuesFromMonthArray(globaldefinitions.Guvim);
            result.DuviMonthly = GetMonthlyValuesFromMonthArray(globaldefinitions.Duvim);
            result.GuvemMonthly = GetMonthlyValuesFromMonthArray(globaldefinitions.Guvemm);
            result.GuvibMonthly = GetMonthlyValuesFromMonthArray(globaldefinitions.guvibm);
            result.DuvibMonthly = GetMonthlyValuesFromMonthArray(globaldefinitions.duvibm);
            result.DirMonthly = GetMonthlyValuesFromMonthArray(globaldefinitions.bkmonth);
            result.PrecWaterMonthly = GetMonthlyValuesFromMonthArray(globaldefinitions.precwmon);
            result.SkyTempMonthly = GetMonthlyValuesFromMonthArray(globaldefinitions.tskymon);
            // The PHPP array is three-dimensional and is copied as a whole, without a split into
            // monthly and yearly parts.
            result.PHPAMonthly = CopyThreeDimensionalArray(globaldefinitions.phpp_array);

            // Yearly values come from index 12 of the same arrays; an array that is null or has
            // fewer than 13 entries yields the NullValue sentinel instead of throwing, so a
            // 12-entry array gives the sentinel.
            result.GhYearly = GetValueFromMonthArray(globaldefinitions.ghi, 12);
            result.GhhorYearly = GetValueFromMonthArray(globaldefinitions.ghhmonth, 12);
            result.BnYearly = GetValueFromMonthArray(globaldefinitions.BmMonth, 12);
            result.BnhorYearly = GetValueFromMonthArray(globaldefinitions.BmhMonth, 12);
            result.DhYearly = GetValueFromMonthArray(globaldefinitions.DhMonth, 12);
            result.DhhYearly = GetValueFromMonthArray(globaldefinitions.dhhmonth, 12);
            result.LgYearly = GetValueFromMonthArray(globaldefinitions.ghlumm, 12);
            result.LdYearly = GetValueFromMonthArray(globaldefinitions.dhlumm, 12);
            result.NYearly = GetValueFromMonthArray(globaldefinitions.bgi, 12);
            result.TaYearly = GetValueFromMonthArray(globaldefinitions.tti, 12);
            result.TdYearly = GetValueFromMonthArray(globaldefinitions.tdi, 12);
            result.RhYearly = GetValueFromMonthArray(globaldefinitions.rhi, 12);
            result.PYearly = GetValueFromMonthArray(globaldefinitions.ppi, 12);
            // For short arrays such as ddi the short overload is chosen, which returns the
            // sentinel cast to short when index 12 is missing.
            result.DdYearly = GetValueFromMonthArray(globaldefinitions.ddi, 12);
            result.FfYearly = GetValueFromMonthArray(globaldefinitions.ffi, 12);
            result.GkYearly = GetValueFromMonthArray(globaldefinitions.gkmonth, 12);
            result.DkYearly = GetValueFromMonthArray(globaldefinitions.DkMonth, 12);
            result.RrYearly = GetValueFromMonthArray(globaldefinitions.rri, 12);
            result.MxYearly = GetValueFromMonthArray(globaldefinitions.mxmon, 12);
            result.TpYearly = GetValueFromMonthArray(globaldefinitions.tpsi, 12);
            result.RYearly = GetValueFromMonthArray(globaldefinitions.rbilmon, 12);
            result.LupYearly = GetValueFromMonthArray(globaldefinitions.irumon, 12);
            result.LinYearly = GetValueFromMonthArray(globaldefinitions.irdmon, 12);
            result.LvYearly = GetValueFromMonthArray(globaldefinitions.irvmon, 12);
            result.SdYearly = GetValueFromMonthArray(globaldefinitions.sdi, 12);
            result.SdcYearly = GetValueFromMonthArray(globaldefinitions.sdic, 12);
            result.TsYearly = GetValueFromMonthArray(globaldefinitions.tsi, 12);
            result.ParYearly = GetValueFromMonthArray(globaldefinitions.ghparm, 12);
            result.DrYearly = GetValueFromMonthArray(globaldefinitions.drrmon, 12);
            result.GcYearly = GetValueFromMonthArray(globaldefinitions.gcsi, 12);
            result.TlYearly = GetValueFromMonthArray(globaldefinitions.tli, 12);
            result.RhoYearly = GetValueFromMonthArray(globaldefinitions.rho, 12);
            result.RdYearly = GetValueFromMonthArray(globaldefinitions.rdi, 12);
            result.SnowYearly = GetValueFromMonthArray(globaldefinitions.snowmon, 12);
            result.G0hYearly = GetValueFromMonthArray(globaldefinitions.ghex, 12);
            result.PVYearly = GetValueFromMonthArray(globaldefinitions.pvm, 12);
            result.GuvaYearly = GetValueFromMonthArray(globaldefinitions.Guvam, 12);
            result.GcuvaYearly = GetValueFromMonthArray(globaldefinitions.gcuvam, 12);
            result.DcuvaYearly = GetValueFromMonthArray(globaldefinitions.dcuvam, 12);
            result.GcuvbYearly = GetValueFromMonthArray(globaldefinitions.gcuvbm, 12);
            result.DcuvbYearly = GetValueFromMonthArray(globaldefinitions.dcuvbm, 12);
            result.GcuveYearly = GetValueFromMonthArray(globaldefinitions.gcuvem, 12);
            result.DcuveYearly = GetValueFromMonthArray(globaldefinitions.dcuvem, 12);
            result.DuvaYearly = GetValueFromMonthArray(globaldefinitions.duvam, 12);
            result.GuvbYearly = GetValueFromMonthArray(globaldefinitions.guvbm, 12);
            result.DuvbYearly = GetValueFromMonthArray(globaldefinitions.duvbm, 12);
            result.GuveYearly = GetValueFromMonthArray(globaldefinitions.guvem, 12);
            result.DuveYearly = GetValueFromMonthArray(globaldefinitions.duvem, 12);
            result.GuviYearly = GetValueFromMonthArray(globaldefinitions.Guvim, 12);
            result.DuviYearly = GetValueFromMonthArray(globaldefinitions.Duvim, 12);
            result.GuvemYearly = GetValueFromMonthArray(globaldefinitions.Guvemm, 12);
            result.GuvibYearly = GetValueFromMonthArray(globaldefinitions.guvibm, 12);
            result.DuvibYearly = GetValueFromMonthArray(globaldefinitions.duvibm, 12);
            result.DirYearly = GetValueFromMonthArray(globaldefinitions.bkmonth, 12);
            result.PrecWaterYearly = GetValueFromMonthArray(globaldefinitions.precwmon, 12);
            result.SkyTempYearly = GetValueFromMonthArray(globaldefinitions.tskymon, 12);
            // Scalar statistics and quality values are copied directly; Year reports yearx as it
            // stands after the calculation.
            result.GhTrendM = globaldefinitions.gh_trendM;
            result.Year = globaldefinitions.yearx;
            result.NStatGhFlag = globaldefinitions.NStatGhFlag;
            result.NStatTaFlag = globaldefinitions.NStatTaFlag;
            result.GhVariabilityM = globaldefinitions.gh_variabilityM;
            result.GhQualityM = globaldefinitions.gh_qualityM;
            result.GhEndPeriodM = globaldefinitions.gh_endperiodM;
            result.GhDurationM = globaldefinitions.gh_durationM;
            result.GhQualityIp = globaldefinitions.gh_quality_Ip;
            result.TtQualityIp = globaldefinitions.tt_quality_Ip;
            result.FfQualityIp = globaldefinitions.ff_quality_Ip;
            result.RrQualityIp = globaldefinitions.rr_quality_Ip;
            result.TdQualityIp = globaldefinitions.td_quality_Ip;
            result.BnQuality = globaldefinitions.bn_quality;
            result.GkQuality = globaldefinitions.gk_quality;
            // The Calculated values report the angles, altitude and time zone held after the
            // calculation, including an altitude or time zone looked up in
            // PutSettingsIntoGlobaldefinitions when the settings left them empty.
            result.CalculatedInclination = globaldefinitions.FlNeigDeg;
            result.CalculatedAzimuth = globaldefinitions.FlAziDeg;
            result.CalculatedAltitude = globaldefinitions.altitude;
            result.CalculatedTimezone = globaldefinitions.IZZone;
            result.DINTemperature = globaldefinitions.tt_din;
            result.SIATemperature = globaldefinitions.taminsia;
            result.ClimateRegion = (string) globaldefinitions.Prn_Strahlungsregion.Clone();
            // The relative trend is computed only with a positive quality value, a positive yearly
            // sum and a trend strictly between -40 and 40; for example a trend of 12 with GhYearly
            // 1200 gives 100 * 12 / 1200 = 1. Otherwise GhTrendMRelative keeps its previous value.
            if (result.GhQualityM > 0 && result.GhYearly > 0 && result.GhTrendM > -40 && result.GhTrendM < 40)
            {
                result.GhTrendMRelative = 100*result.GhTrendM/result.GhYearly;
            }
            result.GlobalRadiationP10 = globaldefinitions.gh_10ymin;
            result.GlobalRadiationP90 = globaldefinitions.gh_10ymax;
            // Both percentages are reset to null and filled only when GhQualityM is positive and
            // RadiationExtremes is the enum's zero value, so they stay null whenever another
            // radiation extremes setting was chosen.
            result.GlobalRadiationP10Percent = null;
            result.GlobalRadiationP90Percent = null;
            if (result.GhQualityM > 0 && result.CalculationSettings.RadiationExtremes == 0)
            {
                // Each percentage is the P value relative to the yearly sum, rounded to one
                // decimal: a P10 of 953.27 with GhYearly 1000 gives 95.327, rounded to 95.3.
                result.GlobalRadiationP10Percent = (float?) Math.Round(100*result.GlobalRadiationP10/result.GhYearly, 1);
                result.GlobalRadiationP90Percent = (float?)Math.Round(100 * result.GlobalRadiationP90 / result.GhYearly, 1);
            }
                
            // These paired values are copied one to one; PutResultsIntoGlobaldefinitions writes
            // them back under the same names.
            result.Dj10 = globaldefinitions.DJ10;
            result.Jc10 = globaldefinitions.JC10;
            result.Dj12 = globaldefinitions.DJ12;
            result.Jc12 = globaldefinitions.JC12;
            result.Dj14 = globaldefinitions.DJ14;
            result.Jc14 = globaldefinitions.JC14;
            result.Dj18H = globaldefinitions.DJ18h;
            result.Jc18H = globaldefinitions.JC18h;
            result.Dj18C = globaldefinitions.DJ18c;
            result.Jc18C = globaldefinitions.JC18c;
            result.Djh12 = globaldefinitions.DJh12;
            result.Jch12 = globaldefinitions.JCh12;
            result.Djh24 = globaldefinitions.DJh24;
            result.Jch24 = globaldefinitions.JCh24;

            // The three BeamDir components are copied as separate scalar values.
            result.BeamDirX = globaldefinitions.bm_dirx;
            result.BeamDirY = globaldefinitions.bm_diry;
            result.BeamDirZ = globaldefinitions.bm_dirz;

            // These four values are assigned directly, without the Clone calls used for the arrays
            // above.
            result.GkHelMonthly = globaldefinitions.MonGkHel;
            result.DkHelMonthly = globaldefinitions.MonDkHel;
            result.BeamMonthly = globaldefinitions.MonBeam;
            result.EmissivityHorizontalMonthly = globaldefinitions.moneh;

            //Berechnung der Sonnenposition:
            var sunpostions = Utilities.GetHourlySunPosition(result.CalculationSettings.Latitude, 
                result.CalculationSettings.Longitude, 
                result.CalculatedAltitude, 
                (int) result.Year, 
                result.CalculatedTimezone,
                result.CalculationSettings.Timereference,
                true);
            // The sun positions use the settings' coordinates and the calculated altitude, year
            // and time zone; each position's X is taken as azimuth and its Y as elevation, both
            // narrowed to float.
            var azimuth = new float[sunpostions.Length];
            var elevation = new float[sunpostions.Length];
            for (int i = 0; i < sunpostions.Length; i++)
            {
                azimuth[i] = (float) sunpostions[i].X;
                elevation[i] = (float) sunpostions[i].Y;
            }
            // Both series are reshaped into [day, hour]; their length must be a multiple of 24,
            // e.g. 8760 positions become 365 × 24, otherwise ConvertHourlyToDayAndHourArray
            // throws.
            result.SolarAzimuthHourly = ConvertHourlyToDayAndHourArray(azimuth);
            result.SolarInclinationHourly = ConvertHourlyToDayAndHourArray(elevation);
        }

        /// <summary>
        /// Copies data into globaldefinitions so that it can be retrieved through the legacy interface.
        /// </summary>
        /// <param name="result"></param>
        public static void PutResultsIntoGlobaldefinitions(DLLResult result)
        {
            // The settings are written first because PutSettingsIntoGlobaldefinitions resets many
            // of the same globals; the result values below then overwrite them, so yearx,
            // Period_AdaptionR, altitude and FlNeigDeg end up with the stored result values rather
            // than the settings' values. Reversing the order would lose them. This call may also
            // look up altitude or time zone through Utilities.
            PutSettingsIntoGlobaldefinitions(result.CalculationSettings);

            globaldefinitions.snowdaysMorning = result.SnowdaysMorning;
            globaldefinitions.NearestStationGh = (string[]) result.GlobalRadiationInterpolationNearestStations.Clone();
            globaldefinitions.NearestStationTa = (string[])result.TemperatureInterpolationNearestStations.Clone();
            globaldefinitions.Gh_share_satellite = result.GlobalRadiationInterpolationShareOfSatellite;
            // The station period years are narrowed to short for the legacy globals.
            globaldefinitions.nearestGh_y1 = (short)result.GlobalRadiationNearestStationPeriodBeginning;
            globaldefinitions.nearestGh_y2 = (short)result.GlobalRadiationNearestStationPeriodEnding;
            // The import flags are rebuilt from the data source enums, the inverse of how
            // GetResultsFromGlobaldefinitions derives those sources from imp_gh and imp_ta.
            globaldefinitions.imp_gh = result.GlobalRadiationDataSource == DataSource.ImportedData;
            globaldefinitions.Period_AdaptionR = (short) result.GlobalRadiationTimeperiod;
            globaldefinitions.imp_ta = result.TemperatureDataSource == DataSource.ImportedData;
            globaldefinitions.Period_Adaption = (short) result.TemperatureTimeperiod;
            globaldefinitions.SHF = result.HighHorizon;
            globaldefinitions.SKuerzel = result.skuerzel;
            globaldefinitions.gh_10ymin = result.GlobalRadiationP10;
            globaldefinitions.gh_10ymax = result.GlobalRadiationP90;

            // Each array is cloned into the globals, so later changes to result do not reach the
            // shared state; a null array in result throws here.
            globaldefinitions.ghmi = CopyTwoDimensionalArrayShort(result.GhMinute);
            globaldefinitions.dhmi = CopyTwoDimensionalArrayShort(result.DhMinute);
            globaldefinitions.gkmi = CopyTwoDimensionalArrayShort(result.GkMinute);
            globaldefinitions.dkmi = CopyTwoDimensionalArrayShort(result.DkMinute);
            globaldefinitions.tami = CopyTwoDimensionalArray(result.TaMinute);
            globaldefinitions.gcsmi = CopyTwoDimensionalArrayShort(result.GcsMinute);
            globaldefinitions.pvmi = CopyTwoDimensionalArrayShort(result.PVMinute);
            globaldefinitions.g0h = CopyTwoDimensionalArray(result.G0Hourly);
            globaldefinitions.Gh = CopyTwoDimensionalArray(result.GhHourly);
            globaldefinitions.Bm = CopyTwoDimensionalArray(result.BnHourly);
            globaldefinitions.BMh = CopyTwoDimensionalArray(result.BnHorHourly);
            globaldefinitions.dh = CopyTwoDimensionalArray(result.DhHourly);
            globaldefinitions.ghlum = CopyTwoDimensionalArray(result.LgHourly);
            globaldefinitions.dhlum = CopyTwoDimensionalArray(result.LdHourly);
            globaldefinitions.bew = CopyTwoDimensionalArray(result.NHourly);
            globaldefinitions.ta = CopyTwoDimensionalArray(result.TaHourly);
            globaldefinitions.td = CopyTwoDimensionalArray(result.TdHourly);
            globaldefinitions.rh = CopyTwoDimensionalArray(result.RhHourly);
            globaldefinitions.prs = CopyTwoDimensionalArray(result.PHourly);
            globaldefinitions.dd = CopyTwoDimensionalArray(result.DdHourly);
            globaldefinitions.ff = CopyTwoDimensionalArray(result.FfHourly);
            globaldefinitions.ffx = CopyTwoDimensionalArray(result.FxHourly);
            globaldefinitions.Gkh = CopyTwoDimensionalArray(result.GkHourly);
            globaldefinitions.Dkh = CopyTwoDimensionalArray(result.DkHourly);
            globaldefinitions.ppt = CopyTwoDimensionalArray(result.RrHourly);
            globaldefinitions.mx = CopyTwoDimensionalArray(result.MxHourly);
            globaldefinitions.tatf = CopyTwoDimensionalArray(result.TpHourly);
            globaldefinitions.rbil = CopyTwoDimensionalArray(result.RHourly);
            globaldefinitions.iru = CopyTwoDimensionalArray(result.LupHourly);
            globaldefinitions.ird = CopyTwoDimensionalArray(result.LinHourly);
            globaldefinitions.irv = CopyTwoDimensionalArray(result.LvHourly);
            globaldefinitions.sd = CopyTwoDimensionalArray(result.SdHourly);
            globaldefinitions.tsurf = CopyTwoDimensionalArray(result.TsHourly);
            globaldefinitions.ghpar = CopyTwoDimensionalArray(result.ParHourly);
            globaldefinitions.drr = CopyTwoDimensionalArray(result.DrHourly);
            globaldefinitions.snta = CopyTwoDimensionalArray(result.SnHourly);
            globaldefinitions.Gcs = CopyTwoDimensionalArray(result.GcHourly);
            globaldefinitions.gdif = CopyTwoDimensionalArray(result.DcHourly);
            globaldefinitions.albedo = CopyTwoDimensionalArray(result.RhoHourly);
            globaldefinitions.ghmp = CopyTwoDimensionalArray(result.GhmpHourly);
            globaldefinitions.pv = CopyTwoDimensionalArray(result.PVHourly);
            globaldefinitions.gn1 = CopyTwoDimensionalArray(result.Gn1Hourly);
            globaldefinitions.gn2 = CopyTwoDimensionalArray(result.Gn2Hourly);
            globaldefinitions.Guva = CopyTwoDimensionalArray(result.GuvaHourly);
            globaldefinitions.gcuva = CopyTwoDimensionalArray(result.GcuvaHourly);
            globaldefinitions.dcuva = CopyTwoDimensionalArray(result.DcuvaHourly);
            globaldefinitions.gcuvb = CopyTwoDimensionalArray(result.GcuvbHourly);
            globaldefinitions.gcuve = CopyTwoDimensionalArray(result.GcuveHourly);
            globaldefinitions.dcuve = CopyTwoDimensionalArray(result.DcuveHourly);
            globaldefinitions.guvi = CopyTwoDimensionalArray(result.GuviHourly);
            globaldefinitions.guvb = CopyTwoDimensionalArray(result.GuvbHourly);
            globaldefinitions.guve = CopyTwoDimensionalArray(result.GuveHourly);
            globaldefinitions.guvib = CopyTwoDimensionalArray(result.GuvibHourly);
            globaldefinitions.duvib = CopyTwoDimensionalArray(result.DuvibHourly);
            globaldefinitions.duva = CopyTwoDimensionalArray(result.DuvaHourly);
            globaldefinitions.duvb = CopyTwoDimensionalArray(result.DuvbHourly);
            globaldefinitions.GkHel = CopyThreeDimensionalArray(result.GkHelHourly);
            globaldefinitions.bkz = CopyTwoDimensionalArray(result.DirHourly);
            globaldefinitions.precw = CopyTwoDimensionalArray(result.PrecWaterHourly);
            globaldefinitions.tsky = CopyTwoDimensionalArray(result.SkyTempHourly);

            globaldefinitions.tl_daily = (float[]) result.TlDaily.Clone();
            globaldefinitions.ghdm = (float[])result.GhDaily.Clone();
            globaldefinitions.taday = (float[])result.TaDaily.Clone();
            globaldefinitions.tamaxday = (float[])result.TaMaxDaily.Clone();
            globaldefinitions.taminday = (float[])result.TaMinDaily.Clone();
            globaldefinitions.SAU = CopyTwoDimensionalArray(result.SAUDaily);
            globaldefinitions.gcuvad = (float[])result.GcuvaDaily.Clone();
            globaldefinitions.duvad = (float[])result.DcuvaDaily.Clone();
            globaldefinitions.gcuvbd = (float[])result.GcuvbDaily.Clone();
            globaldefinitions.dcuvbd = (float[])result.DcuvbDaily.Clone();
            globaldefinitions.gcuved = (float[])result.GcuveDaily.Clone();
            globaldefinitions.dcuved = (float[])result.DcuveDaily.Clone();
            globaldefinitions.guvad = (float[])result.GuvaDaily.Clone();
            globaldefinitions.duvad = (float[])result.DuvaDaily.Clone();
            globaldefinitions.guvbd = (float[])result.GuvbDaily.Clone();
            globaldefinitions.duvbd = (float[])result.DuvbDaily.Clone();
            globaldefinitions.guved = (float[])result.GuveDaily.Clone();
            globaldefinitions.duved = (float[])result.DuveDaily.Clone();
            globaldefinitions.Guvid = (float[])result.GuviDaily.Clone();
            globaldefinitions.guvibd = (float[])result.GuvibDaily.Clone();
            globaldefinitions.duvibd = (float[])result.DuvibDaily.Clone();
            globaldefinitions.gkday = (float[])result.GkDaily.Clone();
            globaldefinitions.ttday = (float[])result.TtDaily.Clone();
            globaldefinitions.tdday = (float[])result.TdDaily.Clone();
            globaldefinitions.rhday = (float[])result.RhDaily.Clone();
            globaldefinitions.rrday = (float[])result.RrDaily.Clone();

            // Monthly and yearly values are joined back into the legacy layout of twelve monthly
            // values followed by the yearly one at index 12, e.g. GhMonthly plus GhYearly gives a
            // 13-entry array.
            globaldefinitions.ghi = JoinMonthlyAndYearlyValueInArray(result.GhMonthly, result.GhYearly);
            globaldefinitions.ghhmonth = JoinMonthlyAndYearlyValueInArray(result.GhhorMonthly, result.GhhorYearly);
            globaldefinitions.BmMonth = JoinMonthlyAndYearlyValueInArray(result.BnMonthly, result.BnYearly);
            globaldefinitions.BmhMonth = JoinMonthlyAndYearlyValueInArray(result.BnHorMonthly, result.BnhorYearly);
            globaldefinitions.DhMonth = JoinMonthlyAndYearlyValueInArray(result.DhMonthly, result.DhYearly);
            globaldefinitions.dhhmonth = JoinMonthlyAndYearlyValueInArray(result.DhhMonthly, result.DhhYearly);
            globaldefinitions.ghlumm = JoinMonthlyAndYearlyValueInArray(result.LgMonthly, result.LgYearly);
            globaldefinitions.dhlumm = JoinMonthlyAndYearlyValueInArray(result.LdMonthly, result.LdYearly);
            globaldefinitions.bgi = JoinMonthlyAndYearlyValueInArray(result.NMonthly, result.NYearly);
            globaldefinitions.tti = JoinMonthlyAndYearlyValueInArray(result.TaMonthly, result.TaYearly);
            // These four quantities have no yearly value in the result, so the NullValue sentinel
            // fills index 12.
            globaldefinitions.tamaxdm = JoinMonthlyAndYearlyValueInArray(result.TaMaxDMonthly, LegacyValueExtensions.NullValue);
            globaldefinitions.tamindm = JoinMonthlyAndYearlyValueInArray(result.TaMinDMonthly, LegacyValueExtensions.NullValue);
            globaldefinitions.maxti = JoinMonthlyAndYearlyValueInArray(result.TaMaxMonthly, LegacyValueExtensions.NullValue);
            globaldefinitions.minti = JoinMonthlyAndYearlyValueInArray(result.TaMinMonthly, LegacyValueExtensions.NullValue);
            globaldefinitions.tdi = JoinMonthlyAndYearlyValueInArray(result.TdMonthly, result.TdYearly);
            globaldefinitions.rhi = JoinMonthlyAndYearlyValueInArray(result.RhMonthly, result.RhYearly);
            globaldefinitions.ppi = JoinMonthlyAndYearlyValueInArray(result.PMonthly, result.PYearly);
            // Arrays kept as short in the globals are joined as float and then converted element
            // by element; the explicit cast drops any fractional part, e.g. 12.7 becomes 12.
            globaldefinitions.ddi = Array.ConvertAll(JoinMonthlyAndYearlyValueInArray(result.DdMonthly, result.DdYearly), element => (short) element);
            globaldefinitions.ffi = JoinMonthlyAndYearlyValueInArray(result.FfMonthly, result.FfYearly);
            globaldefinitions.gkmonth = JoinMonthlyAndYearlyValueInArray(result.GkMonthly, result.GkYearly);
            globaldefinitions.DkMonth = JoinMonthlyAndYearlyValueInArray(result.DkMonthly, result.DkYearly);
            globaldefinitions.rri = Array.ConvertAll(JoinMonthlyAndYearlyValueInArray(result.RrMonthly, result.RrYearly), element => (short) element);
            globaldefinitions.mxmon = JoinMonthlyAndYearlyValueInArray(result.MxMonthly, result.MxYearly);
            globaldefinitions.tpsi = JoinMonthlyAndYearlyValueInArray(result.TpMonthly, result.TpYearly);
            globaldefinitions.rbilmon = JoinMonthlyAndYearlyValueInArray(result.RMonthly, result.RYearly);
            globaldefinitions.irumon = JoinMonthlyAndYearlyValueInArray(result.LupMonthly, result.LupYearly);
            globaldefinitions.irdmon = JoinMonthlyAndYearlyValueInArray(result.LinMonthly, result.LinYearly);
            globaldefinitions.irvmon = JoinMonthlyAndYearlyValueInArray(result.LvMonthly, result.LvYearly);
            globaldefinitions.sdi = Array.ConvertAll(JoinMonthlyAndYearlyValueInArray(result.SdMonthly, result.SdYearly), element => (short) element);
            globaldefinitions.sdic = JoinMonthlyAndYearlyValueInArray(result.SdcMonthly, result.SdcYearly);
            // sda has no yearly value in the result either, so the sentinel fills its last slot
            // before the conversion to short.
            globaldefinitions.sda = Array.ConvertAll(JoinMonthlyAndYearlyValueInArray(result.SdaMonthly, LegacyValueExtensions.NullValue), element => (short) element);
            globaldefinitions.tsi = JoinMonthlyAndYearlyValueInArray(result.TsMonthly, result.TsYearly);
            globaldefinitions.ghparm = JoinMonthlyAndYearlyValueInArray(result.ParMonthly, result.ParYearly);
            globaldefinitions.drrmon = Array.ConvertAll(JoinMonthlyAndYearlyValueInArray(result.DrMonthly, result.DrYearly), element => (short) element);
            globaldefinitions.gcsi = JoinMonthlyAndYearlyValueInArray(result.GcMonthly, result.GcYearly);
            globaldefinitions.tli = JoinMonthlyAndYearlyValueInArray(result.TlMonthly, result.TlYearly);
            globaldefinitions.rho = JoinMonthlyAndYearlyValueInArray(result.RhoMonthly, result.RhoYearly);
            globaldefinitions.rdi = JoinMonthlyAndYearlyValueInArray(result.RdMonthly, result.RdYearly);
            globaldefinitions.snowmon = JoinMonthlyAndYearlyValueInArray(result.SnowMonthly, result.SnowYearly);
            globaldefinitions.ghex = JoinMonthlyAndYearlyValueInArray(result.G0hMonthly, result.G0hYearly);
            globaldefinitions.pvm = JoinMonthlyAndYearlyValueInArray(result.PVMonthly, result.PVYearly);
            globaldefinitions.Guvam = JoinMonthlyAndYearlyValueInArray(result.GuvaMonthly, result.GuvaYearly);
            globaldefinitions.gcuvam = JoinMonthlyAndYearlyValueInArray(result.GcuvaMonthly, result.GcuvaYearly);
            globaldefinitions.dcuvam = JoinMonthlyAndYearlyValueInArray(result.DcuvaMonthly, result.DcuvaYearly);
            globaldefinitions.gcuvbm = JoinMonthlyAndYearlyValueInArray(result.GcuvbMonthly, result.GcuvbYearly);
            globaldefinitions.dcuvbm = JoinMonthlyAndYearlyValueInArray(result.DcuvbMonthly, result.DcuvbYearly);
            globaldefinitions.gcuvem = JoinMonthlyAndYearlyValueInArray(result.GcuveMonthly, result.GcuveYearly);
            globaldefinitions.dcuvem = JoinMonthlyAndYearlyValueInArray(result.DcuveMonthly, result.DcuveYearly);
            globaldefinitions.duvam = JoinMonthlyAndYearlyValueInArray(result.DuvaMonthly, result.DuvaYearly);
            globaldefinitions.guvbm = JoinMonthlyAndYearlyValueInArray(result.GuvbMonthly, result.GuvbYearly);
            globaldefinitions.duvbm = JoinMonthlyAndYearlyValueInArray(result.DuvbMonthly, result.DuvbYearly);
            globaldefinitions.guvem = JoinMonthlyAndYearlyValueInArray(result.GuveMonthly, result.GuveYearly);
            globaldefinitions.duvem = JoinMonthlyAndYearlyValueInArray(result.DuveMonthly, result.DuveYearly);
            globaldefinitions.Guvim = JoinMonthlyAndYearlyValueInArray(result.GuviMonthly, result.GuviYearly);
            globaldefinitions.Duvim = JoinMonthlyAndYearlyValueInArray(result.DuviMonthly, result.DuviYearly);
            globaldefinitions.Guvemm = JoinMonthlyAndYearlyValueInArray(result.GuvemMonthly, result.GuvemYearly);
            globaldefinitions.guvibm = JoinMonthlyAndYearlyValueInArray(result.GuvibMonthly, result.GuvibYearly);
            globaldefinitions.duvibm = JoinMonthlyAndYearlyValueInArray(result.DuvibMonthly, result.DuvibYearly);
            globaldefinitions.bkmonth = JoinMonthlyAndYearlyValueInArray(result.DirMonthly, result.DirYearly);
            globaldefinitions.precwmon = JoinMonthlyAndYearlyValueInArray(result.PrecWaterMonthly, result.PrecWaterYearly);
            globaldefinitions.tskymon = JoinMonthlyAndYearlyValueInArray(result.SkyTempMonthly, result.SkyTempYearly);

            // phpp_array is restored as a three-dimensional copy, without any monthly and yearly
            // joining.
            globaldefinitions.phpp_array = CopyThreeDimensionalArray(result.PHPAMonthly);

            // Scalars are written back, with narrowing casts to short where the globals use short.
            globaldefinitions.gh_trendM = result.GhTrendM;
            globaldefinitions.yearx = (short) result.Year;
            globaldefinitions.NStatGhFlag = (short) result.NStatGhFlag;
            globaldefinitions.NStatTaFlag = (short) result.NStatTaFlag;
            globaldefinitions.gh_variabilityM = result.GhVariabilityM;
            globaldefinitions.gh_qualityM = result.GhQualityM;
            globaldefinitions.gh_endperiodM = (short) result.GhEndPeriodM;
            globaldefinitions.gh_durationM = (short) result.GhDurationM;
            globaldefinitions.gh_quality_Ip = result.GhQualityIp;
            globaldefinitions.tt_quality_Ip = result.TtQualityIp;
            globaldefinitions.ff_quality_Ip = result.FfQualityIp;
            globaldefinitions.rr_quality_Ip = result.RrQualityIp;
            globaldefinitions.td_quality_Ip = result.TdQualityIp;
            globaldefinitions.bn_quality = result.BnQuality;
            globaldefinitions.gk_quality = result.GkQuality;
            globaldefinitions.FlNeigDeg = result.CalculatedInclination;
            globaldefinitions.FlAziDeg = result.CalculatedAzimuth;
            globaldefinitions.altitude = result.CalculatedAltitude;
            globaldefinitions.tt_din = result.DINTemperature;
            globaldefinitions.taminsia = result.SIATemperature;
            globaldefinitions.Prn_Strahlungsregion = (string) result.ClimateRegion.Clone();
            globaldefinitions.DJ10 = result.Dj10;
            globaldefinitions.JC10 = result.Jc10;
            globaldefinitions.DJ12 = result.Dj12;
            globaldefinitions.JC12 = result.Jc12;
            globaldefinitions.DJ14 = result.Dj14;
            globaldefinitions.JC14 = result.Jc14;
            globaldefinitions.DJ18h = result.Dj18H;
            globaldefinitions.JC18h = result.Jc18H;
            globaldefinitions.DJ18c = result.Dj18C;
            globaldefinitions.JC18c = result.Jc18C;
            globaldefinitions.DJh12 = result.Djh12;
            globaldefinitions.JCh12 = result.Jch12;
            globaldefinitions.DJh24 = result.Djh24;
            globaldefinitions.JCh24 = result.Jch24;

            globaldefinitions.bm_dirx = result.BeamDirX;
            globaldefinitions.bm_diry = result.BeamDirY;
            globaldefinitions.bm_dirz = result.BeamDirZ;

            globaldefinitions.MonGkHel = result.GkHelMonthly;
            globaldefinitions.MonDkHel = result.DkHelMonthly;
            globaldefinitions.MonBeam = result.BeamMonthly;
            globaldefinitions.moneh = result.EmissivityHorizontalMonthly;
        }

        /// <summary>
        /// Returns values[index], or the NullValue sentinel when the list is null or too short for
        /// the index; with index 12 a list needs at least 13 entries.
        /// </summary>
        private static float GetValueFromMonthArray(IList<float> values, int index)
        {
            if (values == null || values.Count <= index)
            {
                return LegacyValueExtensions.NullValue;
            }
            return values[index];
        }

        /// <summary>
        /// Same rule for short lists; the sentinel is cast to short so it fits the return type.
        /// </summary>
        private static short GetValueFromMonthArray(IList<short> values, int index)
        {
            if (values == null || values.Count <= index)
            {
                return (short)LegacyValueExtensions.NullValue;
            }
            return values[index];
        }

        /// <summary>
        /// This method returns the monthly values array from the passed month array.
        /// </summary>
        /// <param name="values"></param>
        /// <returns></returns>
        private static float[] GetMonthlyValuesFromMonthArray(float[] values)
        {
            // Copies exactly the first twelve entries into a new array; a null source or one with
            // fewer than twelve entries makes Array.Copy throw, and entries beyond index 11 are
            // ignored.
            float[] monthly = new float[12];
            Array.Copy(values, monthly, 12);
            return monthly;
        }

        /// <summary>
        /// Builds a new array from all monthly values plus the yearly value appended at the end;
        /// with twelve monthly values the yearly one lands at index 12. A null monthlyValues throws
        /// from the List constructor.
        /// </summary>
        private static float[] JoinMonthlyAndYearlyValueInArray(IEnumerable<float> monthlyValues, float yearlyValue)
        {
            return new List<float>(monthlyValues) {yearlyValue}.ToArray();
        }

        /// <summary>
        /// Sets the extreme value codes for temperature and radiation from the settings. Each block
        /// first writes defaults, 0 for the extreme flag and 1 for the year, winter and summer
        /// codes, then the matching case overwrites some of them: maxima cases use 2 and minima
        /// cases use 0. An enum value not listed keeps the defaults.
        /// </summary>
        private static void DetermineExtremeValues(CalculationSettings settings)
        {
            globaldefinitions.Ta_extr = 0;
            globaldefinitions.Ta_year = 1;
            globaldefinitions.Ta_WiMo = 1;
            globaldefinitions.Ta_SoMo = 1;
            switch (settings.TemperatureExtremes)
            {
                // Monthly extremes set only the winter and summer codes; the yearly code stays at
                // its default 1.
                case TemperatureExtremes.MonthlyMaxima:
                    globaldefinitions.Ta_extr = 2;
                    globaldefinitions.Ta_WiMo = 2;
                    globaldefinitions.Ta_SoMo = 2;
                    break;
                case TemperatureExtremes.MonthlyMinima:
                    globaldefinitions.Ta_extr = 1;
                    globaldefinitions.Ta_WiMo = 0;
                    globaldefinitions.Ta_SoMo = 0;
                    break;
                // Yearly extremes set the yearly code and both seasonal codes to the same value.
                case TemperatureExtremes.YearlyMaxima:
                    globaldefinitions.Ta_extr = 2;
                    globaldefinitions.Ta_year = 2;
                    globaldefinitions.Ta_WiMo = 2;
                    globaldefinitions.Ta_SoMo = 2;
                    break;
                case TemperatureExtremes.YearlyMinima:
                    globaldefinitions.Ta_extr = 1;
                    globaldefinitions.Ta_year = 0;
                    globaldefinitions.Ta_WiMo = 0;
                    globaldefinitions.Ta_SoMo = 0;
                    break;
                // SummerWinter leaves the yearly code at 1 and sets summer and winter separately;
                // a seasonal setting that is neither Maxima nor Minima keeps that season at 1.
                case TemperatureExtremes.SummerWinter:
                    globaldefinitions.Ta_extr = 3;
                    switch (settings.TemperatureExtremesSummer)
                    {
                        case TemperatureExtremesSummer.Maxima:
                            globaldefinitions.Ta_SoMo = 2;
                            break;
                        case TemperatureExtremesSummer.Minima:
                            globaldefinitions.Ta_SoMo = 0;
                            break;
                    }
                    switch (settings.TemperatureExtremesWinter)
                    {
                        case TemperatureExtremesWinter.Maxima:
                            globaldefinitions.Ta_WiMo = 2;
                            break;
                        case TemperatureExtremesWinter.Minima:
                            globaldefinitions.Ta_WiMo = 0;
                            break;
                    }
                    break;
            }
            // Radiation uses the same scheme as temperature with its own globals, so the two
            // extreme settings are chosen independently.
            globaldefinitions.gh_extr = 0;
            globaldefinitions.Gh_year = 1;
            globaldefinitions.Gh_WiMo = 1;
            globaldefinitions.Gh_SoMo = 1;
            switch (settings.RadiationExtremes)
            {
                case RadiationExtremes.MonthlyMaxima:
                    globaldefinitions.gh_extr = 2;
                    globaldefinitions.Gh_WiMo = 2;
                    globaldefinitions.Gh_SoMo = 2;
                    break;
                case RadiationExtremes.MonthlyMinima:
                    globaldefinitions.gh_extr = 1;
                    globaldefinitions.Gh_WiMo = 0;
                    globaldefinitions.Gh_SoMo = 0;
                    break;
                case RadiationExtremes.YearlyMaxima:
                    globaldefinitions.gh_extr = 2;
                    globaldefinitions.Gh_year = 2;
                    globaldefinitions.Gh_WiMo = 2;
                    globaldefinitions.Gh_SoMo = 2;
                    break;
                case RadiationExtremes.YearlyMinima:
                    globaldefinitions.gh_extr = 1;
                    globaldefinitions.Gh_year = 0;
                    globaldefinitions.Gh_WiMo = 0;
                    globaldefinitions.Gh_SoMo = 0;
                    break;
                case RadiationExtremes.SummerWinter:
                    globaldefinitions.gh_extr = 3;
                    switch (settings.RadiationExtremesSummer)
                    {
                        case RadiationExtremesSummer.Maxima:
                            globaldefinitions.Gh_SoMo = 2;
                            break;
                        case RadiationExtremesSummer.Minima:
                            globaldefinitions.Gh_SoMo = 0;
                            break;
                    }
                    switch (settings.RadiationExtremesWinter)
                    {
                        case RadiationExtremesWinter.Maxima:
                            globaldefinitions.Gh_WiMo = 2;
                            break;
                        case RadiationExtremesWinter.Minima:
                            globaldefinitions.Gh_WiMo = 0;
                            break;
                    }
                    break;
            }
        }

        /// <summary>
        /// Fills the legacy import record's 11 × 12 grid with one row per quantity in fixed order
        /// and one column per month. Each cell goes through GetFieldFromImportedDataArray, so any
        /// array that is null or shorter than twelve gives the missing-value form for the months it
        /// lacks; if all arrays are null, every cell holds that form.
        /// </summary>
        private static ModelData.mnd_class1.impdata ConvertToImpdata(MonthlyImportedData monthlyImportedData)
        {
            ModelData.mnd_class1.impdata impdata = new ModelData.mnd_class1.impdata
            {
                fd = new float[11,12]
            };
            for (int i = 0; i < 12; i++)
            {
                // Row order runs from global radiation in row 0 to hourly maximum temperature in
                // row 10; changing it changes which row each quantity lands in.
                impdata.fd[0, i] = GetFieldFromImportedDataArray(monthlyImportedData.GlobalRadiation, i);
                impdata.fd[1, i] = GetFieldFromImportedDataArray(monthlyImportedData.Temperature, i);
                impdata.fd[2, i] = GetFieldFromImportedDataArray(monthlyImportedData.Windspeed, i);
                impdata.fd[3, i] = GetFieldFromImportedDataArray(monthlyImportedData.DewpointTemperature, i);
                impdata.fd[4, i] = GetFieldFromImportedDataArray(monthlyImportedData.RainRate, i);
                impdata.fd[5, i] = GetFieldFromImportedDataArray(monthlyImportedData.RainDays, i);
                impdata.fd[6, i] = GetFieldFromImportedDataArray(monthlyImportedData.DiffuseRadiationHorizontal, i);
                impdata.fd[7, i] = GetFieldFromImportedDataArray(monthlyImportedData.TemperatureDailyMinimum, i);
                impdata.fd[8, i] = GetFieldFromImportedDataArray(monthlyImportedData.TemperatureDailyMaximum, i);
                impdata.fd[9, i] = GetFieldFromImportedDataArray(monthlyImportedData.TemperatureHourlyMinimum, i);
                impdata.fd[10, i] = GetFieldFromImportedDataArray(monthlyImportedData.TemperatureHourlyMaximum, i);
            }
            return impdata;
        }

        /// <summary>
        /// Convenient method to avoid NullReferenceExceptions when transfering one to the other means.
        /// </summary>
        /// <param name="values"></param>
        /// <param name="index"></param>
        /// <returns></returns>
        private static float GetFieldFromImportedDataArray(float?[] values, int index)
        {
            // Starts from the legacy form of a missing value, so a null array or an index past its
            // end returns that form; a present but null element converts to the same form.
            float ret = LegacyValueExtensions.AsNonNullable((float?) null);
            if (values!=null && values.Length > index)
            {
                ret = values[index]
                    .AsNonNullable();
            }
            return ret;
        }

        /// <summary>
        /// Clone makes a new array of the same dimensions holding the same values; a null argument
        /// throws a NullReferenceException.
        /// </summary>
        private static float[,] CopyTwoDimensionalArray(float[,] myFloats)
        {
            return (float[,]) myFloats.Clone();
        }

        /// <summary>
        /// Same as the float version for short arrays, used for the minute data.
        /// </summary>
        private static short[,] CopyTwoDimensionalArrayShort(short[,] myShorts)
        {
            return (short[,]) myShorts.Clone();
        }

        /// <summary>
        /// Same clone rule for three-dimensional arrays such as GkHel and the PHPP array.
        /// </summary>
        private static float[,,] CopyThreeDimensionalArray(float[,,] myFloats)
        {
            return (float[,,]) myFloats.Clone();
        }

        /// <summary>
        /// Convert an hourly values array into day and hour array.
        /// 1st Jan 12:00am until 24:00 - day 1
        /// for 8760 values
        /// </summary>
        /// <param name="myFloats"></param>
        /// <returns></returns>
        private static float[,] ConvertHourlyToDayAndHourArray(float[] myFloats)
        {
            // The length must be a whole number of days: 8761 values throw, while an empty array
            // gives a 0 × 24 array.
            int size = myFloats.Length;
            if (size%24 > 0)
            {
                throw new Exception("Invalid size of hourly values array for conversion to daily values.");
            }
            float[,] ret = new float[size/24,24];

            for (int i = 0; i < size; i++)
            {
                // Each flat index maps to day = floor(i / 24) and hour = i - 24 * day; for i = 49
                // that is day 2, hour 1, counting both from 0.
                int day = (int) Math.Floor(i/24f);
                int hour = i - day*24;
                ret[day, hour] = myFloats[i];
            }
            return ret;
        }
    }
}
