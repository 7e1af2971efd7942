// Stand-in for Syncfusion.UI.Xaml.Charts (not served): a plain chart control that keeps the series it is given.
using System.Collections.ObjectModel;
using System.IO;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Data;
using System.Windows.Media;
using System.Windows.Media.Imaging;

namespace Syncfusion.UI.Xaml.Charts
{
    public class ChartSeriesBase : Control
    {
        public static readonly DependencyProperty ItemsSourceProperty =
            DependencyProperty.Register("ItemsSource", typeof(object), typeof(ChartSeriesBase), new PropertyMetadata(null));

        public object ItemsSource
        {
            get { return GetValue(ItemsSourceProperty); }
            set { SetValue(ItemsSourceProperty, value); }
        }
    }

    public class ChartSeriesCollection : ObservableCollection<ChartSeriesBase> { }

    public class SfChart : Control
    {
        public static readonly DependencyProperty SeriesProperty =
            DependencyProperty.Register("Series", typeof(ChartSeriesCollection), typeof(SfChart),
                new PropertyMetadata(null, (d, e) => ((SfChart)d).FollowSeries((ChartSeriesCollection)e.NewValue)));

        public SfChart()
        {
            Series = new ChartSeriesCollection();
            PrimaryAxis = new CategoryAxis();
            SecondaryAxis = new NumericalAxis();
        }

        public ChartSeriesCollection Series
        {
            get { return (ChartSeriesCollection)GetValue(SeriesProperty); }
            set { SetValue(SeriesProperty, value); }
        }

        // Series are not in the logical tree: each takes the chart's DataContext, so that its ItemsSource binding resolves.
        private void FollowSeries(ChartSeriesCollection series)
        {
            if (series == null) return;
            foreach (var item in series) BindContext(item);
            series.CollectionChanged += (o, e) =>
            {
                if (e.NewItems != null) foreach (ChartSeriesBase item in e.NewItems) BindContext(item);
            };
        }

        private void BindContext(ChartSeriesBase series)
        {
            series.SetBinding(DataContextProperty, new Binding("DataContext") { Source = this });
        }

        /// <summary>
        /// PrimaryAxis, SecondaryAxis and Legend are plain CLR properties here, where Syncfusion
        /// declares dependency properties, so a XAML Binding on them fails to load in this stub.
        /// </summary>
        public ChartAxis PrimaryAxis { get; set; }

        public ChartAxis SecondaryAxis { get; set; }

        public object Legend { get; set; }

        public AnnotationCollection Annotations { get; } = new AnnotationCollection();

        /// <summary>Writes the chart as laid out (Measure/Arrange) to a PNG file.</summary>
        public void Save(string fileName)
        {
            int width = (int)System.Math.Ceiling(ActualWidth > 0 ? ActualWidth : Width);
            int height = (int)System.Math.Ceiling(ActualHeight > 0 ? ActualHeight : Height);
            var bitmap = new RenderTargetBitmap(System.Math.Max(width, 1), System.Math.Max(height, 1), 96, 96, PixelFormats.Pbgra32);
            bitmap.Render(this);
            var encoder = new PngBitmapEncoder();
            encoder.Frames.Add(BitmapFrame.Create(bitmap));
            using (var stream = File.Create(fileName))
                encoder.Save(stream);
        }
    }
}
