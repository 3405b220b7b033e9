using System;
using System.Globalization;
using System.IO;
using System.Linq;
using meteonorm7DllAccess;
using Xunit;

namespace DllAccess.Tests
{
    public class OutputTests
    {
        static readonly string[] Months = { "Jan", "Feb", "Mar", "Apr", "May", "Jun", "Jul", "Aug", "Sep", "Oct", "Nov", "Dec" };

        /// <summary>Calculates the site in the format, as part 005 does before it saves.</summary>
        static DLLResult Calculate(Site site, int format)
        {
            site.Settings.OutputFormat = format;
            site.Settings.Inclination = 30;
            site.Settings.Turbidity = DLLAccess.CalculateTurbidity(site.Settings.Latitude, site.Settings.Longitude, site.Settings.Altitude.Value, site.Settings.DataDirectory);
            return DLLAccess.Calculate(site.Settings);
        }

        /// <summary>Saves the result as part 005 does: a file name with Windows separators.</summary>
        static string Output(DLLResult result, OutputDataTimeFormatCodes time, string file)
        {
            result.CalculationSettings.OutputDataTime = time;
            result.CalculationSettings.OutputFileName = file.Replace('/', '\\');
            DLLAccess.Output(result);
            return file;
        }

        static string[] Fields(string line, char separator = '\t') => line.Split(separator).Select(f => f.Trim()).ToArray();

        static float Number(string field) => float.Parse(field, CultureInfo.InvariantCulture);

        /// <summary>The user format file (.muf) as part 005 saves it: the column position of each of
        /// the 45 parameters, then separator, units and the header switch.</summary>
        static string UserFormat(Site site, string separator, int tempUnit, int hourlyUnit, int headers, params int[] parameters)
        {
            var file = Path.Combine(site.Dir, "user.muf");
            var positions = Enumerable.Range(0, 45).Select(i => Array.IndexOf(parameters, i) + 1);
            File.WriteAllText(file, string.Join("\n", positions) + "\n" +
                $"3,\"{separator}\",0,\"[hPa]\",{hourlyUnit},\"[unit]\",0,\"[W/m2]\",{tempUnit},\"[unit]\",0,\"[m/s]\",{headers},\"txt\"");
            return file;
        }

        [Fact]
        public void MonthlyFileHoldsTheMonthlySumsOfGlobalRadiationAndTheMeanTemperature()
        {
            using (var site = Site.Bern())
            {
                var result = Calculate(site, 1);

                var lines = File.ReadAllLines(Output(result, OutputDataTimeFormatCodes.Month, Path.Combine(site.Dir, "bern-mon.txt")));

                // format 1 writes the months in kWh/m2 (H_Gh) and the temperature in degrees C
                var header = Fields(lines.Single(l => l.StartsWith("Month\t")));
                Assert.Equal(new[] { "Month", "H_Gh", "H_Dh", "H_Gk", "H_Dk", "H_Bn", "Ta" }, header);
                for (int m = 0; m < 12; m++)
                {
                    var row = Fields(lines.Single(l => l.StartsWith(Months[m] + "\t")));
                    var hours = (Site.FirstDayOfMonth[m + 1] - Site.FirstDayOfMonth[m]) * 24;
                    Assert.Equal(result.GhMonthly[m] * hours / 1000, Number(row[1]), 0);
                    Assert.Equal(result.TaMonthly[m], Number(row[6]), 1);
                }
            }
        }

        [Fact]
        public void HourlyFileHoldsEveryHourOfTheYearInOrder()
        {
            using (var site = Site.Bern())
            {
                var result = Calculate(site, 1);

                var lines = File.ReadAllLines(Output(result, OutputDataTimeFormatCodes.Hour, Path.Combine(site.Dir, "bern-hour.txt")));

                Assert.Equal(8760, lines.Length);
                // 3 July 13:00 to 14:00 (day 183, hour 12): month, day, hour, hour of the year, Gh, ... Ta
                var row = Fields(lines[183 * 24 + 12]);
                Assert.Equal(new[] { "7", "3", "13", "4405" }, row.Take(4));
                Assert.Equal(Math.Round(result.GhHourly[183, 12]), Number(row[4]));
                Assert.Equal(Math.Round(result.GkHourly[183, 12]), Number(row[6]));
                Assert.Equal(result.TaHourly[183, 12], Number(row[9]), 1);
            }
        }

