/*
 * Extends Button with properties for border thickness, content margin, the icon glyph and size, a
 * hover brush, the corner radius and the label font. Values flow one way, from setters or bindings
 * into the dependency property store, where the control's markup reads them. There is no callback,
 * coercion or validation, so any value, including a negative thickness, is stored as given.
 */
namespace Welvovo.Controls.VNext.ControlesUtilisateur.Boutons;

using System.Windows;
using System.Windows.Controls;
using System.Windows.Media;

/// <summary>
/// Logique d'interaction pour ButtonWithIconLeft.xaml.
/// Ce bouton est composé d'une icone à gauche du texte.
/// </summary>
public partial class ButtonWithIconLeft : Button
{
    /// <summary>
    /// Each constant equals the name passed to the matching Register call, so the two must change
    /// together.
    /// </summary>
    public const string BtBorderThicknessPropertyName = "BtBorderThickness";
    public const string MarginContentPropertyName = "MarginContent";
    public const string FontIconValuePropertyName = "FontIconValue";
    public const string FontIconSizePropertyName = "FontIconSize";
    public const string HoverBrushPropertyName = "HoverBrush";
    public const string BtCornerRadiusPropertyName = "BtCornerRadius";
    public const string LabelFontFamilyPropertyName = "LabelFontFamily";

    /// <summary>
    /// An int with default 2, unlike BtCornerRadius, which is a CornerRadius struct. The default
    /// must stay an int literal to match the registered type.
    /// </summary>
    public static readonly DependencyProperty BtBorderThicknessProperty =
        DependencyProperty.Register("BtBorderThickness",
                                    typeof(int),
                                    typeof(ButtonWithIconLeft),
                                    new UIPropertyMetadata(2));


    /// <summary>
    /// The default margin is 35 on the left and right and 0 on the top and bottom. Content
    /// therefore starts 35 units in from each side unless overridden.
    /// </summary>
    public static readonly DependencyProperty MarginContentProperty =
        DependencyProperty.Register("MarginContent",
                                    typeof(Thickness),
                                    typeof(ButtonWithIconLeft),
                                    new UIPropertyMetadata(new Thickness(35d, 0d, 35d, 0d)));

    public static readonly DependencyProperty FontIconValueProperty =
        DependencyProperty.Register("FontIconValue",
                                    typeof(string),
                                    typeof(ButtonWithIconLeft),
                                    new UIPropertyMetadata(string.Empty));

    public static readonly DependencyProperty FontIconSizeProperty =
        DependencyProperty.Register("FontIconSize",
                                    typeof(double),
                                    typeof(ButtonWithIconLeft),
                                    new UIPropertyMetadata(0.0));

    public static readonly DependencyProperty HoverBrushProperty =
        DependencyProperty.Register("HoverBrush",
                                    typeof(Brush),
                                    typeof(ButtonWithIconLeft),
                                    new UIPropertyMetadata(Brushes.Transparent));

    /// <summary>
    /// Defaults to square corners, whereas ButtonWithIconAP defaults to a radius of 5.
    /// </summary>
    public static readonly DependencyProperty BtCornerRadiusProperty =
        DependencyProperty.Register("BtCornerRadius",
                                    typeof(CornerRadius),
                                    typeof(ButtonWithIconLeft),
                                    new UIPropertyMetadata(new CornerRadius(0d)));

    /// <summary>
    /// Resolved once from Application.Current.Resources at first use of the type, so a running
    /// application with that resource loaded is required. If the key is absent, the default is
    /// null.
    /// </summary>
    public static readonly DependencyProperty LabelFontFamilyProperty =
        DependencyProperty.Register("LabelFontFamily",
                                    typeof(FontFamily),
                                    typeof(ButtonWithIconLeft),
                                    new UIPropertyMetadata((FontFamily)Application.Current.Resources["PoliceSecondaireBold"]));


    // constructeur
    public ButtonWithIconLeft()
    {
        // Loads the markup. The properties it reads are already registered by the static field
        // initializers, which run before any instance is built.
        InitializeComponent();
    }

    // propriétés
    public int BtBorderThickness
    {
        get => (int)GetValue(BtBorderThicknessProperty);
        set => SetValue(BtBorderThicknessProperty, value);
    }

    public Thickness MarginContent
    {
        get => (Thickness)GetValue(MarginContentProperty);
        set => SetValue(MarginContentProperty, value);
    }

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

    public Brush HoverBrush
    {
        get => (Brush)GetValue(HoverBrushProperty);
        set => SetValue(HoverBrushProperty, value);
    }

    public CornerRadius BtCornerRadius
    {
        get => (CornerRadius)GetValue(BtCornerRadiusProperty);
        set => SetValue(BtCornerRadiusProperty, value);
    }

    public FontFamily LabelFontFamily
    {
        get => (FontFamily)GetValue(LabelFontFamilyProperty);
        set => SetValue(LabelFontFamilyProperty, value);
    }
}
