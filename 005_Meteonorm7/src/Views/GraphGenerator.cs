using C1.WPF.C1Chart;
using System;
using System.Linq;
using System.Windows.Media;
using meteonorm7DllAccess;
using SelratorGUI.Translation;

namespace Meteonorm7.Views {
    /// <summary>
    ///     class to generate C1 charts to display graphs of results
    /// </summary>
    public static class GraphGenerator {
        /// <summary>
        ///     method to generate the content of the radiation chart
        /// </summary>
        /// <param name="radiationChart">
        ///     the chart to modify. The colors and the names of the series will be overwritten
        /// </param>
        /// <param name="result">result used to supply the data</param>
        public static void FillRadiationChart(
            C1Chart radiationChart, DLLResult result) {
            radiationChart.CustomPalette = new[] {
                new LinearGradientBrush(Colors.DarkOrange, Colors.Orange, 90),
                new LinearGradientBrush(Colors.Yellow, Colors.Gold, 90)
            };

            var ghKWh = new float[12];
            var dhKWh = new float[12];

            // Do the conversion of the units
            var ghFloat = result.GhMonthly;
            var dhFloat = result.DhMonthly;
            for (var i = 0; i < 12; i++) {
                ghKWh[i] = Helpers.Climatology.Radiation.ConvertWtoKWhperM(
                    ghFloat[i], i);
                dhKWh[i] = Helpers.Climatology.Radiation.ConvertWtoKWhperM(
                    dhFloat[i], i);
            }

            radiationChart.BeginUpdate();
            radiationChart.Data.Children.Clear();
            radiationChart.View.AxisX.Min = -.5;
            radiationChart.View.AxisX.Max = 11.5f;

            var values = ghKWh.Zip(dhKWh, (g, d) => g - d);

            var diffuse = new DataSeries {
                Label = "Diffuse radiation [kWh/m²]".Translate(),
                ValuesSource = dhKWh
            };
            var global = new DataSeries {
                Label  = "Global radiation [kWh/m²]".Translate(),
                ValuesSource = values
            };
            radiationChart.Data.Children.Add(diffuse);
            radiationChart.Data.Children.Add(global);
            radiationChart.EndUpdate();
        }

        /// <summary>
        ///     method to generate the content of the temperature chart
        /// </summary>
        /// <param name="temperatureChart">
        ///     the chart to modify. The colors and the names of the series will be overwritten.
        /// </param>
        /// <param name="result">result used to supply the data</param>
        public static void FillTemperatureChart(
            C1Chart temperatureChart, DLLResult result) {
            temperatureChart.CustomPalette = new[] {
                new LinearGradientBrush(Colors.Red, Colors.DarkRed, 90)
            };

            temperatureChart.BeginUpdate();
            temperatureChart.Data.Children.Clear();

            temperatureChart.View.AxisX.Min = -.5;
            temperatureChart.View.AxisX.Max = 11.5;

            var high = new HighLowOpenCloseSeries {
                Label                 = "Temperature [°C]".Translate(),
                XValuesSource         = Enumerable.Range(0, 12),
                LowValuesSource       = ConvertMissingValuesToNull(result.TaMinMonthly),
                HighValuesSource      = ConvertMissingValuesToNull(result.TaMaxMonthly),
                OpenValuesSource      = ConvertMissingValuesToNull(result.TaMaxDMonthly),
                CloseValuesSource     = ConvertMissingValuesToNull(result.TaMinDMonthly),
                SymbolStrokeThickness = 3,
                SymbolStroke = new LinearGradientBrush(Colors.Red, Colors.DarkRed, 90)
            };
            temperatureChart.Data.Children.Add(high);
            temperatureChart.EndUpdate();
        }

        /// <summary>
        ///     method to generate the content of the precipitation chart
        /// </summary>
        /// <param name="precipitationChart">
        ///     the chart to modify. The colors and the names of the series will be overwritten.
        /// </param>
        /// <param name="result">result used to supply the data</param>
        public static void FillPrecipitationChart(
            C1Chart precipitationChart, DLLResult result) {
            precipitationChart.CustomPalette = new[] {
                new LinearGradientBrush(Colors.DarkSlateBlue, Colors.SkyBlue, 90),
                new LinearGradientBrush(Colors.Red, Colors.DarkRed, 90)
            };

            precipitationChart.BeginUpdate();
            precipitationChart.Data.Children.Clear();

            var rr = new DataSeries {
                Label  = "Precipitation [mm]".Translate(),
                ValuesSource = ConvertMissingValuesToNull(result.RrMonthly),
                ChartType = ChartType.Bar
            };
            var rd = new DataSeries {
                Label  = "Days with precipitation [d]".Translate(),
                ValuesSource = ConvertMissingValuesToNull(result.RdMonthly),
                ChartType = ChartType.Area,
                AxisY     = "PrecipitationChartYRight"
            };
            precipitationChart.Data.Children.Add(rr);
            precipitationChart.Data.Children.Add(rd);
            precipitationChart.EndUpdate();
        }

