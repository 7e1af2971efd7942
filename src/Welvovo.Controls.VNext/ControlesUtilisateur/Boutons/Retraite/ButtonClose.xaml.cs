/*
 * Button that loads its markup in the constructor and exposes a single hover brush property for
 * styles to bind. The property defaults to transparent and has no change callback.
 */
namespace Welvovo.Controls.VNext.ControlesUtilisateur.Boutons.Retraite;

using System.Windows.Media;
using System.Windows;
using System.Windows.Controls;

/// <summary>
/// Logique d'interaction pour ButtonClose.xaml
/// </summary>
public partial class ButtonClose : Button
{
    /// <summary>
    /// Must stay equal to the name given to Register below.
    /// </summary>
    public const string HoverBrushPropertyName = "HoverBrush";

    public static readonly DependencyProperty HoverBrushProperty =
        DependencyProperty.Register("HoverBrush",
                                    typeof(Brush),
                                    typeof(ButtonClose),
                                    new UIPropertyMetadata(Brushes.Transparent));

    // constructeur
    public ButtonClose()
    {
        InitializeComponent();
    }

    // propriétés
    public Brush HoverBrush
    {
        get => (Brush)GetValue(HoverBrushProperty);
        set => SetValue(HoverBrushProperty, value);
    }
}
