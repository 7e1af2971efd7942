// Stand-in for the gTrackBar slider control: a WinForms TrackBar that keeps the look settings the
// designer gives it (they do not change the drawing) and maps MinValue/MaxValue/Change* to the TrackBar.
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Windows.Forms;

namespace gTrackBar
{
    /// <summary>
    /// Besides MinValue, MaxValue and the two Change properties, TickInterval is also passed on to
    /// the TrackBar, as TickFrequency. All the other properties only hold what is set.
    /// </summary>
    public class gTrackBar : TrackBar
    {
        public enum eBrushStyle { Solid, Linear, Path, Dither, Image }
        public enum eShape { Ellipse, Rectangle, ArrowUp, ArrowDown, ArrowLeft, ArrowRight, Line, Image }
        public enum eTickType { None, Middle, OnRectangle, Value }
        public enum eValueBox { None, Left, Right, Top, Bottom }

        public int MinValue { get => Minimum; set => Minimum = value; }
        public int MaxValue { get => Maximum; set => Maximum = value; }
        public int ChangeSmall { get => SmallChange; set => SmallChange = value; }
        public int ChangeLarge { get => LargeChange; set => LargeChange = value; }
        public int TickInterval { get => TickFrequency; set => TickFrequency = value; }
        public Color AButColorA { get; set; }
        public Color AButColorB { get; set; }
        public Color AButColorBorder { get; set; }
        public Color ArrowColorDown { get; set; }
        public Color ArrowColorHover { get; set; }
        public Color ArrowColorUp { get; set; }
        public AutoSizeMode AutoSizeMode { get; set; }
        public Color BorderColor { get; set; }
        public bool BorderShow { get; set; }
        public LinearGradientMode BrushDirection { get; set; }
        public eBrushStyle BrushStyle { get; set; }
        public Color ColorDown { get; set; }
        public Color ColorDownBorder { get; set; }
        public Color ColorDownHiLt { get; set; }
        public Color ColorHover { get; set; }
        public Color ColorHoverBorder { get; set; }
        public Color ColorHoverHiLt { get; set; }
        public Color ColorUp { get; set; }
        public Color ColorUpBorder { get; set; }
        public Color ColorUpHiLt { get; set; }
        public bool FloatValue { get; set; }
        public Font FloatValueFont { get; set; }
        public Color FloatValueFontColor { get; set; }
        public string Label { get; set; }
        public StringAlignment LabelAlighnment { get; set; }
        public Color LabelColor { get; set; }
        public Font LabelFont { get; set; }
        public Padding LabelPadding { get; set; }
        public bool LabelShow { get; set; }
        public bool ShowFocus { get; set; }
        public LineCap SliderCapEnd { get; set; }
        public LineCap SliderCapStart { get; set; }
        public Color SliderColorHigh { get; set; }
        public Color SliderColorLow { get; set; }
        public PointF SliderFocalPt { get; set; }
        public PointF SliderHighlightPt { get; set; }
        public Image SliderImage { get; set; }
        public eShape SliderShape { get; set; }
        public Size SliderSize { get; set; }
        public int SliderWidthHigh { get; set; }
        public int SliderWidthLow { get; set; }
        public Color TickColor { get; set; }
        public eTickType TickType { get; set; }
        public int TickWidth { get; set; }
        public bool UpDownAutoWidth { get; set; }
        public bool UpDownShow { get; set; }
        public int UpDownWidth { get; set; }
        public eValueBox ValueBox { get; set; }
        public Color ValueBoxBackColor { get; set; }
        public Color ValueBoxBorder { get; set; }
        public Font ValueBoxFont { get; set; }
        public Color ValueBoxFontColor { get; set; }
        public eShape ValueBoxShape { get; set; }
        public Size ValueBoxSize { get; set; }
    }
}
