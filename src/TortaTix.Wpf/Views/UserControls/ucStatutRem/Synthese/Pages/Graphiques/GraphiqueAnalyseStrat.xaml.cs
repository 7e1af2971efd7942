/*
 * Builds a disposable-income spline chart in code from a GraphiqueSynthese and a ceiling amount,
 * and stores it in Graphique instead of placing it in the control. Styles and templates are read
 * from the Resources of the XAML element named chart, so InitializeComponent must run before any
 * lookup. The parameterless constructor only binds the control to the shared synthesis view model.
 */
using TortaTix.Wpf.Model.STATUTREM.EcranSynthese.Graphiques;
using TortaTix.Wpf.ViewModels;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Documents;
using System.Windows.Media;

namespace TortaTix.Wpf.Views.UserControls.ucStatutRem.Synthese.Pages.Graphiques
{
    /// <summary>
    /// Interaction logic for GraphiqueAnalyseStrat.xaml
    /// </summary>
    public partial class GraphiqueAnalyseStrat : UserControl
    {
        /// <summary>
        /// Holds the chart built by the data constructor. It stays null after the parameterless
        /// constructor, and nothing in this class adds it to the visual tree.
        /// </summary>
        public Syncfusion.UI.Xaml.Charts.SfChart Graphique { get; set; }

        public GraphiqueAnalyseStrat()
        {
            InitializeComponent();
            // Binds to the single synthesis view model held by ViewModelLocator, so XAML bindings
            // resolve against that shared instance.
            DataContext = ViewModelLocator.StatutRemSyntheseVM;
        }

