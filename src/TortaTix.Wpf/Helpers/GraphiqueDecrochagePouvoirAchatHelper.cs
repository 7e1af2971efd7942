/*
 * Draws a pie chart of up to three amounts taken from the first result of each hypothesis in a
 * study. Each chart is saved as a PNG in the reports Temp folder. Generer reads the amounts
 * through IDataService by fixed rubrique codes and builds one model item per positive amount.
 * SavePie lays out a Syncfusion chart off screen with a custom legend template and writes it to a
 * file named after the client, study and hypothesis. Both methods create WPF objects, so they need
 * an STA thread such as the UI thread.
 */
using System;
using System.Collections.ObjectModel;
using System.IO;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Data;
using System.Windows.Media;
using System.Windows.Media.Effects;
using System.Windows.Shapes;
using Welvovo.Model.Entity;
using TortaTix.Wpf.Model;
using TortaTix.Wpf.Services.Interfaces;
using Syncfusion.UI.Xaml.Charts;

namespace TortaTix.Wpf.Helpers
{
    public static class GraphiqueDecrochagePouvoirAchatHelper
    {
        public static void Generer(Etude etude, IDataService dataService)
        {
            // A study with no hypothesis collection produces no image. Each hypothesis needs at
            // least one ResultatHypothese with an Id, otherwise First or Value throws.
            if (etude.Hypothese != null)
            {
                foreach (Hypothese hypo in etude.Hypothese)
                {
                    long idResHypo = hypo.ResultatHypothese.First().Id.Value;
                    double manqueAGagner = ConversionHelper.ConvertStringToDouble(dataService.GetRubriqueByResultatHypotheseId(275847, idResHypo)?.Valeur);
                    double montantRegimeSuppl = ConversionHelper.ConvertStringToDouble(dataService.GetRubriqueByResultatHypotheseId(269960, idResHypo)?.Valeur);
                    double montantRegimeOblig = ConversionHelper.ConvertStringToDouble(dataService.GetRubriqueByResultatHypotheseId(177609, idResHypo)?.Valeur);
                    // C0 formats the amount in the current culture's currency with no decimals, so
                    // 1234.6 is shown as 1,235 with that culture's symbol and separators.
                    var manqueAGagnerToString = string.Format("{0:C0}", manqueAGagner);
                    var montantRegimeObligToString = string.Format("{0:C0}", montantRegimeOblig);
                    var montantRegimeSupplToString = string.Format("{0:C0}", montantRegimeSuppl);
                    ObservableCollection<DecrochagePouvoirAchatModel> decrochagePouvoirAchatCollection = new ObservableCollection<DecrochagePouvoirAchatModel>();
                    // Only positive amounts become slices, so a pie has zero to three slices,
                    // always in this order.
                    if (manqueAGagner > 0)
                    {
                        decrochagePouvoirAchatCollection.Add(new DecrochagePouvoirAchatModel() { Libelle = "Manque à gagner : " + manqueAGagnerToString, KindData = "ManqueAGagner", Montant = manqueAGagner, Icone = "&#xf865;" });
                    };
                    if (montantRegimeSuppl > 0)
                    {
                        decrochagePouvoirAchatCollection.Add(new DecrochagePouvoirAchatModel() { Libelle = "Régimes supplémentaires : " + montantRegimeSupplToString, KindData = "MontantRegimeSupplementaire", Montant = montantRegimeSuppl, Icone = "&#xf057;" });
                    }
                    if (montantRegimeOblig > 0)
                    {
                        decrochagePouvoirAchatCollection.Add(new DecrochagePouvoirAchatModel() { Libelle = "Régimes obligatoires : " + montantRegimeObligToString, KindData = "MontantRegimeObligatoire", Montant = montantRegimeOblig, Icone = "&#xf51e;" });
                    }

                    // The output file is named with the hypothesis Id, not the result Id.
                    SavePie(decrochagePouvoirAchatCollection, etude, hypo.Id);
                }
            }
        }

