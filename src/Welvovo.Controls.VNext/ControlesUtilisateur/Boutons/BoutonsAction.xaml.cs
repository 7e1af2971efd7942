/*
 * Defines a user control for an action button whose appearance and behaviour come entirely from
 * dependency properties. These cover its shape (corner radius, border brush and thickness, width,
 * height) and its colours (background, a foreground limited to solid colours, a hover brush). They
 * also cover text and icon strings with their own font families and icon size, a tooltip text with
 * a bool flag, visibility and enabled switches, an image-side flag, and a click command with an
 * object parameter. The class has no logic beyond InitializeComponent, and hosts set or bind the
 * properties. Two defaults are read from Application.Current.Resources when the type's static
 * fields initialise, so the application and those resources must exist before the class is first
 * touched.
 */
using System.Runtime.CompilerServices;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using System.Windows.Media;

namespace Welvovo.Controls.VNext.ControlesUtilisateur.Boutons;

public partial class BoutonsAction : UserControl
{
    /// <summary>
    /// Constructeur par défaut
    /// </summary>
    public BoutonsAction()
    {
        // Loads the control's markup. Properties a host sets on the element in markup are applied
        // after this constructor returns, over the registered defaults.
        InitializeComponent();
    }


    #region CornerRadius_Button

    /// <summary>
    /// CornerRadius du bouton
    /// </summary>
    public const string ButtonCornerRadiusPropertyName = "ButtonCornerRadius";

    /// <summary>
    /// CornerRadius du bouton
    /// </summary>
    public static readonly DependencyProperty ButtonCornerRadiusProperty = DependencyProperty.Register(nameof(ButtonCornerRadius), typeof(CornerRadius), typeof(BoutonsAction), new UIPropertyMetadata(new CornerRadius(5.0)));

    /// <summary>
    /// CornerRadius du bouton
    /// </summary>
    public CornerRadius ButtonCornerRadius
    {
        // CornerRadius is a struct, so the default CornerRadius(5.0), which gives a radius of 5 on
        // all four corners, is stored boxed and every read unboxes a copy; changing one control's
        // radius never alters another's.
        get { return (CornerRadius)GetValue(ButtonCornerRadiusProperty); }
        set
        {
            SetValue(ButtonCornerRadiusProperty, value);
        }
    }

    #endregion

    #region Border_Button

    /// <summary>
    /// BorderBrush du bouton
    /// </summary>
    public const string ButtonBorderBrushPropertyName = "ButtonBorderBrush";

    /// <summary>
    /// BorderBrush du bouton
    /// </summary>
    public static readonly DependencyProperty ButtonBorderBrushProperty = DependencyProperty.Register(ButtonBorderBrushPropertyName, typeof(Brush), typeof(BoutonsAction), new UIPropertyMetadata(Brushes.Red));

    /// <summary>
    /// BorderBrush du bouton
    /// </summary>
    public Brush ButtonBorderBrush
    {
        // The default Brushes.Red is a frozen shared brush. Combined with the zero thickness
        // default below, a fresh control holds a red brush value but a zero-width border value.
        get { return (Brush)GetValue(ButtonBorderBrushProperty); }
        set
        {
            SetValue(ButtonBorderBrushProperty, value);
        }
    }


    /// <summary>
    /// BorderThickness du bouton
    /// </summary>
    public const string ButtonBorderThicknessPropertyName = "ButtonBorderThickness";

    /// <summary>
    /// BorderThickness du bouton
    /// </summary>
    public static readonly DependencyProperty ButtonBorderThicknessProperty = DependencyProperty.Register(ButtonBorderThicknessPropertyName, typeof(Thickness), typeof(BoutonsAction), new UIPropertyMetadata(new Thickness(0)));

    /// <summary>
    /// BorderThickness du bouton
    /// </summary>
    public Thickness ButtonBorderThickness
    {
        // Thickness(0) sets left, top, right and bottom all to 0; a host wanting a one-unit border
        // on every side would set Thickness(1).
        get { return (Thickness)GetValue(ButtonBorderThicknessProperty); }
        set
        {
            SetValue(ButtonBorderThicknessProperty, value);
        }
    }

    #endregion

    #region Visibility_Button_Action

    /// <summary>
    /// Visibilité du bouton d'action
    /// </summary>
    public const string VisibilityButtonActionPropertyName = "VisibilityButtonAction";

    /// <summary>
    /// Visibilité du bouton d'action
    /// </summary>
    public static readonly DependencyProperty VisibilityButtonActionProperty = DependencyProperty.Register(VisibilityButtonActionPropertyName, typeof(Visibility), typeof(BoutonsAction), new UIPropertyMetadata(Visibility.Collapsed));

