/*
 * Extends Button with four dependency properties (an enabled flag, a hover brush, a corner radius
 * and a border thickness) that markup or styles can bind to. The class itself only loads its
 * markup and exposes typed wrappers over GetValue and SetValue. No callbacks or coercion are
 * registered, so each value is stored as given.
 */
namespace Welvovo.Controls.VNext.ControlesUtilisateur.Boutons;

using System.Windows;
using System.Windows.Controls;
using System.Windows.Media;

/// <summary>
/// Logique d'interaction pour ButtonImageXaml.xaml
/// </summary>
public partial class ButtonImageXaml : Button
{
    /// <summary>
    /// Each of these names must stay equal to the string passed to the matching Register call.
    /// Renaming one without the other breaks any code that looks the property up by the constant.
    /// </summary>
    public const string IsEnabledboutonImageXamlPropertyName = "IsEnabledboutonImageXaml";
    public const string IsMouseOverColorPropertyName = "IsMouseOverColor";
    public const string CornerRadiusButtonImageXamlPropertyName = "CornerRadiusButtonImageXaml";
    public const string BorderThicknessButtonImageXamlPropertyName = "BorderThicknessButtonImageXaml";

    /// <summary>
    /// Kept apart from the inherited IsEnabled, and defaults to true. Nothing in this class links
    /// the two.
    /// </summary>
    public static readonly DependencyProperty IsEnabledboutonImageXamlProperty =
        DependencyProperty.Register("IsEnabledboutonImageXaml",
                                    typeof(bool),
                                    typeof(ButtonImageXaml),
                                    new UIPropertyMetadata(true));

    public static readonly DependencyProperty IsMouseOverColorProperty =
        DependencyProperty.Register("IsMouseOverColor", typeof(Brush),
                                    typeof(ButtonImageXaml),
                                    new UIPropertyMetadata(Brushes.White));

    /// <summary>
    /// Stored as an int rather than a CornerRadius, so the default must stay the int literal 10. A
    /// default of another type makes registration fail when the type is initialized.
    /// </summary>
    public static readonly DependencyProperty CornerRadiusButtonImageXamlProperty =
        DependencyProperty.Register("CornerRadiusButtonImageXaml", typeof(int),
                                    typeof(ButtonImageXaml),
                                    new UIPropertyMetadata(10));

    public static readonly DependencyProperty BorderThicknessButtonImageXamlProperty =
        DependencyProperty.Register("BorderThicknessButtonImageXaml", typeof(int),
                                    typeof(ButtonImageXaml),
                                    new UIPropertyMetadata(0));

    // constructeur
    public ButtonImageXaml()
    {
        InitializeComponent();
    }

    // propriétés
    public bool IsEnabledboutonImageXaml
    {
        get => (bool)GetValue(IsEnabledboutonImageXamlProperty);
        set => SetValue(IsEnabledboutonImageXamlProperty, value);
    }

    public Brush IsMouseOverColor
    {
        get => (Brush)GetValue(IsMouseOverColorProperty);
        set => SetValue(IsMouseOverColorProperty, value);
    }

    public int CornerRadiusButtonImageXaml
    {
        get => (int)GetValue(CornerRadiusButtonImageXamlProperty);
        set => SetValue(CornerRadiusButtonImageXamlProperty, value);
    }

    public int BorderThicknessButtonImageXaml
    {
        get => (int)GetValue(BorderThicknessButtonImageXamlProperty);
        set => SetValue(BorderThicknessButtonImageXamlProperty, value);
    }
}
