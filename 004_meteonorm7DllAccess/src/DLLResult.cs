/*
 * Gathers the outcome of one calculation into a single serializable record. It holds the settings
 * object, its own radiation and temperature source and period fields, and identifying strings. It
 * also holds output series at minute, hourly, daily, monthly and yearly resolution, quality
 * figures, calculated site values, percentile bounds and a few further arrays. The class has no
 * constructor or logic. Each array stays null and each number stays zero until whatever builds the
 * result assigns it, so consumers should check a series for null before reading it. The types do
 * not fix array lengths; those come from the code that fills them.
 */
using System;
 
namespace meteonorm7DllAccess
{
    /// <summary>
    /// As with CalculationSettings, [Serializable] stores the auto-property backing fields.
    /// Renaming or retyping a member therefore changes the serialized form. The referenced
    /// CalculationSettings is serialized together with the result.
    /// </summary>
    [Serializable]
    public class DLLResult 
    {
       #region CalculationSettings
        /// <summary>
        /// The setter keeps whatever reference it is given. If that is a caller's live settings
        /// object, later edits to that object also show through this property.
        /// </summary>
        public CalculationSettings CalculationSettings { get; set; }
		/// <summary>
		/// This is a separate value from CalculationSettings.LocationType, and nothing in this
		/// class keeps the two equal.
		/// </summary>
		public LocationTypes LocationType { get; set; }
        /// <summary>
        /// Radiation and temperature each have their own DataSource, DataSourceSpecific,
        /// timeperiod, imported year and month, and localized period string. CalculationSettings
        /// has only one DataSource and one DataSourceSpecific, so these pairs can report different
        /// sources for the two quantities.
        /// </summary>
        public DataSource GlobalRadiationDataSource { get; set; }
        public DataSourceSpecific GlobalRadiationDataSourceSpecific { get; set; }
        public GlobalRadiationTimeperiods GlobalRadiationTimeperiod { get; set; }
        /// <summary>
        /// Imported year and month are plain ints, so they read 0 when never assigned.
        /// </summary>
        public int GlobalRadiationImportedDataYear { get; set; }
        public int GlobalRadiationImportedDataMonth { get; set; }
        public string GlobalRadiationImportedDataTimeperiodLocalized { get; set; }
 
        public DataSource TemperatureDataSource { get; set; }
        public DataSourceSpecific TemperatureDataSourceSpecific { get; set; }
        public TemperatureTimeperiods TemperatureTimeperiod { get; set; }
        public int TemperatureImportedDataYear { get; set; }
        public int TemperatureImportedDataMonth { get; set; }
        public string TemperatureImportedDataTimeperiodLocalized { get; set; }
 
        /// <summary>
        /// The nearest-station lists are plain string arrays. Their length and order are set by the
        /// producer, and either list may be null.
        /// </summary>
        public string[] GlobalRadiationInterpolationNearestStations { get; set; }
        public short SnowdaysMorning { get; set; }
        /// <summary>
        /// This share is a float with no range enforced here.
        /// </summary>
        public float GlobalRadiationInterpolationShareOfSatellite { get; set; }
        /// <summary>
        /// Beginning and ending are independent ints; nothing checks that the beginning is not
        /// later than the ending.
        /// </summary>
        public int GlobalRadiationNearestStationPeriodBeginning { get; set; }
        public int GlobalRadiationNearestStationPeriodEnding { get; set; }
        public string[] TemperatureInterpolationNearestStations { get; set; }
        #endregion
        #region DLL_Info
        /// <summary>
        /// These strings have the same form as the values returned by Utilities.GetMeteonormVersion
        /// and GetMetenormBuildDate. The first is the executing assembly's version; the second is a
        /// yyyy-MM-dd date read from the file's linker timestamp.
        /// </summary>
        public string MeteonormVersion { get; set; }
        public string MeteonormBuildDate { get; set; }
        public string MonTempPrn { get; set; }
        /// <summary>
        /// skuerzel also exists on CalculationSettings as an independent string, and nothing here
        /// synchronizes the two.
        /// </summary>
        public string skuerzel { get; set; }
        public string ClimateRegion { get; set; }
        #endregion
        #region Out
        /// <summary>
        /// The minute series use short, unlike the float hourly series, so their values are whole
        /// numbers between -32768 and 32767. The -999 sentinel fits in that range, and
        /// LegacyValueExtensions.AsNullable(short) turns -999 or -998 into null.
        /// </summary>
        public short[,] GhMinute { get; set; }
        public short[,] DhMinute { get; set; }
        public short[,] GkMinute { get; set; }
        public short[,] DkMinute { get; set; }
        /// <summary>
        /// TaMinute is the only minute series stored as float rather than short.
        /// </summary>
        public float[,] TaMinute { get; set; }
        public short[,] GcsMinute { get; set; }
        public short[,] PVMinute { get; set; }
 
