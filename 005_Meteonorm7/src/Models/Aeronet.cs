/*
 * Holds per-station monthly turbidity values and finds the station nearest to a location by
 * comparing WGS distances in a single linear scan. The scan keeps the first station it sees and
 * replaces it only on a strictly shorter distance.
 */
using System;
using System.Collections.Generic;
using Meteonorm7.Helpers.Coordinates;

namespace Meteonorm7.Models
{
    public class AeronetStation
    {
        public string Name { get; set; }
        public Coordinates Coordinates { get; set; }
        /// <summary>
        /// Array with 12 float entries for the 12 months of a year.
        /// </summary>
        public float[] Turbidity { get; set; }
    }

    public static class AeronetHelper
    {
        public static AeronetStation FindClosestStationTo(Location location, IEnumerable<AeronetStation> list)
        {
            // Stays null when the list is empty, so the caller gets null back; on a tie the
            // earlier station is kept because the comparison is strict.
            AeronetStation closestStation = null;
            double shortestDistance = 0.0;

            var locationCoordinatesWgs = location.Coordinates.WGS;

            foreach (var station in list)
            {
                var distance = Coordinator.DistanceBetween(locationCoordinatesWgs, station.Coordinates.WGS);

                if (closestStation == null || distance < shortestDistance)
                {
                    closestStation = station;
                    shortestDistance = distance;
                }
            }

            return closestStation;
        }

    }
}
