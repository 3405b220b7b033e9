/*
 * Turns DLLResult objects into display-ready values. Altitude and timezone lookups pass a
 * location's coordinates and the data directory to Utilities. GetInterestingParameters turns
 * monthly and yearly results into thirteen rounded rows, and GetResultInformations assembles a
 * text summary of data sources, uncertainty, variability, trend and P10/P90 from the same result.
 * GetCCMIndex hands out a running index kept in user settings, and two extensions map horizon
 * points to and from DoublePoint.
 */
using System;
using System.Collections.Generic;
using System.Windows;
using meteonorm7DllAccess;
using Meteonorm7.Helpers.Climatology;
using SelratorGUI.Translation;
using Meteonorm7.Helpers.Misc;
using Meteonorm7.Properties;

namespace Meteonorm7.Models
{
	static class DllHelper
	{
		private const double EPSILON = 0.0000001;

		/// <summary>
		/// The trailing true is passed straight through to Utilities.GetAltitude, and the result
		/// can be null.
		/// </summary>
		public static float? GetAltitude(Location location)
		{
			return Utilities.GetAltitude(location.Coordinates.Latitude, location.Coordinates.Longitude, Directories.DataDirectory, true);
		}

        public static float GetTimezone(Location location)
        {
            return Utilities.GetTimezone(location.Coordinates.Latitude, location.Coordinates.Longitude, Directories.DataDirectory);
        }

		/// <summary>
		/// Rows 0 to 11 hold the months and row 12 holds the year. Radiation sums are converted
		/// with ConvertWtoKWhperM using the row index, while temperatures and wind are copied as
		/// they are and rounded only later by the holder's getters.
		/// </summary>
		public static List<InterestingParametersHolder> GetInterestingParameters(DLLResult result)
		{
			var interestingParameters = new List<InterestingParametersHolder>();

			for (int month = 0; month < 12; month++)
			{
				// Each row reads index month from every monthly array, so each array needs at
				// least 12 entries.
				interestingParameters.Add(new InterestingParametersHolder
				{
                    gh = Radiation.ConvertWtoKWhperM(result.GhMonthly[month], month),
                    ghhor = Radiation.ConvertWtoKWhperM(result.GhhorMonthly[month], month),
                    gk = Radiation.ConvertWtoKWhperM(result.GkMonthly[month], month),
                    gkhor = Radiation.ConvertWtoKWhperM(result.GkMonthly[month], month),
                    dh = Radiation.ConvertWtoKWhperM(result.DhMonthly[month], month),
                    dhh = Radiation.ConvertWtoKWhperM(result.DhhMonthly[month], month),
                    bn = Radiation.ConvertWtoKWhperM(result.BnMonthly[month], month),
                    bnh = Radiation.ConvertWtoKWhperM(result.BnHorMonthly[month], month),
                    ta = result.TaMonthly[month],
                    td = result.TdMonthly[month],
                    FF = result.FfMonthly[month]
				});
			}

			// Year is 12+1, overwritten month 12
			interestingParameters.Add(new InterestingParametersHolder
			{
                gh = Radiation.ConvertWtoKWhperM(result.GhYearly, 12),
                ghhor = Radiation.ConvertWtoKWhperM(result.GhhorYearly, 12),
                gk = Radiation.ConvertWtoKWhperM(result.GkYearly, 12),
                gkhor = Radiation.ConvertWtoKWhperM(result.GkYearly, 12),
                dh = Radiation.ConvertWtoKWhperM(result.DhYearly, 12),
                dhh = Radiation.ConvertWtoKWhperM(result.DhhYearly, 12),
                bn = Radiation.ConvertWtoKWhperM(result.BnYearly, 12),
                bnh = Radiation.ConvertWtoKWhperM(result.BnhorYearly, 12),
                ta = result.TaYearly,
                td = result.TdYearly,
                FF = result.FfYearly

			});

			return interestingParameters;
		}

		/// <summary>
		/// the index is incremented for each file (with outputformat 34), and stored in the usersetting
		/// </summary>
		/// <param name="settings"></param>
		/// <returns></returns>
		public static long GetCCMIndex(DataSettings settings)
		{
			// Example: a stored CCMIndex of 5 yields 16777216 + 5 = 16777221, computed before the
			// increment, so the next call with output format 34 returns 16777222.
			long currentCCMIndexDiff = Settings.Default.CCMIndex;
			long base_33bit = (long)Math.Pow(2, 24);
			long base_65bit = (long)Math.Pow(2, 32);

			long ccmIndex = base_33bit + currentCCMIndexDiff;				
			if (settings.GetOutputFormatID() == 34) // only for ccm
			{
				currentCCMIndexDiff = currentCCMIndexDiff + 1;
				// The stored offset resets to 0 once 2^24 plus the offset would exceed 2^32, that
				// is after an offset of 4278190080, which keeps the returned index between 2^24
				// and 2^32.
				if (base_33bit + currentCCMIndexDiff > base_65bit)
				{
					currentCCMIndexDiff = 0;
				}
				Settings.Default.CCMIndex = currentCCMIndexDiff;
				// Saving at once persists the new offset, so the next run continues from it.
				Settings.Default.Save();
			}			
			return ccmIndex;
		}