        /// <summary>
        /// Each hourly series is a two-dimensional float array. LegacyValueExtensions.Transpose
        /// swaps its axes by setting output[j, i] = input[i, j]; for example, a [3, 4] array
        /// becomes a [4, 3] array.
        /// </summary>
        public float[,] G0Hourly { get; set; }
        public float[,] GhHourly { get; set; }
        public float[,] BnHourly { get; set; }
        public float[,] DhHourly { get; set; }
        public float[,] LgHourly { get; set; }
        public float[,] LbHourly { get; set; }
        public float[,] LdHourly { get; set; }
        public float[,] NHourly { get; set; }
        public float[,] TaHourly { get; set; }
        public float[,] TdHourly { get; set; }
        public float[,] RhHourly { get; set; }
        public float[,] PHourly { get; set; }
        public float[,] DdHourly { get; set; }
        public float[,] FfHourly { get; set; }
        public float[,] FxHourly { get; set; }
        public float[,] GkHourly { get; set; }
        public float[,] DkHourly { get; set; }
        public float[,] RrHourly { get; set; }
        public float[,] MxHourly { get; set; }
        public float[,] TpHourly { get; set; }
        public float[,] RHourly { get; set; }
        public float[,] LupHourly { get; set; }
        public float[,] LinHourly { get; set; }
        public float[,] LvHourly { get; set; }
        public float[,] SdHourly { get; set; }
        public float[,] BnHorHourly { get; set; }
        public float[,] TsHourly { get; set; }
        public float[,] ParHourly { get; set; }
        public float[,] DrHourly { get; set; }
        public float[,] SnHourly { get; set; }
        public float[,] GcHourly { get; set; }
        public float[,] DcHourly { get; set; }
        public float[,] RhoHourly { get; set; }
        public float[,] GhmpHourly { get; set; }
        public float[,] PVHourly { get; set; }
        public float[,] Gn1Hourly { get; set; }
        public float[,] Gn2Hourly { get; set; }
        public float[,] GuvaHourly { get; set; }
        public float[,] GcuvaHourly { get; set; }
        public float[,] DcuvaHourly { get; set; }
        public float[,] GcuvbHourly { get; set; }
        public float[,] GcuveHourly { get; set; }
        public float[,] DcuveHourly { get; set; }
        public float[,] GuviHourly { get; set; }
        public float[,] GuvbHourly { get; set; }
        public float[,] GuveHourly { get; set; }
        public float[,] GuvibHourly { get; set; }
        public float[,] DuvibHourly { get; set; }
        public float[,] DuvaHourly { get; set; }
        public float[,] DuvbHourly { get; set; }
        /// <summary>
        /// GkHelHourly is the only three-dimensional hourly member, so Transpose, which takes
        /// float[,], cannot be applied to it.
        /// </summary>
        public float[,,] GkHelHourly { get; set; }
        public float[,] DirHourly { get; set; }
        public float[,] PrecWaterHourly { get; set; }
        public float[,] SkyTempHourly { get; set; }
        public float[,] SolarAzimuthHourly { get; set; }
        public float[,] SolarInclinationHourly { get; set; }
 
        /// <summary>
        /// The daily series are one-dimensional arrays, except SAUDaily below, which is
        /// two-dimensional.
        /// </summary>
        public float[] TlDaily { get; set; }
        public float[] GhDaily { get; set; }
        public float[] TaDaily { get; set; }
        public float[] TaMaxDaily { get; set; }
        public float[] TaMinDaily { get; set; }
        public float[,] SAUDaily { get; set; }
        public float[] GcuvaDaily { get; set; }
        public float[] DcuvaDaily { get; set; }
        public float[] GcuvbDaily { get; set; }
        public float[] DcuvbDaily { get; set; }
        public float[] GcuveDaily { get; set; }
        public float[] DcuveDaily { get; set; }
        public float[] GuvaDaily { get; set; }
        public float[] DuvaDaily { get; set; }
        public float[] GuvbDaily { get; set; }
        public float[] DuvbDaily { get; set; }
        public float[] GuveDaily { get; set; }
        public float[] DuveDaily { get; set; }
        public float[] GuviDaily { get; set; }
        public float[] GuvibDaily { get; set; }
        public float[] DuvibDaily { get; set; }
        public float[] GkDaily { get; set; }
        public float[] TtDaily { get; set; }
        public float[] TdDaily { get; set; }
        public float[] RhDaily { get; set; }
        public float[] RrDaily { get; set; }

