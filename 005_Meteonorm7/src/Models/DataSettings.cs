/*
 * Holds the user's choices for preparing data as a bindable model. Each property setter returns
 * early on an unchanged value, stores the new one and raises PropertyChanged unless
 * suspendPropertyChanges is set. The model, extreme, time system and PHPP setters clear the
 * defaults flag when they receive a value other than their preset one. No setter here sets that
 * flag back to true except the defaults setter itself. The PHPP integer setters clamp their input
 * to fixed ranges, and the cold inner and outer temperatures also limit each other. The helper
 * methods turn the "outputFormat_N" string into a numeric ID and back, look up the matching output
 * format, work out the data year from the radiation period, future period and imported data, and
 * report whether the radiation model gives minute output.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using meteonorm7DllAccess;
using Meteonorm7.Properties;

namespace Meteonorm7.Models
{
    /// <summary>
    /// Class to record the user set values that are sent through
    /// to the Meteonorm dll to prepare the data
    /// </summary>
    public class DataSettings : INotifyPropertyChanged
    {
        #region Private Backing Fields

        /// <summary>
        /// Starts true. The model, extreme, time system and PHPP setters below only ever set it to
        /// false, so it stays false until something assigns defaults directly.
        /// </summary>
        private bool _defaults = true;
        private DataSource _dataSource;
        /// <summary>
        /// GetOutputFormatID splits this on '_' and reads the part after it, so this initial value
        /// means format ID 1.
        /// </summary>
        private string _outputFormat = "outputFormat_1";
        /// <summary>
        /// Starts as a fresh instance, so GetOutputFormat has an extension to copy before any
        /// custom format is chosen. The setter can still store null, which GetOutputFormat checks
        /// for.
        /// </summary>
        private CustomOutputformat _customOutputformat = new CustomOutputformat();
        /// <summary>
        /// Enum fields without an initializer start at their enum's zero value. The temperature
        /// period, radiation period and horizon correction are assigned in the constructor.
        /// </summary>
        private TemperatureTimeperiods _temperatureTimeperiod;
        private FutureScenarios _futureScenario = FutureScenarios.A1B;
        private FuturePeriods _futurePeriod = FuturePeriods.Period2020;
        private GlobalRadiationTimeperiods _globalRadiationTimeperiod;
        private Horizoncorrections _horizonCorrection = Horizoncorrections.Standard;
        private TiltModels _tiltModel;
        private DiffuseRadiationModels _diffuseRadiationModel;
        private RadiationModels _radiationModel = RadiationModels.Standard;
        private TemperatureModels _temperatureModel;
        private ClearSkyModels _clearSkyModel;
        private RandomSeeds _randomSeed;
        private TemperatureExtremes _temperatureExtreme;
        private TemperatureExtremesSummer _temperatureExtremeSummer;
        private TemperatureExtremesWinter _temperatureExtremeWinter;
        private RadiationExtremes _radiationExtreme;
        private RadiationExtremesSummer _radiationExtremeSummer;
        private RadiationExtremesWinter _radiationExtremeWinter;
        private Timesystems _timesystem;
        /// <summary>
        /// These PHPP starting values are the same numbers each PHPP setter compares the raw
        /// incoming value against when it decides whether to clear defaults.
        /// </summary>
        private int _phppColdDays = 4;
        private int _phppHotDays = 2;
        /// <summary>
        /// An inner temperature of 20 and an outer of 12 already satisfy the rule, enforced by the
        /// two setters, that inner is never below outer.
        /// </summary>
        private int _phppColdInnerTemp = 20;
        private int _phppColdOuterTemp = 12;
        private int _phppColdHourAverage = 12;
        private int _phppHotMinTemp = 24;
        private int _phppHotNightOuterTemp = 21;
        private int _phppHotNightHumidity = 14;

        #endregion

        #region IPropertyNotification

        public event PropertyChangedEventHandler PropertyChanged;

        /// <summary>
        /// Copying the event to a local means an unsubscribe on another thread between the null
        /// check and the call cannot leave a null delegate to invoke.
        /// </summary>
        protected void OnPropertyChanged(string propertyName)
        {
            var handler = PropertyChanged;
            // While suspendPropertyChanges is true, values are still stored but no event is
            // raised, and this class does not replay the skipped notifications when the flag is
            // cleared.
            if (handler != null && !suspendPropertyChanges)
            {
                handler(this, new PropertyChangedEventArgs(propertyName));
            }
        }

        /// <summary>
        /// Changing this flag raises no event of its own.
        /// </summary>
        public bool suspendPropertyChanges { get; set; }

        #endregion

        #region Properties
        
        /// <summary>
        /// Setting this to true only changes the flag; it does not reset any of the other settings
        /// to their presets.
        /// </summary>
        public bool defaults
        {
            get { return _defaults; }
            set
            {
                if (_defaults == value)
                {
                    return;
                }
                _defaults = value;
                OnPropertyChanged("defaults");
            }
        }

        public DataSource DataSource
        {
            get { return _dataSource; }
            set
            {
                if (_dataSource == value)
                {
                    return;
                }
                _dataSource = value;
                OnPropertyChanged("DataSource");
            }
        }

        public string outputFormat
        {
            get { return _outputFormat; }
            set
            {
                // string.Equals is an ordinal, case-sensitive comparison, so values differing only
                // in case count as a change.
                if (_outputFormat.Equals(value))
                {
                    return;
                }
                _outputFormat = value;
                OnPropertyChanged("outputFormat");
            }
        }

        public CustomOutputformat customOutputformat
        {
            get { return _customOutputformat; }
            set
            {
                // The static object.Equals copes with null on either side, and uses
                // CustomOutputformat's own Equals if that type overrides it, otherwise reference
                // identity.
                if (Equals(_customOutputformat, value))
                {
                    return;
                }
                _customOutputformat = value;
                OnPropertyChanged("customOutputFormat");
            }
        }
        
        /// <summary>
        /// Unlike the model setters further down, this setter and the ones for future scenario,
        /// future period, radiation time period and horizon correction never clear defaults.
        /// </summary>
        public TemperatureTimeperiods temperatureTimeperiod
        {
            get { return _temperatureTimeperiod; }
            set
            {
                if (_temperatureTimeperiod == value)
                {
                    return;
                }
                _temperatureTimeperiod = value;
                OnPropertyChanged("temperatureTimeperiod");
            }
        }

        public FutureScenarios futureScenario
        {
            get { return _futureScenario; }
            set
            {
                if (_futureScenario == value)
                {
                    return;
                }
                _futureScenario = value;
                OnPropertyChanged("futureScenario");
            }
        }

        /// <summary>
        /// The integer value of this enum feeds GetYear, which computes 2010 + 10 × value when the
        /// radiation period is Future.
        /// </summary>
        public FuturePeriods futurePeriod
        {
            get { return _futurePeriod; }
            set
            {
                if (_futurePeriod == value)
                {
                    return;
                }
                _futurePeriod = value;
                OnPropertyChanged("futurePeriod");
            }
        }

        /// <summary>
        /// When this is Future, GetYear derives the year from futurePeriod instead of using 2005.
        /// </summary>
        public GlobalRadiationTimeperiods radiationTimeperiod
        {
            get { return _globalRadiationTimeperiod; }
            set
            {
                if (_globalRadiationTimeperiod == value)
                {
                    return;
                }
                _globalRadiationTimeperiod = value;
                OnPropertyChanged("radiationTimeperiod");
            }
        }

        public Horizoncorrections horizonCorrection
        {
            get { return _horizonCorrection; }
            set
            {
                if (_horizonCorrection == value)
                {
                    return;
                }
                _horizonCorrection = value;
                OnPropertyChanged("horizonCorrection");
            }
        }

        public TiltModels tiltModel
        {
            get { return _tiltModel; }
            set
            {
                if (_tiltModel == value)
                {
                    return;
                }
                _tiltModel = value;
                // defaults is cleared only when moving away from Perez; switching back to Perez
                // leaves it false. The defaults notification is raised before this property's own.
                if (value != TiltModels.Perez)
                {
                    defaults = false;
                }
                OnPropertyChanged("tiltModel");
            }
        }

        public DiffuseRadiationModels diffuseRadiationModel
        {
            get { return _diffuseRadiationModel; }
            set
            {
                if (_diffuseRadiationModel == value)
                {
                    return;
                }
                _diffuseRadiationModel = value;
                if (value != DiffuseRadiationModels.Perez)
                {
                    defaults = false;
                }
                OnPropertyChanged("diffuseRadiationModel");
            }
        }

        public RadiationModels radiationModel
        {
            get { return _radiationModel; }
            set
            {
                if (_radiationModel == value)
                {
                    return;
                }
                _radiationModel = value;
                // This value also decides the answer of
                // CurrentlySelectedRadiationModelSupportsMinuteOutput.
                if (value != RadiationModels.Standard)
                {
                    defaults = false;
                }
                OnPropertyChanged("radiationModel");
            }
        }

        public TemperatureModels temperatureModel
        {
            get { return _temperatureModel; }
            set
            {
                if (_temperatureModel == value)
                {
                    return;
                }
                _temperatureModel = value;
                if (value != TemperatureModels.Standard)
                {
                    defaults = false;
                }
                OnPropertyChanged("temperatureModel");
            }
        }

        public ClearSkyModels clearSkyModel
        {
            get { return _clearSkyModel; }
            set
            {
                if (_clearSkyModel == value)
                {
                    return;
                }
                _clearSkyModel = value;
                if (value != ClearSkyModels.ESRA)
                {
                    defaults = false;
                }
                OnPropertyChanged("clearSkyModel");
            }
        }

        public RandomSeeds randomSeed
        {
            get { return _randomSeed; }
            set
            {
                if (_randomSeed == value)
                {
                    return;
                }
                _randomSeed = value;
                if (value != RandomSeeds.Automatic)
                {
                    defaults = false;
                }
                OnPropertyChanged("randomSeed");
            }
        }

        public TemperatureExtremes temperatureExtreme
        {
            get { return _temperatureExtreme; }
            set
            {
                if (_temperatureExtreme == value)
                {
                    return;
                }
                _temperatureExtreme = value;
                if (value != TemperatureExtremes.Averages)
                {
                    defaults = false;
                }
                OnPropertyChanged("temperatureExtreme");
            }
        }

        public TemperatureExtremesSummer temperatureExtremeSummer
        {
            get { return _temperatureExtremeSummer; }
            set
            {
                if (_temperatureExtremeSummer == value)
                {
                    return;
                }
                _temperatureExtremeSummer = value;
                if (value != TemperatureExtremesSummer.Averages)
                {
                    defaults = false;
                }
                OnPropertyChanged("temperatureExtremeSummer");
            }
        }

        public TemperatureExtremesWinter temperatureExtremeWinter
        {
            get { return _temperatureExtremeWinter; }
            set
            {
                if (_temperatureExtremeWinter == value)
                {
                    return;
                }
                _temperatureExtremeWinter = value;
                if (value != TemperatureExtremesWinter.Averages)
                {
                    defaults = false;
                }
                OnPropertyChanged("temperatureExtremeWinter");
            }
        }

        public RadiationExtremes radiationExtreme
        {
            get { return _radiationExtreme; }
            set
            {
                if (_radiationExtreme == value)
                {
                    return;
                }
                _radiationExtreme = value;
                if (value != RadiationExtremes.Averages)
                {
                    defaults = false;
                }
                OnPropertyChanged("radiationExtreme");
            }
        }

        public RadiationExtremesSummer radiationExtremeSummer
        {
            get { return _radiationExtremeSummer; }
            set
            {
                if (_radiationExtremeSummer == value)
                {
                    return;
                }
                _radiationExtremeSummer = value;
                if (value != RadiationExtremesSummer.Averages)
                {
                    defaults = false;
                }
                OnPropertyChanged("radiationExtremeSummer");
            }
        }

        public RadiationExtremesWinter radiationExtremeWinter
        {
            get { return _radiationExtremeWinter; }
            set
            {
                if (_radiationExtremeWinter == value)
                {
                    return;
                }
                _radiationExtremeWinter = value;
                if (value != RadiationExtremesWinter.Averages)
                {
                    defaults = false;
                }
                OnPropertyChanged("radiationExtremeWinter");
            }
        }

        public Timesystems timesystem
        {
            get { return _timesystem; }
            set
            {
                if (_timesystem == value)
                {
                    return;
                }
                _timesystem = value;
                if (value != Timesystems.Legal)
                {
                    defaults = false;
                }
                OnPropertyChanged("timesystem");
            }
        }

        public int phppColdDays
        {
            get { return _phppColdDays; }
            set
            {
                // Clamps to 1..7, so 9 is stored as 7. The defaults check uses the raw value
                // rather than the clamped one. If the clamped value equals the current one, the
                // setter returns before touching defaults: with 7 stored, setting 9 changes
                // nothing.
                var targetValue = Math.Max(Math.Min(value, 7), 1);
                if (targetValue == _phppColdDays)
                {
                    return;
                }
                _phppColdDays = targetValue;
                if (value != 4)
                {
                    defaults = false;
                }
                OnPropertyChanged("phppColdDays");
            }
        }

        public int phppHotDays
        {
            get { return _phppHotDays; }
            set
            {
                // Clamps to 1..10. For example, 0 is stored as 1 and clears defaults because the
                // raw value is not 2.
                var targetValue = Math.Max(Math.Min(value, 10), 1);
                if (targetValue == _phppHotDays)
                {
                    return;
                }
                _phppHotDays = targetValue;
                if (value != 2)
                {
                    defaults = false;
                }
                OnPropertyChanged("phppHotDays");
            }
        }

        public int phppColdInnerTemp
        {
            get { return _phppColdInnerTemp; }
            set
            {
                // Clamps to 10..24, then raises the result to at least the current outer
                // temperature. With outer at 12, setting 8 gives min(8,24)=8, max(8,10)=10,
                // max(10,12)=12, so 12 is stored.
                var targetValue = Math.Max(Math.Max(Math.Min(value, 24), 10), _phppColdOuterTemp);
                if (targetValue == _phppColdInnerTemp)
                {
                    return;
                }
                _phppColdInnerTemp = targetValue;
                if (value != 20)
                {
                    defaults = false;
                }
                OnPropertyChanged("phppColdInnerTemp");
            }
        }

        public int phppColdOuterTemp
        {
            get { return _phppColdOuterTemp; }
            set
            {
                // Clamps to 10..24, then lowers the result to at most the current inner
                // temperature. With inner at 20, setting 23 stores 20. To raise both values, set
                // inner first, otherwise outer is capped by the old inner.
                var targetValue = Math.Min(Math.Max(Math.Min(value, 24), 10), _phppColdInnerTemp);
                if (targetValue == _phppColdOuterTemp)
                {
                    return;
                }
                _phppColdOuterTemp = targetValue;
                if (value != 12)
                {
                    defaults = false;
                }
                OnPropertyChanged("phppColdOuterTemp");
            }
        }

        public int phppColdHourAverage
        {
            get { return _phppColdHourAverage; }
            set
            {
                // Clamps to 2..24. For example, 1 is stored as 2 and clears defaults because the
                // raw value is not 12.
                var targetValue = Math.Max(Math.Min(value, 24), 2);
                if (targetValue == _phppColdHourAverage)
                {
                    return;
                }
                _phppColdHourAverage = targetValue;
                if (value != 12)
                {
                    defaults = false;
                }
                OnPropertyChanged("phppColdHourAverage");
            }
        }

        public int phppHotMinTemp
        {
            get { return _phppHotMinTemp; }
            set
            {
                // Clamps to 12..32. For example, 40 is stored as 32.
                var targetValue = Math.Max(Math.Min(value, 32), 12);
                if (targetValue == _phppHotMinTemp)
                {
                    return;
                }
                _phppHotMinTemp = targetValue;
                if (value != 24)
                {
                    defaults = false;
                }
                OnPropertyChanged("phppHotMinTemp");
            }
        }

        public int phppHotNightOuterTemp
        {
            get { return _phppHotNightOuterTemp; }
            set
            {
                // Clamps to 10..25; the preset 21 lies inside that range.
                var targetValue = Math.Max(Math.Min(value, 25), 10);
                if (targetValue == _phppHotNightOuterTemp)
                {
                    return;
                }
                _phppHotNightOuterTemp = targetValue;
                if (value != 21)
                {
                    defaults = false;
                }
                OnPropertyChanged("phppHotNightOuterTemp");
            }
        }

        public int phppHotNightHumidity
        {
            get { return _phppHotNightHumidity; }
            set
            {
                // Uses the same 10..25 range as the night outer temperature, with 14 as its
                // preset.
                var targetValue = Math.Max(Math.Min(value, 25), 10);
                if (targetValue == _phppHotNightHumidity)
                {
                    return;
                }
                _phppHotNightHumidity = targetValue;
                if (value != 14)
                {
                    defaults = false;
                }
                OnPropertyChanged("phppHotNightHumidity");
            }
        } 

        #endregion

        /// <summary>
        /// These assignments write the backing fields directly, so no PropertyChanged event fires
        /// and defaults is untouched during construction.
        /// </summary>
        public DataSettings()
        {
            _temperatureTimeperiod = TemperatureTimeperiods.Period2005;
            _globalRadiationTimeperiod = GlobalRadiationTimeperiods.Period2000;
            _horizonCorrection = Horizoncorrections.Standard;
        }

        /// <summary>
        /// Returns the ID of the selected output format
        /// </summary>
        /// <returns></returns>
        public int GetOutputFormatID()
        {
            // The standard format ID is the fallback whenever the string does not split into
            // exactly two parts.
            var outputFormatID = OutputFormatsHelper.IDForStandardOutputFormat;
            // "outputFormat_12" splits into "outputFormat" and "12", giving ID 12. Convert.ToInt16
            // throws FormatException for a non-numeric suffix and OverflowException for a number
            // outside the short range.
            var outputFormatIDs = outputFormat.Split(new[] { '_' });
            if (outputFormatIDs.Length == 2)
            {
                outputFormatID = Convert.ToInt16(outputFormatIDs[1]);
            }
            return outputFormatID;
        }

        /// <summary>
        /// Applies a selected Format by ID
        /// </summary>
        /// <param name="id"></param>
        public void SetOutputFormatByID(int id)
        {
            // Goes through the property, so the change notification fires, and the result
            // round-trips with GetOutputFormatID: 5 becomes "outputFormat_5" and parses back to 5.
            outputFormat = string.Format("outputFormat_{0}", id);
        }

        /// <summary>
        /// The year currently used for this location
        /// </summary>
        /// <param name="location"></param>
        /// <returns></returns>
        public int GetYear(Location location)
        {
            // 2005 is the result when the radiation period is not Future and the data source is
            // not imported data.
            int targetYear = 2005;

            if (radiationTimeperiod == GlobalRadiationTimeperiods.Future)
            {
                // The enum's integer value sets the decade: 0 gives 2010 and 4 gives 2050.
                targetYear = 2010 + 10 * (int)futurePeriod;
            }

            // Imported data overrides the future year. Within this block the import file's year is
            // checked second, so it wins over ImportedData.Year. location and location.Data must
            // be non-null; ImportedData may be null.
            if (DataSource == DataSource.ImportedData)
            {
                if (location.Data.ImportedData != null && location.Data.ImportedData.Year.HasValue)
                {
                    targetYear = location.Data.ImportedData.Year.Value;
                }
                if (!string.IsNullOrWhiteSpace(location.Data.ImportDataFile))
                {
                    targetYear = location.Data.ImportDataFileYear;
                }
            }
            return targetYear;
        }

        /// <summary>
        /// Returns the currently selected output format
        /// </summary>
        /// <param name="allFormats"></param>
        /// <returns></returns>
        public SystemOutputFormat GetOutputFormat(List<SystemOutputFormat> allFormats)
        {
            var formatID = GetOutputFormatID();
            var format = OutputFormatsHelper.GetOutputFormatByID(formatID);

            //if it's a custom format, apply the selected extension (different extensions can have the same ID)
            if (formatID == OutputFormatsHelper.IDForCustomOutputFormats && customOutputformat != null)
            {
                format.Extension = customOutputformat.Extension;
            }
            return format;
        }

        /// <summary>
        /// Returns true if the user has currently selected a radiation model that supports a minute output
        /// </summary>
        /// <returns></returns>
        public bool CurrentlySelectedRadiationModelSupportsMinuteOutput()
        {
            // Exactly these three models return true; any other radiation model returns false.
            if (radiationModel == RadiationModels.MinuteSkartveit)
            {
                return true;
            }
            if (radiationModel == RadiationModels.Minute)
            {
                return true;
            }
            if (radiationModel == RadiationModels.MinuteHofmann)
            {
                return true;
            }
            return false;
        }
    }
}