		public static ResultInformationHolder GetResultInformations(DLLResult result) 
		{
			// The location is rebuilt from the calculation's own latitude and longitude and is
			// passed to InterpolationInformation.ToString for both station lists.
			var location = new LocationUserDefined 
			{ 
				Coordinates = new Coordinates(
                    (double)result.CalculationSettings.Latitude, 
                    (double)result.CalculationSettings.Longitude)
			};

            string radiationInterpolationLocations;
            string temperatureInterpolationLocations;
			string radiationShareOfSatelliteData = null;

			if (result.GlobalRadiationDataSource == DataSource.ImportedData)
			{
				// For imported data, both texts start from the same translated description of the
				// source, and each then gets its own time period in parentheses.
				radiationInterpolationLocations = temperatureInterpolationLocations = Attributes.Description(result.GlobalRadiationDataSourceSpecific).Translate();
				radiationInterpolationLocations += string.Format(" ({0})", result.GlobalRadiationImportedDataTimeperiodLocalized);
				temperatureInterpolationLocations += string.Format(" ({0})", result.TemperatureImportedDataTimeperiodLocalized);
			}
			else // interpolation or satellite
			{
				// The share is a fraction; 0.734 becomes Math.Round(73.4) = 73 inside the
				// translated template.
				radiationShareOfSatelliteData = string.Format("(Share of satellite data: {0}%)".Translate(), Math.Round(result.GlobalRadiationInterpolationShareOfSatellite*100));

				// A flag equal to 90 within EPSILON selects the plain "Satellite data" label
				// instead of a station list.
				bool isNotInterpolationRadiation = (Math.Abs(result.NStatGhFlag - 90) < EPSILON);
				bool isNotInterpolationGT = (Math.Abs(result.NStatTaFlag - 90) < EPSILON);

				radiationInterpolationLocations = isNotInterpolationRadiation 
					? "Satellite data".Translate() 
					: new InterpolationInformation(
							globalRadiationInterpolationNearestStations: result.GlobalRadiationInterpolationNearestStations,
							globalRadiationNearestStationPeriodBeginning: result.GlobalRadiationNearestStationPeriodBeginning,
							globalRadiationNearestStationPeriodEnding: result.GlobalRadiationNearestStationPeriodEnding
						).ToString(location);

				temperatureInterpolationLocations = isNotInterpolationGT
					? "Satellite data".Translate()
					: new InterpolationInformation(wmos: result.TemperatureInterpolationNearestStations).ToString(location);
			}

            string radiationP10AndP90 = null;
            // The P10/P90 text is built only when P10 is present; otherwise the holder property
            // stays null.
            if (result.GlobalRadiationP10Percent != null)
            {
                radiationP10AndP90 = String.Format("{0}%, {1}%",
                                              result.GlobalRadiationP10Percent,
                                              result.GlobalRadiationP90Percent);
            }
			// Uncertainty, variability and trend are formatted from the same result by the three
			// methods below.
			return new ResultInformationHolder
			{
                Uncertainty = GetUncertainty(result),
				Variability = GetVariability(result),
				Trend = GetTrend(result),
				RadiationInterpolationLocations = radiationInterpolationLocations,
				TemperatureInterpolationLocations = temperatureInterpolationLocations,
				RadiationShareOfSatelliteData = radiationShareOfSatelliteData,
                P10AndP90ForGlobalRadiation = radiationP10AndP90
			};
		}

        public static string GetUncertainty(DLLResult result)
        {
            // A positive inclination adds the Gk term; {0:0} rounds percentages to whole numbers
            // and Ta shows one decimal, so 4.6 prints as 5%.
            if (result.CalculationSettings.Inclination > 0)
            {
                return String.Format("Gh = {0:0}%, Bn = {1:0}%, Gk = {2:0}%, Ta = {3:0.0} °C",
                                     result.GhQualityIp,
                                     result.BnQuality,
                                     result.GkQuality,
                                     result.TtQualityIp);
            }
            else
            {
                return String.Format("Gh = {0:0}%, Bn = {1:0}%, Ta = {2:0.0} °C",
                                     result.GhQualityIp,
                                     result.BnQuality,
                                     result.TtQualityIp);
            }
        }


