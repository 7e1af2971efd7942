// Stand-in for DevExpress XtraCharts (WinForms): a plain chart control that keeps its diagram, series,
// points and annotations, draws the series as lines and exports itself as an image.
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;

namespace DevExpress.Utils
{
    public enum DefaultBoolean { True, False, Default }
}

namespace DevExpress.XtraCharts
{
    using DevExpress.Utils;

    public enum RectangleGradientMode { TopToBottom, BottomToTop, LeftToRight, RightToLeft }
    public enum FillMode { Empty, Solid, Gradient, Hatch }
    public enum DashStyle { Empty, Solid, Dash, Dot, DashDot, DashDotDot }
    public enum ConstantLineTitleAlignment { Near, Far, Center }
    public enum TopNMode { Count, ThresholdValue, ThresholdPercent }
    public enum ShapeKind { Rectangle, RoundedRectangle, Ellipse }
    public enum ScaleMode { Automatic, Manual }
    public enum PaneSizeMode { UseWeight, UseSizeInPixels }
    public enum PaletteScaleMode { Repeat, Extrapolate }
    public enum MarkerKind { Square, Diamond, Triangle, Circle, Star, Cross }
    public enum LegendAlignmentHorizontal { LeftOutside, Left, Center, Right, RightOutside }
    public enum LegendAlignmentVertical { TopOutside, Top, Center, Bottom, BottomOutside }
    public enum AxisAlignment { Near, Far, Zero }

    public enum AnnotationConnectorStyle { None, Line, Arrow, Tail }

    public class ChartElement : ISupportInitialize
    {
        public void BeginInit() { }
        public void EndInit() { }
    }

    public class ChartElementNamed : ChartElement
    {
        public string Name { get; set; }
    }

    public class ShadowOptions
    {
        public Color Color { get; set; }
        public int Size { get; set; }
        public bool Visible { get; set; }
    }

    public class BorderOptions
    {
        public Color Color { get; set; }
        public int Thickness { get; set; }
        public DefaultBoolean Visibility { get; set; }
    }

    public class TextElement
    {
        public Font Font { get; set; }
        public string Text { get; set; }
        public Color TextColor { get; set; }
        public bool Visible { get; set; }
        public bool Antialiasing { get; set; }
        public DefaultBoolean EnableAntialiasing { get; set; }
        public ConstantLineTitleAlignment Alignment { get; set; }
    }

    public class LineStyle
    {
        public DashStyle DashStyle { get; set; }
        public int Thickness { get; set; }
    }

    public class FillOptionsBase { }

    public class RectangleGradientFillOptions : FillOptionsBase, ISupportInitialize
    {
        public Color Color2 { get; set; }
        public RectangleGradientMode GradientMode { get; set; }
        public void BeginInit() { }
        public void EndInit() { }
    }

    public class FillStyle
    {
        public FillMode FillMode { get; set; }
        public FillOptionsBase Options { get; set; } = new RectangleGradientFillOptions();
    }

    public class ChartCollection<T> : IEnumerable<T>
    {
        protected readonly List<T> Items = new List<T>();
        public T this[int index] => Items[index];
        public int Count => Items.Count;
        public void Add(T item) => Items.Add(item);
        public void AddRange(T[] items) => Items.AddRange(items);
        public void Clear() => Items.Clear();
        public IEnumerator<T> GetEnumerator() => Items.GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => Items.GetEnumerator();
    }

    public class Range
    {
        public bool AlwaysShowZeroLevel { get; set; }
        public bool AutoSideMargins { get; set; }
        public bool Auto { get; set; } = true;
        /// <summary>
        /// These two strings are stored apart from MinValue and MaxValue and never feed them. In
        /// DevExpress they are the serialized form of those values.
        /// </summary>
        public string MinValueSerializable { get; set; }
        public string MaxValueSerializable { get; set; }
        public object MinValue { get; private set; }
        public object MaxValue { get; private set; }
        public void SetMinMaxValues(object min, object max) { MinValue = min; MaxValue = max; Auto = false; }
    }

    public class ScaleOptions { public ScaleMode ScaleMode { get; set; } }

