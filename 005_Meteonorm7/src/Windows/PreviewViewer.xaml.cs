/*
 * Shows one calculated location: the location becomes the window's data context for its bindings,
 * and after InitializeComponent has created the chart controls, GraphGenerator fills six charts
 * from that location's CalculationResult.
 */
using C1.C1Preview;
using Meteonorm7.Models;
using Meteonorm7.Views;

namespace Meteonorm7.Windows
{
    /// <summary>
    /// Interaction logic for PreviewViewer.xaml: the charts of a calculated location and its report
    /// </summary>
    public partial class PreviewViewer
    {
        public C1PrintDocument OriginalDocument { get; set; }

        public PreviewViewer(Location location)
        {
            InitializeComponent();
            DataContext = location;

            var result = location.CalculationResult;
            GraphGenerator.FillRadiationChart(RadiationChart, result);
            GraphGenerator.FillTemperatureChart(TemperatureChart, result);
            GraphGenerator.FillPrecipitationChart(PrecipitationChart, result);
            GraphGenerator.FillSunshineChart(SunshineChart, result);
            GraphGenerator.FillDailyGlobalRadiationChart(DailyGlobalRadiationChart, result);
            GraphGenerator.FillDailyTemperatureChart(DailyTemperatureChart, result);
        }
    }
}