        public static string GetVariability(DLLResult result)
        {
            // Example: GhQualityM 3 with GhVariabilityM 2.34 prints 2.3%, while GhQualityM 0
            // prints "-".
            if (result.GhQualityM > 0)
            {
                return String.Format("{0:0.0}%", result.GhVariabilityM);
            }
            else
            {
                return "-";
            }
        }

        public static string GetTrend(DLLResult result)
        {
            // Only a positive relative trend is printed, so a trend of 0 and a trend of -1.2 both
            // show as "-".
            if (result.GhTrendMRelative > 0)
            {
                return String.Format("{0:0.0}%", result.GhTrendMRelative);
            }
            else
            {
                return "-";
            }
        }

        public static DoublePoint AsDoublePoint(this meteonorm7DllAccess.Calculations.Helpers.HorizonPoint p)
        {
            // A null point maps to null in both directions instead of throwing.
            if (p == null)
                return null;

            return new DoublePoint(p.X, p.Y);
        }

        public static meteonorm7DllAccess.Calculations.Helpers.HorizonPoint AsHorizonPoint(this DoublePoint p)
        {
            if (p == null)
                return null;

            return new meteonorm7DllAccess.Calculations.Helpers.HorizonPoint(p.X, p.Y);
        }
    }

	/// <summary>
	/// Stores raw values and rounds them on every read: radiation fields to whole numbers, and ta,
	/// td and FF to one decimal. Math.Round rounds half to even by default, so a stored 12.5 reads
	/// as 12 and 13.5 reads as 14; null stays null.
	/// </summary>
	public class InterestingParametersHolder
	{
		private float? _gh;
		private float? _ghhor;
		private float? _gk;
		private float? _gkhor;
		private float? _dh;
		private float? _dhh;
		private float? _bn;
		private float? _bnh;

		private float? _ta;
        private float? _td;
        private float? _ff;

		public float? gh
		{
			get
			{
				if (_gh == null)
				{
					return null;
				}
				return (float)Math.Round(((float)_gh));
			}
			set { _gh = value; }
		}

		public float? ghhor
		{
			get
			{
				if (_ghhor == null)
				{
					return null;
				}
				return (float)Math.Round(((float)_ghhor));
			}
			set
			{
				_ghhor = value;
			}
		}

		public float? gk
		{
			get
			{
				if (_gk == null)
				{
					return null;
				}
				return (float)Math.Round(((float)_gk));
			}
			set { _gk = value; }
		}

		public float? gkhor
		{
			get
			{
				if (_gkhor == null)
				{
					return null;
				}
				return (float)Math.Round(((float)_gkhor));
			}
			set { _gkhor = value; }
		}

		public float? dh
		{
			get
			{
				if (_dh == null)
				{
					return null;
				}
				return (float)Math.Round(((float)_dh));
			}
			set { _dh = value; }
		}

		public float? dhh
		{
			get
			{
				if (_dhh == null)
				{
					return null;
				}
				return (float)Math.Round(((float)_dhh));
			}
			set { _dhh = value; }
		}

		public float? bn
		{
			get
			{
				if (_bn == null)
				{
					return null;
				}
				return (float)Math.Round(((float)_bn));
			}
			set { _bn = value; }
		}

		public float? bnh
		{
			get
			{
				if (_bnh == null)
				{
					return null;
				}
				return (float)Math.Round(((float)_bnh));
			}
			set { _bnh = value; }
		}

		public float? ta
		{
			get
			{
				if (_ta == null)
				{
					return null;
				}
				// One-decimal rounding follows the same half-to-even rule, so a stored 2.25 reads
				// as 2.2.
				return (float)Math.Round(((float)_ta), 1);
			}
			set { _ta = value; }
		}

		public float? td
		{
			get
			{
				if (_td == null)
				{
					return null;
				}
				return (float)Math.Round(((float)_td), 1);
			}
			set { _td = value; }
		}

		public float? FF
		{
			get
			{
				if (_ff == null)
				{
					return null;
				}
				return (float)Math.Round(((float)_ff), 1);
			}
            set { _ff = value; }
		}
	}

	/// <summary>
	/// Plain-text result summary filled by GetResultInformations. RadiationShareOfSatelliteData is
	/// null for imported data, and P10AndP90ForGlobalRadiation is null when no P10 value exists.
	/// </summary>
	public class ResultInformationHolder
	{
        public string RadiationInterpolationLocations { get; set; }
        public string TemperatureInterpolationLocations { get; set; }
        public string RadiationShareOfSatelliteData { get; set; }
        public string Uncertainty { get; set; }
        public string Trend { get; set; }
        public string Variability { get; set; }
        public string P10AndP90ForGlobalRadiation { get; set; }
	}
}
