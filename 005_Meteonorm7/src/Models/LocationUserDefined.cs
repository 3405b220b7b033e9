/*
 * A user-defined location. A new one starts with fixed default coordinates and timezone 1; a copy
 * takes its name, coordinates, timezone, time reference and situation from another location under
 * a new GUID id.
 */
using meteonorm7DllAccess;
using System;

namespace Meteonorm7.Models
{
    public class LocationUserDefined : Location
    {
        public bool ReallyNewLocation { get; set; }
        public LocationUserDefined(): base()
        {
            this.type = LocationTypes.Userdefined;
            this.id = Guid.NewGuid().ToString();
            this.dbtype = LocationDBTypes.userdefined;
            this.Coordinates = new Coordinates(46.9534, 7.4237, 560);
            this.timezone = 1;
            
        }

        /// <summary>
        /// Always computed from the current coordinates; values assigned to it are ignored.
        /// </summary>
        public override bool HasUrbanHeat
        {
            get { return UrbanHeatCityLimits.Contains(Coordinates); }
            set { }
        }
        public LocationUserDefined(Location originalLocation): base()
        {
            this.type = LocationTypes.Userdefined;
            this.id = Guid.NewGuid().ToString();
            this.dbtype = LocationDBTypes.userdefined;
            this.name = originalLocation.name;
            // A new Coordinates object is built from the WGS value, with altitude set separately
            // from the source.
            this.Coordinates = new Coordinates(originalLocation.Coordinates.WGS) {Altitude = originalLocation.Coordinates.Altitude};
            this.timezone = originalLocation.timezone;
            this.timereference = originalLocation.timereference;
            this.situation = originalLocation.situation;
        }
    }
}
