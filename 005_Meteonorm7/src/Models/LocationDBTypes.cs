namespace Meteonorm7.Models
{
    /// <summary>
    /// Kind of a location in the station database (column Stypdb); the numbers are those of
    /// the matching LocationTypes (DRY stations also use 11 for their second series)
    /// </summary>
    public enum LocationDBTypes
    {
        dry = 1,
        stationwithglobalradiation = 3,
        userdefined = 5,
        city = 9,
        stationwithoutglobalradiation = 10
    }

    /// <summary>
    /// Source of a station's radiation data (column src of table radiation); 0 = none given
    /// </summary>
    public enum LocationDataSource
    {
        none = 0
    }

    /// <summary>
    /// The radiation data source of a station's latest year
    /// </summary>
    public class LocationDataSourceYear
    {
        public double Year { get; set; }
        public LocationDataSource DataSource { get; set; }
    }
}
