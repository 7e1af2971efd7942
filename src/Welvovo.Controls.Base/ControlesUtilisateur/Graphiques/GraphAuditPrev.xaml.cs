/*
 * Hosts a chart and exposes its titles, axis titles, five tooltip titles, a tooltip switch, a
 * title font size, a size and a series collection as dependency properties, so they can be set or
 * bound. Every property is a plain GetValue/SetValue wrapper paired with a public name constant.
 * Register uses the constant, so the name that bindings look up and the registered name stay the
 * same. The only code-behind logic is the Unloaded handler, which detaches the series from the
 * chart.
 */
using System;
using System.Windows;
using System.Windows.Controls;
using Syncfusion.UI.Xaml.Charts;

namespace Welvovo.Controls.Base.ControlesUtilisateur.Graphiques
{
    public partial class GraphAuditPrev : UserControl
    {
        /// <summary>
        /// Plain auto-property rather than a dependency property, so it raises no change
        /// notification and cannot be the target of a binding.
        /// </summary>
        public bool IsChartSaving { get; set; }

        public GraphAuditPrev()
        {
            InitializeComponent();
            // Subscribed in the constructor, so every instance clears its chart series when it
            // leaves the visual tree.
            Unloaded += GraphAuditPrev_Unloaded;
        }

        private void GraphAuditPrev_Unloaded(object sender, RoutedEventArgs e)
        {
            // Setting Series to null drops the chart's references to its series objects; nothing
            // in this class restores them on a later Loaded.
            myChart.Series = null;
        }

        #region Dependancy Property

        public const string PathToSavePropertyName = "PathToSave";

        /// <summary>
        /// Each name constant is passed to Register and must stay equal to its wrapper property's
        /// name, because XAML and bindings find the property by this string.
        /// </summary>
        public const string ToolTipTitreItem1PropertyName = "ToolTipTitreItem1";

        /// <summary>
        /// The default is an empty string, so the getter returns empty rather than null until a
        /// value is set; the other string properties register "" as their default, which is the
        /// same value.
        /// </summary>
        public static readonly DependencyProperty ToolTipTitreItem1Property
            = DependencyProperty.Register(
                ToolTipTitreItem1PropertyName,
                typeof(string),
                typeof(GraphAuditPrev),
                new UIPropertyMetadata(string.Empty));

        /// <summary>
        /// WPF bindings and XAML call SetValue directly and bypass this wrapper, so logic added to
        /// get or set would not run for them; the same holds for every wrapper in this class.
        /// </summary>
        public string ToolTipTitreItem1
        {
            get
            {
                return (string)GetValue(ToolTipTitreItem1Property);
            }
            set
            {
                SetValue(ToolTipTitreItem1Property, value);
            }
        }

        /// <summary>
        /// Second of five tooltip titles, all registered the same way; only the name differs.
        /// </summary>
        public const string ToolTipTitreItem2PropertyName = "ToolTipTitreItem2";

        public static readonly DependencyProperty ToolTipTitreItem2Property
            = DependencyProperty.Register(
                ToolTipTitreItem2PropertyName,
                typeof(string),
                typeof(GraphAuditPrev),
                new UIPropertyMetadata(""));

        public string ToolTipTitreItem2
        {
            get
            {
                return (string)GetValue(ToolTipTitreItem2Property);
            }
            set
            {
                SetValue(ToolTipTitreItem2Property, value);
            }
        }

        public const string ToolTipTitreItem3PropertyName = "ToolTipTitreItem3";

        public static readonly DependencyProperty ToolTipTitreItem3Property
            = DependencyProperty.Register(
                ToolTipTitreItem3PropertyName,
                typeof(string),
                typeof(GraphAuditPrev),
                new UIPropertyMetadata(""));

        public string ToolTipTitreItem3
        {
            get
            {
                return (string)GetValue(ToolTipTitreItem3Property);
            }
            set
            {
                SetValue(ToolTipTitreItem3Property, value);
            }
        }

        public const string ToolTipTitreItem4PropertyName = "ToolTipTitreItem4";

        public static readonly DependencyProperty ToolTipTitreItem4Property
            = DependencyProperty.Register(
                ToolTipTitreItem4PropertyName,
                typeof(string),
                typeof(GraphAuditPrev),
                new UIPropertyMetadata(""));

        public string ToolTipTitreItem4
        {
            get
            {
                return (string)GetValue(ToolTipTitreItem4Property);
            }
            set
            {
                SetValue(ToolTipTitreItem4Property, value);
            }
        }

        public const string ToolTipTitreItem5PropertyName = "ToolTipTitreItem5";

        public static readonly DependencyProperty ToolTipTitreItem5Property
            = DependencyProperty.Register(
                ToolTipTitreItem5PropertyName,
                typeof(string),
                typeof(GraphAuditPrev),
                new UIPropertyMetadata(""));

        public string ToolTipTitreItem5
        {
            get
            {
                return (string)GetValue(ToolTipTitreItem5Property);
            }
            set
            {
                SetValue(ToolTipTitreItem5Property, value);
            }
        }

        /// <summary>
        /// The axis titles and the chart title follow the same pattern, each with an empty default.
        /// </summary>
        public const string TitreAxeXPropertyName = "TitreAxeX";

