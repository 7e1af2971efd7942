/*
 * Draws a two-series bar chart of yearly pension amounts from lists of doubles, and can write the
 * rendered chart to a PNG file. Callers fill the dependency properties (values, axis labels,
 * palette, scale coefficient) and then set ExecuteDessinerGraphique to true. Its change callback
 * runs static helpers in a fixed order: configure palette and axes, turn the values into scaled
 * SeriesPoint lists and optionally fit the Y range, load those points into the two chart series,
 * then size the title and bars. Every static helper acts on one static reference to the control
 * whose flag last changed. At render time the point-draw handler multiplies values back by the
 * coefficient so bar labels show full euros.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Diagnostics;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Documents;
using System.Windows.Media;
using System.Windows.Interop;

using DevExpress.Xpf.Charts;
using DevExpress.XtraPrinting;
using System.Windows.Media.Effects;

namespace Welvovo.Controls.Base.ControlesUtilisateur.Graphiques
{
    /// <summary>
    /// Interaction logic for EvolutionPensionsRetraite_Graph.xaml
    /// </summary>
    public partial class EvolutionPensionsRetraite_Graph : ScreenshotableControl
    {
        /// <summary>
        /// Names under which the dependency properties below are registered; each string must match
        /// its CLR wrapper property so that XAML binding and GetValue/SetValue reach the same
        /// property.
        /// </summary>
        public const string ListeDePointsPropertyName = "ListeDePoints";
        public const string ListeDePoints2PropertyName = "ListeDePoints2";
        public const string LegendeVisiblePropertyName = "LegendeVisible";
        public const string TitrePropertyName = "Titre";
        public const string TitreSerie1PropertyName = "TitreSerie1";
        public const string TitreSerie2PropertyName = "TitreSerie2";
        public const string PaletteCouleursPropertyName = "PaletteCouleurs";
        public const string UneCouleurParBarrePropertyName = "UneCouleurParBarre";
        public const string CoefficientEchellePropertyName = "CoefficientEchelle";
        public const string OptimiserEchellePropertyName = "OptimiserEchelle";
        public const string AbscisseEnZeroPropertyName = "AbscisseEnZero";
        public const string XAxisLabelsPropertyName = "XAxisLabels";
        public const string YAxisLabelPropertyName = "YAxisLabel";
        public const string IsStackedBarPropertyName = "IsStackedBar";
        public const string ExecuteDessinerGraphiquePropertyName = "ExecuteDessinerGraphique";

        /// <summary>
        /// Built by CalculerCourbes from ListeDePoints and ListeDePoints2, already divided by
        /// CoefficientEchelle; ChargerDonneesSeries copies them into the first and second chart
        /// series. list2 is rebuilt when ListeDePoints2 is set and reset to null otherwise, and the
        /// second series is shown whenever list2 is not null.
        /// </summary>
        protected List<SeriesPoint> list1, list2;
        /// <summary>
        /// Target of every static helper: DessinerGraphique stores here the control whose flag
        /// changed before calling them. Being static, it is shared by all instances, so one draw
        /// pass must finish before another control starts its own.
        /// </summary>
        private static EvolutionPensionsRetraite_Graph EvolutionPensionsRetraite;

        /// <summary>
        /// Values for the first series, in euros; CalculerCourbes divides each by
        /// CoefficientEchelle and reads XAxisLabels at the same index.
        /// </summary>
        public static readonly DependencyProperty ListeDePointsProperty = DependencyProperty.Register(
            ListeDePointsPropertyName, typeof(List<double>), typeof(EvolutionPensionsRetraite_Graph), new UIPropertyMetadata());
        /// <summary>
        /// Optional second series; when null, the second chart series is hidden. When set, it must
        /// hold at least as many entries as ListeDePoints, since it is read with the same index.
        /// </summary>
        public static readonly DependencyProperty ListeDePoints2Property = DependencyProperty.Register(
            ListeDePoints2PropertyName, typeof(List<double>), typeof(EvolutionPensionsRetraite_Graph), new UIPropertyMetadata());
        public static readonly DependencyProperty LegendeVisibleProperty = DependencyProperty.Register(
            LegendeVisiblePropertyName, typeof(bool), typeof(EvolutionPensionsRetraite_Graph), new UIPropertyMetadata(true));
        public static readonly DependencyProperty TitreProperty = DependencyProperty.Register(
            TitrePropertyName, typeof(string), typeof(EvolutionPensionsRetraite_Graph), new UIPropertyMetadata(string.Empty));
        public static readonly DependencyProperty TitreSerie1Property = DependencyProperty.Register(
            TitreSerie1PropertyName, typeof(string), typeof(EvolutionPensionsRetraite_Graph), new UIPropertyMetadata(string.Empty));
        public static readonly DependencyProperty TitreSerie2Property = DependencyProperty.Register(
            TitreSerie2PropertyName, typeof(string), typeof(EvolutionPensionsRetraite_Graph), new UIPropertyMetadata(string.Empty));
        public static readonly DependencyProperty PaletteCouleursProperty = DependencyProperty.Register(
            PaletteCouleursPropertyName, typeof(List<string>), typeof(EvolutionPensionsRetraite_Graph), new UIPropertyMetadata());
        public static readonly DependencyProperty UneCouleurParBarreProperty = DependencyProperty.Register(
            UneCouleurParBarrePropertyName, typeof(bool), typeof(EvolutionPensionsRetraite_Graph), new UIPropertyMetadata());
        /// <summary>
        /// Divisor applied to raw values before plotting, 1000 by default. Only 1 and 1000 receive
        /// a Y-axis label pattern; any other value keeps the axis's default labels.
        /// </summary>
        public static readonly DependencyProperty CoefficientEchelleProperty = DependencyProperty.Register(
            CoefficientEchellePropertyName, typeof(int), typeof(EvolutionPensionsRetraite_Graph), new UIPropertyMetadata(1000));
        /// <summary>
        /// When true, CalculerCourbes tracks the extreme plotted heights and
        /// MettreGraphiqueAEchelle fits the Y range to them; when false the new axis keeps the
        /// range the chart computes.
        /// </summary>
        public static readonly DependencyProperty OptimiserEchelleProperty = DependencyProperty.Register(
            OptimiserEchellePropertyName, typeof(bool), typeof(EvolutionPensionsRetraite_Graph), new UIPropertyMetadata(false));
        /// <summary>
        /// Used only when OptimiserEchelle is true: pins the fitted range minimum to 0 instead of
        /// the computed lower margin.
        /// </summary>
        public static readonly DependencyProperty AbscisseEnZeroProperty = DependencyProperty.Register(
            AbscisseEnZeroPropertyName, typeof(bool), typeof(EvolutionPensionsRetraite_Graph), new UIPropertyMetadata(false));
        public static readonly DependencyProperty XAxisLabelsProperty = DependencyProperty.Register(
            XAxisLabelsPropertyName, typeof(List<string>), typeof(EvolutionPensionsRetraite_Graph), new UIPropertyMetadata());
        public static readonly DependencyProperty YAxisLabelProperty = DependencyProperty.Register(
            YAxisLabelPropertyName, typeof(string), typeof(EvolutionPensionsRetraite_Graph), new UIPropertyMetadata(string.Empty));
        /// <summary>
        /// Chooses how CalculerCourbes measures extremes: summed per category when true, each
        /// series separately when false. It does not change how the series are drawn.
        /// </summary>
        public static readonly DependencyProperty IsStackedBarProperty = DependencyProperty.Register(
            IsStackedBarPropertyName, typeof(bool), typeof(EvolutionPensionsRetraite_Graph), new UIPropertyMetadata(true));
        /// <summary>
        /// Redraw trigger: WPF calls DessinerGraphique only when the value actually changes, so a
        /// caller must reset it to false before setting it to true again. The reset also runs the
        /// callback, which then skips drawing but still exports the PNG if a save path is set.
        /// </summary>
        public static readonly DependencyProperty ExecuteDessinerGraphiqueProperty = DependencyProperty.Register(
            ExecuteDessinerGraphiquePropertyName, typeof(bool), typeof(EvolutionPensionsRetraite_Graph), new UIPropertyMetadata(false, DessinerGraphique));

        public bool EnPhase2 { get; set; }

        #region public

        public EvolutionPensionsRetraite_Graph()
        {
            this.InitializeComponent();
        }

        public List<double> ListeDePoints
        {
            get { return (List<double>)this.GetValue(ListeDePointsProperty); }
            set { this.SetValue(ListeDePointsProperty, value); }
        }
        public List<double> ListeDePoints2
        {
            get { return (List<double>)this.GetValue(ListeDePoints2Property); }
            set { this.SetValue(ListeDePoints2Property, value); }
        }
        public bool LegendeVisible
        {
            get { return (bool)this.GetValue(LegendeVisibleProperty); }
            set { this.SetValue(LegendeVisibleProperty, value); }
        }
        public string Titre
        {
            get { return (string)this.GetValue(TitreProperty); }
            set { this.SetValue(TitreProperty, value); }
        }
        public string TitreSerie1
        {
            get { return (string)this.GetValue(TitreSerie1Property); }
            set { this.SetValue(TitreSerie1Property, value); }
        }
        public string TitreSerie2
        {
            get { return (string)this.GetValue(TitreSerie2Property); }
            set { this.SetValue(TitreSerie2Property, value); }
        }
        public List<string> PaletteCouleurs
        {
            get { return (List<string>)this.GetValue(PaletteCouleursProperty); }
            set { this.SetValue(PaletteCouleursProperty, value); }
        }
        public bool UneCouleurParBarre
        {
            get { return (bool)this.GetValue(UneCouleurParBarreProperty); }
            set { this.SetValue(UneCouleurParBarreProperty, value); }
        }
        public int CoefficientEchelle
        {
            get { return (int)this.GetValue(CoefficientEchelleProperty); }
            set { this.SetValue(CoefficientEchelleProperty, value); }
        }
        public bool OptimiserEchelle
        {
            get { return (bool)this.GetValue(OptimiserEchelleProperty); }
            set { this.SetValue(OptimiserEchelleProperty, value); }
        }
        public bool AbscisseEnZero
        {
            get { return (bool)this.GetValue(AbscisseEnZeroProperty); }
            set { this.SetValue(AbscisseEnZeroProperty, value); }
        }
        public List<string> XAxisLabels
        {
            get { return (List<string>)this.GetValue(XAxisLabelsProperty); }
            set { this.SetValue(XAxisLabelsProperty, value); }
        }
        public string YAxisLabel
        {
            get { return (string)this.GetValue(YAxisLabelProperty); }
            set { this.SetValue(YAxisLabelProperty, value); }
        }
        public bool IsStackedBar
        {
            get { return (bool)this.GetValue(IsStackedBarProperty); }
            set { this.SetValue(IsStackedBarProperty, value); }
        }
        public bool ExecuteDessinerGraphique
        {
            get { return (bool)this.GetValue(ExecuteDessinerGraphiqueProperty); }
            set { this.SetValue(ExecuteDessinerGraphiqueProperty, value); }
        }

        #endregion

        #region private

        /// <summary>
        /// Change callback for ExecuteDessinerGraphique. InitialiserElementsGraphique replaces the
        /// Y axis, so CalculerCourbes must run after it for its fitted range to land on the new
        /// axis; ChargerDonneesSeries needs the lists CalculerCourbes builds, and
        /// AjusterAffichageTailleEcran runs last because it reads list1's count.
        /// </summary>
        private static void DessinerGraphique(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            // Exceptions from helpers without their own handler, such as ChargerDonneesSeries, end
            // in the catch below and also skip the PNG export.
            try
            {
                EvolutionPensionsRetraite = (EvolutionPensionsRetraite_Graph)d;

                if (Convert.ToBoolean(e.NewValue))
                {
                    InitialiserElementsGraphique();
                    CalculerCourbes();

                    ChargerDonneesSeries();
                    AjusterAffichageTailleEcran();
                }

                // Any existing file at the save path is deleted before the chart control writes a
                // new PNG there.
                if (!string.IsNullOrEmpty(EvolutionPensionsRetraite.SavePathScreenShot))
                {
                    if (System.IO.File.Exists(EvolutionPensionsRetraite.SavePathScreenShot))
                    {
                        System.IO.File.Delete(EvolutionPensionsRetraite.SavePathScreenShot);
                    }
                    EvolutionPensionsRetraite.chartCtrl.ExportToImage(EvolutionPensionsRetraite.SavePathScreenShot, new ImageExportOptions(System.Drawing.Imaging.ImageFormat.Png));
                }
            }
            catch (Exception ex)
            {
                Trace.WriteLine("ucGraphWPF_Histo.DessinerGraphique" + ex.Message);
            }

        }

        /// <summary>
        /// Builds list1 and list2 from the raw value lists and, with OptimiserEchelle, collects the
        /// lowest and highest plotted heights for MettreGraphiqueAEchelle. min starts at
        /// Double.MaxValue so the first point always replaces it; max starts at 0, so the fitted
        /// maximum is never below 0.
        /// </summary>
        protected static void CalculerCourbes()
        {
            double point1 = 0, point2 = 0;
            double max = 0;
            double min = 0;

            min = Double.MaxValue;

            bool Graph2 = false;

            try
            {
                EvolutionPensionsRetraite.list1 = new List<SeriesPoint>();

                if (EvolutionPensionsRetraite.ListeDePoints2 != null)
                {
                    EvolutionPensionsRetraite.list2 = new List<SeriesPoint>();
                    Graph2 = true;
                }
                else
                {
                    EvolutionPensionsRetraite.list2 = null;
                }

                // XAxisLabels is indexed with the same i, so it must hold at least
                // ListeDePoints.Count labels; a shorter list, or a null ListeDePoints, throws into
                // the catch below and leaves the lists partly filled with no range fitted.
                for (int i = 0; i <= EvolutionPensionsRetraite.ListeDePoints.Count - 1; i++)
                {
                    // Scales and clamps each value: 23456 with coefficient 1000 gives 23.456,
                    // while 0 or a negative value becomes 0.01, so every category keeps a tiny
                    // bar.
                    point1 = Math.Max(EvolutionPensionsRetraite.ListeDePoints[i] / EvolutionPensionsRetraite.CoefficientEchelle, 0.01);
                    EvolutionPensionsRetraite.list1.Add(new SeriesPoint(EvolutionPensionsRetraite.XAxisLabels[i], point1));

                    if (Graph2)
                    {
                        point2 = Math.Max(EvolutionPensionsRetraite.ListeDePoints2[i] / EvolutionPensionsRetraite.CoefficientEchelle, 0.01);
                        EvolutionPensionsRetraite.list2.Add(new SeriesPoint(EvolutionPensionsRetraite.XAxisLabels[i], point2));
                    }

                    if (EvolutionPensionsRetraite.OptimiserEchelle)
                    {
                        if (EvolutionPensionsRetraite.IsStackedBar)
                        {
                            // Stacked bars count by their total height; without a second series
                            // point2 stays 0, so the total is point1 alone.
                            max = Math.Max(max, point1 + point2);
                            min = Math.Min(min, point1 + point2);

                        }
                        else
                        {
                            // Unstacked, each bar counts on its own. Without a second series
                            // point2 stays 0, so min becomes 0: points 5 and 8 give max 8 and min
                            // 0.
                            max = Math.Max(max, Math.Max(point1, point2));
                            min = Math.Min(min, Math.Min(point1, point2));
                        }

                    }
                }

                if (EvolutionPensionsRetraite.OptimiserEchelle)
                {
                    MettreGraphiqueAEchelle(min, max);
                }

            }
            catch (Exception ex)
            {
                Trace.WriteLine("ucGraphWPF_Histo.CalculerCourbes" + ex.Message);
            }

        }

        /// <summary>
        /// Sets the Y range with a 20% margin above and 5% below the data spread. Example: yMin 10
        /// and yMax 30 give a spread of 20, so the range runs from 9 to 34. Equal bounds give a
        /// zero spread, so the range is widened by 1 each way: 5 and 5 become 4 to 6.
        /// </summary>
        protected static void MettreGraphiqueAEchelle(double yMin, double yMax)
        {
            double minVal, maxVal;

            double ecart = yMax - yMin;
            maxVal = yMax + ecart * 0.2;
            minVal = yMin - ecart * 0.05;
            if (maxVal == minVal)
            {
                maxVal++;
                minVal--;
            }

            // The axis freshly created by InitialiserElementsGraphique may have no WholeRange yet,
            // so one is created before its bounds are set.
            if ((((XYDiagram2D)EvolutionPensionsRetraite.chartCtrl.Diagram).AxisY).WholeRange == null)
            {
                ((XYDiagram2D)EvolutionPensionsRetraite.chartCtrl.Diagram).AxisY.WholeRange = new Range();
            }
            if (EvolutionPensionsRetraite.AbscisseEnZero)
            {
                (((XYDiagram2D)EvolutionPensionsRetraite.chartCtrl.Diagram).AxisY).WholeRange.MinValue = 0;
            }
            else
            {
                (((XYDiagram2D)EvolutionPensionsRetraite.chartCtrl.Diagram).AxisY).WholeRange.MinValue = minVal;
            }
            (((XYDiagram2D)EvolutionPensionsRetraite.chartCtrl.Diagram).AxisY).WholeRange.MaxValue = maxVal;

        }

        /// <summary>
        /// Rebuilds palette, axes and series settings before each draw; because AxisY and AxisX are
        /// replaced each time, a range fitted by an earlier draw does not survive. Empty or missing
        /// value lists are only traced, not rejected. A null PaletteCouleurs throws in the loop
        /// and, through the catch, skips every setting after it.
        /// </summary>
        protected static void InitialiserElementsGraphique()
        {
            try
            {
                if (EvolutionPensionsRetraite.ListeDePoints == null || (EvolutionPensionsRetraite.ListeDePoints.Count == 0))
                    Trace.WriteLine("ListeDePoints vide");

                if (EvolutionPensionsRetraite.ListeDePoints2 != null && (EvolutionPensionsRetraite.ListeDePoints2.Count == 0))
                    Trace.WriteLine("ListeDePoints2 vide");

                if (EvolutionPensionsRetraite.chartCtrl != null)
                {
                    // Palette la liste "PaletteCouleurs" avec une coleur par barre
                    CustomPalette myPalette = new CustomPalette();
                    // Each string goes through WPF's ColorConverter, so it may be a named color or
                    // a hex form such as "#FF0000"; a string it cannot parse throws and stops
                    // initialisation in the same way.
                    foreach (string col in EvolutionPensionsRetraite.PaletteCouleurs)
                    {
                        myPalette.Colors.Add((Color)ColorConverter.ConvertFromString(col));
                    }

                    // With UneCouleurParBarre true, each point of the first series takes its own
                    // palette color; the second series is not changed here.
                    EvolutionPensionsRetraite.chartCtrl.Palette = myPalette;
                    ((XYSeries)((BarSeries2D)EvolutionPensionsRetraite.chartCtrl.Diagram.Series[0])).ColorEach = EvolutionPensionsRetraite.UneCouleurParBarre;

                    // Initialiser les axes
                    ((XYDiagram2D)EvolutionPensionsRetraite.chartCtrl.Diagram).AxisY = new AxisY2D()
                    {
                        Title = new AxisTitle(),
                        Label = new AxisLabel()
                    };
                    (((XYDiagram2D)EvolutionPensionsRetraite.chartCtrl.Diagram).AxisY).Title.Content = EvolutionPensionsRetraite.YAxisLabel;

                    // Axis labels follow the scale: whole euros with coefficient 1, and thousands
                    // with two decimals with 1000, so 23.456 reads 23.46 k€.
                    if (EvolutionPensionsRetraite.CoefficientEchelle == 1)
                    {
                        ((XYDiagram2D)EvolutionPensionsRetraite.chartCtrl.Diagram).AxisY.Label.TextPattern = "{V:n0} €";
                    }
                    else if (EvolutionPensionsRetraite.CoefficientEchelle == 1000)
                    {
                        ((XYDiagram2D)EvolutionPensionsRetraite.chartCtrl.Diagram).AxisY.Label.TextPattern = "{V:n2} k€";
                    }

                    ((XYDiagram2D)EvolutionPensionsRetraite.chartCtrl.Diagram).AxisX = new AxisX2D()
                    {
                        Label = new AxisLabel()
                    };
                    (((XYDiagram2D)EvolutionPensionsRetraite.chartCtrl.Diagram).AxisX).Label.FontSize = 18;
                    (((XYDiagram2D)EvolutionPensionsRetraite.chartCtrl.Diagram).AxisX).Label.FontWeight = FontWeights.Bold;
                    (((XYDiagram2D)EvolutionPensionsRetraite.chartCtrl.Diagram).AxisY).Label.FontSize = 18;
                    (((XYDiagram2D)EvolutionPensionsRetraite.chartCtrl.Diagram).AxisY).Label.FontWeight = FontWeights.Bold;

                    // Paramétrer les diagrames
                    // Diagram 1
                    EvolutionPensionsRetraite.chartCtrl.Diagram.Series[0].LabelsVisibility = true;
                    EvolutionPensionsRetraite.chartCtrl.Diagram.Series[0].ToolTipEnabled = true;
                    // Tooltips format the plotted value, already divided, so with coefficient 1000
                    // a bar of 23456 € shows a tooltip of 23 €, while its drawn label is rebuilt
                    // in full euros by OnCustomDrawSeriesPoint.
                    EvolutionPensionsRetraite.chartCtrl.Diagram.Series[0].ToolTipPointPattern = "{V:n0} €";
                    EvolutionPensionsRetraite.chartCtrl.Diagram.Series[0].ShowInLegend = true;

                    // Diagram 2
                    EvolutionPensionsRetraite.chartCtrl.Diagram.Series[1].Visible = EvolutionPensionsRetraite.ListeDePoints2 != null;
                    // Second-series settings depend only on whether ListeDePoints2 is set;
                    // ChargerDonneesSeries sets its visibility again from list2.
                    EvolutionPensionsRetraite.chartCtrl.Diagram.Series[1].LabelsVisibility = EvolutionPensionsRetraite.ListeDePoints2 != null;
                    EvolutionPensionsRetraite.chartCtrl.Diagram.Series[1].ToolTipEnabled = EvolutionPensionsRetraite.ListeDePoints2 != null;
                    EvolutionPensionsRetraite.chartCtrl.Diagram.Series[1].ToolTipPointPattern = "{V:n0} €";

                }
            }
            catch (Exception ex)
            {
                Trace.WriteLine("ucGraphWPF_Histo.InitialiserElementsGraphique()" + ex.Message);
            }

        }

        /// <summary>
        /// Replaces the points of both chart series with the lists from CalculerCourbes. The names
        /// set here are the keys OnCustomDrawSeriesPoint compares to choose the '+' prefix and font
        /// size, so both places must stay in step. There is no catch here; exceptions reach
        /// DessinerGraphique's handler.
        /// </summary>
        protected static void ChargerDonneesSeries()
        {
            // Tracé
            EvolutionPensionsRetraite.chartCtrl.Diagram.Series[0].Points.Clear();
            EvolutionPensionsRetraite.chartCtrl.Diagram.Series[0].Name = "Pensions";
            EvolutionPensionsRetraite.chartCtrl.Diagram.Series[0].Points.AddRange(EvolutionPensionsRetraite.list1.ToArray());

            if (EvolutionPensionsRetraite.list2 != null)
            {
                EvolutionPensionsRetraite.chartCtrl.Diagram.Series[1].Points.Clear();
                EvolutionPensionsRetraite.chartCtrl.Diagram.Series[1].Name = "EvolutionsPensions";
                EvolutionPensionsRetraite.chartCtrl.Diagram.Series[1].Points.AddRange(EvolutionPensionsRetraite.list2.ToArray());
                EvolutionPensionsRetraite.chartCtrl.Diagram.Series[1].Visible = true;
            }
            else
            {
                EvolutionPensionsRetraite.chartCtrl.Diagram.Series[1].Visible = false;
            }

        }

        /// <summary>
        /// Sizes the title by the control's Height and the bars by its Width. These are the set
        /// values, not the rendered size; when unset they are NaN, every comparison fails, and the
        /// result is title size 21 and a coefficient of 0.6.
        /// </summary>
        protected static void AjusterAffichageTailleEcran()
        {
            double coeff = 0;

            if (EvolutionPensionsRetraite.chartCtrl != null)
            {
                // Ajuster la taille du titre en fonction de Height
                if (EvolutionPensionsRetraite.Height < 300)
                {
                    ((Title)EvolutionPensionsRetraite.chartCtrl.Titles[0]).FontSize = 14;
                }
                else
                {
                    ((Title)EvolutionPensionsRetraite.chartCtrl.Titles[0]).FontSize = 21;
                }



                // Wider controls get narrower bars: over 1000 gives 0.4, over 600 gives 0.5,
                // otherwise 0.6, used as the BarWidth fraction.
                if (EvolutionPensionsRetraite.Width > 1000)
                {
                    coeff = 0.4;
                }
                else if (EvolutionPensionsRetraite.Width > 600)
                {
                    coeff = 0.5;
                }
                else
                {
                    coeff = 0.6;
                }

                coeff = AjusterCoefficient(coeff);

                AjusterLargeurBarres(coeff);
            }

        }

        /// <summary>
        /// Narrows bars further when there are few categories: one or none subtracts 0.2, two or
        /// three subtract 0.1. Example: Width 800 with 3 points gives 0.5 - 0.1 = 0.4; Width 1200
        /// with 1 point gives 0.4 - 0.2 = 0.2.
        /// </summary>
        private static double AjusterCoefficient(double coefficient)
        {
            // S'il y a peu de  points, dde courbes, on diminue la largeur des barres
            if (EvolutionPensionsRetraite.list1 != null)
            {
                if (EvolutionPensionsRetraite.list1.Count <= 1)
                {
                    coefficient -= 0.2;
                }
                else
                if (EvolutionPensionsRetraite.list1.Count <= 3)
                {
                    coefficient -= 0.1;
                }
            }

            return coefficient;
        }

        /// <summary>
        /// Applies the width to the first two series only when the diagram holds more than three
        /// series; otherwise the bars keep the width the chart already has.
        /// </summary>
        protected static void AjusterLargeurBarres(double coeff)
        {

            if (EvolutionPensionsRetraite.chartCtrl.Diagram.Series != null && EvolutionPensionsRetraite.chartCtrl.Diagram.Series.Count > 3)
            {
                BarSeries2D bs1 = (BarSeries2D)EvolutionPensionsRetraite.chartCtrl.Diagram.Series[0];
                BarSeries2D bs2 = (BarSeries2D)EvolutionPensionsRetraite.chartCtrl.Diagram.Series[1];

                if (bs1 != null)
                {
                    bs1.BarWidth = coeff;
                    bs2.BarWidth = coeff;
                }
            }

        }

        #endregion

        #region events entities

        /// <summary>
        /// Runs for each point as the chart draws it and rewrites its label in full euros, undoing
        /// the division made in CalculerCourbes. It reads this instance's CoefficientEchelle, not
        /// the static reference.
        /// </summary>
        protected void OnCustomDrawSeriesPoint(object sender, DevExpress.Xpf.Charts.CustomDrawSeriesPointEventArgs e)
        {
            try
            {
                if (e.Series != null && e.Series.Points != null && e.Series.Points.Count > 0)
                {
                    string devise = "€";
                    double val;

                    // Example: plotted 23.456 with coefficient 1000 gives 23456, shown with the
                    // current culture's group separator, as in "23,456 €".
                    val = e.SeriesPoint.Value * CoefficientEchelle;

                    #region Gérer les Labels, les afficher à partir de 0.01

                    // Only plotted values above 0.01 get a label; a zero input clamped to 0.01
                    // stays unlabelled whatever the coefficient.
                    if (e.SeriesPoint.Value > 0.01)
                    {

                        // Second-series points are increases, so their label gets a leading '+'.
                        if (e.Series.Name == "EvolutionsPensions")
                        {
                            e.LabelText = string.Format("+ {0} {1}", val.ToString("#,#"), devise);
                        }
                        else
                        {
                            e.LabelText = string.Format("{0} {1}", val.ToString("#,#"), devise);
                        }
                    }
                    else
                    {
                        e.LabelText = string.Empty;
                    }

                    // The font size is set on the whole series each time one of its points is
                    // drawn: 24 for increases, 18 for pensions.
                    if (e.Series.Name == "EvolutionsPensions")
                    {
                        e.Series.FontSize = 24;
                    }
                    else
                    {
                        e.Series.FontSize = 18;

                    }

                    #endregion
                }

            }
            catch (Exception ex)
            {
                Trace.WriteLine("ucGraphWPF_Histo.OnCustomDrawSeriesPoint()" + ex.Message);
            }

        }
        #endregion

    }
}
