/*
 * Builds a bar chart in code that compares two values per category taken from the same Datas rows.
 * Each row's EnteteData is the category, Value1 feeds the first series and Value2 the second. Both
 * series are always built, and IsSerie2Visible decides only whether the second joins the chart.
 * Resources come from the XAML element named chart, so InitializeComponent must come first, and
 * the finished chart is only stored in Graphique.
 */
using TortaTix.Wpf.Model.STATUTREM.EcranSynthese.Graphiques;
using TortaTix.Wpf.ViewModels;
using Syncfusion.UI.Xaml.Charts;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media;

namespace TortaTix.Wpf.Views.UserControls.ucStatutRem.Synthese.Pages.Graphiques
{
    /// <summary>
    /// Interaction logic for GraphiqueBar.xaml
    /// </summary>
    public partial class GraphiqueBar : UserControl
    {
        /// <summary>
        /// Stays null after the parameterless constructor. Otherwise it holds the chart built
        /// below, which this class never puts into its own content.
        /// </summary>
        public SfChart Graphique { get; set; }

        public GraphiqueBar()
        {
            InitializeComponent();
            // Binds to the shared synthesis view model from ViewModelLocator.
            DataContext = ViewModelLocator.StatutRemSyntheseVM;
        }

        /// <summary>
        /// graphiqueSynthese supplies the rows, both labels, the value-axis range and both
        /// visibility switches.
        /// </summary>
        public GraphiqueBar(GraphiqueSynthese graphiqueSynthese)
        {
            InitializeComponent();

            // Each model holds a single custom brush, so with Palette set to Custom every bar of a
            // series gets that one colour.
            var colorModel = new ChartColorModel(); colorModel.CustomBrushes.Add(new SolidColorBrush((Color)ColorConverter.ConvertFromString("#11B1A9")));
            var colorModel2 = new ChartColorModel(); colorModel2.CustomBrushes.Add(new SolidColorBrush((Color)ColorConverter.ConvertFromString("#FFEF9D")));

            // Plots Value1 for each EnteteData category. SegmentSpacing 0.5 leaves half of each
            // slot as a gap, and the YValue adornment shows each bar's amount through the Value1
            // template.
            var series = new BarSeries
            {
                ItemsSource = graphiqueSynthese.Datas,
                XBindingPath = "EnteteData",
                YBindingPath = "Value1",
                ColorModel = colorModel,
                Palette = ChartColorPalette.Custom,
                SegmentSpacing = 0.5,
                Label = graphiqueSynthese.Label1,
                AdornmentsInfo = new ChartAdornmentInfo
                {
                    ShowLabel = true,
                    LabelPosition = AdornmentsLabelPosition.TopRight,
                    LabelTemplate = chart.Resources["LabelTemplateAdornmentBarSeriesValue1"] as DataTemplate,
                    SegmentLabelContent = LabelContent.YValue
                }
            };
            // Uses the same rows and categories as series but plots Value2, with its own brush and
            // label template. It is created even when it ends up unused.
            var series2 = new BarSeries
            {
                ItemsSource = graphiqueSynthese.Datas,
                XBindingPath = "EnteteData",
                YBindingPath = "Value2",
                ColorModel = colorModel2,
                Palette = ChartColorPalette.Custom,
                SegmentSpacing = 0.5,
                Label = graphiqueSynthese.Label2,
                AdornmentsInfo = new ChartAdornmentInfo
                {
                    ShowLabel = true,
                    LabelPosition = AdornmentsLabelPosition.TopRight,
                    LabelTemplate = chart.Resources["LabelTemplateAdornmentBarSeriesValue2"] as DataTemplate,
                    SegmentLabelContent = LabelContent.YValue

                }
            };

            // The two branches differ only in their Series list, so any change to size, legend or
            // axes has to be made in both.
            if (graphiqueSynthese.IsSerie2Visible)
            {

                // series2 is added before series, which fixes their drawing and legend order.
                // Legend Visibility comes straight from IsLegendVisible. The value axis uses
                // MinimumValue1 and MaximumValue1 for both series, so Value2 has no range of its
                // own.
                Graphique = new SfChart
                {
                    Name = "chart",
                    Series =
                {
                    series2,
                    series
                },
                    Height = 500,
                    Width = 1000,
                    Legend = new ChartLegend
                    {
                        FontSize = 16,
                        Foreground = (SolidColorBrush)new BrushConverter().ConvertFrom("#FFFFFF"),
                        IconHeight = 15,
                        IconWidth = 15,
                        HorizontalAlignment = HorizontalAlignment.Left,
                        Visibility = graphiqueSynthese.IsLegendVisible
                    },
                    PrimaryAxis = new CategoryAxis
                    {
                        MajorGridLineStyle = chart.Resources["lineHideStyle"] as Style,
                        AxisLineStyle = chart.Resources["lineHideStyle"] as Style,
                        LabelTemplate = chart.Resources["LabelTemplate"] as DataTemplate,
                    },
                    SecondaryAxis = new NumericalAxis
                    {
                        AxisLineStyle = chart.Resources["lineHideStyle"] as Style,
                        MajorGridLineStyle = chart.Resources["lineStyle"] as Style,
                        LabelTemplate = chart.Resources["LabelTemplateSecondaryAxis"] as DataTemplate,
                        Minimum = graphiqueSynthese.MinimumValue1,
                        Maximum = graphiqueSynthese.MaximumValue1
                    }
                };
            }
            else
            {
                // Single-series chart, in which Value2 is not shown at all.
                Graphique = new SfChart
                {
                    Name = "chart",
                    Series = { series },
                    Height = 500,
                    Width = 1000,
                    Legend = new ChartLegend
                    {
                        FontSize = 16,
                        Foreground = (SolidColorBrush)new BrushConverter().ConvertFrom("#FFFFFF"),
                        IconHeight = 15,
                        IconWidth = 15,
                        HorizontalAlignment = HorizontalAlignment.Left,
                        Visibility = graphiqueSynthese.IsLegendVisible
                    },
                    PrimaryAxis = new CategoryAxis
                    {
                        MajorGridLineStyle = chart.Resources["lineHideStyle"] as Style,
                        AxisLineStyle = chart.Resources["lineHideStyle"] as Style,
                        LabelTemplate = chart.Resources["LabelTemplate"] as DataTemplate,
                    },
                    SecondaryAxis = new NumericalAxis
                    {
                        AxisLineStyle = chart.Resources["lineHideStyle"] as Style,
                        MajorGridLineStyle = chart.Resources["lineStyle"] as Style,
                        LabelTemplate = chart.Resources["LabelTemplateSecondaryAxis"] as DataTemplate,
                        Minimum = graphiqueSynthese.MinimumValue1,
                        Maximum = graphiqueSynthese.MaximumValue1
                    }
                };
            }
        }
    }
}