        public static readonly DependencyProperty TitreAxeXProperty
            = DependencyProperty.Register(
                TitreAxeXPropertyName,
                typeof(string),
                typeof(GraphAuditPrev),
                new UIPropertyMetadata(""));

        public string TitreAxeX
        {
            get
            {
                return (string)GetValue(TitreAxeXProperty);
            }
            set
            {
                SetValue(TitreAxeXProperty, value);
            }
        }

        public const string TitreAxeYPropertyName = "TitreAxeY";

        public static readonly DependencyProperty TitreAxeYProperty
            = DependencyProperty.Register(
                TitreAxeYPropertyName,
                typeof(string),
                typeof(GraphAuditPrev),
                new UIPropertyMetadata(""));

        public string TitreAxeY
        {
            get
            {
                return (string)GetValue(TitreAxeYProperty);
            }
            set
            {
                SetValue(TitreAxeYProperty, value);
            }
        }

        public const string TitreDuGraphiquePropertyName = "TitreDuGraphique";

        public static readonly DependencyProperty TitreDuGraphiqueProperty
            = DependencyProperty.Register(
                TitreDuGraphiquePropertyName,
                typeof(string),
                typeof(GraphAuditPrev),
                new UIPropertyMetadata(""));

        public string TitreDuGraphique
        {
            get
            {
                return (string)GetValue(TitreDuGraphiqueProperty);
            }
            set
            {
                SetValue(TitreDuGraphiqueProperty, value);
            }
        }

        public const string ShowToolTipPropertyName = "ShowToolTip";

        /// <summary>
        /// Defaults to false, so tooltips stay off until a caller turns them on.
        /// </summary>
        public static readonly DependencyProperty ShowToolTipProperty
            = DependencyProperty.Register(
                ShowToolTipPropertyName,
                typeof(bool),
                typeof(GraphAuditPrev),
                new UIPropertyMetadata(false));

        public bool ShowToolTip
        {
            get
            {
                return (bool)GetValue(ShowToolTipProperty);
            }
            set
            {
                SetValue(ShowToolTipProperty, value);
            }
        }

        public const string TitleFontSizePropertyName = "TitleFontSize";

        /// <summary>
        /// The default is read from the application resources once, when the static field is first
        /// initialised. It needs Application.Current to exist and the resource to hold a double,
        /// and later changes to that resource do not change this default.
        /// </summary>
        public static readonly DependencyProperty TitleFontSizeProperty
            = DependencyProperty.Register(
                TitleFontSizePropertyName,
                typeof(Double),
                typeof(GraphAuditPrev),
                new UIPropertyMetadata((Double)Application.Current.TryFindResource("TaillePoliceTresTresGrande")));

        public Double TitleFontSize
        {
            get
            {
                return (Double)GetValue(TitleFontSizeProperty);
            }
            set
            {
                SetValue(TitleFontSizeProperty, value);
            }
        }

        public const string TitlePropertyName = "Title";

        /// <summary>
        /// Title is a separate string property, independent of TitreDuGraphique.
        /// </summary>
        public static readonly DependencyProperty TitleProperty
            = DependencyProperty.Register(
                TitlePropertyName,
                typeof(string),
                typeof(GraphAuditPrev),
                new UIPropertyMetadata(string.Empty));

        public string Title
        {
            get
            {
                return (string)GetValue(TitleProperty);
            }
            set
            {
                SetValue(TitleProperty, value);
            }
        }

        public const string WidthGraphPropertyName = "WidthGraph";

        /// <summary>
        /// The size defaults to 900 wide and 600 high and is typed int, so fractional sizes cannot
        /// be stored.
        /// </summary>
        public static readonly DependencyProperty WidthGraphProperty
            = DependencyProperty.Register(
                WidthGraphPropertyName,
                typeof(int),
                typeof(GraphAuditPrev),
                new UIPropertyMetadata(900));

        public int WidthGraph
        {
            get
            {
                return (int)GetValue(WidthGraphProperty);
            }
            set
            {
                SetValue(WidthGraphProperty, value);
            }
        }

        public const string HeightGraphPropertyName = "HeightGraph";

        public static readonly DependencyProperty HeightGraphProperty
            = DependencyProperty.Register(
                HeightGraphPropertyName,
                typeof(int),
                typeof(GraphAuditPrev),
                new UIPropertyMetadata(600));

        public int HeightGraph
        {
            get
            {
                return (int)GetValue(HeightGraphProperty);
            }
            set
            {
                SetValue(HeightGraphProperty, value);
            }
        }

        public const string StakingColumnSeriesCollectionPropertyName = "StakingColumnSeriesCollection";

        /// <summary>
        /// Defaults to null, so there are no series until a caller supplies a collection.
        /// </summary>
        public static readonly DependencyProperty StakingColumnSeriesCollectionProperty
            = DependencyProperty.Register(StakingColumnSeriesCollectionPropertyName,
                typeof(ChartSeriesCollection),
                typeof(GraphAuditPrev),
                new UIPropertyMetadata(null));

        public ChartSeriesCollection StakingColumnSeriesCollection
        {
            get
            {
                return (ChartSeriesCollection)GetValue(StakingColumnSeriesCollectionProperty);
            }
            set
            {
                SetValue(StakingColumnSeriesCollectionProperty, value);
            }
        }

        #endregion Dependancy Property
    }
}
