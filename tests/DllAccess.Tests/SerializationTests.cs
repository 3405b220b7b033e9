/*
 * Checks that a DLLResult written to a temporary file by Helpers.SerializeResult and read back by
 * Helpers.UnserializeResult keeps its nested settings, a string and one cell of a 366 by 24 float
 * array.
 */
using System.IO;
using meteonorm7DllAccess;
using Xunit;

namespace DllAccess.Tests
{
    public class SerializationTests
    {
        [Fact]
        public void ResultSurvivesARoundTripThroughAFile()
        {
            var result = new DLLResult
            {
                CalculationSettings = new CalculationSettings { LocationName = "Bern", Latitude = 46.95f, Longitude = 7.44f },
                GhHourly = new float[366, 24],
                MonTempPrn = "Jan 12.5"
            };
            // A non-zero value at a chosen index shows that the array contents come back, not just
            // an array of the right shape.
            result.GhHourly[171, 12] = 812.5f;
            var file = Path.GetTempFileName();
            try
            {
                Helpers.SerializeResult(file, result);
                var back = Helpers.UnserializeResult(file);

                Assert.Equal("Bern", back.CalculationSettings.LocationName);
                Assert.Equal(46.95f, back.CalculationSettings.Latitude);
                Assert.Equal(812.5f, back.GhHourly[171, 12]);
                Assert.Equal("Jan 12.5", back.MonTempPrn);
            }
            finally
            {
                // Deleting in finally removes the temporary file even when an assertion fails.
                File.Delete(file);
            }
        }
    }
}