        /// <summary>
        ///     method to generate the content of the sunshine chart
        /// </summary>
        /// <param name="sunshineChart">
        ///     the chart to modify. The colors and the names of the series will be overwritten
        /// </param>
        /// <param name="result">result used to supply the data</param>
        public static void FillSunshineChart(
            C1Chart sunshineChart, DLLResult result) {
            sunshineChart.CustomPalette = new[] {
                new LinearGradientBrush(Colors.Red, Colors.DarkRed, 90),
                new LinearGradientBrush(Colors.Yellow, Colors.Gold, 90)
            };

            sunshineChart.BeginUpdate();
            sunshineChart.Data.Children.Clear();

            sunshineChart.View.AxisX.Min = -.5;
            sunshineChart.View.AxisX.Max = 11.5;

            var sd   = ConvertMissingValuesToNull(result.SdMonthly);
            var sda  = ConvertMissingValuesToNull(result.SdaMonthly);
            var diff = sda.Zip(sd, (a, r) => a - r);

            var year = (int)result.Year;

            var sdaDays = diff.Select(
                (value, month) =>
                    value / DateTime.DaysInMonth(year, month + 1));
            var sdDays = sd.Select(
                (value, month) =>
                    value / DateTime.DaysInMonth(year, month + 1));

            var sd1  = new DataSeries {
                Label  = "Sunshine duration [h]".Translate(),
                ValuesSource = sdDays
            };
            var sda1 = new DataSeries {
                Label  = "Astronomical sunshine duration [h]".Translate(),
                ValuesSource = sdaDays
            };

            sunshineChart.Data.Children.Add(sd1);
            sunshineChart.Data.Children.Add(sda1);
            sunshineChart.EndUpdate();
        }

        /// <summary>
        ///     method to generate the content of the daily global radiation chart
        /// </summary>
        /// <param name="dailyGlobalRadiationChart">
        ///     the chart to modify. The colors and the names of the series will be overwritten.
        /// </param>
        /// <param name="result">result used to supply the data</param>
        public static void FillDailyGlobalRadiationChart(
            C1Chart dailyGlobalRadiationChart, DLLResult result) {
            var valuesArray = new float[result.GhDaily.Length - 1];

            for (var i = 0; i < result.GhDaily.Length - 1; i++) {
                valuesArray[i] = Helpers.Climatology.Radiation.ConvertWtoKWhperD(
                    result.GhDaily[i]);
            }
            dailyGlobalRadiationChart.CustomPalette = new[] {
                new LinearGradientBrush(Colors.Olive, Colors.DarkOliveGreen, 90)
            };
            dailyGlobalRadiationChart.BeginUpdate();
            dailyGlobalRadiationChart.Data.Children.Clear();

            dailyGlobalRadiationChart.View.AxisX.IsTime     = true;
            dailyGlobalRadiationChart.View.AxisX.AnnoFormat = "MMM";
            dailyGlobalRadiationChart.View.AxisX.MajorUnit  = 31;
            dailyGlobalRadiationChart.View.AxisX.Min        = 1;
            var radiationD = new DataSeries {
                Label  = "Global radiation [kWh/m² d]".Translate(),
                ValuesSource = valuesArray
            };

            dailyGlobalRadiationChart.Data.Children.Add(radiationD);
            dailyGlobalRadiationChart.EndUpdate();
        }

        /// <summary>
        ///     method to generate the content of the daily temperature chart
        /// </summary>
        /// <param name="dailyTemperatureChart">
        ///     the chart to modify. The colors and the names of the series will be overwritten.
        /// </param>
        /// <param name="result">result used to supply the data</param>
        public static void FillDailyTemperatureChart(
            C1Chart dailyTemperatureChart, DLLResult result) {
            dailyTemperatureChart.CustomPalette = new[] {
                new LinearGradientBrush(Colors.LightGreen, Colors.Olive, 90),
                new LinearGradientBrush(Colors.Olive, Colors.DarkOliveGreen, 90)
            };

            dailyTemperatureChart.BeginUpdate();
            dailyTemperatureChart.Data.Children.Clear();

            dailyTemperatureChart.View.AxisX.IsTime     = true;
            dailyTemperatureChart.View.AxisX.AnnoFormat = "MMM";
            dailyTemperatureChart.View.AxisX.MajorUnit  = 31;
            dailyTemperatureChart.View.AxisX.Min        = 1;
            var valuesMaxD = ConvertMissingValuesToNull(
                result.TaMaxDaily.Take(result.TaMaxDaily.Length - 1).ToArray());
            var valuesMinD = ConvertMissingValuesToNull(
                result.TaMinDaily.Take(result.TaMinDaily.Length - 1).ToArray());

            var tMaxD = new DataSeries {
                Label  = "Daily temperatures max [°C]".Translate(),
                ValuesSource = valuesMaxD
            };

            var tMinD = new DataSeries {
                Label  = "Daily temperatures min [°C]".Translate(),
                ValuesSource = valuesMinD
            };

            dailyTemperatureChart.Data.Children.Add(tMaxD);

            dailyTemperatureChart.Data.Children.Add(tMinD);


            var count    = valuesMaxD.Length - 1;
            var xValues  = new double[count * 2];
            var yValues = new double?[count * 2];
            for (var i = 0; i < count; ++i) {
                xValues[i]                = i;
                yValues[i]                = valuesMaxD[i];
                xValues[(2 * count) - i - 1] = i;
                yValues[(2 * count) - i - 1] = valuesMinD[i];
            }

            // Between     min and max
            dailyTemperatureChart.Data.Children.Insert(
                0,
                new XYDataSeries {
                    XValuesSource     = xValues,
                    ValuesSource      = yValues,
                    ChartType         = ChartType.AreaXY,
                    ConnectionFill    = new SolidColorBrush(Color.FromArgb(64, 144, 238, 144)),
                    Display           = SeriesDisplay.HideLegend
                });

            dailyTemperatureChart.EndUpdate();
        }

        /// <summary>
        ///     utility method to replace stationNone values with null in an float Array
        /// </summary>
        /// <returns>an array where stationNone is replaced with null</returns>
        private static float?[] ConvertMissingValuesToNull(float[] myArray) {
            var convertedArray = new float?[myArray.Length];
            for (var i = 0; i < myArray.Length; i++) {
                convertedArray[i] = myArray[i].AsNullable();
            }
            return convertedArray;
        }
    }
}