        /// <summary>
        /// graphiqueSynthese supplies the points, axis bounds, label and legend entries, and
        /// montantPass sets where the two dashed markers are drawn.
        /// </summary>
        public GraphiqueAnalyseStrat(GraphiqueSynthese graphiqueSynthese, int montantPass)
        {
            // This call must come before every chart.Resources lookup below, because it assigns
            // the chart field.
            InitializeComponent();

            // The curve plots YValue against Value1 with monotonic smoothing, so it never
            // overshoots between two points. Its own X axis sits on top, runs from MinimumValue1
            // up to 0 and is inverted: with MinimumValue1 = -200000 the labels read 0 at the left
            // down to -200000 at the right, in steps of 40000. A missing resource key gives null
            // through the as casts.
            var serie = new Syncfusion.UI.Xaml.Charts.SplineSeries
            {
                ItemsSource = graphiqueSynthese.Datas,
                XBindingPath = "Value1",
                YBindingPath = "YValue",
                ColorModel = new Syncfusion.UI.Xaml.Charts.ChartColorModel { CustomBrushes = { (SolidColorBrush)new BrushConverter().ConvertFrom("#FFEF9D") } },
                Palette = Syncfusion.UI.Xaml.Charts.ChartColorPalette.Custom,
                SplineType = Syncfusion.UI.Xaml.Charts.SplineType.Monotonic,
                Label = graphiqueSynthese.Label1,
                ShowTooltip = false,
                AdornmentsInfo = new Syncfusion.UI.Xaml.Charts.ChartAdornmentInfo
                {
                    ShowLabel = false,
                    ShowMarker = true,
                    LabelPosition = Syncfusion.UI.Xaml.Charts.AdornmentsLabelPosition.TopRight,
                    SymbolTemplate = chart.Resources["symbolTemplate"] as DataTemplate,
                    SegmentLabelContent = Syncfusion.UI.Xaml.Charts.LabelContent.YValue
                },
                XAxis = new Syncfusion.UI.Xaml.Charts.NumericalAxis
                {
                    AxisLineStyle = chart.Resources["lineStyleAxeHaut"] as Style,
                    LabelTemplate = chart.Resources["LabelTemplateAxeHaut"] as DataTemplate,
                    OpposedPosition = true,
                    Interval = 40000,
                    IsInversed = true,
                    Minimum = graphiqueSynthese.MinimumValue1,
                    Maximum = 0,
                    MajorGridLineStyle = chart.Resources["lineStyle"] as Style
                }

            };

            // Builds the legend entry by entry, one per item in Legendes, all tied to the single
            // spline series. An empty Legendes gives an empty legend.
            var legende = new Syncfusion.UI.Xaml.Charts.ChartLegend();
            foreach (LegendItem legendItem in graphiqueSynthese.Legendes)
            {
                legende.Items.Add(new Syncfusion.UI.Xaml.Charts.LegendItem
                {
                    Item = legendItem.Description,
                    Series = serie,
                    Interior = legendItem.SolidColor,
                    IconVisibility = Visibility.Visible,
                    IconHeight = 15,
                    IconWidth = 15
                });
            }
            // Every entry is drawn through the itemTemplate resource of the XAML chart.
            legende.ItemTemplate = chart.Resources["itemTemplate"] as DataTemplate;

            // The size is fixed at 1000 by 500. The bottom axis always spans 0 to 200000 with a
            // tick every 40000, giving six labels whatever the data, while the left axis ends at
            // MaximumValue1 with steps of 30000.
            Graphique = new Syncfusion.UI.Xaml.Charts.SfChart
            {
                Name = "chart",
                Series =
                {
                    serie
                },
                Height = 500,
                Width = 1000,
                Legend = legende,
                PrimaryAxis = new Syncfusion.UI.Xaml.Charts.NumericalAxis
                {
                    MajorGridLineStyle = chart.Resources["lineStyle"] as Style,
                    AxisLineStyle = chart.Resources["lineStyleAxeBas"] as Style,
                    LabelTemplate = chart.Resources["LabelTemplateAxeBas"] as DataTemplate,
                    Minimum = 0,
                    Maximum = 200000,
                    Interval = 40000
                },
                SecondaryAxis = new Syncfusion.UI.Xaml.Charts.NumericalAxis 
                { 
                    MajorGridLineStyle = chart.Resources["lineStyle"] as Style,
                    LabelTemplate = chart.Resources["LabelTemplateAxeOrdonnee"] as DataTemplate,
                    Maximum = graphiqueSynthese.MaximumValue1,
                    Interval = 30000,
                    Header = "Revenu disponible (en k€)",
                    Foreground = (SolidColorBrush)new BrushConverter().ConvertFrom("#FFEF9D"),
                    HeaderTemplate = chart.Resources["CustomHeaderTemplate"] as DataTemplate
                },
                Annotations = { 
                    new Syncfusion.UI.Xaml.Charts.VerticalLineAnnotation 
                    { 
                        // Both markers follow montantPass. With 40000 they sit at 40000 and
                        // 160000, and any value above 50000 puts the 4 PASS line beyond the 200000
                        // axis maximum.
                        X1 = montantPass,
                        Text = "PASS",
                        FontWeight = FontWeights.Bold,
                        Foreground = (SolidColorBrush) new BrushConverter().ConvertFrom("#ED90B8"),
                        Stroke = (SolidColorBrush) new BrushConverter().ConvertFrom("#ED90B8"),
                        StrokeThickness = 2,
                        StrokeDashArray = new System.Windows.Media.DoubleCollection() { 2, 2 },
                    },
                    new Syncfusion.UI.Xaml.Charts.VerticalLineAnnotation
                    {
                        X1 = montantPass*4,
                        Text = "4 PASS",
                        FontWeight = FontWeights.Bold,
                        Foreground = (SolidColorBrush) new BrushConverter().ConvertFrom("#ED90B8"),
                        Stroke = (SolidColorBrush) new BrushConverter().ConvertFrom("#ED90B8"),
                        StrokeThickness = 2,
                        StrokeDashArray = new System.Windows.Media.DoubleCollection() { 2, 2 }
                    }
                } 
            };
        }
    }
}
