using System.Linq;
using Meteonorm7.Models;
using Xunit;

namespace DllAccess.Tests
{
    public class LocationFilterTests
    {
        static readonly string[] Regions = { "Europe", "Switzerland", "USA", "Americas", "Africa", "Asia", "Oceania" };

        // Unticking the region of a place hides it from the location list; unticking all other
        // regions keeps it.
        [Theory]
        [InlineData(46.20, 6.15, "Switzerland")]  // Geneva, near the Swiss box's western edge
        [InlineData(36.72, -4.42, "Europe")]      // Malaga, south of Tunis
        [InlineData(36.81, 10.18, "Africa")]      // Tunis
        [InlineData(30.04, 31.24, "Africa")]      // Cairo
        [InlineData(32.08, 34.78, "Asia")]        // Tel Aviv
        [InlineData(23.13, -82.38, "USA")]        // Havana (North America)
        [InlineData(14.63, -90.51, "Americas")]   // Guatemala City
        [InlineData(-12.46, 130.84, "Oceania")]   // Darwin
        [InlineData(-6.21, 106.85, "Asia")]       // Jakarta
        public void ARegionSwitchHidesTheLocationsOfItsRegion(double latitude, double longitude, string region)
        {
            var location = new LocationWeatherStation { Coordinates = new Coordinates(latitude, longitude) };
            var filter = new LocationFilter();
            typeof(LocationFilter).GetProperty("Show" + region).SetValue(filter, false);
            Assert.False(filter.Shows(location));

            filter = new LocationFilter();
            foreach (var other in Regions.Where(r => r != region))
                typeof(LocationFilter).GetProperty("Show" + other).SetValue(filter, false);
            Assert.True(filter.Shows(location));
            filter.ShowWeatherstations = false;
            Assert.False(filter.Shows(location));
        }
    }
}
