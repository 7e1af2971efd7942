// Stand-in for Syncfusion.Windows.Controls.Input (not served): a plain range slider (a WPF Slider whose value
// is the range start, with a range end) and its custom labels.
using System;
using System.Collections;
using System.Windows;
using System.Windows.Controls;

namespace Syncfusion.Windows.Controls.Input
{
    /// <summary>
    /// Only the single thumb is live here: Value and RangeStart copy each other. RangeEnd and
    /// CustomLabels are only stored and never drawn, unlike Syncfusion's control, which displays
    /// the range end and the custom labels.
    /// </summary>
    public class Items
    {
        public string label { get; set; }
        public double value { get; set; }
    }

    public class RangeStartChagedEventArgs : EventArgs
    {
        public RangeStartChagedEventArgs(double oldValue, double newValue)
        {
            OldValue = oldValue;
            NewValue = newValue;
        }

        public double OldValue { get; }
        public double NewValue { get; }
    }

    public class SfRangeSlider : Slider
    {
        public static readonly DependencyProperty RangeStartProperty =
            DependencyProperty.Register("RangeStart", typeof(double), typeof(SfRangeSlider),
                new FrameworkPropertyMetadata(0d, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault, OnRangeStartChanged));

        public double RangeStart
        {
            get { return (double)GetValue(RangeStartProperty); }
            set { SetValue(RangeStartProperty, value); }
        }

        public static readonly DependencyProperty RangeEndProperty =
            DependencyProperty.Register("RangeEnd", typeof(double), typeof(SfRangeSlider),
                new FrameworkPropertyMetadata(0d, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault));

        public double RangeEnd
        {
            get { return (double)GetValue(RangeEndProperty); }
            set { SetValue(RangeEndProperty, value); }
        }

        public static readonly DependencyProperty CustomLabelsProperty =
            DependencyProperty.Register("CustomLabels", typeof(IEnumerable), typeof(SfRangeSlider), new PropertyMetadata(null));

        public IEnumerable CustomLabels
        {
            get { return (IEnumerable)GetValue(CustomLabelsProperty); }
            set { SetValue(CustomLabelsProperty, value); }
        }

        public event EventHandler<RangeStartChagedEventArgs> RangeStartChanged;

        protected override void OnValueChanged(double oldValue, double newValue)
        {
            base.OnValueChanged(oldValue, newValue);
            RangeStart = newValue;
        }

        private static void OnRangeStartChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            var slider = (SfRangeSlider)d;
            slider.Value = (double)e.NewValue;
            slider.RangeStartChanged?.Invoke(slider, new RangeStartChagedEventArgs((double)e.OldValue, (double)e.NewValue));
        }
    }
}