        [Fact]
        public void MinuteFileHoldsTheMinuteValuesOfTheYear()
        {
            using (var site = Site.Bern())
            {
                var result = Calculate(site, 98);

                var file = Output(result, OutputDataTimeFormatCodes.Minutes, Path.Combine(site.Dir, "bern-min.txt"));

                // three header lines, then one line per minute; 3 July 12:37 is minute 37 of hour 12 of day 183
                var minute = 183 * 1440 + 12 * 60 + 37;
                var lines = File.ReadLines(file).Skip(2).Take(minute + 2).ToArray();
                Assert.Equal("G_Gh", Fields(lines[0])[5]);
                Assert.Equal("Ta", Fields(lines[0])[13]);
                var row = Fields(lines[minute + 1]);
                Assert.Equal(new[] { "7", "3", "184", "12", "38" }, row.Take(5));
                Assert.Equal((float)result.GhMinute[183, 12 * 60 + 37], Number(row[5]));
                Assert.Equal(result.TaMinute[183, 12 * 60 + 37], Number(row[13]), 1);
                Assert.True(result.GhMinute[183, 12 * 60 + 37] > 0);
            }
        }

        static void ConvertForSWSimu()
        {
            var file = (string)AppDomain.CurrentDomain.GetData("file");
            Meteonorm7.Models.Asc2SimuHelper.ConvertOutputForSWSimu(file, $"{file}.sw-simu.dat");
        }

        [Fact]
        public void Format26InMinutesIsSavedAndConvertedForTheSimulation()
        {
            using (var site = Site.Bern())
            {
                var result = Calculate(site, 26);

                // as Dlllayer.SaveOutput does: the file, then the converter, which the helper finds in
                // Resources/Bin of the program's directory (a domain based on the test's output folder)
                var file = Output(result, OutputDataTimeFormatCodes.Minutes, Path.Combine(site.Dir, "bern-min.dat"));
                var program = AppDomain.CreateDomain("program", null, new AppDomainSetup { ApplicationBase = Path.GetDirectoryName(typeof(Site).Assembly.Location) });
                program.SetData("file", file);
                program.DoCallBack(ConvertForSWSimu);
                AppDomain.Unload(program);

                Assert.Equal(9210, File.ReadLines(file).Count());
                Assert.True(new FileInfo($"{file}.sw-simu.dat").Length > 0);
            }
        }

        [Fact]
        public void UserFormatFileHasTheChosenColumnsInTheirOrderAndUnits()
        {
            using (var site = Site.Bern())
            {
                // temperature (parameter 19) in tenths of degrees first, then global radiation (8) in kJ/m2
                site.Settings.CustomOutputFormatFile = UserFormat(site, ";", 1, 2, 0, 19, 8);
                var result = Calculate(site, 5);

                var lines = File.ReadAllLines(Output(result, OutputDataTimeFormatCodes.Hour, Path.Combine(site.Dir, "bern-user.txt")));

                Assert.Equal(8760, lines.Length);
                var row = Fields(lines[183 * 24 + 12], ';');
                Assert.Equal(2, row.Length);
                Assert.Equal(Math.Round(result.TaHourly[183, 12] * 10), Number(row[0]));
                Assert.Equal(Math.Round(result.GhHourly[183, 12] * 3.6), Number(row[1]), 0);
            }
        }

        [Theory]
        [InlineData("1")]
        [InlineData("x")]
        public void UserFormatFileWithAMissingOrMalformedRowFailsTheCalculation(string lastParameterRow)
        {
            using (var site = Site.Bern())
            {
                // 44 parameter rows and the unit row: the unit row is read as the 45th parameter
                // and nothing is left for the units; or a row that is not a number
                var rows = Enumerable.Repeat("0", 44).Concat(new[] { lastParameterRow });
                if (lastParameterRow == "x")
                    rows = rows.Concat(new[] { "2,\";\",0,\"[hPa]\",0,\"[W/m2]\",0,\"[W/m2]\",0,\"[C]\",0,\"[m/s]\",1" });
                site.Settings.CustomOutputFormatFile = Path.Combine(site.Dir, "broken.muf");
                File.WriteAllLines(site.Settings.CustomOutputFormatFile, rows);
                site.Settings.OutputFormat = 5;

                if (lastParameterRow == "x")
                    Assert.Throws<InvalidCastException>(() => DLLAccess.Calculate(site.Settings));
                else
                    Assert.Throws<NullReferenceException>(() => DLLAccess.Calculate(site.Settings));
            }
        }

