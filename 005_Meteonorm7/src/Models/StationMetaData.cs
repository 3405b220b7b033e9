/*
 * Plain data holder with no logic: flags for which quantities a station measures, several split
 * into period one and period two, and nullable start and end years for temperature and for each
 * global radiation period.
 */
using meteonorm7DllAccess;

namespace Meteonorm7.Models
{
    public class StationMetaData
    {
        //Temperature Start and End year
        public int? tempYearStart { get; set; }
        public int? tempYearEnd { get; set; }
        //radiation measures
        public bool measuresGlobalRadiationPeriodOne { get; set; }
        public bool measuresGlobalRadiationPeriodTwo { get; set; }

        public bool measuresAirTemperaturePeriodOne { get; set; }
        public bool measuresAirTemperaturePeriodTwo { get; set; }

        public bool measuresWindSpeedPeriodOne { get; set; }
        public bool measuresWindSpeedPeriodTwo { get; set; }

        public bool measuresRainRatePeriodOne { get; set; }
        public bool measuresRainRatePeriodTwo { get; set; }

        public bool measuresDewPointTemperaturePeriodOne { get; set; }
        public bool measuresDewPointTemperaturePeriodTwo { get; set; }

        public bool measuresSunShineDuration { get; set; }
        public bool measuresDaysWithPrecipitation { get; set; }

        public bool measuresWindDirection { get; set; }
        //GlobalRadiationStart and End year
        public int? globalRadiationPeriodOneStart { get; set; }
        public int? globalRadiationPeriodOneEnd { get; set; }
        public int? globalRadiationPeriodTwoStart { get; set; }
        public int? globalRadiationPeriodTwoEnd { get; set; }
    }
}
