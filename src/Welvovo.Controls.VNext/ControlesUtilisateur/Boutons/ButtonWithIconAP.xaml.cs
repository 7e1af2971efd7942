/*
 * Extends Button with properties for a font-glyph icon, its size, the label font, the corner
 * radius and a hover brush, which the control's markup or styles can read. The class adds no
 * behaviour beyond loading its markup. Every property is a plain dependency property with a fixed
 * default and no change callback.
 */
namespace Welvovo.Controls.VNext.ControlesUtilisateur.Boutons
{
    using System.Windows;
    using System.Windows.Controls;
    using System.Windows.Media;

    /// <summary>
    /// Logique d'interaction pour ButtonWithIconAP.xaml
    /// </summary>
    public partial class ButtonWithIconAP : Button
    {
        /// <summary>
        /// These names mirror the strings given to Register below and must be kept identical to
        /// them.
        /// </summary>
        public const string FontIconValuePropertyName = "FontIconValue";
        public const string FontIconSizePropertyName = "FontIconSize";
        public const string LabelFontFamilyPropertyName = "LabelFontFamily";
        public const string BtCornerRadiusPropertyName = "BtCornerRadius";
        public const string HoverBrushPropertyName = "HoverBrush";

        public static readonly DependencyProperty FontIconValueProperty =
            DependencyProperty.Register("FontIconValue",
                                        typeof(string),
                                        typeof(ButtonWithIconAP),
                                        new UIPropertyMetadata(string.Empty));

        /// <summary>
        /// The default is written 0.0 because a double property needs a double default. An int 0
        /// would make registration throw when the type is initialized.
        /// </summary>
        public static readonly DependencyProperty FontIconSizeProperty =
            DependencyProperty.Register("FontIconSize",
                                        typeof(double),
                                        typeof(ButtonWithIconAP),
                                        new UIPropertyMetadata(0.0));

        /// <summary>
        /// The default font is read once from the application resources, when this type is first
        /// used. Application.Current must therefore already exist with its resources loaded. A
        /// missing key leaves the default null, and later changes to that resource do not reach
        /// this default.
        /// </summary>
        public static readonly DependencyProperty LabelFontFamilyProperty =
            DependencyProperty.Register("LabelFontFamily",
                                        typeof(FontFamily),
                                        typeof(ButtonWithIconAP),
                                        new UIPropertyMetadata((FontFamily)Application.Current.Resources["PoliceSecondaireBold"]));

        /// <summary>
        /// Five units on every corner unless a caller sets another radius.
        /// </summary>
        public static readonly DependencyProperty BtCornerRadiusProperty =
            DependencyProperty.Register("BtCornerRadius",
                                        typeof(CornerRadius),
                                        typeof(ButtonWithIconAP),
                                        new UIPropertyMetadata(new CornerRadius(5d)));

        public static readonly DependencyProperty HoverBrushProperty =
            DependencyProperty.Register("HoverBrush",
                                        typeof(Brush),
                                        typeof(ButtonWithIconAP),
                                        new UIPropertyMetadata(Brushes.Transparent));

        // constructeur
        public ButtonWithIconAP()
        {
            InitializeComponent();
        }

        // propriétés
        public string FontIconValue
        {
            get => (string)GetValue(FontIconValueProperty);
            set => SetValue(FontIconValueProperty, value);
        }

        public double FontIconSize
        {
            get => (double)GetValue(FontIconSizeProperty);
            set => SetValue(FontIconSizeProperty, value);
        }

        public FontFamily LabelFontFamily
        {
            get => (FontFamily)GetValue(LabelFontFamilyProperty);
            set => SetValue(LabelFontFamilyProperty, value);
        }

        public CornerRadius BtCornerRadius
        {
            get => (CornerRadius)GetValue(BtCornerRadiusProperty);
            set => SetValue(BtCornerRadiusProperty, value);
        }

        public Brush HoverBrush
        {
            get => (Brush)GetValue(HoverBrushProperty);
            set => SetValue(HoverBrushProperty, value);
        }
    }
}