    public class ConstantLine : ChartElementNamed
    {
        /// <summary>
        /// AxisValueSerializable and AxisValue are independent here, while in DevExpress the first
        /// is the serialized form of the second.
        /// </summary>
        public string AxisValueSerializable { get; set; }
        public object AxisValue { get; set; }
        public Color Color { get; set; }
        public string LegendText { get; set; }
        public LineStyle LineStyle { get; } = new LineStyle();
        public bool ShowBehind { get; set; }
        public TextElement Title { get; } = new TextElement();
        public bool Visible { get; set; } = true;
    }

    public class StripLimit
    {
        public bool Enabled { get; set; } = true;
        public string AxisValueSerializable { get; set; }
        public object AxisValue { get => axisValue ?? AxisValueSerializable; set => axisValue = value; }
        private object axisValue;
    }

    public class Strip : ChartElementNamed
    {
        public string AxisLabelText { get; set; }
        public Color Color { get; set; }
        public FillStyle FillStyle { get; } = new FillStyle();
        public string LegendText { get; set; }
        public StripLimit MaxLimit { get; } = new StripLimit();
        public StripLimit MinLimit { get; } = new StripLimit();
        public bool Visible { get; set; } = true;
    }

    public class Axis : ChartElementNamed
    {
        public Color Color { get; set; }
        public ChartCollection<ConstantLine> ConstantLines { get; } = new ChartCollection<ConstantLine>();
        public ChartCollection<Strip> Strips { get; } = new ChartCollection<Strip>();
        public bool Interlaced { get; set; }
        public TextElement Label { get; } = new TextElement();
        public TextElement Title { get; } = new TextElement();
        public Range WholeRange { get; } = new Range();
        public Range VisualRange { get; } = new Range();
        public int Thickness { get; set; }
        public string VisibleInPanesSerializable { get; set; }
        public bool Visible { get; set; } = true;
        public AxisAlignment Alignment { get; set; }
        public int AxisID { get; set; }
        public ScaleOptions DateTimeScaleOptions { get; } = new ScaleOptions();
        public bool Reverse { get; set; }
    }

    public class AxisX : Axis { }
    public class AxisY : Axis { }
    public class SecondaryAxisX : Axis { }

    public class XYDiagramPane
    {
        public Color BackColor { get; set; }
        public bool BorderVisible { get; set; }
        public ShadowOptions Shadow { get; } = new ShadowOptions();
        public int SizeInPixels { get; set; }
        public PaneSizeMode SizeMode { get; set; }
    }

    public class Diagram : ChartElement { }

    public class XYDiagram : Diagram
    {
        public AxisX AxisX { get; } = new AxisX();
        public AxisY AxisY { get; } = new AxisY();
        public XYDiagramPane DefaultPane { get; } = new XYDiagramPane();
        public ChartCollection<SecondaryAxisX> SecondaryAxesX { get; } = new ChartCollection<SecondaryAxisX>();
    }

    /// <summary>A point: its argument and its values.</summary>
    public class SeriesPoint : ChartElement
    {
        public SeriesPoint(object argument, params double[] values) { Argument = Convert.ToString(argument); Values = values; }
        public SeriesPoint(object argument, object[] values) : this(argument, values.Select(Convert.ToDouble).ToArray()) { }
        public string Argument { get; set; }
        public double[] Values { get; set; }
    }

    public class SeriesPointCollection : ChartCollection<SeriesPoint> { }

    public class SeriesLabelBase : ChartElement
    {
        public DefaultBoolean LineVisibility { get; set; }
        public string TextPattern { get; set; }
    }

    public class PointSeriesLabel : SeriesLabelBase { }

    public class MarkerOptions
    {
        public Color BorderColor { get; set; }
        public Color Color { get; set; }
        public MarkerKind Kind { get; set; }
        public int Size { get; set; }
        public int StarPointCount { get; set; }
    }

    public class SeriesViewBase : ChartElement { }

    public class SplineSeriesView : SeriesViewBase
    {
        public MarkerOptions LineMarkerOptions { get; } = new MarkerOptions();
        public LineStyle LineStyle { get; } = new LineStyle();
        public int LineTensionPercent { get; set; }
        public DefaultBoolean MarkerVisibility { get; set; }
    }

    public class TopNOptions { public TopNMode Mode { get; set; } }

    public class SeriesBase : ChartElementNamed
    {
        public SeriesLabelBase Label { get; set; } = new PointSeriesLabel();
        public SeriesViewBase View { get; set; } = new SplineSeriesView();
    }