    /// <summary>
    /// Visibilité du bouton d'action
    /// </summary>
    public Visibility VisibilityButtonAction
    {
        // The default is Collapsed, which unlike Hidden reserves no layout space; a host has to
        // set Visible for the value to change.
        get { return (Visibility)GetValue(VisibilityButtonActionProperty); }
        set { SetValue(VisibilityButtonActionProperty, value); }
    }
    #endregion

    #region IsImageRight

    /// <summary>
    /// Is image à droite
    /// </summary>
    public const string IsImageRightPropertyName = "IsImageRight";

    /// <summary>
    /// Is image à droite
    /// </summary>
    public static readonly DependencyProperty IsImageRightProperty = DependencyProperty.Register(IsImageRightPropertyName, typeof(bool), typeof(BoutonsAction), new UIPropertyMetadata());

    /// <summary>
    /// Is image à droite
    /// </summary>
    public bool IsImageRight
    {
        // The metadata gives no default, so the property falls back to the default of its type,
        // which is false for bool.
        get { return (bool)GetValue(IsImageRightProperty); }
        set { SetValue(IsImageRightProperty, value); }
    }
    #endregion

    #region Background_Button

    /// <summary>
    /// Background du bouton
    /// </summary>
    public const string ButtonBackGroundPropertyName = "ButtonBackGround";

    /// <summary>
    /// Background du bouton
    /// </summary>
    public static readonly DependencyProperty ButtonBackGroundProperty = DependencyProperty.Register(ButtonBackGroundPropertyName, typeof(Brush), typeof(BoutonsAction), new UIPropertyMetadata(Brushes.Transparent));

    /// <summary>
    /// Background du bouton
    /// </summary>
    public Brush ButtonBackGround
    {
        // The default is the frozen shared Brushes.Transparent instance.
        get { return (Brush)GetValue(ButtonBackGroundProperty); }
        set { SetValue(ButtonBackGroundProperty, value); }
    }


    #endregion

    #region Foreground_Button

    public const string ButtonForegroundPropertyName = "ButtonForeground";

    /// <summary>
    /// The property is typed SolidColorBrush rather than Brush, so the property system rejects a
    /// gradient or image brush with an ArgumentException. The default Brushes.Red passes because it
    /// is a SolidColorBrush.
    /// </summary>
    public static readonly DependencyProperty ButtonForegroundProperty = DependencyProperty.Register(ButtonForegroundPropertyName, typeof(SolidColorBrush), typeof(BoutonsAction), new UIPropertyMetadata(Brushes.Red));

    public SolidColorBrush ButtonForeground
    {
        get { return (SolidColorBrush)GetValue(ButtonForegroundProperty); }
        set { SetValue(ButtonForegroundProperty, value); }
    }

    #endregion

    #region Width_Button

    /// <summary>
    /// Largeur du bouton
    /// </summary>
    public const string ButtonWidthPropertyName = "ButtonWidth";

    /// <summary>
    /// Largeur du bouton
    /// </summary>
    public static readonly DependencyProperty ButtonWidthProperty = DependencyProperty.Register(ButtonWidthPropertyName, typeof(double), typeof(BoutonsAction), new UIPropertyMetadata(170.0));

    /// <summary>
    /// Largeur du bouton
    /// </summary>
    public double ButtonWidth
    {
        // The default is 170.0 wide, paired with the 40.0 height default below. The literal must
        // be a double (170.0, not 170) because Register checks the default against the declared
        // type and throws on a mismatch.
        get { return (double)GetValue(ButtonWidthProperty); }
        set
        {
            SetValue(ButtonWidthProperty, value);
        }
    }

    #endregion

    #region Height_Button

    /// <summary>
    /// Hauteur du bouton
    /// </summary>
    public const string ButtonHeightPropertyName = "ButtonHeight";

    /// <summary>
    /// Hauteur du bouton
    /// </summary>
    public static readonly DependencyProperty ButtonHeightProperty = DependencyProperty.Register(ButtonHeightPropertyName, typeof(double), typeof(BoutonsAction), new UIPropertyMetadata(40.0));

    /// <summary>
    /// Hauteur du bouton
    /// </summary>
    public double ButtonHeight
    {
        // The default is 40.0; as with the width, the default must be written as a double literal.
        get { return (double)GetValue(ButtonHeightProperty); }
        set
        {
            SetValue(ButtonHeightProperty, value);
        }
    }

    #endregion

    #region TextButton

    /// <summary>
    /// Texte du bouton
    /// </summary>
    public const string TextBoutonPropertyName = "TextBouton";

    /// <summary>
    /// Texte du bouton
    /// </summary>
    public static readonly DependencyProperty TextBoutonProperty = DependencyProperty.Register(nameof(TextBouton), typeof(string), typeof(BoutonsAction), new UIPropertyMetadata(string.Empty));

