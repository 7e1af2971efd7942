// Stand-in for DevExpress.Xpf.Charts (not served): a plain chart control that keeps its diagram, series and
// points, draws them as simple bars (asking CustomDrawSeriesPoint for each label) and exports itself as an image.
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media;
using System.Windows.Media.Imaging;
using DevExpress.XtraPrinting;

namespace DevExpress.Xpf.Charts
{
    /// <summary>
    /// Imitates the DevExpress WPF chart by keeping its diagram, series and points and drawing
    /// every visible series as plain bars, pie series included. Each point's colour comes from a
    /// CustomPalette, or is SteelBlue if there is none, and a CustomDrawSeriesPoint handler may
    /// then change that colour and the label text. Titles, Legend and ToolTipController are only
    /// stored, not drawn.
    /// </summary>
    public delegate void CustomDrawSeriesPointEventHandler(object sender, CustomDrawSeriesPointEventArgs e);

    public class ChartControl : Control
    {
        public ObservableCollection<object> Titles { get; } = new ObservableCollection<object>();

        private Diagram diagram;

        public Diagram Diagram
        {
            get => diagram;
            set { diagram = value; if (value != null) value.Chart = this; }
        }

        public Legend Legend { get; set; } = new Legend();

        public ChartToolTipController ToolTipController { get; set; } = new ChartToolTipController();

        /// <summary>
        /// This only redraws the chart, whereas DevExpress plays the series animation.
        /// </summary>
        public void Animate() { InvalidateVisual(); }

        public Palette Palette { get; set; }

        public event CustomDrawSeriesPointEventHandler CustomDrawSeriesPoint;

        protected override void OnRender(DrawingContext dc)
        {
            base.OnRender(dc);
            if (Diagram == null || ActualWidth <= 0 || ActualHeight <= 0)
                return;
            var series = Diagram.Series.Where(s => s.Visible).ToList();
            var points = series.SelectMany(s => s.Points).ToList();
            if (points.Count == 0)
                return;
            double max = Math.Max(points.Max(p => p.Value), 1e-9);
            int nbArguments = series.Max(s => s.Points.Count);
            double slot = ActualWidth / nbArguments;
            double barWidth = slot / (series.Count + 1);
            var colors = (Palette as CustomPalette)?.Colors ?? new List<Color>();
            for (int s = 0; s < series.Count; s++)
            {
                for (int i = 0; i < series[s].Points.Count; i++)
                {
                    SeriesPoint point = series[s].Points[i];
                    var args = new CustomDrawSeriesPointEventArgs(series[s], point,
                        point.Value.ToString(series[s].ToolTipPointPattern == null ? "N0" : "N2", CultureInfo.CurrentCulture));
                    int colorIndex = series[s] is XYSeries xy && xy.ColorEach ? i : s;
                    args.DrawOptions.Color = colors.Count > 0 ? colors[colorIndex % colors.Count] : Colors.SteelBlue;
                    CustomDrawSeriesPoint?.Invoke(this, args);
                    Brush brush = new SolidColorBrush(args.DrawOptions.Color);
                    double height = point.Value / max * (ActualHeight - 20);
                    var rect = new Rect(i * slot + (s + 0.5) * barWidth, ActualHeight - height, barWidth, height);
                    dc.DrawRectangle(brush, null, rect);
                    if (series[s].LabelsVisibility && !string.IsNullOrEmpty(args.LabelText))
                    {
                        var text = new FormattedText(args.LabelText, CultureInfo.CurrentCulture, FlowDirection.LeftToRight,
                            new Typeface(FontFamily, FontStyle, FontWeight, FontStretch), series[s].FontSize, Brushes.Black, 1.0);
                        dc.DrawText(text, new Point(rect.Left, Math.Max(0, rect.Top - text.Height)));
                    }
                }
            }
        }

        /// <summary>
        /// Only JPEG and BMP are honoured; any other format, GIF or TIFF included, is written as
        /// PNG, whereas DevExpress writes the format asked for.
        /// </summary>
        public void ExportToImage(string filePath, ImageExportOptions options)
        {
            var bitmap = new RenderTargetBitmap(Math.Max(1, (int)ActualWidth), Math.Max(1, (int)ActualHeight), 96, 96, PixelFormats.Pbgra32);
            bitmap.Render(this);
            BitmapEncoder encoder;
            if (options.Format.Equals(System.Drawing.Imaging.ImageFormat.Jpeg))
                encoder = new JpegBitmapEncoder();
            else if (options.Format.Equals(System.Drawing.Imaging.ImageFormat.Bmp))
                encoder = new BmpBitmapEncoder();
            else
                encoder = new PngBitmapEncoder();
            encoder.Frames.Add(BitmapFrame.Create(bitmap));
            using (var stream = File.Create(filePath))
                encoder.Save(stream);
        }
    }

