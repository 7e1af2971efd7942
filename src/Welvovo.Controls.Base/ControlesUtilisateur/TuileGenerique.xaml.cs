/*
 * Holds the bindable values of a value tile: a value text with its label and font size, an icon or
 * an image, a background brush, a border style and a persistence id, all for the XAML to bind to.
 * Every property is a dependency property read and written through GetValue and SetValue, so
 * bindings, styles and XAML can set any of them. Only VisibilityValueDataTxt has a change callback,
 * which keeps ImageDeTuileVisibility in step. What shows is decided by VisibilityValueDataTxt, with
 * ImageDeTuileVisibility derived as its opposite so the image takes the place of the value text.
 */
namespace Welvovo.Controls.Base.ControlesUtilisateur
{
    using System.Windows;
    using System.Windows.Media;
    using Welvovo.FontWelvovo;

    public partial class TuileGenerique
    {
        public TuileGenerique()
        {
            InitializeComponent();
        }

        /// <summary>
        /// No default value is given, so ValueData is null until set.
        /// </summary>
        public static readonly DependencyProperty ValueDataProperty = DependencyProperty.Register(
            nameof(ValueData),
            typeof(string),
            typeof(TuileGenerique),
            new PropertyMetadata());

        public string ValueData
        {
            get => (string) GetValue(ValueDataProperty);
            set => SetValue(ValueDataProperty, value);
        }

        public const string FontSizeTuileGeneriquePropertyName = "FontSizeTuileGenerique";
        /// <summary>
        /// Registered without a default, so the value stays 0.0 until XAML or a binding supplies a
        /// size.
        /// </summary>
        public static readonly DependencyProperty FontSizeTuileGeneriqueProperty = DependencyProperty.Register(
            nameof(FontSizeTuileGenerique),
            typeof(double),
            typeof(TuileGenerique),
            new UIPropertyMetadata());

        public double FontSizeTuileGenerique
        {
            get => (double) GetValue(FontSizeTuileGeneriqueProperty);
            set => SetValue(FontSizeTuileGeneriqueProperty, value);
        }
        
        public static readonly DependencyProperty LibelleDataProperty = DependencyProperty.Register(
            nameof(LibelleData),
            typeof(string),
            typeof(TuileGenerique),
            new PropertyMetadata());

        public string LibelleData
        {
            get => (string) GetValue(LibelleDataProperty);
            set => SetValue(LibelleDataProperty, value);
        }

        public const string TuileIconPropertyName = "TuileIcon";
        /// <summary>
        /// The metadata has no default and passes a null callback, so nothing reacts in code when
        /// the icon changes, and the value is the enum's zero value until set.
        /// </summary>
        public static readonly DependencyProperty TuileIconProperty = DependencyProperty.Register(
            nameof(TuileIcon),
            typeof(FontWelvovoIconEnum),
            typeof(TuileGenerique),
            new UIPropertyMetadata(propertyChangedCallback: null));

        public FontWelvovoIconEnum TuileIcon
        {
            get => (FontWelvovoIconEnum) GetValue(TuileIconProperty);
            set => SetValue(TuileIconProperty, value);
        }

        public const string ImageDeTuilePropertyName = "ImageDeTuile";
        /// <summary>
        /// ImageDeTuile is null by default, so the image area has nothing to show until a source is
        /// given.
        /// </summary>
        public static readonly DependencyProperty ImageDeTuileProperty = DependencyProperty.Register(
            nameof(ImageDeTuile),
            typeof(ImageSource),
            typeof(TuileGenerique),
            new UIPropertyMetadata());

        public ImageSource ImageDeTuile
        {
            get => (ImageSource) GetValue(ImageDeTuileProperty);
            set => SetValue(ImageDeTuileProperty, value);
        }

        public const string VisibilityTuileIconPropertyName = "VisibilityTuileIcon";
        /// <summary>
        /// The icon is shown by default; the value is only stored here for the XAML to use.
        /// </summary>
        public static readonly DependencyProperty VisibilityTuileIconProperty = DependencyProperty.Register(
            nameof(VisibilityTuileIcon),
            typeof(Visibility),
            typeof(TuileGenerique),
            new UIPropertyMetadata(Visibility.Visible));