    public class Series : SeriesBase
    {
        public DefaultBoolean LabelsVisibility { get; set; }
        public string LegendTextPattern { get; set; }
        public string LegendText { get; set; }
        public string CrosshairLabelPattern { get; set; }
        public SeriesPointCollection Points { get; } = new SeriesPointCollection();
        public bool SynchronizePointOptions { get; set; }
        public TopNOptions TopNOptions { get; } = new TopNOptions();
    }

    public class AnnotationAnchorPoint : ChartElement { }

    public class ChartAnchorPoint : AnnotationAnchorPoint
    {
        public int X { get; set; }
        public int Y { get; set; }
    }

    public class SeriesPointAnchorPoint : AnnotationAnchorPoint
    {
        public SeriesPointAnchorPoint(SeriesPoint point) { SeriesPoint = point; }
        public SeriesPoint SeriesPoint { get; }
    }

    public class AnnotationShapePosition : ChartElement { }

    public class RelativePosition : AnnotationShapePosition
    {
        public RelativePosition() { }
        public RelativePosition(double angle, double connectorLength) { Angle = angle; ConnectorLength = connectorLength; }
        public double Angle { get; set; }
        public double ConnectorLength { get; set; }
    }

    public class PaddingOptions { public int All { get; set; } }

    public class Annotation : ChartElementNamed
    {
        public AnnotationAnchorPoint AnchorPoint { get; set; }
        public AnnotationShapePosition ShapePosition { get; set; }
        public BorderOptions Border { get; } = new BorderOptions();
        public ShadowOptions Shadow { get; } = new ShadowOptions();
        public DefaultBoolean EnableAntialiasing { get; set; }
        public FillStyle FillStyle { get; } = new FillStyle();
        public PaddingOptions Padding { get; } = new PaddingOptions();
        public bool AutoSize { get; set; }
        public bool RuntimeAnchoring { get; set; }
        public bool RuntimeMoving { get; set; }
        public bool RuntimeResizing { get; set; }
        public bool RuntimeRotation { get; set; }
        public bool LabelMode { get; set; }
        public int ShapeFillet { get; set; }
        public ShapeKind ShapeKind { get; set; }
        public AnnotationConnectorStyle ConnectorStyle { get; set; }
    }

    public class TextAnnotation : Annotation
    {
        public TextAnnotation() { }
        public TextAnnotation(string name) { Name = name; }
        public string Text { get; set; }
        public Color TextColor { get; set; }
        public Font Font { get; set; }
        public StringAlignment TextAlignment { get; set; }
    }

    public class AnnotationRepository : ChartCollection<Annotation>
    {
        public ChartElementNamed GetElementByName(string name) => Items.FirstOrDefault(a => a.Name == name);
    }

    public class PaletteEntry
    {
        public PaletteEntry(Color color, Color color2) { Color = color; Color2 = color2; }
        public Color Color { get; }
        public Color Color2 { get; }
    }

    public class Palette
    {
        public Palette(string name, PaletteScaleMode scaleMode, PaletteEntry[] entries) { Name = name; ScaleMode = scaleMode; Entries = entries; }
        public string Name { get; }
        public PaletteScaleMode ScaleMode { get; }
        public PaletteEntry[] Entries { get; }
    }

    public class PaletteRepository : Dictionary<string, Palette> { }

    public class Legend
    {
        public LegendAlignmentHorizontal AlignmentHorizontal { get; set; }
        public LegendAlignmentVertical AlignmentVertical { get; set; }
        public bool Antialiasing { get; set; }
        public Color BackColor { get; set; }
        public BorderOptions Border { get; } = new BorderOptions();
        public Font Font { get; set; }
        public ShadowOptions Shadow { get; } = new ShadowOptions();
        public Color TextColor { get; set; }
    }

    public class DrawOptions { }

    public class LineDrawOptions : DrawOptions
    {
        public bool MarkerVisible { get; set; }
        public MarkerOptions Marker { get; } = new MarkerOptions();
    }

    public class CustomDrawSeriesPointEventArgs : EventArgs
    {
        public CustomDrawSeriesPointEventArgs(Series series, SeriesPoint point, DrawOptions options) { Series = series; SeriesPoint = point; SeriesDrawOptions = options; }
        public Series Series { get; }
        public SeriesPoint SeriesPoint { get; }
        public DrawOptions SeriesDrawOptions { get; }
    }

    public delegate void CustomDrawSeriesPointEventHandler(object sender, CustomDrawSeriesPointEventArgs e);

