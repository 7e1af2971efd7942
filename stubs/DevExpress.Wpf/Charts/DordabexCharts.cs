// Stand-in for DevExpress.Xpf.Charts (not served), the types Dordabex's WPF charts use besides those of
// ChartControl.cs: legend, tooltips, bar models, side-by-side/full-stacked bars, secondary axes,
// constant lines and the pie series. Plain classes that keep what they are given.
using System;
using System.Collections.ObjectModel;
using System.Windows;
using System.Windows.Controls;

namespace DevExpress.Xpf.Charts
{
    /// <summary>
    /// These types the charts configure are plain stored values. Apart from DrawOptions.Color, none
    /// of them reaches ChartControl's drawing, so legend position, bar models, stacking groups,
    /// secondary-axis labels, constant lines and exploded slices leave the image unchanged, unlike
    /// in DevExpress.
    /// </summary>
    public enum VerticalPosition { TopOutside, Top, Center, Bottom, BottomOutside }

    public class Legend : ContentControl
    {
        public VerticalPosition VerticalPosition { get; set; } = VerticalPosition.Top;
        public Thickness IndentFromDiagram { get; set; }
    }

    public class ChartToolTipEventArgs : EventArgs
    {
        public ChartToolTipEventArgs(Series series, SeriesPoint point) { Series = series; SeriesPoint = point; }
        public Series Series { get; }
        public SeriesPoint SeriesPoint { get; }
        public string Pattern { get; set; }
    }

    public delegate void ChartToolTipEventHandler(object sender, ChartToolTipEventArgs e);

    /// <summary>Raises ToolTipOpening for a point; the handler sets the text pattern.</summary>
    public class ChartToolTipController
    {
        public event ChartToolTipEventHandler ToolTipOpening;
        public string OpenToolTip(Series series, SeriesPoint point)
        {
            var args = new ChartToolTipEventArgs(series, point);
            ToolTipOpening?.Invoke(this, args);
            return args.Pattern;
        }
    }

    public class ControlCoordinates
    {
        public ControlCoordinates(Point point) { Point = point; }
        public Point Point { get; }
    }

    public abstract class Bar2DModel { }
    public class GlassCylinderBar2DModel : Bar2DModel { }
    public class FlatGlassBar2DModel : Bar2DModel { }

    public class BarSideBySideStackedSeries2D : BarSeries2D
    {
        public object StackedGroup { get; set; }
    }

    public class BarFullStackedSeries2D : BarSeries2D { }

    public class CustomAxisLabel
    {
        public CustomAxisLabel() { }
        public CustomAxisLabel(object value, object content) { Value = value; Content = content; }
        public object Value { get; set; }
        public object Content { get; set; }
    }

    public class SecondaryAxisX2D : Axis2D
    {
        public ObservableCollection<CustomAxisLabel> CustomLabels { get; } = new ObservableCollection<CustomAxisLabel>();
    }

    public class ConstantLineTitle : ContentControl
    {
        public bool ShowBelowLine { get; set; }
    }

    public class ConstantLine
    {
        public object Value { get; set; }
        public bool Visible { get; set; } = true;
        public ConstantLineTitle Title { get; set; } = new ConstantLineTitle();
    }

    public class ActualRange
    {
        public ActualRange(double min, double max) { ActualMinValue = min; ActualMaxValue = max; }
        public object ActualMinValue { get; }
        public object ActualMaxValue { get; }
        public double ActualMaxValueInternal => Convert.ToDouble(ActualMaxValue);
    }

    /// <summary>How a point is drawn; CustomDrawSeriesPoint handlers change its colour.</summary>
    public class DrawOptions
    {
        public System.Windows.Media.Color Color { get; set; }
    }

    public class SimpleDiagram2D : Diagram { }

    public abstract class PieSeries : Series
    {
        // How far a slice stands out of the pie (fraction of the radius), by point.
        private static readonly System.Runtime.CompilerServices.ConditionalWeakTable<SeriesPoint, object> exploded =
            new System.Runtime.CompilerServices.ConditionalWeakTable<SeriesPoint, object>();
        public static void SetExplodedDistance(SeriesPoint point, double distance)
        {
            exploded.Remove(point);
            exploded.Add(point, distance);
        }
        public static double GetExplodedDistance(SeriesPoint point) => exploded.TryGetValue(point, out var d) ? (double)d : 0.0;
    }

    public class PieSeries2D : PieSeries { }
}
