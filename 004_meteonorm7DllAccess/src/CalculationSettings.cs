/*
 * Holds the inputs for one calculation as a mutable, serializable bag of properties: location,
 * surface orientation, data sources and imported data, model choices, extremes, output options and
 * eight integer parameters with a PHPP prefix. The constructor gives defaults to a fixed subset of
 * these members. Every other member keeps its type default, so callers must set the remaining
 * members before the object is used. A DLLResult holds a settings object of this type in its
 * CalculationSettings property.
 */
using System;
 
namespace meteonorm7DllAccess
{
    /// <summary>
    /// [Serializable] stores the backing fields of the auto-properties, so renaming or retyping a
    /// property changes the serialized form. The nested MonthlyImportedData is serialized along
    /// with this object, which is why that class also carries the attribute.
    /// </summary>
    [Serializable]
    public class CalculationSettings
    {
        public LocationTypes LocationType { get; set; }
        public int WMO { get; set; }
        public int DRYID { get; set; }
        public string LocationName { get; set; }
        public float Latitude { get; set; }
        public float Longitude { get; set; }
        /// <summary>
        /// Unlike Latitude and Longitude, Altitude and Timezone can be null.
        /// LegacyValueExtensions.AsNonNullable maps null to -999 where a plain float is required.
        /// Utilities.GetAltitude returns null for a latitude outside -90..90 or a longitude beyond
        /// ±180.
        /// </summary>
        public float? Altitude { get; set; }
        public float? Timezone { get; set; }
        public int Timereference { get; set; }
        public string skuerzel { get; set; }
        public LocationSituations Situation { get; set; }
        public float Inclination { get; set; }
        public float Azimuth { get; set; }
        public AlbedoType AlbedoType { get; set; }
        public float Albedo { get; set; }
        public short SnowdaysMorning { get; set; }
        public bool HasUrbanHeat { get; set; }
        public DataSource DataSource { get; set; }
        public DataSourceSpecific DataSourceSpecific { get; set; }
        public MonthlyImportedData MonthlyImportedData { get; set; }
        /// <summary>
        /// The two MonthlyImportedDataQuality setters are internal, so only code in this assembly
        /// can assign them. The HourlyImportQuality pair further down has public setters.
        /// </summary>
        public int? MonthlyImportedDataQualityGh { get; internal set; }
        public float? MonthlyImportedDataQualityTa { get; internal set; }
        public string HourlyImportFilename { get; set; }
        public int HourlyImportYear { get; set; }
        public int HourlyImportMonth { get; set; }
        public int? HourlyImportQualityGh { get; set; }
        public float? HourlyImportQualityTa { get; set; }
 
        /// <summary>
        /// For example: period 2000-2009 for data generation.
        /// </summary>
        public string ImportPeriodStringLocalized { get; set; }
 
        public string MeasurementPeriodGlobalRadiation { get; set; }
        public string MeasurementPeriodTemperature { get; set; }
 
        public string DRYFilePath { get; set; }
        public Horizoncorrections HighHorizonCorrection { get; set; }
        public HorizonType HorizonType { get; set; }
        public string HorizonFile { get; set; }
        /// <summary>
        /// The constructor allocates this array, so it is never null on a new instance. Nothing
        /// here stops a caller from replacing it with null or with an array of another length.
        /// </summary>
        public float[] Turbidity { get; set; }
        public TurbidityType TurbidityType { get; set; }
        public TurbidityVariance TurbidityVariance { get; set; }
        public string DataDirectory { get; set; }
        public string UserDirectory { get; set; }
        public string OutputDirectory { get; set; }
        public string TemporaryDirectory { get; set; }
        public TemperatureTimeperiods TemperatureTimeperiod { get; set; }
        public GlobalRadiationTimeperiods GlobalRadiationTimeperiod { get; set; }
        public FutureScenarios FutureScenario { get; set; }
        public string FutureScenarioName { get; set; }
        public FuturePeriods FuturePeriod { get; set; }
        public Timesystems Timesystem { get; set; }
        public TiltModels TiltModel { get; set; }
        public DiffuseRadiationModels DiffuseRadiationModel { get; set; }
        public RadiationModels RadiationModel { get; set; }
        public TemperatureModels TemperatureModel { get; set; }
        public ClearSkyModels ClearSkyModel { get; set; }
        public RandomSeeds RandomSeed { get; set; }
        public TemperatureExtremes TemperatureExtremes { get; set; }
        public TemperatureExtremesSummer TemperatureExtremesSummer { get; set; }
        public TemperatureExtremesWinter TemperatureExtremesWinter { get; set; }
        public RadiationExtremes RadiationExtremes { get; set; }
        public RadiationExtremesSummer RadiationExtremesSummer { get; set; }
        public RadiationExtremesWinter RadiationExtremesWinter { get; set; }
        /// <summary>
        /// OutputFormat is a plain int, not an enum, so no set of allowed values is enforced here.
        /// The constructor sets it to 1.
        /// </summary>
        public int OutputFormat { get; set; }
        public string CustomOutputFormatFile { get; set; }
        public string OutputFileName { get; set; }
        public OutputDataTimeFormatCodes OutputDataTime { get; set; }
        public int PHPPColdDays { get; set; }
        public int PHPPHotDays { get; set; }
        public int PHPPColdOuterTemperature { get; set; }
        public int PHPPColdInnerTemperature { get; set; }
        public int PHPPHotMinimumTemperature { get; set; }
        public int PHPPColdHourAverage { get; set; }
        public int PHPPHotNightOuterTemperature { get; set; }
        public int PHPPHotNightHumidity { get; set; }
        public long CCMIndex { get; set; }
 
        /// <summary>
        /// Members not assigned here start at their type defaults. Enums not listed hold their zero
        /// value. Latitude, Longitude, Inclination and Azimuth start at 0. Every string except the
        /// two measurement-period strings starts as null.
        /// </summary>
        public CalculationSettings()
        {
            this.Timereference = -30;
            this.OutputFormat = 1;
            this.GlobalRadiationTimeperiod = GlobalRadiationTimeperiods.Period2000;
            this.TemperatureTimeperiod = TemperatureTimeperiods.Period2005;
            // These two strings start empty rather than null, so they can be compared or
            // concatenated without a null check.
            this.MeasurementPeriodGlobalRadiation = "";
            this.MeasurementPeriodTemperature = "";
            // Allocated with 13 elements, all 0.
            this.Turbidity = new float[13];
 
            this.Albedo = 0.15f;
            this.RadiationModel = RadiationModels.Standard;
            // All eight PHPP integers get defaults here. None of them is range-checked, so any
            // int, negative ones included, is accepted.
            this.PHPPColdDays = 4;
            this.PHPPHotDays = 2;
            this.PHPPColdInnerTemperature = 20;
            this.PHPPColdOuterTemperature = 12;
            this.PHPPColdHourAverage = 12;
            this.PHPPHotMinimumTemperature = 24;
            this.PHPPHotNightOuterTemperature = 21;
            this.PHPPHotNightHumidity = 14;
        }
    }
}