    public class SeriesCollection : ChartCollection<Series>
    {
        public Series this[string name] => Items.FirstOrDefault(s => s.Name == name);
    }

    /// <summary>The chart: keeps its diagram, series, annotations and palettes, and draws each series as a line.</summary>
    public class ChartControl : Control, ISupportInitialize
    {
        public ChartControl() { DoubleBuffered = true; }
        /// <summary>
        /// The diagram starts as an XYDiagram here. In DevExpress it stays null until a series
        /// whose view needs a diagram is added.
        /// </summary>
        public Diagram Diagram { get; set; } = new XYDiagram();
        public Legend Legend { get; } = new Legend();
        public BorderOptions BorderOptions { get; } = new BorderOptions();
        public AnnotationRepository AnnotationRepository { get; } = new AnnotationRepository();
        public PaletteRepository PaletteRepository { get; } = new PaletteRepository();
        public string PaletteName { get; set; }
        public SeriesCollection Series { get; } = new SeriesCollection();
        public Series[] SeriesSerializable
        {
            get => Series.ToArray();
            set { Series.Clear(); Series.AddRange(value); }
        }
        public SeriesBase SeriesTemplate { get; } = new SeriesBase();
        public event CustomDrawSeriesPointEventHandler CustomDrawSeriesPoint;

        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);
            // DevExpress draws each series by its view, with axes, strips, constant lines, legend,
            // annotations and palette colours. This paints only one steel-blue polyline per
            // series, scaled to the lowest and highest argument and first value across all series
            // together. With Width 220 and arguments 0 to 10, argument 5 lands at (5 - 0) / 10 *
            // 200 + 10 = 110 pixels. With Height 120 and values 0 to 100, value 25 lands at 120 -
            // 10 - 25 / 100 * 100 = 85.
            var points = Series.SelectMany(s => s.Points).Where(p => p.Values.Length > 0).ToList();
            if (points.Count == 0 || Width < 2 || Height < 2) return;
            double minX = points.Min(p => ToX(p)), maxX = points.Max(p => ToX(p));
            double minY = points.Min(p => p.Values[0]), maxY = points.Max(p => p.Values[0]);
            Func<SeriesPoint, PointF> map = p => new PointF(
                (float)((ToX(p) - minX) / Math.Max(maxX - minX, 1e-9) * (Width - 20) + 10),
                (float)(Height - 10 - (p.Values[0] - minY) / Math.Max(maxY - minY, 1e-9) * (Height - 20)));
            foreach (var s in Series)
            {
                var line = s.Points.Select(map).ToArray();
                if (line.Length > 1) e.Graphics.DrawLines(Pens.SteelBlue, line);
                foreach (var p in s.Points)
                {
                    // Each point gets fresh options with the marker hidden and no colour set. A
                    // marker is drawn only when a CustomDrawSeriesPoint handler sets
                    // MarkerVisible, and it is orange unless the handler sets a colour. DevExpress
                    // fills these options from the series view first.
                    var options = new LineDrawOptions();
                    CustomDrawSeriesPoint?.Invoke(this, new CustomDrawSeriesPointEventArgs(s, p, options));
                    if (!options.MarkerVisible) continue;
                    var at = map(p);
                    using (var brush = new SolidBrush(options.Marker.Color.IsEmpty ? Color.Orange : options.Marker.Color))
                        e.Graphics.FillEllipse(brush, at.X - 5, at.Y - 5, 10, 10);
                }
            }
        }

        /// <summary>
        /// An argument that does not parse as a number under the current culture sits at 0 here.
        /// DevExpress places text arguments in order on a qualitative scale.
        /// </summary>
        private static double ToX(SeriesPoint p) => double.TryParse(p.Argument, out var x) ? x : 0;

        public void ExportToImage(string filePath, System.Drawing.Imaging.ImageFormat format)
        {
            using (var bmp = new Bitmap(Math.Max(Width, 1), Math.Max(Height, 1)))
            {
                DrawToBitmap(bmp, new Rectangle(0, 0, bmp.Width, bmp.Height));
                bmp.Save(filePath, format);
            }
        }

        /// <summary>
        /// These do nothing here, whereas the DevExpress chart holds back updates between BeginInit
        /// and EndInit.
        /// </summary>
        public void BeginInit() { }
        public void EndInit() { }
    }
}
