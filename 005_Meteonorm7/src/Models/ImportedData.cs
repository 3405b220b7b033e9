/*
 * Holds one year of monthly climate values per parameter, along with the period start and quality
 * ratings of imported data. Values live in a dictionary keyed by ImportedDataHeaders; each entry
 * is a twelve-slot array created on the first SetValue and addressed with months 1 to 12. The list
 * constructor and ConvertToHolderList move data between this form and rows of MonthlyValuesHolder.
 * ConvertToMonthlyImportedData hands the arrays and ratings over to a MonthlyImportedData object.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using meteonorm7DllAccess;

namespace Meteonorm7.Models
{
    [Serializable]
    public class ImportedData
    {
        /// <summary>
        /// Year and Month are public fields, not properties. Month is copied out as the starting
        /// month of the period.
        /// </summary>
        public int? Year;
        public int? Month;
        public ImportedDataQuality RadiationDataQuality { get; set; }
        public ImportedDataQuality TemperatureDataQuality { get; set; }

        public int? RadiationDataQualityExact { get; set; }
        public float? TemperatureDataQualityExcact { get; set; }

        private float _radiationDataQualityPercentage;
        /// <summary>
        /// Setting a percentage also updates the matching quality level, so the level follows the
        /// last percentage set. Assigning RadiationDataQuality directly leaves the percentage
        /// unchanged.
        /// </summary>
        public float RadiationDataQualityPercentage
        {
            get { return _radiationDataQualityPercentage; }
            set
            {
                _radiationDataQualityPercentage = value;
                RadiationDataQuality = ConvertPercentageToQualityLevel(value);
            }
        }

        private float _temperatureDataQualityPercentage;
        public float TemperatureDataQualityPercentage
        {
            get { return _temperatureDataQualityPercentage; }
            set
            {
                _temperatureDataQualityPercentage = value;
                TemperatureDataQuality = ConvertPercentageToQualityLevel(value);
            }
        }

        /// <summary>
        /// Thresholds are inclusive: 6 maps to High, 8 or 10 to Medium, and 10.5 to Low.
        /// </summary>
        private ImportedDataQuality ConvertPercentageToQualityLevel(float value)
        {
            if (value <= 6) return ImportedDataQuality.High;
            if (value <= 10) return ImportedDataQuality.Medium;
            return ImportedDataQuality.Low;
        }

        /// <summary>
        /// Each array has twelve slots at index month - 1. A header that was never set has no entry
        /// at all, which GetValue and GetValues report as null.
        /// </summary>
        private readonly Dictionary<ImportedDataHeaders, float?[]> _values = new Dictionary<ImportedDataHeaders, float?[]>();

        public ImportedData()
        {
        }
        /// <summary>
        /// watch out: written before the release of mn7.3  the data here is related to 1-12! (not 0-11).
        /// </summary>
        public ImportedData(System.Collections.IEnumerable list)
        {
            int month = 1;
            // Rows map to months in list order, with the first row as January. An element that is
            // not a MonthlyValuesHolder becomes null through the as-cast and throws. A thirteenth
            // row would index past the twelve-slot arrays.
            foreach (var row in list.Cast<object>().Select(row => row as MonthlyValuesHolder))
            {

                if (row == null)
                {
                    throw new ArgumentException("The enumerable list should only contain MonthlyValuesHolder objects.");
                }
                SetValue(ImportedDataHeaders.gh, month, row.Gh);
                SetValue(ImportedDataHeaders.dh, month, row.Dh);
                SetValue(ImportedDataHeaders.ff, month, row.FF);
                SetValue(ImportedDataHeaders.td, month, row.Td);
                SetValue(ImportedDataHeaders.rr, month, row.RR);
                SetValue(ImportedDataHeaders.rd, month, row.Rd);
                SetValue(ImportedDataHeaders.tt, month, row.Ta);
                SetValue(ImportedDataHeaders.tddmax, month, row.Tadmax);
                SetValue(ImportedDataHeaders.tddmin, month, row.Tadmin);
                SetValue(ImportedDataHeaders.thmax, month, row.Tamax);
                SetValue(ImportedDataHeaders.thmin, month, row.Tamin);
                // The Year column is stored per month under the y header, like any other value.
                SetValue(ImportedDataHeaders.y, month, row.Year);

                month++;
            }
            // Month is fixed to 1 because rows start at January. Year is not set here.
            Month = 1;
        }

        public float? GetValue(ImportedDataHeaders parameter, int month)
        {
            if (!_values.ContainsKey(parameter))
            {
                return null;
            }
            // A month outside 1..12 throws IndexOutOfRangeException.
            return _values[parameter][month - 1];
        }

        public float?[] GetValues(ImportedDataHeaders key)
        {
            if (!_values.ContainsKey(key))
            {
                return null;
            }
            // Returns the stored array itself, so callers that change its elements change this
            // object's data.
            return _values[key];
        }


        public float GetValueForImpdata(ImportedDataHeaders parameter, int month)
        {
            // Same as GetValue, but passed through AsNonNullable for callers that need a plain
            // float.
            return GetValue(parameter, month).AsNonNullable();
        }

        /// <summary>
        /// Creates the header's array on first use; the other months stay null.
        /// </summary>
        public void SetValue(ImportedDataHeaders parameter, int month, float? value)
        {
            if (!_values.ContainsKey(parameter))
            {
                _values[parameter] = new float?[12];
            }
            _values[parameter][month - 1] = value;
        }
        
        public List<MonthlyValuesHolder> ConvertToHolderList()
        {
            var holders = new List<MonthlyValuesHolder>();
            // Always returns twelve holders. Headers that were never set give null fields.
            for (int month = 1; month <= 12; month++)
            {

                holders.Add(new MonthlyValuesHolder()
                {
                    Gh = GetValue(ImportedDataHeaders.gh, month),
                    Dh = GetValue(ImportedDataHeaders.dh, month),
                    Ta = GetValue(ImportedDataHeaders.tt, month),
                    Td = GetValue(ImportedDataHeaders.td, month),
                    RR = GetValue(ImportedDataHeaders.rr, month),
                    Rd = GetValue(ImportedDataHeaders.rd, month),
                    FF = GetValue(ImportedDataHeaders.ff, month),
                    Tadmin = GetValue(ImportedDataHeaders.tddmin, month),
                    Tadmax = GetValue(ImportedDataHeaders.tddmax, month),
                    Tamin = GetValue(ImportedDataHeaders.thmin, month),
                    Tamax = GetValue(ImportedDataHeaders.thmax, month),
                    Year = GetValue(ImportedDataHeaders.y, month)
                });
            }
            return holders;
        }

        public MonthlyImportedData ConvertToMonthlyImportedData()
        {
            MonthlyImportedData data = new MonthlyImportedData();

            // Year and Month are copied only when set; otherwise MonthlyImportedData keeps its own
            // defaults.
            if (Year.HasValue)
            {
                data.Year = Year.Value;
            }

            if (Month.HasValue)
            {
                data.startingMonth = Month.Value;
            }
            data.GlobalRadiationDataQuality = RadiationDataQuality;
            data.TemperatureDataQuality = TemperatureDataQuality;

            // These assignments share the arrays with this object rather than copying them.
            // Headers that were never set give null.
            data.GlobalRadiation = GetValues(ImportedDataHeaders.gh);
            data.DiffuseRadiationHorizontal = GetValues(ImportedDataHeaders.dh);
            data.Temperature = GetValues(ImportedDataHeaders.tt);
            data.TemperatureDailyMinimum = GetValues(ImportedDataHeaders.tddmin);
            data.TemperatureDailyMaximum = GetValues(ImportedDataHeaders.tddmax);
            data.TemperatureHourlyMinimum = GetValues(ImportedDataHeaders.thmin);
            data.TemperatureHourlyMaximum = GetValues(ImportedDataHeaders.thmax);
            data.DewpointTemperature = GetValues(ImportedDataHeaders.td);
            data.Windspeed = GetValues(ImportedDataHeaders.ff);
            data.RainRate = GetValues(ImportedDataHeaders.rr);
            data.RainDays = GetValues(ImportedDataHeaders.rd);

            return data;
        }
    }
}