    /// <summary>
    /// Texte du bouton
    /// </summary>
    public string TextBouton
    {
        // This property is registered through nameof(TextBouton), so TextBoutonPropertyName must
        // keep the same text as that name.
        get { return (string)GetValue(TextBoutonProperty); }
        set
        {
            SetValue(TextBoutonProperty, value);
        }
    }

    #endregion

    #region TextIconButton

    /// <summary>
    /// L'icone du bouton
    /// </summary>
    public const string TextIconBoutonPropertyName = "TextIconBouton";

    /// <summary>
    /// L'icone du bouton
    /// </summary>
    public static readonly DependencyProperty TextIconBoutonProperty = DependencyProperty.Register(TextIconBoutonPropertyName, typeof(string), typeof(BoutonsAction), new UIPropertyMetadata(string.Empty));

    /// <summary>
    /// L'icone du bouton
    /// </summary>
    public string TextIconBouton
    {
        // The icon is held as a plain string, empty by default, and the string is not checked or
        // transformed here.
        get { return (string)GetValue(TextIconBoutonProperty); }
        set
        {
            SetValue(TextIconBoutonProperty, value);
        }
    }

    #endregion

    #region FontTextButton

    /// <summary>
    /// La police du texte du bouton
    /// </summary>
    public const string FontTextButtonPropertyName = "FontTextButton";

    /// <summary>
    /// La police du texte du bouton
    /// </summary>
    public static readonly DependencyProperty FontTextButtonProperty = DependencyProperty.Register(FontTextButtonPropertyName, typeof(FontFamily), typeof(BoutonsAction), new UIPropertyMetadata(null));

    /// <summary>
    /// La police du texte du bouton
    /// </summary>
    public FontFamily FontTextButton
    {
        // The default is null, meaning no font family is set through this property until a host
        // supplies one.
        get { return (FontFamily)GetValue(FontTextButtonProperty); }
        set
        {
            SetValue(FontTextButtonProperty, value);
        }
    }

    #endregion FontTextButton

    #region FontIconBouton

    /// <summary>
    /// La police de l'icône du bouton
    /// </summary>
    public const string FontIconBoutonPropertyName = "FontIconBouton";

    /// <summary>
    /// La police de l'icône du bouton
    /// </summary>
    public static readonly DependencyProperty FontIconBoutonProperty = DependencyProperty.Register(FontIconBoutonPropertyName, typeof(FontFamily), typeof(BoutonsAction), new UIPropertyMetadata(null));

    /// <summary>
    /// La police de l'icône du bouton
    /// </summary>
    public FontFamily FontIconBouton
    {
        // The default is null as well, and this value is independent of FontTextButton, so text
        // and icon can use different families.
        get { return (FontFamily)GetValue(FontIconBoutonProperty); }
        set
        {
            SetValue(FontIconBoutonProperty, value);
        }
    }

    #endregion FontIconBouton

    #region Command_Button

    /// <summary>
    /// Commande associée au clique action sur le bouton
    /// </summary>
    public const string ClickCommandButtonPropertyName = "ClickCommandButton";

    /// <summary>
    /// Commande associée au clique action sur le bouton
    /// </summary>
    public static readonly DependencyProperty ClickCommandButtonProperty = DependencyProperty.Register(nameof(ClickCommandButton), typeof(ICommand), typeof(BoutonsAction), new UIPropertyMetadata());

    /// <summary>
    /// Commande associée au clique action sur le bouton
    /// </summary>
    public ICommand ClickCommandButton
    {
        // The metadata gives no default, so the command is null until a host sets or binds one.
        get { return (ICommand)GetValue(ClickCommandButtonProperty); }
        set
        {
            SetValue(ClickCommandButtonProperty, value);
        }
    }

    #endregion

    #region Param_Button

    /// <summary>
    /// Paramètre du bouton
    /// </summary>
    public const string ButtonParametrePropertyName = "ButtonParametre";

    /// <summary>
    /// Paramètre du bouton
    /// </summary>
    public static readonly DependencyProperty ButtonParametreProperty = DependencyProperty.Register(nameof(ButtonParametre), typeof(object), typeof(BoutonsAction), new UIPropertyMetadata());

    /// <summary>
    /// Paramètre du bouton
    /// </summary>
    public object ButtonParametre
    {
        // The property accepts any object, and with no default in the metadata it starts as null.
        get { return (object)GetValue(ButtonParametreProperty); }
        set { SetValue(ButtonParametreProperty, value); }
    }
    #endregion

    #region Font_Size_Icon_Button

    /// <summary>
    /// Taille de l'icone du bouton
    /// </summary>
    public const string ButtonIconFontSizePropertyName = "ButtonIconFontSize";

