// Stand-in for the ComponentOne chart (namespace C1.WPF.C1Chart): a chart control that draws
// its data series (line by default; columns, areas, filled XY areas and high-low-open-close
// bars) over an X axis and one or more Y axes, and a legend that lists the chart's series.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Globalization;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media;

namespace C1.WPF.C1Chart
{
    public enum ChartType
    {
        Line,
        Bar,
        Area,
        AreaXY,
        HighLowOpenClose
    }

    public enum SeriesDisplay
    {
        ShowNaNGap,
        HideLegend
    }

    public enum AxisType
    {
        X,
        Y
    }

    public enum AxisPosition
    {
        Near,
        Far,
        Left = Near,
        Bottom = Near,
        Right = Far,
        Top = Far
    }

    public class Axis : FrameworkContentElement
    {
        public object Title { get; set; }
        public AxisType AxisType { get; set; } = AxisType.Y;
        public AxisPosition Position { get; set; }

        /// <summary>Lower end; NaN takes it from the data.</summary>
        public double Min { get; set; } = double.NaN;

        /// <summary>Upper end; NaN takes it from the data.</summary>
        public double Max { get; set; } = double.NaN;

        /// <summary>Values are day numbers of a year (1 = 1 January), labelled with AnnoFormat.</summary>
        public bool IsTime { get; set; }
        public string AnnoFormat { get; set; }

        /// <summary>Distance between labels; NaN chooses one.</summary>
        public double MajorUnit { get; set; } = double.NaN;

        internal string TitleText
        {
            get
            {
                var block = Title as TextBlock;
                return block != null ? block.Text : Title as string;
            }
        }

        internal string Label(double value)
        {
            if (IsTime)
            {
                // Value 1 here is the first day of a fixed year; the library reads time axis
                // values as OLE Automation dates, counted from its own origin, so the same number
                // would label a different day there.
                return new DateTime(2001, 1, 1).AddDays(value - 1).ToString(AnnoFormat ?? "d", CultureInfo.CurrentCulture);
            }
            return value.ToString(AnnoFormat ?? "G4", CultureInfo.CurrentCulture);
        }
    }

    public class ChartView
    {
        public Axis AxisX { get; set; } = new Axis { AxisType = AxisType.X };
        public Axis AxisY { get; set; } = new Axis();

        /// <summary>Further axes; a series names its Y axis through DataSeries.AxisY.</summary>
        public Collection<Axis> Axes { get; } = new Collection<Axis>();
    }

    public class ChartData
    {
        public ObservableCollection<DataSeries> Children { get; } = new ObservableCollection<DataSeries>();
    }

    public class DataSeries
    {
        public string Label { get; set; }
        public IEnumerable ValuesSource { get; set; }
        public ChartType? ChartType { get; set; }

        /// <summary>Name of the Y axis in ChartView.Axes; none for the main Y axis.</summary>
        public string AxisY { get; set; }
        public Brush ConnectionFill { get; set; }
        public SeriesDisplay Display { get; set; }
        public Brush SymbolStroke { get; set; }
        public double SymbolStrokeThickness { get; set; } = 1;

        internal static double[] Numbers(IEnumerable values)
        {
            if (values == null)
            {
                return new double[0];
            }
            return values.Cast<object>().Select(v => v == null ? double.NaN : Convert.ToDouble(v, CultureInfo.InvariantCulture)).ToArray();
        }

        internal virtual double[] XValues()
        {
            return Enumerable.Range(0, Numbers(ValuesSource).Length).Select(i => (double)i).ToArray();
        }

        /// <summary>All Y values that the series draws, for the axis range.</summary>
        internal virtual IEnumerable<double> AllValues()
        {
            return Numbers(ValuesSource);
        }
    }

    public class XYDataSeries : DataSeries
    {
        public IEnumerable XValuesSource { get; set; }

        internal override double[] XValues()
        {
            return XValuesSource == null ? base.XValues() : Numbers(XValuesSource);
        }
    }

    public class HighLowOpenCloseSeries : XYDataSeries
    {
        public IEnumerable LowValuesSource { get; set; }
        public IEnumerable HighValuesSource { get; set; }
        public IEnumerable OpenValuesSource { get; set; }
        public IEnumerable CloseValuesSource { get; set; }

        internal override double[] XValues()
        {
            return XValuesSource == null ? Enumerable.Range(0, Numbers(LowValuesSource).Length).Select(i => (double)i).ToArray() : Numbers(XValuesSource);
        }

