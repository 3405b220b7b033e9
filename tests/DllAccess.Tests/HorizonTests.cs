using System;
using System.IO;
using System.Linq;
using meteonorm7DllAccess;
using Xunit;

namespace DllAccess.Tests
{
    public class HorizonTests
    {
        [Fact]
        public void GetHorizonFindsARidgeSouthOfTheSite()
        {
            // Site 46.5 N / 7.5 E lies in tile dtm3_45_07.rdm: 3601 rows of 3 arc seconds from
            // 45 N northwards, 2501 columns at this latitude. A 1000 m wall runs east-west 55 rows
            // (about 5.1 km) south of the site; the rest of the tile is at sea level.
            var dir = Path.Combine(Path.GetTempPath(), "horizon-" + Guid.NewGuid());
            Directory.CreateDirectory(dir);
            try
            {
                const int width = 2501, siteRow = 1800;
                using (var f = new FileStream(Path.Combine(dir, "dtm3_45_07.rdm"), FileMode.Create))
                {
                    f.SetLength(3601L * width * 2);
                    var wall = new byte[width * 2];
                    for (int i = 0; i < width; i++) BitConverter.GetBytes((short)1000).CopyTo(wall, 2 * i);
                    for (int row = siteRow - 57; row <= siteRow - 55; row++)
                    {
                        f.Seek((long)row * width * 2, SeekOrigin.Begin);
                        f.Write(wall, 0, wall.Length);
                    }
                }

                var horizon = Utilities.GetHorizon(46.5, 7.5, 0, dir);

                Assert.Equal(360, horizon.Count);
                // X runs from -180 (north) over 0 (south) to 179.
                double south = horizon.Single(p => p.X == 0).Y;
                Assert.Equal(Math.Round(Math.Atan(1000 / (55 * 92.6)) * 180 / Math.PI), south);
                Assert.Equal(0, horizon.Single(p => p.X == -180).Y);
                Assert.Equal(0, horizon.Single(p => p.X == -90).Y);
            }
            finally
            {
                Directory.Delete(dir, true);
            }
        }
    }
}
