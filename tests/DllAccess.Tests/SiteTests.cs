/*
 * Covers the site lookups: altitude and a 2 km mean altitude read from a tile that WriteTile
 * builds in a fresh folder, null results off the globe or without a tile, timezones, and monthly
 * turbidity with its mean.
 */
using System;
using System.IO;
using System.Linq;
using meteonorm7DllAccess;
using Xunit;

namespace DllAccess.Tests
{
    public class SiteTests
    {
        // Writes the terrain tile that holds the site: ground at 1000 m around it, one 1500 m
        // cell under the site itself.
        static void WriteTile(string dir, double latitude, double longitude)
        {
            // The tile corner is an odd degree, for example 2 * floor(47.45 / 2) - 1 = 45 for
            // latitude 46.95, 5 for longitude 7.44 and -35 for latitude -33.87.
            int lat = (int)(2 * Math.Floor((latitude + 0.5) / 2)) - 1;
            int lon = (int)(2 * Math.Floor((longitude + 0.5) / 2)) - 1;
            // Row width shrinks with the cosine of latitude, where 57.296 is degrees per radian:
            // at Bern, 3601 * cos(46°) truncates to 2501.
            int width = (int)Math.Truncate(3601 * Math.Cos((lat + 1) / 57.296));
            // At about 1200 rows per degree, Bern falls on row 2340 and column 2034.
            int row = (int)((latitude - lat) * 1200.3), col = (int)((longitude - lon) * (width / 3.0));
            // Positive values are padded to two digits and negative ones keep their sign, so
            // Bern's tile is dtm3_45_05.rdm.
            var name = $"dtm3_{(lat < 0 ? lat.ToString() : lat.ToString("00"))}_{(lon < 0 ? lon.ToString() : lon.ToString("00"))}.rdm";
            using (var f = new FileStream(Path.Combine(dir, name), FileMode.Create))
            {
                // Sizing the file to 3601 rows of 16-bit heights leaves every cell that is not
                // written below at zero.
                f.SetLength(3601L * width * 2);
                var ground = new byte[width * 2];
                for (int i = 0; i < width; i++) BitConverter.GetBytes((short)1000).CopyTo(ground, 2 * i);
                // Only the 81 rows around the site hold 1000 m, so the mean range assertion needs
                // the averaging square to lie inside them.
                for (int r = row - 40; r <= row + 40; r++)
                {
                    f.Seek((long)r * width * 2, SeekOrigin.Begin);
                    f.Write(ground, 0, ground.Length);
                }
                f.Seek(((long)row * width + col) * 2, SeekOrigin.Begin);
                f.Write(BitConverter.GetBytes((short)1500), 0, 2);
            }
        }

        [Theory]
        [InlineData(46.95, 7.44)]     // Bern
        [InlineData(-33.87, 151.21)]  // Sydney
        public void AltitudeComesFromTheTerrainTileAndTheMeanFromTheSquareAroundIt(double latitude, double longitude)
        {
            // A unique folder keeps tiles from other runs out of the lookup.
            var dir = Path.Combine(Path.GetTempPath(), "tile-" + Guid.NewGuid());
            Directory.CreateDirectory(dir);
            try
            {
                WriteTile(dir, latitude, longitude);
                Assert.Equal(1500f, Utilities.GetAltitude(latitude, longitude, dir));
                Assert.InRange(Utilities.Get2KmMeanAltitude(latitude, longitude, dir).Value, 1000f, 1010f);
                // Without a tile there is no altitude.
                Assert.Null(Utilities.GetAltitude(latitude, longitude + 4, dir));
            }
            finally
            {
                Directory.Delete(dir, true);
            }
        }

        [Fact]
        public void CoordinatesOutsideTheGlobeGetNoAltitude()
        {
            Assert.Null(Utilities.GetAltitude(91, 7, Path.GetTempPath()));
            Assert.Null(Utilities.Get2KmMeanAltitude(46, -181, Path.GetTempPath()));
        }

        [Fact]
        public void TimezoneFollowsTheSite()
        {
            Assert.Equal(1f, Utilities.GetTimezone(46.95, 7.44, Path.GetTempPath()));
            Assert.Equal(10f, Utilities.GetTimezone(-33.87, 151.21, Path.GetTempPath()));
        }

        [Theory]
        [InlineData(46.95, 7.44, 540)]
        [InlineData(-33.87, 151.21, 40)]
        public void TurbidityHasTwelveMonthsAndTheirMean(double latitude, double longitude, double altitude)
        {
            var tl = DLLAccess.CalculateTurbidity(latitude, longitude, altitude, Path.GetTempPath());

            // The array holds twelve monthly values plus their mean at index 12.
            Assert.Equal(13, tl.Length);
            Assert.All(tl, t => Assert.InRange(t, 1.5f, 8f));
            Assert.Equal(tl.Take(12).Average(), tl[12], 4);
        }
    }
}
