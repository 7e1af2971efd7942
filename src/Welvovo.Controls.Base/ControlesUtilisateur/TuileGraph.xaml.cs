/*
 * A DevExpress layout Tile that hosts a chart object in Graph, with a requested width and height,
 * plus the layout values GroupName and FlowBreak and an ordering number. Graph is typed object, so
 * any content can be supplied and the XAML decides how it is shown. PersistID keeps its value in a
 * private field and updates Name when a different value arrives. The class declares
 * PropertyChanged for INotifyPropertyChanged.
 */
namespace Welvovo.Controls.Base.ControlesUtilisateur
{
    using System.ComponentModel;
    using System.Windows;
    using DevExpress.Xpf.LayoutControl;

    /// <summary>
    ///     Logique d'interaction pour TuileGraph.xaml
    /// </summary>
    public partial class TuileGraph : Tile, INotifyPropertyChanged
    {
        #region PersistID

        /// <summary>
        /// Backing store for PersistID, compared on each set to skip repeated values.
        /// </summary>
        string persistID;

        /// <summary>
        /// Plain auto-property with no change notice; a binding reads it only when the binding is
        /// evaluated.
        /// </summary>
        public int NumOrdre { get; set; }

        public string PersistID
        {
            get { return persistID; }
            set
            {
                // Acts only when the id actually changes, so setting the same id again leaves both
                // Name and the field untouched.
                if (persistID != value)
                {
                    Name = value;
                    persistID = value;
                }
            }
        }
        #endregion

        public const string GroupNamePropertyName = "GroupName";

        /// <summary>
        /// GroupName defaults to an empty string rather than null.
        /// </summary>
        public static readonly DependencyProperty GroupNameProperty = DependencyProperty.Register(
            GroupNamePropertyName,
            typeof(string),
            typeof(TuileGraph),
            new UIPropertyMetadata(string.Empty));

        public string GroupName
        {
            get { return (string)GetValue(GroupNameProperty); }
            set { SetValue(GroupNameProperty, value); }
        }

        public const string GraphPropertyName = "Graph";
        /// <summary>
        /// Typed object with a null default, so the tile is empty until a chart or other content is
        /// assigned.
        /// </summary>
        public static readonly DependencyProperty GraphProperty = DependencyProperty.Register(
            GraphPropertyName,
            typeof(object),
            typeof(TuileGraph),
            new UIPropertyMetadata(propertyChangedCallback: null));
       
        public object Graph
        {
            get { return GetValue(GraphProperty); }
            set { SetValue(GraphProperty, value); }
        }

        public TuileGraph()
        {
            InitializeComponent();
        }
        
        public event PropertyChangedEventHandler PropertyChanged;

        public const string FlowBreakPropertyName = "FlowBreak";
        /// <summary>
        /// FlowBreak defaults to false.
        /// </summary>
        public static readonly DependencyProperty FlowBreakProperty = DependencyProperty.Register(
            FlowBreakPropertyName,
            typeof(bool),
            typeof(TuileGraph),
            new UIPropertyMetadata(false));

        public bool FlowBreak
        {
            get { return (bool) GetValue(FlowBreakProperty); }
            set { SetValue(FlowBreakProperty, value); }
        }

        public const string GraphWidthPropertyName = "GraphWidth";
        /// <summary>
        /// Width and height each default to 500 device-independent units until they are set.
        /// </summary>
        public static readonly DependencyProperty GraphWidthProperty = DependencyProperty.Register(
            nameof(GraphWidth),
            typeof(double),
            typeof(TuileGraph),
            new UIPropertyMetadata(500D));

        public double GraphWidth
        {
            get { return (double)GetValue(GraphWidthProperty); }
            set { SetValue(GraphWidthProperty, value); }
        }

        public const string GraphHeightPropertyName = "GraphHeight";
        public static readonly DependencyProperty GraphHeightProperty = DependencyProperty.Register(
            nameof(GraphHeight),
            typeof(double),
            typeof(TuileGraph),
            new UIPropertyMetadata(500D));

        public double GraphHeight
        {
            get { return (double)GetValue(GraphHeightProperty); }
            set { SetValue(GraphHeightProperty, value); }
        }        
    }
}