        internal override IEnumerable<double> AllValues()
        {
            return Numbers(LowValuesSource).Concat(Numbers(HighValuesSource)).Concat(Numbers(OpenValuesSource)).Concat(Numbers(CloseValuesSource));
        }
    }

    public class C1Chart : Control
    {
        static readonly Brush[] DefaultPalette = { Brushes.SteelBlue, Brushes.DarkOrange, Brushes.ForestGreen, Brushes.Firebrick, Brushes.MediumPurple, Brushes.SaddleBrown };

        int _updating;

        public C1Chart()
        {
            Data.Children.CollectionChanged += (s, e) => Changed();
            Focusable = false;
        }

        public ChartData Data { get; } = new ChartData();
        public ChartView View { get; set; } = new ChartView();
        public IEnumerable<Brush> CustomPalette { get; set; }

        internal event EventHandler SeriesChanged;

        public void BeginUpdate()
        {
            _updating++;
        }

        public void EndUpdate()
        {
            _updating = Math.Max(0, _updating - 1);
            Changed();
        }

        void Changed()
        {
            if (_updating > 0)
            {
                return;
            }
            InvalidateVisual();
            SeriesChanged?.Invoke(this, EventArgs.Empty);
        }

        internal Brush SeriesBrush(int index)
        {
            var palette = (CustomPalette ?? DefaultPalette).ToArray();
            return palette.Length == 0 ? DefaultPalette[0] : palette[index % palette.Length];
        }

        Axis AxisOf(DataSeries series)
        {
            return View.Axes.FirstOrDefault(a => a.AxisType == AxisType.Y && a.Name == series.AxisY && !string.IsNullOrEmpty(series.AxisY)) ?? View.AxisY;
        }

        static void Range(Axis axis, IEnumerable<double> values, bool fromZero, out double min, out double max)
        {
            var finite = values.Where(v => !double.IsNaN(v) && !double.IsInfinity(v)).ToList();
            min = double.IsNaN(axis.Min) ? (finite.Count > 0 ? finite.Min() : 0) : axis.Min;
            max = double.IsNaN(axis.Max) ? (finite.Count > 0 ? finite.Max() : 1) : axis.Max;
            if (fromZero && double.IsNaN(axis.Min)) min = Math.Min(min, 0);
            if (max <= min) max = min + 1;
        }

        static double Step(double span, double wanted)
        {
            double raw = span / wanted, magnitude = Math.Pow(10, Math.Floor(Math.Log10(raw)));
            double[] nice = { 1, 2, 5, 10 };
            return nice.Select(n => n * magnitude).First(s => s >= raw);
        }

        protected override void OnRender(DrawingContext dc)
        {
            dc.DrawRectangle(Background ?? Brushes.White, null, new Rect(RenderSize));
            if (_updating > 0 || ActualWidth < 60 || ActualHeight < 40) return;

            var series = Data.Children.ToList();
            // Position is never read in this stub: every Y axis other than View.AxisY is drawn at
            // the right edge, whereas the library places an axis by its Position.
            var rightAxes = series.Select(AxisOf).Where(a => a != View.AxisY).Distinct().ToList();
            var plot = new Rect(55, 12, Math.Max(1, ActualWidth - 65 - (rightAxes.Count > 0 ? 45 : 0)), Math.Max(1, ActualHeight - 40));
            bool hasColumns = series.Any(s => s.ChartType == ChartType.Bar || s is HighLowOpenCloseSeries);

            double xMin, xMax;
            Range(View.AxisX, series.SelectMany(s => s.XValues()), false, out xMin, out xMax);
            if (hasColumns && double.IsNaN(View.AxisX.Min)) { xMin -= 0.5; xMax += 0.5; }

            var yRanges = new Dictionary<Axis, Tuple<double, double>>();
            foreach (var axis in new[] { View.AxisY }.Concat(rightAxes))
            {
                double yMin, yMax;
                var own = series.Where(s => AxisOf(s) == axis).ToList();
                Range(axis, own.SelectMany(s => s.AllValues()), own.Any(s => s.ChartType == ChartType.Bar || s.ChartType == ChartType.Area), out yMin, out yMax);
                yRanges[axis] = Tuple.Create(yMin, yMax);
            }

            Func<double, double> toX = x => plot.Left + (x - xMin) / (xMax - xMin) * plot.Width;
            var axisPen = new Pen(Brushes.Gray, 1);
            dc.DrawRectangle(null, axisPen, plot);
            DrawXAxis(dc, plot, xMin, xMax, toX);
            DrawYAxis(dc, View.AxisY, plot, yRanges[View.AxisY], plot.Left, false);
            foreach (var axis in rightAxes) DrawYAxis(dc, axis, plot, yRanges[axis], plot.Right, true);

            dc.PushClip(new RectangleGeometry(plot));
            int columnSeries = series.Count(s => s.ChartType == ChartType.Bar), column = 0;
            for (int i = 0; i < series.Count; i++)
            {
                var s = series[i];
                var range = yRanges[AxisOf(s)];
                Func<double, double> toY = y => plot.Bottom - (y - range.Item1) / (range.Item2 - range.Item1) * plot.Height;
                DrawSeries(dc, s, SeriesBrush(i), toX, toY, plot, columnSeries, s.ChartType == ChartType.Bar ? column++ : 0, (xMax - xMin) == 0 ? 1 : plot.Width / (xMax - xMin));
            }
            dc.Pop();
        }

