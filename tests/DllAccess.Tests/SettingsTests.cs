/*
 * Each test builds Bern settings, changes the options under test, calls
 * LegacyAccess.PutSettingsIntoGlobaldefinitions and then reads the static globaldefinitions fields
 * that call wrote. Because those fields are shared, each test asserts only on values that the same
 * call has just set.
 */
using meteonorm7DllAccess;
using ModelData;
using Xunit;

namespace DllAccess.Tests
{
    public class SettingsTests
    {
        /// <summary>
        /// A fresh settings object on each call keeps one test's changes from reaching another.
        /// </summary>
        static CalculationSettings Bern() => new CalculationSettings { Latitude = 46.95f, Longitude = 7.44f, Altitude = 540, Timezone = 1 };

        /// <summary>
        /// The columns are the expected mode, year, winter and summer selectors: the yearly choices
        /// set every selector to 0 or 2, the monthly ones keep the year at 1, and SummerWinter
        /// gives mode 3 with the winter and summer codes taken from the options below.
        /// </summary>
        [Theory]
        [InlineData(TemperatureExtremes.Averages, 0, 1, 1, 1)]
        [InlineData(TemperatureExtremes.YearlyMinima, 1, 0, 0, 0)]
        [InlineData(TemperatureExtremes.YearlyMaxima, 2, 2, 2, 2)]
        [InlineData(TemperatureExtremes.MonthlyMinima, 1, 1, 0, 0)]
        [InlineData(TemperatureExtremes.MonthlyMaxima, 2, 1, 2, 2)]
        [InlineData(TemperatureExtremes.SummerWinter, 3, 1, 0, 2)]
        public void TemperatureExtremesBecomeModeYearWinterAndSummerSelectors(TemperatureExtremes extremes, short mode, short year, short winter, short summer)
        {
            var s = Bern();
            s.TemperatureExtremes = extremes;
            // Winter Minima and summer Maxima are set in every row, but the expected values show
            // they only decide the outcome for SummerWinter, giving winter 0 and summer 2.
            s.TemperatureExtremesWinter = TemperatureExtremesWinter.Minima;
            s.TemperatureExtremesSummer = TemperatureExtremesSummer.Maxima;
            s.RadiationExtremes = RadiationExtremes.SummerWinter;
            s.RadiationExtremesWinter = RadiationExtremesWinter.Maxima;

            LegacyAccess.PutSettingsIntoGlobaldefinitions(s);

            Assert.Equal(mode, globaldefinitions.Ta_extr);
            Assert.Equal(year, globaldefinitions.Ta_year);
            Assert.Equal(winter, globaldefinitions.Ta_WiMo);
            Assert.Equal(summer, globaldefinitions.Ta_SoMo);
            // radiation: summer/winter with winter maxima and the summer left at averages
            Assert.Equal(3, globaldefinitions.gh_extr);
            // Radiation uses the same codes: winter Maxima becomes 2 and the summer, left at
            // averages, becomes 1.
            Assert.Equal(2, globaldefinitions.Gh_WiMo);
            Assert.Equal(1, globaldefinitions.Gh_SoMo);
        }

        /// <summary>
        /// Period2000 yields year 2005 whatever the future period is, while Future takes the year
        /// of the chosen future period.
        /// </summary>
        [Theory]
        [InlineData(GlobalRadiationTimeperiods.Period2000, FuturePeriods.Period2050, 2005)]
        [InlineData(GlobalRadiationTimeperiods.Future, FuturePeriods.Period2050, 2050)]
        [InlineData(GlobalRadiationTimeperiods.Future, FuturePeriods.Period2020, 2020)]
        public void OnlyTheFutureRadiationPeriodMovesTheYear(GlobalRadiationTimeperiods period, FuturePeriods future, short year)
        {
            var s = Bern();
            s.GlobalRadiationTimeperiod = period;
            s.FuturePeriod = future;
            // With urban heat, this scenario is expected to give scenX 3 and the Mosaic model
            // type.
            s.FutureScenario = FutureScenarios.ClimateFitCityRCP85;
            s.HasUrbanHeat = true;

            LegacyAccess.PutSettingsIntoGlobaldefinitions(s);

            Assert.Equal(year, globaldefinitions.yearx);
            // The numeric value of the radiation period enum is stored unchanged.
            Assert.Equal((short)period, globaldefinitions.Period_AdaptionR);
            Assert.Equal(3, globaldefinitions.scenX);
            Assert.Equal(FutureScenarioModelType.Mosaic, globaldefinitions.FutureScenarioModel);
        }

        [Fact]
        public void ImportedMonthlyDataFillsTheImportRowsAndTheImportYear()
        {
            var s = Bern();
            s.DataSource = DataSource.ImportedData;
            s.TemperatureTimeperiod = TemperatureTimeperiods.Period1990;
            // Only two months are given, so later months must come out as missing values, and the
            // import Year 2012 is expected to replace the default year.
            s.MonthlyImportedData = new MonthlyImportedData
            {
                Year = 2012,
                Temperature = new float?[] { 1, 2 },
                TemperatureDailyMinimum = new float?[] { -3, -2 },
                TemperatureDailyMaximum = new float?[] { 6, 7 }
            };

            LegacyAccess.PutSettingsIntoGlobaldefinitions(s);

            Assert.Equal(2012, globaldefinitions.yearx);
            Assert.Equal(globaldefinitions.DataSourceType.ImportedMonthlyData, globaldefinitions.DataSource);
            // TemperatureTimeperiods.Period1990 is expected to become 1.
            Assert.Equal(1, globaldefinitions.Period_Adaption);
            // The month is the zero-based column and the quantity is the row: mean temperature
            // goes to row 1, daily minimum to row 7 and daily maximum to row 8, so Temperature[1]
            // = 2 lands in fd[1, 1].
            Assert.Equal(2f, globaldefinitions.imp2.fd[1, 1]);
            Assert.Equal(-2f, globaldefinitions.imp2.fd[7, 1]);
            Assert.Equal(7f, globaldefinitions.imp2.fd[8, 1]);
            // months and rows without data are the missing value
            Assert.Equal(-999f, globaldefinitions.imp2.fd[1, 2]);
            Assert.Equal(-999f, globaldefinitions.imp2.fd[0, 0]);
        }

        /// <summary>
        /// Formats 150 and 160 become 15 and 16, and any other format, such as 98, is passed
        /// through unchanged.
        /// </summary>
        [Theory]
        [InlineData(150, 15)]
        [InlineData(160, 16)]
        [InlineData(98, 98)]
        public void BatchSitesAreUserSitesAndFormats150And160AreFormats15And16(int outputFormat, short formattyp)
        {
            var s = Bern();
            s.OutputFormat = outputFormat;
            s.LocationType = LocationTypes.BatchMode;

            LegacyAccess.PutSettingsIntoGlobaldefinitions(s);

            Assert.Equal(formattyp, globaldefinitions.Formattyp);
            // BatchMode is stored as the user-defined site type.
            Assert.Equal((short)LocationTypes.Userdefined, globaldefinitions.STyp);
        }
    }
}
