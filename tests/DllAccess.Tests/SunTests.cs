using System;
using meteonorm7DllAccess;
using Xunit;

namespace DllAccess.Tests
{
    public class SunTests
    {
        [Fact]
        public void SunStandsSouthAtNoonInTheNorthAndNorthInTheSouthernSummer()
        {
            // Bern (UTC+1) at solar noon of the June solstice: 90 - 46.95 + 23.44 degrees high, due south.
            var bernNoon = new DateTime(2021, 6, 21, 12, 32, 0);
            Assert.InRange(DLLAccess.GetSunAltitude(46.95, 7.44, 540, bernNoon, 1), 66.0, 67.0);
            Assert.InRange(DLLAccess.GetSunAzimuth(46.95, 7.44, 540, bernNoon, 1), -1.5, 1.5);
            // In the morning the sun is in the east, which has negative azimuths.
            Assert.InRange(DLLAccess.GetSunAzimuth(46.95, 7.44, 540, new DateTime(2021, 6, 21, 7, 0, 0), 1), -110, -80);

            // Cape Town (UTC+2) at solar noon of the December solstice: 79.5 degrees high, to the north.
            var capeNoon = new DateTime(2021, 12, 21, 12, 44, 0);
            Assert.InRange(DLLAccess.GetSunAltitude(-33.92, 18.42, 10, capeNoon, 2), 79.0, 80.0);
            Assert.True(Math.Abs(DLLAccess.GetSunAzimuth(-33.92, 18.42, 10, capeNoon, 2)) > 178.5);
        }

        [Fact]
        public void ReflectionLeavesTheFrontOfThePlaneAndIsNullBehindIt()
        {
            // A horizontal plane mirrors a southern sun 30 degrees high to the north at 30 degrees.
            var fromRoof = DLLAccess.GetReflection(0, 0, new DoublePoint(0, 30));
            Assert.Equal(180, Math.Abs(fromRoof.X), 3);
            Assert.Equal(30, fromRoof.Y, 3);

            // A wall facing south sends it back south and downwards.
            var fromWall = DLLAccess.GetReflection(0, 90, new DoublePoint(0, 30));
            Assert.Equal(0, fromWall.X, 3);
            Assert.Equal(-30, fromWall.Y, 3);

            // The sun behind the wall, or below the horizon, is not reflected.
            Assert.Null(DLLAccess.GetReflection(0, 90, new DoublePoint(180, 30)));
            Assert.Null(DLLAccess.GetReflection(0, 0, new DoublePoint(0, -5)));
        }
    }
}