        void DrawXAxis(DrawingContext dc, Rect plot, double min, double max, Func<double, double> toX)
        {
            var axis = View.AxisX;
            double step = double.IsNaN(axis.MajorUnit) || axis.MajorUnit <= 0 ? Math.Max(1, Step(max - min, 12)) : axis.MajorUnit;
            double first = axis.IsTime ? min : Math.Ceiling(min / step) * step;
            for (double x = first; x <= max + 1e-9; x += step)
            {
                var text = Text(axis.Label(x));
                dc.DrawText(text, new Point(toX(x) - text.Width / 2, plot.Bottom + 3));
            }
            if (axis.TitleText != null)
            {
                var title = Text(axis.TitleText);
                dc.DrawText(title, new Point(plot.Left + (plot.Width - title.Width) / 2, plot.Bottom + 16));
            }
        }

        void DrawYAxis(DrawingContext dc, Axis axis, Rect plot, Tuple<double, double> range, double at, bool right)
        {
            double step = double.IsNaN(axis.MajorUnit) || axis.MajorUnit <= 0 ? Step(range.Item2 - range.Item1, 6) : axis.MajorUnit;
            var gridPen = new Pen(Brushes.Gainsboro, 1);
            for (double y = Math.Ceiling(range.Item1 / step) * step; y <= range.Item2 + 1e-9; y += step)
            {
                double py = plot.Bottom - (y - range.Item1) / (range.Item2 - range.Item1) * plot.Height;
                if (!right) dc.DrawLine(gridPen, new Point(plot.Left, py), new Point(plot.Right, py));
                var text = Text(axis.Label(y));
                dc.DrawText(text, new Point(right ? at + 4 : at - text.Width - 4, py - text.Height / 2));
            }
            if (axis.TitleText != null)
            {
                var title = Text(axis.TitleText);
                dc.PushTransform(new RotateTransform(-90, right ? at + 40 : at - 40, plot.Top + plot.Height / 2));
                dc.DrawText(title, new Point((right ? at + 40 : at - 40) - title.Width / 2, plot.Top + plot.Height / 2 - title.Height / 2));
                dc.Pop();
            }
        }