    public class Title : ContentControl { }

    public abstract class Palette
    {
    }

    public class CustomPalette : Palette
    {
        public List<Color> Colors { get; } = new List<Color>();
    }

    public abstract class Diagram : FrameworkElement
    {
        public ObservableCollection<Series> Series { get; } = new ObservableCollection<Series>();

        internal ChartControl Chart { get; set; }

        internal double MaxValueShown() =>
            Series.Where(s => s.Visible).SelectMany(s => s.Points).Select(p => p.Value).DefaultIfEmpty(0).Max();
    }

    public class XYDiagram2D : Diagram
    {
        private AxisX2D axisX;
        private AxisY2D axisY;

        public XYDiagram2D()
        {
            AxisX = new AxisX2D();
            AxisY = new AxisY2D();
        }

        public AxisX2D AxisX { get => axisX; set { axisX = value; if (value != null) value.Diagram = this; } }
        public AxisY2D AxisY { get => axisY; set { axisY = value; if (value != null) value.Diagram = this; } }
        public ObservableCollection<SecondaryAxisX2D> SecondaryAxesX { get; } = new ObservableCollection<SecondaryAxisX2D>();
        public AxisY2D ActualAxisY => AxisY;

        // Where OnRender puts the top of the first series' bar for this argument and value.
        public ControlCoordinates DiagramToPoint(string argument, double value, AxisX2D axisX, AxisY2D axisY)
        {
            var series = Series.Where(s => s.Visible).ToList();
            double width = Chart?.ActualWidth ?? 0, height = Chart?.ActualHeight ?? 0;
            int nbArguments = series.Count == 0 ? 1 : Math.Max(1, series.Max(s => s.Points.Count));
            int index = series.Count == 0 ? 0 : Math.Max(0, series[0].Points.ToList().FindIndex(p => p.Argument == argument));
            double slot = width / nbArguments;
            double barWidth = slot / (Math.Max(1, series.Count) + 1);
            double max = Math.Max(MaxValueShown(), 1e-9);
            return new ControlCoordinates(new Point(index * slot + barWidth, height - value / max * (height - 20)));
        }
    }

    public class Range
    {
        public object MinValue { get; set; }
        public object MaxValue { get; set; }
    }

    public class AxisTitle : ContentControl { }

    public class AxisLabel : Control
    {
        public string TextPattern { get; set; }
    }

    public abstract class Axis2D
    {
        public Range WholeRange { get; set; }
        public AxisTitle Title { get; set; }
        public AxisLabel Label { get; set; }

        internal XYDiagram2D Diagram { get; set; }

        /// <summary>
        /// This range always runs from 0 to the largest visible point value, so unlike DevExpress,
        /// a WholeRange set on the axis does not change it.
        /// </summary>
        public ActualRange ActualWholeRange => new ActualRange(0, Diagram == null ? 0 : Diagram.MaxValueShown());
    }

    public class AxisX2D : Axis2D { }

    public class AxisY2D : Axis2D
    {
        public ObservableCollection<ConstantLine> ConstantLinesInFront { get; } = new ObservableCollection<ConstantLine>();
    }

    public class SeriesPointCollection : ObservableCollection<SeriesPoint>
    {
        public void AddRange(IEnumerable<SeriesPoint> points)
        {
            foreach (var point in points)
                Add(point);
        }
    }

    public class SeriesPoint
    {
        public SeriesPoint(string argument, double value)
        {
            Argument = argument;
            Value = value;
        }

        public string Argument { get; set; }
        public double Value { get; set; }
    }

    public abstract class Series : Control
    {
        public SeriesPointCollection Points { get; } = new SeriesPointCollection();
        public bool LabelsVisibility { get; set; }
        public bool ToolTipEnabled { get; set; }
        public string ToolTipPointPattern { get; set; }
        public bool ShowInLegend { get; set; }
        public bool Visible { get; set; } = true;
        public string DisplayName { get; set; }
    }

    public abstract class XYSeries : Series
    {
        public bool ColorEach { get; set; }
    }

    public class BarSeries2D : XYSeries
    {
        public double BarWidth { get; set; } = 0.6;
        public Bar2DModel Model { get; set; }
    }

    public class BarStackedSeries2D : BarSeries2D { }

    public class CustomDrawSeriesPointEventArgs : EventArgs
    {
        public CustomDrawSeriesPointEventArgs(Series series, SeriesPoint seriesPoint, string labelText)
        {
            Series = series;
            SeriesPoint = seriesPoint;
            LabelText = labelText;
        }

        public Series Series { get; }
        public SeriesPoint SeriesPoint { get; }
        public string LabelText { get; set; }
        public DrawOptions DrawOptions { get; } = new DrawOptions();
    }
}
