/*
 * Records which stations were used for an interpolation and formats them for display with their
 * distance to a location. Station identifiers are resolved through the running App's State, trying
 * the WMO number first. The optional nearest-station period is folded into the first entry of the
 * formatted list.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows;
using Meteonorm7.Helpers;
using Meteonorm7.Helpers.Coordinates;
using Meteonorm7.Properties;
using Microsoft.Win32;
using GMap.NET;
using Meteonorm7.Helpers.Misc;
using meteonorm7DllAccess;


namespace Meteonorm7.Models
{
    internal class InterpolationInformation
    {
        private readonly App _app;

        public List<Location> InterpolationLocations { get; set; }

        public string NearestStationInterpolationPeriod { get; set; }

        public InterpolationInformation()
        {
            // Assumes Application.Current is the App instance; the cast throws for any other
            // Application type.
            _app = (App)Application.Current;
            InterpolationLocations = new List<Location>();
        }

        public InterpolationInformation(string[] wmos) : this()
        {
            AddInterpolationLocationsByWMO(wmos);
        }

        public InterpolationInformation(string[] globalRadiationInterpolationNearestStations, int globalRadiationNearestStationPeriodBeginning, int globalRadiationNearestStationPeriodEnding) : this(globalRadiationInterpolationNearestStations)
        {
            // The period is kept only when both years are non-zero; for example, 1991 and 2010
            // give "1991-2010".
            if (globalRadiationNearestStationPeriodBeginning != 0 && globalRadiationNearestStationPeriodEnding != 0)
            {
                NearestStationInterpolationPeriod = $"{globalRadiationNearestStationPeriodBeginning}-{globalRadiationNearestStationPeriodEnding}";
            }
        }

        public void AddInterpolationLocationsByWMO(string[] wmos)
        {
            // Replaces earlier entries. Identifiers that resolve to no location are dropped, and
            // the rest keep their input order.
            InterpolationLocations.Clear();

            foreach (Location l in wmos.Select(wmo => _app.State.FindLocationByWMOFirstThenGUID(wmo)).Where(l => l != null))
            {
                InterpolationLocations.Add(l);
            }
        }

        public string ToString(Location source)
        {
            if (InterpolationLocations.Count == 0)
            {
                return "-";
            }

            List<string> list = new List<string>(InterpolationLocations.Count);

            // Each entry reads "name (distance km)", with the WGS distance rounded to a whole
            // number.
            list.AddRange(InterpolationLocations.Select(target => new { target, distance = Math.Round(global::Meteonorm7.Helpers.Coordinates.Coordinator.DistanceBetween(source.Coordinates.WGS, target.Coordinates.WGS)) }).Select(a => string.Format("{0} ({1} km)", a.target.name, a.distance)));

            if (NearestStationInterpolationPeriod != null)
            {
                // Inserts the period into the first entry, so "Station (12 km)" becomes "Station
                // (1991-2010, 12 km)".
                list[0] = list[0].Replace("(", $"({NearestStationInterpolationPeriod}, ");
            }

            return string.Join(", ", list);
        }
    }
}
