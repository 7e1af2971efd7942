/*
 * Displays a strip of tiles that scrolls sideways. Tile size, tile colours, strip colour and a
 * zoom button's visibility are exposed as dependency properties for the markup. The only behaviour
 * in code turns the vertical mouse wheel into horizontal scrolling of a ScrollViewer, so the strip
 * can be moved along with an ordinary wheel.
 */
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using System.Windows.Media;

namespace Welvovo.Controls.VNext.ControlesUtilisateur
{
    /// <summary>
    /// Logique d'interaction pour CheminDeFerVNext.xaml
    /// </summary>
    public partial class CheminDeFerVNext : UserControl
    {
        /// <summary>
        /// String names of the properties below, each matching the name given at registration.
        /// </summary>
        public const string VisibilityTuileButtonZoomRisPropertyName = "VisibilityTuileButtonZoomRis";
        public const string CheminDeFerColorPropertyName = "CheminDeFerColor";
        public const string WidthTuileVNextPropertyName = "WidthTuileVNext";
        public const string HeightTuileVNextPropertyName = "HeightTuileVNext";
        public const string BackgroundTuileVNextPropertyName = "BackgroundTuileVNext";
        public const string ForegroundTuileVNextPropertyName = "ForegroundTuileVNext";



        /// <summary>
        /// Visibility Tuile Zoom d'une tuile résultat :
        /// </summary>
        public static readonly DependencyProperty VisibilityTuileButtonZoomRisProperty = DependencyProperty.Register(
            nameof(VisibilityTuileButtonZoomRis), typeof(Visibility), typeof(CheminDeFerVNext), new UIPropertyMetadata(Visibility.Collapsed));

        /// <summary>
        /// Collapsed by default, so the zoom button takes no layout space until a caller makes it
        /// Visible.
        /// </summary>
        public Visibility VisibilityTuileButtonZoomRis
        {
            get { return (Visibility)GetValue(VisibilityTuileButtonZoomRisProperty); }
            set { SetValue(VisibilityTuileButtonZoomRisProperty, value); }
        }


        /// <summary>
        /// Gets or sets Couleur du chemin de fer
        /// </summary>
        public static readonly DependencyProperty CheminDeFerColorProperty = DependencyProperty.Register(
            nameof(CheminDeFerColor), typeof(Brush), typeof(CheminDeFerVNext), new UIPropertyMetadata(new SolidColorBrush(Colors.Black)));

        /// <summary>
        /// The default brush in the metadata is created once, and that same object serves as the
        /// default for every instance of this control.
        /// </summary>
        public Brush CheminDeFerColor
        {
            get { return (Brush)GetValue(CheminDeFerColorProperty); }
            set { SetValue(CheminDeFerColorProperty, value); }
        }

        /// <summary>
        /// Gets or Sets Largeur de la tuile
        /// </summary>
        public static readonly DependencyProperty WidthTuileVNextProperty = DependencyProperty.Register(
            nameof(WidthTuileVNext), typeof(double), typeof(CheminDeFerVNext), new UIPropertyMetadata(150.0));

        /// <summary>
        /// Both tile dimensions default to 150 device-independent pixels, which gives square tiles
        /// unless one of them is changed.
        /// </summary>
        public double WidthTuileVNext
        {
            get { return (double)GetValue(WidthTuileVNextProperty); }
            set { SetValue(WidthTuileVNextProperty, value); }
        }

        /// <summary>
        /// Gets or Sets Hauteur de la tuile
        /// </summary>
        public static readonly DependencyProperty HeightTuileVNextProperty = DependencyProperty.Register(
            nameof(HeightTuileVNext), typeof(double), typeof(CheminDeFerVNext), new UIPropertyMetadata(150.0));

        public double HeightTuileVNext
        {
            get { return (double)GetValue(HeightTuileVNextProperty); }
            set { SetValue(HeightTuileVNextProperty, value); }
        }

        /// <summary>
        /// Gets or Sets Couleur de la tuile
        /// </summary>
        public static readonly DependencyProperty BackgroundTuileVNextProperty = DependencyProperty.Register(
            nameof(BackgroundTuileVNext), typeof(SolidColorBrush), typeof(CheminDeFerVNext), new UIPropertyMetadata(Brushes.Transparent));

        public SolidColorBrush BackgroundTuileVNext
        {
            get { return (SolidColorBrush)GetValue(BackgroundTuileVNextProperty); }
            set { SetValue(BackgroundTuileVNextProperty, value); }
        }
        /// <summary>
        /// Gets or Sets Couleur des numbers
        /// </summary>
        public static readonly DependencyProperty ForegroundTuileVNextProperty = DependencyProperty.Register(
            nameof(ForegroundTuileVNext), typeof(SolidColorBrush), typeof(CheminDeFerVNext), new UIPropertyMetadata(Brushes.White));

        /// <summary>
        /// Defaults to White over a Transparent tile background, so the numbers show in white
        /// against whatever lies behind the tile.
        /// </summary>
        public SolidColorBrush ForegroundTuileVNext
        {
            get { return (SolidColorBrush)GetValue(ForegroundTuileVNextProperty); }
            set { SetValue(ForegroundTuileVNextProperty, value); }
        }

        public CheminDeFerVNext()
        {
            InitializeComponent();
        }


        /// <summary>
        /// Handles the tunnelling wheel event, so it runs before the ScrollViewer's own vertical
        /// wheel handling. A sender that is not a ScrollViewer is ignored and the event is left
        /// unhandled.
        /// </summary>
        private void ScrollViewer_PreviewMouseWheel(object sender, MouseWheelEventArgs e)
        {
            if (!(sender is ScrollViewer scv))
                return;

            // Turning the wheel away from the user (positive Delta) moves left, and turning it
            // toward the user moves right; a Delta of 0 also goes right. Each event moves one line
            // whatever the size of Delta, so a delta of 120 and a delta of 240 scroll the same
            // amount.
            if (e.Delta > 0)
                scv.LineLeft();
            else
                scv.LineRight();
            // Marking the event handled also stops the matching bubbling MouseWheel. The
            // ScrollViewer therefore does not scroll vertically as well, and parent scroll areas
            // do not react.
            e.Handled = true;
        }
    }
}
