/*
 * Defines the abstract Location base that every location kind shares: id, name, Coordinates, time
 * and type fields, bindable favorite and selected flags, and a calculation result that is normally
 * stored in a temporary file. The CalculationResult setter serializes the value with
 * BinaryFormatter to a fresh temp file and falls back to an in-memory copy if that fails; the
 * getter prefers that copy and otherwise deserializes the file again. Each subclass sets type and
 * dbtype in its constructor and may override GetWmo and the four period date-range strings.
 * Weather stations build those ranges from metadata with fixed defaults, while design reference
 * years return one BaseDataRange for all four.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.IO;
using System.Runtime.Serialization.Formatters.Binary;
using meteonorm7DllAccess;
using Meteonorm7.Helpers.Coordinates;
using Meteonorm7.Helpers.Misc;

namespace Meteonorm7.Models
{
    public abstract class Location : INotifyPropertyChanged
    {
        protected Location()
        {
            timereference = -30;
            // Coordinates and Data are never null after construction unless a caller replaces
            // them. The position starts at 0/0 with no altitude.
            Coordinates = new Coordinates(new WGS84(0, 0));
            Data = new DataAttachment();
        }

        public string id { get; set; }
        public string name { get; set; }
        public string SaneName { get { return name.SanitizeString(); } }
        public Coordinates Coordinates { get; set; }
        public double timezone { get; set; }
        public double timereference { get; set; }
        public LocationSituations situation { get; set; }
        public LocationTypes type { get; set; }
        public LocationDBTypes dbtype { get; set; }
        public DataAttachment Data { get; set; }

        public bool HasHighHorizon { get; set; }
        public virtual bool HasUrbanHeat { get; set; }

        /// <summary>
        /// Getter order: the in-memory copy wins if present, null means nothing has been stored
        /// yet, and otherwise the file is read again. Each read therefore returns a newly
        /// deserialized object, and changes made to it are not stored unless it is assigned back.
        /// </summary>
        internal DLLResult CalculationResult
        {
            get
            {
                if (CalculationResultBackup != null)
                {
                    return CalculationResultBackup;
                }

                if (SerializedCalculationResultFile == null)
                {
                    return null;
                }
                DLLResult value;
            
                try
                {
                    using (var fs = new FileStream(SerializedCalculationResultFile, FileMode.Open))
                    {
                        var bformatter = new BinaryFormatter();

                        value = (DLLResult)bformatter.Deserialize(fs);
                    }
                }
                catch (Exception ex)
                {
                    Logger.Exception(ex);
                    // Read or deserialization errors are logged and appear as a null result.
                    return null;
                }
                return value;
            }
            set
            {
                // The previous temp file is deleted before the new one is written. A failed delete
                // is only logged and does not stop the new write.
                if (SerializedCalculationResultFile != null)
                {
                    try
                    {
                        File.Delete(SerializedCalculationResultFile);
                    }
                    catch (Exception ex)
                    {
                        Logger.Exception(ex);
                    }
                }

                try
                {
                    // Each assignment writes to a new temporary name, even when the value is the
                    // same as before.
                    var tmpFile = Directories.GetTemporaryFilename(".data");
                    using (var fs = new FileStream(tmpFile, FileMode.OpenOrCreate))
                    {
                        var bformatter = new BinaryFormatter();
                        bformatter.Serialize(fs, value);
                    }

                    // The path is recorded only after serialization finished. If it fails, the
                    // catch clears the path so the getter does not read a partial file.
                    SerializedCalculationResultFile = tmpFile;
                }
                catch (Exception ex)
                {
                    //No serialisation, fallback to memory storage
                    CalculationResultBackup = value;
                    SerializedCalculationResultFile = null;

                    Logger.Exception(ex);
                }
            }
        }
        /// <summary>
        /// Holds the file written by the last successful set, or null.
        /// </summary>
        private string SerializedCalculationResultFile { get; set; }
        /// <summary>
        /// Used only when serialization to disk failed.
        /// </summary>
        private DLLResult CalculationResultBackup { get; set; }

        public string objecttype
        {
            get
            {
                // Uses the runtime subclass name, for example "LocationCity".
                return GetType().Name;
            }
        }
        public string uniqueID
        {
            get
            {
                // Example: a LocationCity with id "42" gives "LocationCity 42", so locations of
                // different kinds that share an id still differ.
                return string.Format("{0} {1}", objecttype, id);
            }
        }

        public virtual string TemperaturePeriodOneDateRange
        {
            // The base reports no period. Subclasses override this and the three siblings below.
            get { return null; }
        }
        public virtual string GlobalRadiationPeriodOneDateRange
        {
            get { return null; }
        }

        public virtual string TemperaturePeriodTwoDateRange
        {
            get { return null; }
        }
        public virtual string GlobalRadiationPeriodTwoDateRange
        {
            get { return null; }
        }

        private bool _isFavorite = false;
        public bool isFavorite
        {
            get { return _isFavorite; }
            // Unlike Coordinates, this notifies on every assignment, even when the value is
            // unchanged. isSelected below behaves the same way.
            set { _isFavorite = value; OnPropertyChanged("isFavorite"); }
        }

        private bool _isSelected = false;
        public bool isSelected
        {
            get { return _isSelected; }
            set { _isSelected = value; OnPropertyChanged("isSelected"); }
        }

        #region INotifyProperty

        public event PropertyChangedEventHandler PropertyChanged;

        private void OnPropertyChanged(string p)
        {
            var temp = PropertyChanged;
            if (temp != null)
            {
                temp(this, new PropertyChangedEventArgs(p));
            }
        }

        #endregion

        #region "Interface"
        public virtual string GetWmo()
        {
            // The empty default makes GetWmoAsLong and GetWmoAsInt return 0 for kinds without a
            // WMO.
            return "";
        }
        public long GetWmoAsLong()
        {
            try
            {
                // Both an empty string (FormatException) and null (ArgumentNullException) end up
                // as 0 below.
                return long.Parse(GetWmo());
            }
            catch (FormatException)
            {
                return 0;
            }
            catch (ArgumentNullException)
            {
                return 0;
            }
        }

        public override string ToString()
        {
            return name;
        }

        public int GetWmoAsInt()
        {
            int stationWmo;
            // TryParse leaves 0 for null, empty, non-numeric or out-of-range text. Example:
            // "06660" gives 6660 and "abc" gives 0.
            int.TryParse(GetWmo(), out stationWmo);
            return stationWmo;
        }

        /// <summary>
        /// No constructor sets this, so it is null until assigned.
        /// </summary>
        public List<SunriseSunset> SunriseSunsets { get; set; }
        #endregion

    }

    public class LocationWeatherStation : Location
    {
        public LocationWeatherStation()
        {
            // A new station starts as one that has global radiation and no data source.
            metaData = new StationMetaData();
            type = LocationTypes.Weatherstation;
            dbtype = LocationDBTypes.stationwithglobalradiation;
            DataSource = LocationDataSource.none;
        }

        public StationMetaData metaData { get; set; }
        public LocationDataSource DataSource { get; set; }
        public string wmo { get; set; }
        //how many transmitted local data the station has
        public int localData { get; set; }

        public override string GetWmo()
        {
            return wmo;
        }

        public override string TemperaturePeriodOneDateRange
        {
            get
            {
                // With the flag off the result is null whatever years are set. Otherwise the years
                // are formatted as given, for example 1981 and 2000 give "1981-2000", with a fixed
                // range when no start year is known.
                if (!metaData.measuresAirTemperaturePeriodOne)
                {
                    return null;
                }
                if (metaData.tempYearStart != null)
                {
                    return string.Format("{0}-{1}", metaData.tempYearStart, metaData.tempYearEnd);
                }
                else
                {
                    return "1961-1990";
                }
            }
        }

        public override string TemperaturePeriodTwoDateRange
        {
            get
            {
                // The second temperature period has no metadata years and is always the fixed
                // range.
                return !metaData.measuresAirTemperaturePeriodTwo ? null : "2000-2009";
            }
        }

        public override string GlobalRadiationPeriodOneDateRange
        {
            get
            {
                // Same pattern as the temperature period, using the radiation flags and years with
                // their own fallback range.
                if (!metaData.measuresGlobalRadiationPeriodOne)
                {
                    return null;
                }
                if (metaData.globalRadiationPeriodOneStart != null)
                {
                    return string.Format("{0}-{1}", metaData.globalRadiationPeriodOneStart, metaData.globalRadiationPeriodOneEnd);
                }
                else
                {
                    return "1981-1990";
                }
            }
        }
        public override string GlobalRadiationPeriodTwoDateRange
        {
            get
            {
                if (!metaData.measuresGlobalRadiationPeriodTwo)
                {
                    return null;
                }
                if (metaData.globalRadiationPeriodTwoStart != null)
                {
                    return string.Format("{0}-{1}", metaData.globalRadiationPeriodTwoStart, metaData.globalRadiationPeriodTwoEnd);
                }
                else
                {
                    return "1991-2010";
                }
            }
        }
    }

    public class LocationWeatherStationWithoutGlobalRadiation : LocationWeatherStation
    {
        /// <summary>
        /// The base constructor runs first and creates metaData, then this one replaces the type
        /// and database type set there.
        /// </summary>
        public LocationWeatherStationWithoutGlobalRadiation()
        {
            type = LocationTypes.WeatherstationWithoutGlobalRadiation;
            dbtype = LocationDBTypes.stationwithoutglobalradiation;
        }
    }

    class LocationCity : Location
    {
        public LocationCity()
        {
            type = LocationTypes.City;
            dbtype = LocationDBTypes.city;
        }
    }

    class LocationSwissCity : LocationCity
    {
        /// <summary>
        /// Keeps the City type and dbtype set by LocationCity.
        /// </summary>
        public LocationSwissCity() { }
    }

    public class LocationDesignReferenceYear : Location
    {
        public LocationDesignReferenceYear()
        {
            type = LocationTypes.DRY;
            dbtype = LocationDBTypes.dry;
        }

        public string wmo { get; set; }
        public string BaseDataRange { get; set; }
        public string DryFilename { get; set; }
        /// <summary>
        /// Used only as a number outside this class. For all four periods the date-range overrides
        /// return BaseDataRange, which may be null.
        /// </summary>
        public int DRYtype { get; set; }

        public override string GetWmo()
        {
            return wmo;
        }

        public override string TemperaturePeriodOneDateRange
        {
            get { return BaseDataRange; }
        }

        public override string TemperaturePeriodTwoDateRange
        {
            get { return BaseDataRange; }
        }

        public override string GlobalRadiationPeriodOneDateRange
        {
            get { return BaseDataRange; }
        }

        public override string GlobalRadiationPeriodTwoDateRange
        {
            get { return BaseDataRange; }
        }
    }
}
