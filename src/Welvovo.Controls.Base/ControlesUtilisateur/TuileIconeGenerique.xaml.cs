/*
 * An icon tile with a title, an icon and related text, with its own brushes and font sizes for the
 * XAML to bind. The defaults for the text size and the three brushes are looked up once in the
 * application resources, when the type's static fields are set up. Later changes to those
 * resources do not reach the defaults. TuileIconVisibility controls the icon, and
 * PrevissimaVisibility is derived as its opposite so the other element takes the icon's place.
 */
namespace Welvovo.Controls.Base.ControlesUtilisateur
{
    using System.Windows;
    using System.Windows.Media;
    using Welvovo.FontWelvovo;

    public partial class TuileIconeGenerique
    {
        public TuileIconeGenerique()
        {
            InitializeComponent();
        }

        public const string FontSizeTextPropertyName = "FontSizeText";
        /// <summary>
        /// The default comes from the resource "TaillePoliceTresTresGrande", read once and cast to
        /// double. Application.Current must exist and hold that key as a double before the type is
        /// first used. A missing key gives null, and the unboxing cast to double throws on null.
        /// </summary>
        public static readonly DependencyProperty FontSizeTextProperty = DependencyProperty.Register(
            nameof(FontSizeText),
            typeof(double),
            typeof(TuileIconeGenerique),
            new UIPropertyMetadata((double) Application.Current.TryFindResource("TaillePoliceTresTresGrande")));

        public double FontSizeText
        {
            get => (double) GetValue(FontSizeTextProperty);
            set => SetValue(FontSizeTextProperty, value);
        }

        public const string TitlePropertyName = "Title";
        /// <summary>
        /// Title defaults to an empty string.
        /// </summary>
        public static readonly DependencyProperty TitleProperty = DependencyProperty.Register(
            nameof(Title),
            typeof(string),
            typeof(TuileIconeGenerique),
            new UIPropertyMetadata(string.Empty));

        public string Title
        {
            get => (string) GetValue(TitleProperty);
            set => SetValue(TitleProperty, value);
        }

        public const string ColorBorderPropertyName = "ColorBorder";
        /// <summary>
        /// The border, title and foreground brushes share the same resource key as their default,
        /// each looked up once. TryFindResource returns null for a missing key, so all three would
        /// then default to null.
        /// </summary>
        public static readonly DependencyProperty ColorBorderProperty = DependencyProperty.Register(
            nameof(ColorBorder),
            typeof(Brush),
            typeof(TuileIconeGenerique),
            new UIPropertyMetadata(Application.Current.TryFindResource("ColorBrushTorverenGrisTresFonce")));

        public Brush ColorBorder
        {
            get => (Brush) GetValue(ColorBorderProperty);
            set => SetValue(ColorBorderProperty, value);
        }

        public const string ColorTitlePropertyName = "ColorTitle";
        /// <summary>
        /// Same single lookup as the border brush, giving the title text the same default color.
        /// </summary>
        public static readonly DependencyProperty ColorTitleProperty = DependencyProperty.Register(
            nameof(ColorTitle),
            typeof(Brush),
            typeof(TuileIconeGenerique),
            new UIPropertyMetadata(Application.Current.TryFindResource("ColorBrushTorverenGrisTresFonce")));

        public Brush ColorTitle
        {
            get => (Brush) GetValue(ColorTitleProperty);
            set => SetValue(ColorTitleProperty, value);
        }

        public const string ColorForegroundPropertyName = "ColorForeground";
        /// <summary>
        /// Same single lookup again, so the tile's content uses this default brush too until set.
        /// </summary>
        public static readonly DependencyProperty ColorForegroundProperty = DependencyProperty.Register(
            nameof(ColorForeground),
            typeof(Brush),
            typeof(TuileIconeGenerique),
            new UIPropertyMetadata(Application.Current.TryFindResource("ColorBrushTorverenGrisTresFonce")));

        public Brush ColorForeground
        {
            get => (Brush) GetValue(ColorForegroundProperty);
            set => SetValue(ColorForegroundProperty, value);
        }

        public const string TitleFontSizePropertyName = "TitleFontSize";
        /// <summary>
        /// TitleFontSize is a fixed 18 by default, unlike FontSizeText, which comes from a
        /// resource.
        /// </summary>
        public static readonly DependencyProperty TitleFontSizeProperty = DependencyProperty.Register(
            nameof(TitleFontSize),
            typeof(double),
            typeof(TuileIconeGenerique),
            new UIPropertyMetadata(18D));

        public double TitleFontSize
        {
            get => (double) GetValue(TitleFontSizeProperty);
            set => SetValue(TitleFontSizeProperty, value);
        }

        public const string TuileIconPropertyName = "TuileIcon";
        /// <summary>
        /// The icon defaults to HelpSymbolCircle.
        /// </summary>
        public static readonly DependencyProperty TuileIconProperty = DependencyProperty.Register(
            nameof(TuileIcon),
            typeof(FontWelvovoIconEnum),
            typeof(TuileIconeGenerique),
            new UIPropertyMetadata(FontWelvovoIconEnum.HelpSymbolCircle));

        public FontWelvovoIconEnum TuileIcon
        {
            get => (FontWelvovoIconEnum) GetValue(TuileIconProperty);
            set => SetValue(TuileIconProperty, value);
        }

        public const string TuileIconVisibilityPropertyName = "TuileIconVisibility";
        /// <summary>
        /// The icon is visible by default, which makes PrevissimaVisibility Collapsed by default.
        /// </summary>
        public static readonly DependencyProperty TuileIconVisibilityProperty = DependencyProperty.Register(
            nameof(TuileIconVisibility),
            typeof(Visibility),
            typeof(TuileIconeGenerique),
            new UIPropertyMetadata(Visibility.Visible, OnTuileIconVisibilityChanged));

        private static readonly DependencyPropertyKey PrevissimaVisibilityPropertyKey = DependencyProperty.RegisterReadOnly(
            nameof(PrevissimaVisibility),
            typeof(Visibility),
            typeof(TuileIconeGenerique),
            new UIPropertyMetadata(Visibility.Collapsed));

        private static void OnTuileIconVisibilityChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            var tuile = (TuileIconeGenerique) d;
            tuile.SetValue(PrevissimaVisibilityPropertyKey, tuile.PrevissimaVisibility);
        }

        /// <summary>
        /// Computed on each read from TuileIconVisibility; a read-only copy is kept in step for
        /// bindings whenever TuileIconVisibility changes. For example, an icon that
        /// is Collapsed or Hidden gives Visible here, and an icon that is Visible gives Collapsed.
        /// </summary>
        public Visibility PrevissimaVisibility
        {
            get
            {
                if (TuileIconVisibility != Visibility.Visible)
                    return Visibility.Visible;

                return Visibility.Collapsed;
            }
        }

        public Visibility TuileIconVisibility
        {
            get => (Visibility) GetValue(TuileIconVisibilityProperty);
            set => SetValue(TuileIconVisibilityProperty, value);
        }
    }
}