        public const string VisibilityValueDataTxtPropertyName = "VisibilityValueDataTxt";
        /// <summary>
        /// The field name differs from the registered name, but the name used by bindings and XAML
        /// is the registered one, VisibilityValueDataTxt. The default is Visible.
        /// </summary>
        public static readonly DependencyProperty ValueDataTxtVisibilityProperty = DependencyProperty.Register(
            nameof(VisibilityValueDataTxt),
            typeof(Visibility),
            typeof(TuileGenerique),
            new UIPropertyMetadata(Visibility.Visible, OnVisibilityValueDataTxtChanged));

        private static readonly DependencyPropertyKey ImageDeTuileVisibilityPropertyKey = DependencyProperty.RegisterReadOnly(
            nameof(ImageDeTuileVisibility),
            typeof(Visibility),
            typeof(TuileGenerique),
            new UIPropertyMetadata(Visibility.Collapsed));

        private static void OnVisibilityValueDataTxtChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            var tuile = (TuileGenerique) d;
            tuile.SetValue(ImageDeTuileVisibilityPropertyKey, tuile.ImageDeTuileVisibility);
        }
        
        /// <summary>
        /// Computed on every read, so it cannot be set and always mirrors VisibilityValueDataTxt; a
        /// read-only copy is kept in step for bindings whenever VisibilityValueDataTxt changes. For
        /// example, text Collapsed or Hidden gives Visible here, and text Visible gives Collapsed.
        /// </summary>
        public Visibility ImageDeTuileVisibility
        {
            get
            {
                if (VisibilityValueDataTxt != Visibility.Visible)
                    return Visibility.Visible;

                return Visibility.Collapsed;
            }
        }

        public Visibility VisibilityValueDataTxt
        {
            get => (Visibility) GetValue(ValueDataTxtVisibilityProperty);
            set => SetValue(ValueDataTxtVisibilityProperty, value);
        }
        
        public Visibility VisibilityTuileIcon
        {
            get => (Visibility) GetValue(VisibilityTuileIconProperty);
            set => SetValue(VisibilityTuileIconProperty, value);
        }

        public const string TuileColorPropertyName = "TuileColor";
        /// <summary>
        /// The default background is Brushes.White, shared by every tile that does not set its own
        /// brush.
        /// </summary>
        public static readonly DependencyProperty TuileColorProperty = DependencyProperty.Register(
            nameof(TuileColor),
            typeof(Brush),
            typeof(TuileGenerique),
            new UIPropertyMetadata(Brushes.White));

        public Brush TuileColor
        {
            get => (Brush) GetValue(TuileColorProperty);
            set => SetValue(TuileColorProperty, value);
        }

        public const string StyleBorderPropertyName = "StyleBorder";
        /// <summary>
        /// The default is looked up once, when the type's static fields are set up, in the
        /// resources under the key "BorderTuile". It requires Application.Current to exist at that
        /// moment. A missing key gives a null default, and a later change to the resource does not
        /// alter it.
        /// </summary>
        public static readonly DependencyProperty StyleBorderProperty = DependencyProperty.Register(
            StyleBorderPropertyName,
            typeof(Style),
            typeof(TuileGenerique),
            new UIPropertyMetadata(Application.Current.TryFindResource("BorderTuile")));

        public Style StyleBorder
        {
            get => (Style) GetValue(StyleBorderProperty);
            set => SetValue(StyleBorderProperty, value);
        }
        
        public const string PersistIdTuileGeneriquePropertyName = "PersistIdTuileGenerique";
        /// <summary>
        /// No default, so the id is null until the host assigns one.
        /// </summary>
        public static readonly DependencyProperty PersistIdTuileGeneriqueProperty = DependencyProperty.Register(
            nameof(PersistIdTuileGenerique),
            typeof(string),
            typeof(TuileGenerique),
            new UIPropertyMetadata());

        public string PersistIdTuileGenerique
        {
            get => (string) GetValue(PersistIdTuileGeneriqueProperty);
            set => SetValue(PersistIdTuileGeneriqueProperty, value);
        }
    }
}
