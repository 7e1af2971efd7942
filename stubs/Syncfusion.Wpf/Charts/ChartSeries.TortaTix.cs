// Stand-in for Syncfusion.UI.Xaml.Charts (not served): the series, axes, legend, adornments and
// annotations TortaTix.Wpf builds. Plain objects that keep the values they are given.
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media;

namespace Syncfusion.UI.Xaml.Charts
{
    public enum ChartColorPalette { None, Custom }

    public enum AdornmentsLabelPosition { Auto, Inner, Default, Center, TopRight }

    public enum AdornmentsPosition { Top, Bottom }

    public enum LabelContent { YValue, Percentage, DateTime }

    public enum ChartDock { Left, Top, Right, Bottom }

    public enum ChartOrientation { Default, Horizontal, Vertical }

    public enum SplineType { Natural, Monotonic }

    public class ChartColorModel
    {
        public List<Brush> CustomBrushes { get; set; } = new List<Brush>();
    }

    /// <summary>
    /// This type and the series, axis, chart legend and annotation types below use plain CLR
    /// properties, where Syncfusion declares dependency properties. Values set in code or XAML are
    /// kept, but a XAML Binding on any of them fails to load here. Only ItemsSource, on
    /// ChartSeriesBase, can be bound.
    /// </summary>
    public class ChartAdornmentInfo : FrameworkElement
    {
        public AdornmentsPosition AdornmentsPosition { get; set; }
        public Brush Background { get; set; }
        public double FontSize { get; set; }
        public FontFamily FontFamily { get; set; }
        public Brush Foreground { get; set; }
        public AdornmentsLabelPosition LabelPosition { get; set; }
        public DataTemplate LabelTemplate { get; set; }
        public LabelContent SegmentLabelContent { get; set; }
        public string SegmentLabelFormat { get; set; }
        public bool ShowLabel { get; set; }
        public bool ShowMarker { get; set; }
        public bool ShowConnectorLine { get; set; }
        public DataTemplate SymbolTemplate { get; set; }
    }

    /// <summary>Series bound to points through XBindingPath / YBindingPath.</summary>
    public class XySeries : ChartSeriesBase
    {
        public string XBindingPath { get; set; }
        public string YBindingPath { get; set; }
        public string Label { get; set; }
        public Brush Interior { get; set; }
        public Brush Stroke { get; set; }
        public double StrokeThickness { get; set; }
        public ChartColorPalette Palette { get; set; }
        public ChartColorModel ColorModel { get; set; }
        public ChartAdornmentInfo AdornmentsInfo { get; set; }
        public bool ShowTooltip { get; set; }
        public DataTemplate TooltipTemplate { get; set; }
        public bool ShowEmptyPoints { get; set; }
        public bool EnableAnimation { get; set; }
    }

    public class ColumnSeries : XySeries { }

    public class StackingColumnSeries : XySeries { }

    public class BarSeries : XySeries
    {
        public double SegmentSpacing { get; set; }
    }

    public class SplineSeries : XySeries
    {
        public SplineType SplineType { get; set; }
        public ChartAxis XAxis { get; set; }
    }

    public class PieSeries : XySeries
    {
        public bool ExplodeAll { get; set; }
        public int ExplodeIndex { get; set; } = -1;
        public double ExplodeRadius { get; set; }
    }

    public class DoughnutSeries : PieSeries { }

    public class ChartAxis : FrameworkElement
    {
        public Style AxisLineStyle { get; set; }
        public Style MajorGridLineStyle { get; set; }
        public DataTemplate LabelTemplate { get; set; }
        public object Header { get; set; }
        public DataTemplate HeaderTemplate { get; set; }
        public Brush Foreground { get; set; }
        public bool IsInversed { get; set; }
        public bool OpposedPosition { get; set; }
        public bool ShowGridLines { get; set; } = true;
        public bool IncludeStripLineRange { get; set; }
    }

    public class CategoryAxis : ChartAxis { }

    public class NumericalAxis : ChartAxis
    {
        public double? Minimum { get; set; }
        public double? Maximum { get; set; }
        public double? Interval { get; set; }
    }

    public class LegendItem
    {
        public double IconHeight { get; set; }
        public double IconWidth { get; set; }
        public Visibility IconVisibility { get; set; }
        public Brush Interior { get; set; }
        public object Item { get; set; }
        public ChartSeriesBase Series { get; set; }
    }

    public class ChartLegend : ItemsControl
    {
        public double IconHeight { get; set; }
        public double IconWidth { get; set; }
        public ChartDock DockPosition { get; set; }
        public ChartOrientation Orientation { get; set; }
    }

    public class VerticalLineAnnotation : FrameworkElement
    {
        public object X1 { get; set; }
        public string Text { get; set; }
        public Brush Stroke { get; set; }
        public DoubleCollection StrokeDashArray { get; set; }
        public double StrokeThickness { get; set; }
        public Brush Foreground { get; set; }
        public FontWeight FontWeight { get; set; }
    }

    /// <summary>Tooltip settings attached to a series.</summary>
    public static class ChartTooltip
    {
        public static readonly DependencyProperty ShowDurationProperty =
            DependencyProperty.RegisterAttached("ShowDuration", typeof(int), typeof(ChartTooltip), new PropertyMetadata(0));

        public static void SetShowDuration(UIElement element, int value) => element.SetValue(ShowDurationProperty, value);
    }

    public class AnnotationCollection : ObservableCollection<VerticalLineAnnotation> { }
}
