/*
 * Holds monthly imported values as arrays of nullable floats, so any single month can be left
 * null, together with a starting month, a year and separate quality settings for radiation and
 * temperature. It is serializable because CalculationSettings embeds it. The constructor sets only
 * startingMonth, to 1, and leaves every array null.
 */
namespace meteonorm7DllAccess
{
    [System.Serializable]
    public class MonthlyImportedData
    {
        public int startingMonth { get; set; }
        public int Year;
        public ImportedDataQuality GlobalRadiationDataQuality { get; set; }
        public ImportedDataQuality TemperatureDataQuality { get; set; }
        public float? [] GlobalRadiation { get; set; }
        public float? [] DiffuseRadiationHorizontal { get; set; }
        public float? [] Temperature { get; set; }
        public float? [] TemperatureDailyMinimum { get; set; }
        public float? [] TemperatureDailyMaximum { get; set; }
        public float? [] TemperatureHourlyMinimum { get; set; }
        public float? [] TemperatureHourlyMaximum { get; set; }
        public float? [] DewpointTemperature { get; set; }
        public float? [] Windspeed { get; set; }
        public float? [] RainRate { get; set; }
        public float? [] RainDays { get; set; }

        public MonthlyImportedData()
        {
            this.startingMonth = 1;
        }
    }
}
