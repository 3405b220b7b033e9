/*
 * These tests run the library's calculation for a site and check what it returns. Each test builds
 * a Site, whose one fresh temporary directory serves as user, output and temporary directory, and
 * calls DLLAccess.Calculate. The tests then compare the monthly and yearly values with the hourly
 * arrays, check that imported monthly values and an hourly import file come back in the result,
 * and check that a missing import file raises DLLException. The sun-position test calls Utilities
 * directly and needs no Site.
 */
using System;
using System.IO;
using System.Linq;
using meteonorm7DllAccess;
using Xunit;

// The calculation keeps its state in the shared globaldefinitions, so tests run one at a time.
[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace DllAccess.Tests
{
    /// <summary>Calculation settings of a site with a temporary output directory.</summary>
    sealed class Site : IDisposable
    {
        /// <summary>
        /// A new Guid per instance gives each test its own directory. The constructor creates it,
        /// and Dispose deletes it along with everything the calculation wrote into it.
        /// </summary>
        public readonly string Dir = Path.Combine(Path.GetTempPath(), "calc-" + Guid.NewGuid());
        public readonly CalculationSettings Settings;

        public Site(string name, float latitude, float longitude, float altitude, float timezone)
        {
            Directory.CreateDirectory(Dir);
            // DataDirectory is the "data" folder next to the test assembly, so those files must be
            // copied to the build output.
            Settings = new CalculationSettings
            {
                LocationType = LocationTypes.Userdefined,
                LocationName = name,
                Latitude = latitude,
                Longitude = longitude,
                Altitude = altitude,
                Timezone = timezone,
                RandomSeed = RandomSeeds.One,
                DataDirectory = Path.Combine(Path.GetDirectoryName(typeof(Site).Assembly.Location), "data"),
                UserDirectory = Dir,
                OutputDirectory = Dir,
                TemporaryDirectory = Dir
            };
        }

        /// <summary>Day of year of the first day of each month in a common year, and 365.</summary>
        public static readonly int[] FirstDayOfMonth = { 0, 31, 59, 90, 120, 151, 181, 212, 243, 273, 304, 334, 365 };

        public static Site Bern() => new Site("Bern", 46.95f, 7.44f, 540, 1);

        /// <summary>
        /// Deleting recursively removes the output files too. Site must therefore be used in a
        /// using block, or the temporary folders stay behind.
        /// </summary>
        public void Dispose() => Directory.Delete(Dir, true);
    }

    public class CalculationTests
    {
        /// <summary>
        /// Averages the rows of the month's days at all 24 hours, assuming 365 day rows and a month
        /// from 0 to 11. For February (month 1) that is days 31 to 58: 28 × 24 = 672 values. The
        /// sum is kept in double so rounding doesn't build up.
        /// </summary>
        static float MonthMean(float[,] hourly, int month)
        {
            double sum = 0;
            for (int d = Site.FirstDayOfMonth[month]; d < Site.FirstDayOfMonth[month + 1]; d++)
                for (int h = 0; h < 24; h++)
                    sum += hourly[d, h];
            return (float)(sum / ((Site.FirstDayOfMonth[month + 1] - Site.FirstDayOfMonth[month]) * 24));
        }

        /// <summary>
        /// summer and winter are month indices. For Bern July (6) must beat January (0); for Sydney
        /// the pair is swapped.
        /// </summary>
        [Theory]
        [InlineData("Bern", 46.95f, 7.44f, 540f, 1f, 6, 0)]
        [InlineData("Sydney", -33.86f, 151.21f, 39f, 10f, 0, 6)]
        public void CalculateGivesMonthlyMeansOfItsHourlyValuesWithTheSummerOfTheHemisphere(string name, float lat, float lon, float alt, float tz, int summer, int winter)
        {
            using (var site = new Site(name, lat, lon, alt, tz))
            {
                var result = DLLAccess.Calculate(site.Settings);

                for (int m = 0; m < 12; m++)
                {
                    Assert.Equal(MonthMean(result.GhHourly, m), result.GhMonthly[m], 2);
                    Assert.Equal(MonthMean(result.TaHourly, m), result.TaMonthly[m], 2);
                }
                // The yearly value is checked against the plain average of the twelve months, with
                // no weighting by month length.
                Assert.Equal(result.GhMonthly.Average(), result.GhYearly, 2);
                Assert.True(result.TaMonthly[summer] > result.TaMonthly[winter] + 5);
                Assert.True(result.GhMonthly[summer] > 1.5 * result.GhMonthly[winter]);
                Assert.True(File.Exists(Path.Combine(site.Dir, "montemp.prn")));
                Assert.Contains("Ta", result.MonTempPrn);
                // The first dimension counts days: 8760 / 24 = 365.
                Assert.Equal(8760 / 24, result.SolarInclinationHourly.GetLength(0));
            }
        }

        [Fact]
        public void ImportedMonthlyMeansComeBackInTheResult()
        {
            using (var site = Site.Bern())
            {
                // The daily minimum is ta − 4 and the maximum ta + 5, so every month should show a
                // mean daily range of 9.
                float?[] gh = { 40, 70, 120, 160, 200, 220, 230, 190, 140, 90, 45, 30 };
                float?[] ta = { -1, 1, 5, 9, 13, 16, 18, 17, 14, 9, 4, 0 };
                site.Settings.DataSource = DataSource.ImportedData;
                site.Settings.MonthlyImportedData = new MonthlyImportedData
                {
                    Year = 2010,
                    GlobalRadiation = gh,
                    Temperature = ta,
                    TemperatureDailyMinimum = ta.Select(t => t - 4).ToArray(),
                    TemperatureDailyMaximum = ta.Select(t => t + 5).ToArray()
                };

                var result = DLLAccess.Calculate(site.Settings);

                Assert.Equal(DataSource.ImportedData, result.GlobalRadiationDataSource);
                Assert.Equal(DataSourceSpecific.ImportedMonthlyData, result.TemperatureDataSourceSpecific);
                Assert.Equal(2010, result.Year);
                for (int m = 0; m < 12; m++)
                {
                    Assert.Equal(gh[m].Value, result.GhMonthly[m], 1);
                    Assert.Equal(ta[m].Value, result.TaMonthly[m], 2);
                    // the mean daily range of the result is the imported maximum less the minimum
                    Assert.Equal(9, result.TaMaxDMonthly[m] - result.TaMinDMonthly[m], 1);
                }
            }
        }

        [Fact]
        public void HourlyImportFileIsReadIntoTheResult()
        {
            using (var site = Site.Bern())
            {
                // the file as part 005 stores it from the time-series service: a key=value line,
                // the column names, then one line per hour of the year from January on
                var file = Path.Combine(site.Dir, "2009_1_3_1_2_0.5.tsv");
                // Global radiation is 300 from hour 9 up to but not including hour 15, and 0
                // otherwise, which is six hours a day. Temperature is hour / 2 − 3, so hour 12
                // gives 3.0 on every day.
                var lines = new[] { "year=2009;month=1;qa_gh_h=3;qa_ta_h=1", "gh\tta" }
                    .Concat(Enumerable.Range(0, 8760).Select(i => $"{(i % 24 >= 9 && i % 24 < 15 ? 300 : 0)}\t{(i % 24) / 2.0 - 3:0.0}"));
                File.WriteAllLines(file, lines);
                site.Settings.DataSource = DataSource.ImportedData;
                site.Settings.HourlyImportFilename = file;
                site.Settings.HourlyImportYear = 2009;
                site.Settings.HourlyImportMonth = 1;

                var result = DLLAccess.Calculate(site.Settings);

                // Importing the hourly file makes the result report BatchMode, even though the
                // site was user defined.
                Assert.Equal(LocationTypes.BatchMode, result.LocationType);
                Assert.Equal(DataSourceSpecific.ImportedHourlyData, result.GlobalRadiationDataSourceSpecific);
                Assert.Equal(2009, result.Year);
                // Day 171, hour 12 falls inside the 9–14 window; hour 16 falls outside it.
                Assert.Equal(300, result.GhHourly[171, 12]);
                Assert.Equal(0, result.GhHourly[171, 16]);
                Assert.Equal(3.0f, result.TaHourly[40, 12]);
                // June (index 5) then averages 300 × 6 / 24 = 75.
                Assert.Equal(300f * 6 / 24, result.GhMonthly[5], 1);
            }
        }

        [Fact]
        public void SunPositionsCoverTheYearInDegrees()
        {
            // The year 2012 is a leap year, so both series hold 366 days.
            var hourly = Utilities.GetHourlySunPosition(46.95, 7.44, 540, 2012, 1, -30, false);
            var quarter = Utilities.Get15MinSunPosition(46.95, 7.44, 540, 2012, 1, -30, false);

            Assert.Equal(366 * 24, hourly.Length);
            Assert.Equal(366 * 96, quarter.Length);
            // without the time reference, hour i and quarter hour 4i are the same instant
            for (int i = 0; i < hourly.Length; i += 97)
            {
                Assert.Equal(hourly[i].X, quarter[4 * i].X, 6);
                Assert.Equal(hourly[i].Y, quarter[4 * i].Y, 6);
            }
            // Y is the elevation: highest at the June solstice near 90 - 46.95 + 23.44 degrees
            Assert.InRange(hourly.Max(p => p.Y), 65.5, 67.5);
            // Dividing the index of the highest sample by 24 gives its day of year, which must lie
            // near the June solstice.
            Assert.InRange(Array.FindIndex(hourly, p => p.Y == hourly.Max(q => q.Y)) / 24, 165, 180);

            // in Sydney the sun stands highest in December, in the northern half of the sky
            var sydney = Utilities.GetHourlySunPosition(-33.86, 151.21, 39, 2012, 10, -30, true);
            var highest = Array.FindIndex(sydney, p => p.Y == sydney.Max(q => q.Y));
            Assert.InRange(highest / 24, 340, 365);
            Assert.True(Math.Abs(sydney[highest].X) > 90);
        }

        [Fact]
        public void UnreadableHourlyImportFileEndsInTheLibrarysErrorCode()
        {
            using (var site = Site.Bern())
            {
                site.Settings.DataSource = DataSource.ImportedData;
                site.Settings.HourlyImportFilename = Path.Combine(site.Dir, "missing.tsv");
                site.Settings.HourlyImportYear = 2009;

                // The failure surfaces from Calculate as a DLLException carrying the library's
                // message text, not as a file exception.
                var e = Assert.Throws<DLLException>(() => DLLAccess.Calculate(site.Settings));
                Assert.Equal("Hourly values import file is invalid", e.Message);
            }
        }
    }
}