        public static void SavePie(ObservableCollection<DecrochagePouvoirAchatModel> decrochagePouvoirAchatCollection, Etude etude, long idHyp)
        {
            SfChart sfChart = new SfChart();
            DataTemplate dataTemplate = new DataTemplate();
            // Label and Interior are read from each legend item, so every legend row shows its
            // slice label in the slice colour beside a dot of the same colour.
            Binding legendLabelBinding = new Binding("Label");
            Binding legendIconColorBinding = new Binding("Interior");
            FrameworkElementFactory legendText = new FrameworkElementFactory(typeof(TextBlock));
            legendText.SetBinding(TextBlock.TextProperty, legendLabelBinding);
            legendText.SetBinding(TextBlock.ForegroundProperty, legendIconColorBinding);
            legendText.SetValue(TextBlock.FontSizeProperty, (double)Application.Current.Resources["TaillePoliceAssezPetite"]);
            legendText.SetValue(FrameworkElement.VerticalAlignmentProperty, VerticalAlignment.Center);
            legendText.SetValue(FrameworkElement.MarginProperty, new Thickness(5, 0, 0, 0));
            legendText.SetValue(Grid.ColumnProperty, 1);

            FrameworkElementFactory legendIcon = new FrameworkElementFactory(typeof(Ellipse));
            legendIcon.SetBinding(Shape.FillProperty, legendIconColorBinding);
            legendIcon.SetValue(FrameworkElement.WidthProperty, 25d);
            legendIcon.SetValue(FrameworkElement.HeightProperty, 25d);
            legendIcon.SetValue(Grid.ColumnProperty, 0);

            var dropShadowEffect = new DropShadowEffect()
            {
                Direction = 315,
                BlurRadius = 0.8,
                Color = Colors.Black,
                ShadowDepth = 3
            };
            legendIcon.SetValue(UIElement.EffectProperty, dropShadowEffect);

            // Each legend row is a horizontal StackPanel wrapping a grid, with the shadowed dot in
            // column 0 and the text in column 1.
            FrameworkElementFactory legendGrid = new FrameworkElementFactory(typeof(Grid));
            legendGrid.SetValue(FrameworkElement.MarginProperty, new Thickness(5, 5, 0, 5));
            FrameworkElementFactory columnIcon = new FrameworkElementFactory(typeof(ColumnDefinition));
            columnIcon.SetValue(ColumnDefinition.WidthProperty, new GridLength(1, GridUnitType.Star));
            FrameworkElementFactory columnText = new FrameworkElementFactory(typeof(ColumnDefinition));
            columnIcon.SetValue(ColumnDefinition.WidthProperty, new GridLength(1, GridUnitType.Star));
            legendGrid.AppendChild(columnIcon);
            legendGrid.AppendChild(columnText);
            legendGrid.AppendChild(legendIcon);
            legendGrid.AppendChild(legendText);

            FrameworkElementFactory stackPanelFe = new FrameworkElementFactory(typeof(StackPanel));
            stackPanelFe.SetValue(StackPanel.OrientationProperty, Orientation.Horizontal);
            stackPanelFe.AppendChild(legendGrid);
            dataTemplate.VisualTree = stackPanelFe;
            ChartLegend legend = new ChartLegend();
            legend.ItemTemplate = dataTemplate;
            legend.DockPosition = ChartDock.Bottom;
            legend.Orientation = ChartOrientation.Vertical;
            sfChart.Legend = legend;

            PieSeries pieSeries = new PieSeries();
            pieSeries.ExplodeAll = true;
            pieSeries.ExplodeIndex = 0;
            pieSeries.ExplodeRadius = 3d;
            pieSeries.EnableAnimation = false;
            pieSeries.Palette = ChartColorPalette.Custom;
            pieSeries.XBindingPath = "Libelle";
            pieSeries.YBindingPath = "Montant";
            pieSeries.ItemsSource = decrochagePouvoirAchatCollection;
            pieSeries.ColorModel = new ChartColorModel();
            // Brushes are assigned by slice position, so colours follow whichever slices are
            // present. Example: with a zero shortfall, the supplementary-schemes slice takes the
            // first brush, orange.
            pieSeries.ColorModel.CustomBrushes = new System.Collections.Generic.List<Brush>() { (Brush)Application.Current.Resources["ColorBrushTorverenOrange400"],
            (Brush)Application.Current.Resources["ColorBrushTorverenBleuVert400"],
            (Brush)Application.Current.Resources["ColorBrushTorverenMauve500"]};
            pieSeries.AdornmentsInfo = new ChartAdornmentInfo();
            pieSeries.AdornmentsInfo.LabelPosition = AdornmentsLabelPosition.Inner;
            pieSeries.AdornmentsInfo.ShowConnectorLine = true;
            // Slice labels show each slice's share as a percentage with format ##, so there are no
            // decimals and 33.3 shows as 33.
            pieSeries.AdornmentsInfo.SegmentLabelContent = LabelContent.Percentage;
            pieSeries.AdornmentsInfo.SegmentLabelFormat = "##";
            pieSeries.AdornmentsInfo.Foreground = (Brush)Application.Current.Resources["ColorBrushTorverenBlanc"];
            pieSeries.AdornmentsInfo.FontSize = (Double)Application.Current.Resources["TaillePoliceGrande22"];
            pieSeries.AdornmentsInfo.FontFamily = (FontFamily)Application.Current.Resources["PoliceDemi"];
            pieSeries.AdornmentsInfo.ShowLabel = true;
            sfChart.Series.Add(pieSeries);
            sfChart.Width = 1024;
            sfChart.Height = 768;
            // The chart is never placed in a window, so Measure and Arrange at 1024×768 must give
            // it a layout before Save can render it.
            sfChart.Measure(new Size(sfChart.Width, sfChart.Height));
            sfChart.Arrange(new Rect(0, 0, sfChart.Width, sfChart.Height));
            // PathRapports is concatenated with no separator, so it must end with one. Example:
            // client 12, study 34 and hypothesis 56 give Temp<sep>DroitsRetraite.12.34.56.png.
            sfChart.Save(App.PathRapports + @"" + "Temp" + System.IO.Path.DirectorySeparatorChar + "DroitsRetraite." + etude.IdClient.ToString() + "." + etude.Id.ToString() + "." + idHyp.ToString() + ".png");
        }
    }
}