        static void DrawSeries(DrawingContext dc, DataSeries s, Brush brush, Func<double, double> toX, Func<double, double> toY, Rect plot, int columns, int column, double unit)
        {
            var xs = s.XValues();
            var hloc = s as HighLowOpenCloseSeries;
            if (hloc != null)
            {
                var pen = new Pen(hloc.SymbolStroke ?? brush, hloc.SymbolStrokeThickness);
                double[] low = DataSeries.Numbers(hloc.LowValuesSource), high = DataSeries.Numbers(hloc.HighValuesSource);
                double[] open = DataSeries.Numbers(hloc.OpenValuesSource), close = DataSeries.Numbers(hloc.CloseValuesSource);
                double tick = unit * 0.2;
                for (int i = 0; i < xs.Length; i++)
                {
                    double x = toX(xs[i]);
                    if (i < low.Length && i < high.Length && !double.IsNaN(low[i]) && !double.IsNaN(high[i]))
                        dc.DrawLine(pen, new Point(x, toY(low[i])), new Point(x, toY(high[i])));
                    if (i < open.Length && !double.IsNaN(open[i]))
                        dc.DrawLine(pen, new Point(x - tick, toY(open[i])), new Point(x, toY(open[i])));
                    if (i < close.Length && !double.IsNaN(close[i]))
                        dc.DrawLine(pen, new Point(x, toY(close[i])), new Point(x + tick, toY(close[i])));
                }
                return;
            }

            var ys = DataSeries.Numbers(s.ValuesSource);
            int n = Math.Min(xs.Length, ys.Length);
            if (s.ChartType == ChartType.Bar)
            {
                double width = unit * 0.8 / Math.Max(1, columns);
                for (int i = 0; i < n; i++)
                {
                    if (double.IsNaN(ys[i])) continue;
                    double left = toX(xs[i]) - unit * 0.4 + column * width, top = Math.Min(toY(ys[i]), toY(0)), bottom = Math.Max(toY(ys[i]), toY(0));
                    dc.DrawRectangle(brush, null, new Rect(left, top, width, Math.Max(0, bottom - top)));
                }
                return;
            }

            // Points with NaN values are dropped and their neighbours are joined by one line,
            // whatever Display says; the library leaves a gap there when Display is ShowNaNGap.
            var points = Enumerable.Range(0, n).Where(i => !double.IsNaN(ys[i])).Select(i => new Point(toX(xs[i]), toY(ys[i]))).ToList();
            if (points.Count < 2) return;
            var geometry = new StreamGeometry();
            using (var g = geometry.Open())
            {
                bool filled = s.ChartType == ChartType.Area || s.ChartType == ChartType.AreaXY;
                bool toBase = s.ChartType == ChartType.Area;
                g.BeginFigure(toBase ? new Point(points[0].X, toY(0)) : points[0], filled, filled);
                g.PolyLineTo(toBase ? points : points.Skip(1).ToList(), true, true);
                if (toBase) g.LineTo(new Point(points[points.Count - 1].X, toY(0)), true, true);
            }
            geometry.Freeze();
            if (s.ChartType == ChartType.AreaXY)
                dc.DrawGeometry(s.ConnectionFill ?? brush, null, geometry);
            else if (s.ChartType == ChartType.Area)
                dc.DrawGeometry(brush, null, geometry);
            else
                dc.DrawGeometry(null, new Pen(brush, 1.5), geometry);
        }

        internal FormattedText Text(string text)
        {
            return new FormattedText(text ?? string.Empty, CultureInfo.CurrentCulture, FlowDirection.LeftToRight,
                new Typeface(FontFamily, FontStyle, FontWeight, FontStretch), 11, Foreground ?? Brushes.Black, 1.0);
        }
    }

    /// <summary>Lists the series of Chart with their colours, except those hidden from the legend.</summary>
    public class C1ChartLegend : Control
    {
        public static readonly DependencyProperty ChartProperty = DependencyProperty.Register(
            "Chart", typeof(C1Chart), typeof(C1ChartLegend), new PropertyMetadata(null, ChartChanged));

        public C1Chart Chart
        {
            get { return (C1Chart)GetValue(ChartProperty); }
            set { SetValue(ChartProperty, value); }
        }

        static void ChartChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            var legend = (C1ChartLegend)d;
            var old = e.OldValue as C1Chart;
            if (old != null) old.SeriesChanged -= legend.ChartSeriesChanged;
            var chart = e.NewValue as C1Chart;
            if (chart != null) chart.SeriesChanged += legend.ChartSeriesChanged;
            legend.ChartSeriesChanged(legend, EventArgs.Empty);
        }

        void ChartSeriesChanged(object sender, EventArgs e)
        {
            InvalidateMeasure();
            InvalidateVisual();
        }

        IEnumerable<Tuple<FormattedText, Brush>> Entries()
        {
            var chart = Chart;
            if (chart == null) yield break;
            var series = chart.Data.Children.ToList();
            for (int i = 0; i < series.Count; i++)
            {
                if (series[i].Display != SeriesDisplay.HideLegend)
                    yield return Tuple.Create(chart.Text(series[i].Label), chart.SeriesBrush(i));
            }
        }

        protected override Size MeasureOverride(Size constraint)
        {
            var entries = Entries().ToList();
            return new Size(entries.Count == 0 ? 0 : entries.Max(t => t.Item1.Width) + 30, entries.Sum(t => t.Item1.Height + 4) + 8);
        }

        protected override void OnRender(DrawingContext dc)
        {
            dc.DrawRectangle(Background ?? Brushes.Transparent, null, new Rect(RenderSize));
            double y = 4;
            foreach (var entry in Entries())
            {
                dc.DrawRectangle(entry.Item2, null, new Rect(4, y + 2, 12, 12));
                dc.DrawText(entry.Item1, new Point(22, y));
                y += entry.Item1.Height + 4;
            }
        }
    }
}