    /// <summary>
    /// Taille de l'icone du bouton
    /// </summary>
    public static readonly DependencyProperty ButtonIconFontSizeProperty = DependencyProperty.Register(ButtonIconFontSizePropertyName, typeof(double), typeof(BoutonsAction), new UIPropertyMetadata((double)Application.Current.Resources["TaillePoliceMoyennePlus"]));

    /// <summary>
    /// Taille de l'icone du bouton
    /// </summary>
    public double ButtonIconFontSize
    {
        // The default is read once, while the type's static fields initialise. Application.Current
        // must be non-null at that moment, and TaillePoliceMoyennePlus must be in its resources as
        // a boxed double. A missing key returns null, and unboxing null to double throws, which
        // fails type initialisation for the whole class. Later changes to that resource never
        // reach this default.
        get { return (double)GetValue(ButtonIconFontSizeProperty); }
        set { SetValue(ButtonIconFontSizeProperty, value); }
    }
    #endregion

    #region ToolTip_Button

    public const string ToolTipActionButtonPropertyName = "ToolTipActionButton";

    public static readonly DependencyProperty ToolTipActionButtonProperty = DependencyProperty.Register(ToolTipActionButtonPropertyName, typeof(string), typeof(BoutonsAction), new UIPropertyMetadata(string.Empty));

    public string ToolTipActionButton
    {
        // The default is an empty string, separate from the ToolTipVisibility flag below.
        get { return (string)GetValue(ToolTipActionButtonProperty); }
        set
        {
            SetValue(ToolTipActionButtonProperty, value);
        }
    }

    #endregion

    #region ToolTip_Visibility

    public const string ToolTipVisibilityPropertyName = "ToolTipVisibility";

    public static readonly DependencyProperty ToolTipVisibilityProperty = DependencyProperty.Register(ToolTipVisibilityPropertyName, typeof(bool), typeof(BoutonsAction), new UIPropertyMetadata(false));

    public bool ToolTipVisibility
    {
        // This flag is a bool, not a Visibility value, and it starts as false.
        get { return (bool)GetValue(ToolTipVisibilityProperty); }
        set
        {
            SetValue(ToolTipVisibilityProperty, value);
        }
    }

    #endregion

    #region IsEnabled_Button_Action Buton

    /// <summary>
    /// IsEnabled du bouton Action
    /// </summary>
    public const string IsEnabledActionButtonPropertyName = "IsEnabledActionButton";

    /// <summary>
    /// IsEnabled du bouton Action
    /// </summary>
    public static readonly DependencyProperty IsEnabledActionButtonProperty = DependencyProperty.Register(IsEnabledActionButtonPropertyName, typeof(bool), typeof(BoutonsAction), new UIPropertyMetadata(true));

    /// <summary>
    /// IsEnabled du bouton Action
    /// </summary>
    public bool IsEnabledActionButton
    {
        // The default is true, so a new button counts as enabled until a host sets false. This
        // value is separate from the IsEnabled property the control itself inherits.
        get { return (bool)GetValue(IsEnabledActionButtonProperty); }
        set { SetValue(IsEnabledActionButtonProperty, value); }
    }
    #endregion IsEnabled_Button_Action

    #region Propriétés "Brush" du Hover

    public const string ButtonHoverBrushPropertyName = "ButtonHoverBrush";

    public static readonly DependencyProperty ButtonHoverBrushProperty = DependencyProperty.Register(ButtonHoverBrushPropertyName, typeof(Brush), typeof(BoutonsAction), new UIPropertyMetadata(null));

    public Brush ButtonHoverBrush
    {
        // The default is null, so no hover brush is set until a host supplies one.
        get { return (Brush)GetValue(ButtonHoverBrushProperty); }
        set
        {
            SetValue(ButtonHoverBrushProperty, value);
        }
    }

    #endregion

    #region Police du bouton

    public const string ButtonFontFamilyPropertyName = "ButtonFontFamily";

    public static readonly DependencyProperty ButtonFontFamilyProperty = DependencyProperty
        .Register(ButtonFontFamilyPropertyName, typeof(FontFamily),
            typeof(BoutonsAction),
            new UIPropertyMetadata(Application.Current.Resources["PolicePrincipale"] as FontFamily));

    public FontFamily ButtonFontFamily
    {
        // Unlike the icon size default, this one uses as FontFamily, so a missing or
        // non-FontFamily PolicePrincipale resource gives a null default instead of an exception.
        // Application.Current must still be non-null when the type initialises, and the brush
        // found then is shared by every instance.
        get { return (FontFamily)GetValue(ButtonFontFamilyProperty); }
        set
        {
            SetValue(ButtonFontFamilyProperty, value);
        }
    }

    #endregion
}