        /// <summary>
        /// The monthly series are one-dimensional except PHPAMonthly, which has three dimensions.
        /// Elements equal to -999 or -998 can be turned into null one by one with AsNullable.
        /// </summary>
        public float[] GhMonthly { get; set; }
        public float[] GhhorMonthly { get; set; }
        public float[] BnMonthly { get; set; }
        public float[] BnHorMonthly { get; set; }
        public float[] DhMonthly { get; set; }
        public float[] DhhMonthly { get; set; }
        public float[] LgMonthly { get; set; }
        public float[] LbMonthly { get; set; }
        public float[] LdMonthly { get; set; }
        public float[] NMonthly { get; set; }
        public float[] TaMonthly { get; set; }
        public float[] TaMaxDMonthly { get; set; }
        public float[] TaMinDMonthly { get; set; }
        public float[] TaMaxMonthly { get; set; }
        public float[] TaMinMonthly { get; set; }
        public float[] TdMonthly { get; set; }
        public float[] RhMonthly { get; set; }
        public float[] PMonthly { get; set; }
        public float[] DdMonthly { get; set; }
        public float[] FfMonthly { get; set; }
        public float[] GkMonthly { get; set; }
        public float[] DkMonthly { get; set; }
        public float[] RrMonthly { get; set; }
        public float[] MxMonthly { get; set; }
        public float[] TpMonthly { get; set; }
        public float[] RMonthly { get; set; }
        public float[] LupMonthly { get; set; }
        public float[] LinMonthly { get; set; }
        public float[] LvMonthly { get; set; }
        public float[] SdMonthly { get; set; }
        public float[] SdcMonthly { get; set; }
        public float[] SdaMonthly { get; set; }
        public float[] TsMonthly { get; set; }
        public float[] ParMonthly { get; set; }
        public float[] DrMonthly { get; set; }
        public float[] GcMonthly { get; set; }
        public float[] TlMonthly { get; set; }
        public float[] RhoMonthly { get; set; }
        public float[] RdMonthly { get; set; }
        public float[] SnowMonthly { get; set; }
        public float[] G0hMonthly { get; set; }
        public float[] PVMonthly { get; set; }
        public float[] GuvaMonthly { get; set; }
        public float[] GcuvaMonthly { get; set; }
        public float[] DcuvaMonthly { get; set; }
        public float[] GcuvbMonthly { get; set; }
        public float[] DcuvbMonthly { get; set; }
        public float[] GcuveMonthly { get; set; }
        public float[] DcuveMonthly { get; set; }
        public float[] DuvaMonthly { get; set; }
        public float[] GuvbMonthly { get; set; }
        public float[] DuvbMonthly { get; set; }
        public float[] GuveMonthly { get; set; }
        public float[] DuveMonthly { get; set; }
        public float[] GuviMonthly { get; set; }
        public float[] DuviMonthly { get; set; }
        public float[] GuvemMonthly { get; set; }
        public float[] GuvibMonthly { get; set; }
        public float[] DuvibMonthly { get; set; }
        /// <summary>
        /// PHPAMonthly is the only three-dimensional monthly array.
        /// </summary>
        public float[,,] PHPAMonthly { get; set; }
        public float[] DirMonthly { get; set; }
        public float[] PrecWaterMonthly { get; set; }
        public float[] SkyTempMonthly { get; set; }

