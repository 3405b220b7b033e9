/*
 * Collects the per-location settings a user adjusts before a calculation: the horizon choice, an
 * attached imported data set or data file, turbidity and albedo sources, tilt, and a calculated
 * flag. The setters for tilt, turbidity, albedo and the calculated flag raise PropertyChanged only
 * when the stored value changes, so bound views refresh without loops. PrepareTurbidity fills the
 * three turbidity sources on first use, and GetCurrentTurbidity reads from them afterwards.
 * HorizonFile and GetCurrentAlbedo turn the user's choices into the string and number values that
 * are passed onward.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Globalization;
using System.Linq;
using System.Windows;
using Meteonorm7.Helpers;
using Meteonorm7.Helpers.Coordinates;
using Meteonorm7.Helpers.Misc;
using Meteonorm7.Models.Importers;
using Meteonorm7.Properties;
using meteonorm7DllAccess;
using meteonorm7DllAccess.Calculations.Helpers;
using SelratorGUI.Translation;
using Newtonsoft.Json;

namespace Meteonorm7.Models
{
    /// <summary>
    /// Holds data/options that the user may adjust prior to calculating anything.
    /// </summary>
    public class DataAttachment : INotifyPropertyChanged
    {
        private ImportedData _importedData;
        private string _importDataFile;
        private TurbidityType _turbidityType;
        private TurbidityVariance _turbidityVariance;
        private AlbedoType _albedoType;
        private int _azimuth;
        private int _inclination;
        private float _albedo;
        private bool _isCalculated;

        #region geometry and horizon
        
        public string HoricatcherInputfile { get; set; }
        
        public HorizonType HorizonType { get; set; }

        /// <summary>
        /// Maps HorizonType to a string. None, an unknown type, or a custom horizon with no cleaned
        /// points gives "-999". Automatic gives "auto". Otherwise it returns the path from
        /// HorizonImporter.SaveToDiskTemporary for FinalHorizonClean, and that importer call runs
        /// again on every read of the custom case.
        /// </summary>
        public string HorizonFile
        {
            get
            {
                switch (HorizonType)
                {
                    case HorizonType.None:
                        return "-999";
                    case HorizonType.Automatic:
                        return "auto";
                    case HorizonType.Custom:
                        return FinalHorizonClean == null || FinalHorizonClean.Count == 0 ? 
                            "-999" : 
                            HorizonImporter.SaveToDiskTemporary(FinalHorizonClean);
                    default:
                        return "-999";
                }
            }
        }

        /// <summary>
        /// True only for a custom horizon whose UserHorizonCache holds at least one point. It
        /// checks UserHorizonCache, while HorizonFile uses FinalHorizonClean.
        /// </summary>
        public bool HasUserHorizon
        {
            get { return HorizonType == HorizonType.Custom && UserHorizonCache != null && UserHorizonCache.Any(); }
        }

        public string UnmodifiedLoadedHorizonFile { get; set; }


        public string HorizonBackgroundImage { get; set; }
        public List<HorizonPoint> TopographicalHorizonCache { get; set; }
        public bool TopographicalHorizonDisabled { get; set; }
        public List<HorizonPoint> UserHorizonCache { get; set; }
        public List<HorizonPoint> FinalHorizonClean { get; set; }
        
        public string MontempFile { get; set; }
        #endregion

        #region imported data
        public bool HasImportedDataAttached { get; set; }
        
        /// <summary>
        /// Assigning a non-null object sets HasImportedDataAttached, while assigning null leaves
        /// the flag as it was. No PropertyChanged is raised here.
        /// </summary>
        public ImportedData ImportedData
        {
            get { return _importedData; }
            set
            {
                _importedData = value;
                if (value != null)
                {
                    HasImportedDataAttached = true;
                }
            }
        }

        /// <summary>
        /// The equality check avoids a notification when the same path is set again. An empty or
        /// null path does not clear HasImportedDataAttached.
        /// </summary>
        public string ImportDataFile
        {
            get { return _importDataFile; }
            set
            {
                if (_importDataFile == value) return;
                _importDataFile = value;
                if (!string.IsNullOrEmpty(value))
                {
                    HasImportedDataAttached = true;
                }

                OnPropertyChanged("ImportDataFile");
            }
        }

        public int ImportDataFileYear { get; set; }

        public int ImportDataFileMonth { get; set; }

        /// <summary>
        /// Gives the period covered by the attachment. With a file path, the start comes from
        /// ImportDataFileYear and ImportDataFileMonth; otherwise it comes from ImportedData.Year
        /// and Month, where a missing month means January. A January start yields only the year.
        /// Any other start spans twelve months: for example, month 4 of 2009 puts the names of
        /// April and March, each passed through Translate and Truncate(3), before 2009 and 2010.
        /// </summary>
        public string ImportDataPeriodStringLocalized
        {
            get
            {
                if (!HasImportedDataAttached)
                {
                    return "";
                }

                var offsetMonth = 1;
                int yearStart = 2005;
                if (!string.IsNullOrEmpty(ImportDataFile))
                {
                    yearStart = ImportDataFileYear;
                    offsetMonth = ImportDataFileMonth;
                }
                else
                {
                    yearStart = ImportedData.Year.Value;
                    offsetMonth = !ImportedData.Month.HasValue ? 1 : ImportedData.Month.Value;
                }

                if (offsetMonth == 1)
                {
                    return yearStart.ToString();
                }
                else
                {
                    // offsetMonth - 1 is the month before the start, which falls in the following
                    // year, hence yearStart + 1.
                    return string.Format("{0} {1} - {2} {3}", CultureInfo.InvariantCulture.DateTimeFormat.GetMonthName(offsetMonth).Translate().Truncate(3), yearStart, CultureInfo.InvariantCulture.DateTimeFormat.GetMonthName(offsetMonth - 1).Translate().Truncate(3), yearStart + 1);
                }
            }
        }

        public int? ImportDataFileGhQuality { get; set; }

        public float? ImportDataFileTaQuality { get; set; }

        public int? ImportDataFileGhQualityMonthly { get; set; }

        public float? ImportDataFileTaQualityMonthly { get; set; }
        #endregion

        #region turbidity 
        public TurbidityType TurbidityType
        {
            get { return @_turbidityType; }
            set
            {
                if (@_turbidityType == value) return;
                @_turbidityType = value;
                OnPropertyChanged("TurbidityType");
            }
        }

        public TurbidityVariance TurbidityVariance
        {
            get { return @_turbidityVariance; }
            set
            {
                if (@_turbidityVariance == value) return;
                @_turbidityVariance = value;
                OnPropertyChanged("TurbidityVariance");
            }
        }

        public AlbedoType AlbedoType
        {
            get { return @_albedoType; }
            set
            {
                if (@_albedoType == value) return;
                @_albedoType = value;
                OnPropertyChanged("AlbedoType");
            }
        }

        public AeronetStation NearestStation { get; set; }

        public float[] CalculatedTurbidity { get; set; }

        public float[] CustomTurbidity { get; set; }

        /// <summary>
        /// Returns null until NearestStation has been set, for example by PrepareTurbidity.
        /// </summary>
        public float[] NearestStationTurbidity
        {
            get
            {
                if (NearestStation != null)
                {
                    return NearestStation.Turbidity;
                }
                return null;
            }
        }
#endregion
        #region tilt

        /// <summary>
        /// The getter reduces the stored value modulo 360, so 370 reads as 10. C# remainder keeps
        /// the sign, so -90 reads as -90. The change check compares the raw stored value, so
        /// setting 370 after 10 still notifies.
        /// </summary>
        public int Azimuth
        {
            get { return @_azimuth % 360; }
            set
            {
                if (@_azimuth == value) return;
                @_azimuth = value;
                OnPropertyChanged("Azimuth");
            }
        }

        public int Inclination
        {
            get { return @_inclination; }
            set
            {
                if (@_inclination == value) return;
                @_inclination = value;
                OnPropertyChanged("Inclination");
            }
        }

        /// <summary>
        /// The change check compares against the input before clamping to 0.05..0.9. For example,
        /// setting 1.2 stores 0.9, and setting 1.2 again notifies once more because 0.9 differs
        /// from 1.2.
        /// </summary>
        public float Albedo
        {
            get { return @_albedo; }
            set
            {
                if (Math.Abs(@_albedo - value) < 0.0001) return;
                @_albedo = Math.Min(Math.Max(value, 0.05f), 0.9f);
                //check min and max
                OnPropertyChanged("Albedo");
            }
        }
        #endregion


        public float[] AstronomicSunshine { get; set; }

        public bool IsCalculated
        {
            get { return @_isCalculated; }
            set
            {
                if (@_isCalculated == value) return;
                @_isCalculated = value;
                OnPropertyChanged("IsCalculated");
            }
        }



        public TiltModels BatchModeOverrideTiltModel { get; internal set; }

        public event PropertyChangedEventHandler PropertyChanged;
        /// <summary>
        /// Copies the delegate to a local first, so a handler removed between the null check and
        /// the call cannot leave a null delegate to invoke.
        /// </summary>
        private void OnPropertyChanged(string p)
        {
            var handlers = PropertyChanged;
            if (handlers != null) handlers(this, new PropertyChangedEventArgs(p));
        }

        /// <summary>
        /// Init
        /// </summary>
        public DataAttachment()
        {
            // The field starts as null, so assigning "" passes the change check and raises
            // PropertyChanged, but leaves HasImportedDataAttached false.
            ImportDataFile = "";
            ImportDataFileYear = 2009;
            // The field starts at 0, so this assignment passes the change check; 0.15 already lies
            // inside the clamp range.
            Albedo = 0.15f;
        }

        /// <summary>
        /// Returns turbidity that has been selected by the user.
        /// Defaults to CalculatedTurbidity.
        /// </summary>
        public float[] GetCurrentTurbidity()
        {
            // The NearestSite case requires NearestStation to be set, as PrepareTurbidity does.
            // Any type not listed falls back to CalculatedTurbidity.
            switch (TurbidityType)
            {
                case (TurbidityType.Interpolated):
                    return CalculatedTurbidity;
                case (TurbidityType.NearestSite):
                    return NearestStation.Turbidity;
                case (TurbidityType.Custom):
                    return CustomTurbidity;
            }
            return CalculatedTurbidity;
        }

        /// <summary>
        /// Returns the albedo that has been selected by the user. 
        /// </summary>
        public float GetCurrentAlbedo()
        {
            // Only Custom yields the user's Albedo. Automatic and any other type return
            // LegacyValueExtensions.NullValue.
            switch (AlbedoType)
            {
                case (AlbedoType.Automatic):
                    return LegacyValueExtensions.NullValue;
                case (AlbedoType.Custom):
                    return Albedo;
            }

            return LegacyValueExtensions.NullValue;
        }


        /// <summary>
        /// Fills each turbidity source only while it is still null, so repeated calls keep earlier
        /// results and user edits. The DLL call receives the location's latitude, longitude,
        /// altitude through AsNonNullable, and the data directory.
        /// </summary>
        public void PrepareTurbidity(Location l, IEnumerable<AeronetStation> list)
        {
            if (CalculatedTurbidity == null)
            {
                CalculatedTurbidity = meteonorm7DllAccess.DLLAccess.CalculateTurbidity(l.Coordinates.Latitude, l.Coordinates.Longitude, l.Coordinates.Altitude.AsNonNullable(), Directories.DataDirectory);
            }
            if (CustomTurbidity == null)
            {
                // Arrays are reference types, so both properties now share one array. Changing an
                // element of CustomTurbidity in place also changes CalculatedTurbidity until a new
                // array is assigned to either.
                CustomTurbidity = CalculatedTurbidity;
            }

            if (NearestStation == null)
            {
                // Picks the station from the given AeronetStation list through
                // AeronetHelper.FindClosestStationTo.
                NearestStation = AeronetHelper.FindClosestStationTo(l, list);
            }
        }
    }
}
