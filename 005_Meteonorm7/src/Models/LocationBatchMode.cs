/*
 * A location for batch imports, marked as BatchMode and userdefined, with a new GUID id that
 * importers may overwrite.
 */
using meteonorm7DllAccess;
using System;

namespace Meteonorm7.Models
{
    public class LocationBatchMode : Location
    {
        public LocationBatchMode() : base()
        {
            this.type = LocationTypes.BatchMode;
            this.id = Guid.NewGuid().ToString();
            this.dbtype = LocationDBTypes.userdefined;
        }
    }
}