        /// <summary>
        /// Yearly values are single floats and cannot be null. AsNullable(float) returns null when
        /// a value lies within 1e-6 of -999 or -998. For example, -997.9 differs from -998 by 0.1,
        /// so it is returned unchanged.
        /// </summary>
        public float GhYearly { get; set; }
        public float GhhorYearly { get; set; }
        public float BnYearly { get; set; }
        public float BnhorYearly { get; set; }
        public float DhYearly { get; set; }
        public float DhhYearly { get; set; }
        public float LgYearly { get; set; }
        public float LbYearly { get; set; }
        public float LdYearly { get; set; }
        public float NYearly { get; set; }
        public float TaYearly { get; set; }
        public float TdYearly { get; set; }
        public float RhYearly { get; set; }
        public float PYearly { get; set; }
        public float DdYearly { get; set; }
        public float FfYearly { get; set; }
        public float GkYearly { get; set; }
        public float DkYearly { get; set; }
        public float RrYearly { get; set; }
        public float MxYearly { get; set; }
        public float TpYearly { get; set; }
        public float RYearly { get; set; }
        public float LupYearly { get; set; }
        public float LinYearly { get; set; }
        public float LvYearly { get; set; }
        public float SdYearly { get; set; }
        public float SdcYearly { get; set; }
        public float TsYearly { get; set; }
        public float ParYearly { get; set; }
        public float DrYearly { get; set; }
        public float GcYearly { get; set; }
        public float TlYearly { get; set; }
        public float RhoYearly { get; set; }
        public float RdYearly { get; set; }
        public float SnowYearly { get; set; }
        public float G0hYearly { get; set; }
        public float PVYearly { get; set; }
        public float GuvaYearly { get; set; }
        public float GcuvaYearly { get; set; }
        public float DcuvaYearly { get; set; }
        public float GcuvbYearly { get; set; }
        public float DcuvbYearly { get; set; }
        public float GcuveYearly { get; set; }
        public float DcuveYearly { get; set; }
        public float DuvaYearly { get; set; }
        public float GuvbYearly { get; set; }
        public float DuvbYearly { get; set; }
        public float GuveYearly { get; set; }
        public float DuveYearly { get; set; }
        public float GuviYearly { get; set; }
        public float DuviYearly { get; set; }
        public float GuvemYearly { get; set; }
        public float GuvibYearly { get; set; }
        public float DuvibYearly { get; set; }
        public float DirYearly { get; set; }
        public float PrecWaterYearly { get; set; }
        public float SkyTempYearly { get; set; }
        #endregion
        #region Quality
        /// <summary>
        /// All quality figures are floats, including the two NStat flags, so no integer or boolean
        /// range is enforced on them.
        /// </summary>
        public float GhTrendM { get; set; }
        public float GhTrendMRelative { get; set; }
        /// <summary>
        /// Year is a float here, while the imported year fields above are ints.
        /// </summary>
        public float Year { get; set; }
        public float NStatGhFlag { get; set; }
        public float NStatTaFlag { get; set; }
        public float GhVariabilityM{ get; set; }
        public float GhQualityM { get; set; }
        public float GhEndPeriodM { get; set; }
        public float GhDurationM { get; set; }
        public float GhQualityIp { get; set; }
        public float TtQualityIp { get; set; }
        public float FfQualityIp { get; set; }
        public float RrQualityIp { get; set; }
        public float TdQualityIp { get; set; }
        public float BnQuality { get; set; }
        public float GkQuality { get; set; }
        #endregion
 
        #region calcsite
        /// <summary>
        /// These calculated site values are non-nullable floats, so a missing value can only be
        /// signalled by a number such as -999. CalculationSettings.Altitude and Timezone, by
        /// contrast, are nullable.
        /// </summary>
        public float DINTemperature { get; set; }
        public float SIATemperature { get; set; }
        public float CalculatedInclination { get; set; }
        public float CalculatedAzimuth { get; set; }
        public float CalculatedAltitude { get; set; }
        public float CalculatedTimezone { get; set; }
        #endregion
        #region confidence_interval
        /// <summary>
        /// The P10 and P90 values are plain floats. Their percent counterparts are nullable and can
        /// be null.
        /// </summary>
        public float GlobalRadiationP10 { get; set; }
        public float GlobalRadiationP90 { get; set; }
        public float? GlobalRadiationP10Percent { get; set; }
        public float? GlobalRadiationP90Percent { get; set; }
        #endregion
        #region other
        /// <summary>
        /// Both flags read false until assigned.
        /// </summary>
        public bool GhImp { get; set; }
        public bool HighHorizon { get; set; }
        #endregion
        #region lhs_mor
        /// <summary>
        /// The Dj and Jc arrays in this region hold int elements, and nothing here ties their
        /// lengths together.
        /// </summary>
        public int[] Dj10{ get; set; }
         public int[] Jc10{ get; set; }
         public int[] Dj12{ get; set; }
         public int[] Jc12{ get; set; }
         public int[] Dj14{ get; set; }
         public int[] Jc14{ get; set; }
         public int[] Dj18H{ get; set; }
         public int[] Jc18H{ get; set; } 
         public int[] Dj18C{ get; set; }
         public int[] Jc18C{ get; set; } 
         /// <summary>
         /// These four arrays use long elements rather than int, so they can hold totals beyond the
         /// int range.
         /// </summary>
         public long[] Djh12{ get; set; }
         public long[] Jch12{ get; set; }
         public long[] Djh24{ get; set; }
         public long[] Jch24{ get; set; }
        #endregion
         #region Beam
	    
        /// <summary>
        /// The three beam direction components are separate arrays, and nothing enforces equal
        /// lengths across them.
        /// </summary>
        public float[] BeamDirX { get; set; }
        public float[] BeamDirY { get; set; }
        public float[] BeamDirZ { get; set; }
        /// <summary>
        /// GkHelMonthly is two-dimensional, while the other monthly arrays in this region are
        /// one-dimensional.
        /// </summary>
        public float[,] GkHelMonthly { get; set; }
        public float[] DkHelMonthly { get; set; }
        public float[] BeamMonthly { get; set; }
        public float[] EmissivityHorizontalMonthly { get; set; }
        #endregion
    }
}