        [Fact]
        public void Format6RecordsTakeTheCloudCoverOfTheirOwnDay()
        {
            using (var site = Site.Bern())
            {
                var result = Calculate(site, 6);

                var lines = File.ReadAllLines(Output(result, OutputDataTimeFormatCodes.Hour, Path.Combine(site.Dir, "bern.dat")));

                // six records a day: day code and record digit, then 19 characters for each of four
                // hours, the 17th of them the cloud cover; February, which must not repeat January
                for (int day = 31; day < 59; day++)
                    for (int hour = 0; hour < 24; hour++)
                        Assert.Equal(result.NHourly[day, hour].ToString("0", CultureInfo.InvariantCulture), lines[day * 6 + hour / 4].Substring(4 + hour % 4 * 19 + 16, 1));
            }
        }

        [Fact]
        public void Format34StationFileGivesTheMinutesOfAHalfHourTimeZone()
        {
            using (var site = new Site("New Delhi", 28.61f, 77.21f, 216, 5.5f))
            {
                var file = Output(Calculate(site, 34), OutputDataTimeFormatCodes.Hour, Path.Combine(site.Dir, "delhi.dat"));

                Assert.Contains("<Timezone>+05:30</Timezone>", File.ReadAllText(Path.ChangeExtension(file, ".xml")));
            }
        }

        [Fact]
        public void EveryFormatWritesItsFilesInEveryResolutionItHas()
        {
            // the codes of output_m; those that output_h has too write hours, code 1 also days
            // and 98 the minute resolutions (1 minute in MinuteFileHoldsTheMinuteValuesOfTheYear)
            int[] monthly = { 1, 2, 3, 4, 5, 6, 7, 8, 9, 10, 11, 12, 13, 14, 15, 16, 17, 18, 19, 21, 22, 23, 24, 26, 27, 28, 29, 30, 31, 32, 33, 34, 35, 36, 37, 38, 39, 90, 95, 96, 97, 98, 99, 101 };
            int[] hourly = { 1, 2, 3, 4, 5, 6, 7, 8, 9, 12, 13, 15, 16, 17, 18, 19, 21, 22, 23, 26, 27, 30, 31, 32, 33, 34, 35, 37, 38, 39, 95, 99 };
            // codes 20, 25 and 91 to 94 are calculated but have no writer
            foreach (var format in monthly.Concat(new[] { 20, 25, 91, 92, 93, 94 }))
            {
                using (var site = Site.Bern())
                {
                    site.Settings.CustomOutputFormatFile = UserFormat(site, ";", 0, 0, 1, 8, 19);
                    var result = Calculate(site, format);
                    var times = new[] { OutputDataTimeFormatCodes.Month }.ToList();
                    if (hourly.Contains(format)) times.Add(OutputDataTimeFormatCodes.Hour);
                    if (format == 1) times.Add(OutputDataTimeFormatCodes.Day);
                    if (format == 98) times.AddRange(new[] { OutputDataTimeFormatCodes.Hour, OutputDataTimeFormatCodes.FifteenMinutes, OutputDataTimeFormatCodes.TenMinutes });

                    foreach (var time in times)
                    {
                        var file = Output(result, time, Path.Combine(site.Dir, time + ".dat"));
                        // the hourly climate-model format writes a station description and ten series beside it
                        if (format == 34 && time == OutputDataTimeFormatCodes.Hour)
                        {
                            Assert.Contains("<City>Bern</City>", File.ReadAllText(Path.ChangeExtension(file, ".xml")));
                            Assert.Equal(10, Directory.GetFiles(site.Dir, "*.w6").Count(f => new FileInfo(f).Length > 0));
                        }
                        else if (format == 20 || format == 25 || format >= 91 && format <= 94)
                            Assert.False(File.Exists(file), $"format {format} writes nothing");
                        else
                            Assert.True(File.Exists(file) && new FileInfo(file).Length > 0, $"format {format}, {time}");
                    }
                }
            }
        }
    }
}
