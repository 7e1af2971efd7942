/*
 * Declares the configurable values of a clickable tile as WPF dependency properties, covering
 * size, label and icon text with fonts and visibilities, normal and hover brushes, border shape, a
 * command with its parameter, an id, a tooltip and an enabled flag. The class holds no logic of
 * its own. Each CLR property only forwards to GetValue and SetValue, so the values live in the WPF
 * property system. There, the markup loaded by InitializeComponent, styles and bindings can read
 * or set them. Defaults come from each registration's metadata and apply until a value is set
 * locally, by a style or by a binding.
 */
using System.Windows;
using System.Windows.Controls;
using System;
using System.Windows.Input;
using System.Windows.Media;

namespace Welvovo.Controls.VNext.ControlesUtilisateur
{
    /// <summary>
    /// Logique d'interaction pour TuileVNext.xaml
    /// </summary>
    public partial class TuileVNext : UserControl
    {
        /// <summary>
        /// Each constant repeats the name string passed to the matching Register call below, but
        /// the two are not linked. Renaming a property means changing both, or code that refers to
        /// the constant will name a property that does not exist.
        /// </summary>
        public const string StyleButtonPropertyName = "StyleButton";
        public const string VisibilityLibelleTuileVNextPropertyName = "VisibilityLibelleTuileVNext";
        public const string IdTuileVNextPropertyName = "IdTuileVNext";
        public const string WidthTuileVNextPropertyName = "WidthTuileVNext";
        public const string HeightTuileVNextPropertyName = "HeightTuileVNext";
        public const string BackgroundTuileVNextPropertyName = "BackgroundTuileVNext";
        public const string ForegroundTuileVNextPropertyName = "ForegroundTuileVNext";
        public const string ParametreTuileVNextPropertyName = "ParametreTuileVNext";
        public const string ToolTipTuileVNextPropertyName = "ToolTipTuileVNext";
        public const string ToolTipTuileVNextVisibilityPropertyName = "ToolTipTuileVNextVisibility";
        public const string VisibilityIconeTuileVNextPropertyName = "VisibilityIconeTuileVNext";
        public const string BorderBrushTuileVNextPropertyName = "BorderBrushTuileVNext";
        public const string ClickCommandButtonTuileVNextPropertyName = "ClickCommandButtonTuileVNext";
        public const string IsEnabledTuileVNextPropertyName = "IsEnabledTuileVNext";
        public const string LibelleTuileVNextPropertyName = "LibelleTuileVNext";
        public const string IconeTuileVNextPropertyName = "IconeTuileVNext";
        public const string FontFamilyTuileIconePropertyName = "FontFamilyTuileIcone";
        public const string FontFamilyTuileLibellePropertyName = "FontFamilyTuileLibelle";
        public const string HoverBrushPropertyName = "HoverBrush";
        public const string ForegroundHoverPropertyName = "ForegroundHover";
        public const string BorderThicknessTuilePropertyName = "BorderThicknessTuile";
        public const string BorderBrushHoverPropertyName = "BorderBrushHover";
        public const string CornerRadiusButtonPropertyName = "CornerRadiusButton";

        /// <summary>
        /// The default style is looked up once, when the static fields initialize on first use of
        /// the type, not once per instance. It needs Application.Current to exist at that moment
        /// and yields null if no TuileVNextStyle resource is found then. The same Style object is
        /// shared by every tile that does not set its own.
        /// </summary>
        public static readonly DependencyProperty StyleButtonProperty =
            DependencyProperty.Register("StyleButton", typeof(Style), typeof(TuileVNext), new UIPropertyMetadata(Application.Current.TryFindResource("TuileVNextStyle")));
        public Style StyleButton
        {
            get { return (Style)GetValue(StyleButtonProperty); }
            set { SetValue(StyleButtonProperty, value); }
        }

        /// <summary>
        /// Defaults to Visible, so the label shows until a caller sets Collapsed or Hidden.
        /// </summary>
        public static readonly DependencyProperty VisibilityLibelleTuileVNextProperty =
            DependencyProperty.Register("VisibilityLibelleTuileVNext", typeof(Visibility), typeof(TuileVNext), new UIPropertyMetadata(Visibility.Visible));
        public Visibility VisibilityLibelleTuileVNext
        {
            get { return (Visibility)GetValue(VisibilityLibelleTuileVNextProperty); }
            set { SetValue(VisibilityLibelleTuileVNextProperty, value); }
        }

        public static readonly DependencyProperty IdTuileVNextProperty =
           DependencyProperty.Register("IdTuileVNext", typeof(string), typeof(TuileVNext), new UIPropertyMetadata(string.Empty));
        /// <summary>
        /// Id de le tuile
        /// </summary>
        public string IdTuileVNext
        {
            get { return (string)GetValue(IdTuileVNextProperty); }
            set { SetValue(IdTuileVNextProperty, value); }
        }


        /// <summary>
        /// The default is written 150.0 because Register checks the default against the registered
        /// type. An int literal 150 would make the registration throw when the type initializes,
        /// and the same holds for the height below.
        /// </summary>
        public static readonly DependencyProperty WidthTuileVNextProperty =
           DependencyProperty.Register("WidthTuileVNext", typeof(double), typeof(TuileVNext), new UIPropertyMetadata(150.0));
        /// <summary>
        /// Largeur de le tuile
        /// </summary>
        public double WidthTuileVNext
        {
            get { return (double)GetValue(WidthTuileVNextProperty); }
            set { SetValue(WidthTuileVNextProperty, value); }
        }

        public static readonly DependencyProperty HeightTuileVNextProperty =
           DependencyProperty.Register("HeightTuileVNext", typeof(double), typeof(TuileVNext), new UIPropertyMetadata(150.0));
        /// <summary>
        /// Hauteur de le tuile
        /// </summary>
        public double HeightTuileVNext
        {
            get { return (double)GetValue(HeightTuileVNextProperty); }
            set { SetValue(HeightTuileVNextProperty, value); }
        }

        /// <summary>
        /// Typed SolidColorBrush rather than Brush, so SetValue rejects gradient or image brushes
        /// here, while the hover brushes further down accept any Brush. The default
        /// Brushes.Transparent is a shared frozen brush, which lets it serve as the default for
        /// every instance.
        /// </summary>
        public static readonly DependencyProperty BackgroundTuileVNextProperty =
            DependencyProperty.Register("BackgroundTuileVNext", typeof(SolidColorBrush), typeof(TuileVNext), new UIPropertyMetadata(Brushes.Transparent));
        /// <summary>
        /// Couleur de fond de la tuile
        /// </summary>
        public SolidColorBrush BackgroundTuileVNext
        {
            get { return (SolidColorBrush)GetValue(BackgroundTuileVNextProperty); }
            set { SetValue(BackgroundTuileVNextProperty, value); }
        }

        /// <summary>
        /// With the defaults, a tile shows white text on a transparent background until colours are
        /// set.
        /// </summary>
        public static readonly DependencyProperty ForegroundTuileVNextProperty =
            DependencyProperty.Register("ForegroundTuileVNext", typeof(SolidColorBrush), typeof(TuileVNext), new UIPropertyMetadata(Brushes.White));
        /// <summary>
        /// Couleur du texte
        /// </summary>
        public SolidColorBrush ForegroundTuileVNext
        {
            get { return (SolidColorBrush)GetValue(ForegroundTuileVNextProperty); }
            set { SetValue(ForegroundTuileVNextProperty, value); }
        }

        /// <summary>
        /// No default is given, so the value is null until set; it is an untyped object that this
        /// class passes through unchanged.
        /// </summary>
        public static readonly DependencyProperty ParametreTuileVNextProperty =
          DependencyProperty.Register("ParametreTuileVNext", typeof(object), typeof(TuileVNext), new UIPropertyMetadata());
        /// <summary>
        /// Parametre de le tuile
        /// </summary>
        public object ParametreTuileVNext
        {
            get { return GetValue(ParametreTuileVNextProperty); }
            set { SetValue(ParametreTuileVNextProperty, value); }
        }

        public static readonly DependencyProperty ToolTipTuileVNextProperty =
          DependencyProperty.Register("ToolTipTuileVNext", typeof(string), typeof(TuileVNext), new UIPropertyMetadata());
        /// <summary>
        /// ToolTip de la tuile
        /// </summary>
        public string ToolTipTuileVNext
        {
            get { return (string)GetValue(ToolTipTuileVNextProperty); }
            set { SetValue(ToolTipTuileVNextProperty, value); }
        }

        /// <summary>
        /// Although declared as Boolean, not Visibility, this is a bool; the empty metadata gives
        /// it the bool default, false.
        /// </summary>
        public static readonly DependencyProperty ToolTipTuileVNextVisibilityProperty =
          DependencyProperty.Register("ToolTipTuileVNextVisibility", typeof(Boolean), typeof(TuileVNext), new UIPropertyMetadata());
        /// <summary>
        /// Visibilité du ToolTip de la tuile
        /// </summary>
        public bool ToolTipTuileVNextVisibility
        {
            get { return (bool)GetValue(ToolTipTuileVNextVisibilityProperty); }
            set { SetValue(ToolTipTuileVNextVisibilityProperty, value); }
        }

        /// <summary>
        /// Visibilité de l'icone de la tuile
        /// </summary>
        public static readonly DependencyProperty VisibilityIconeTuileVNextProperty =
           DependencyProperty.Register("VisibilityIconeTuileVNext", typeof(Visibility), typeof(TuileVNext), new UIPropertyMetadata(Visibility.Visible));
        public Visibility VisibilityIconeTuileVNext
        {
            get { return (Visibility)GetValue(VisibilityIconeTuileVNextProperty); }
            set
            {
                // Bindings, styles and XAML attributes call SetValue directly and skip this
                // setter, so anything added here would not run for them. This is why
                // PrevissimaVisibility reads the stored value on demand instead of being updated
                // from here.
                SetValue(VisibilityIconeTuileVNextProperty, value);
              
            }
        }

        /// <summary>
        /// Computed on every read as the inverse of VisibilityIconeTuileVNext: Visible gives
        /// Collapsed, while Collapsed or Hidden gives Visible. It is a plain CLR property with no
        /// backing dependency property, so WPF raises no change notification for it when the icon
        /// visibility changes.
        /// </summary>
        public Visibility PrevissimaVisibility
        {
            get { return VisibilityIconeTuileVNext != Visibility.Visible ? Visibility.Visible : Visibility.Collapsed; }
        }

        public static readonly DependencyProperty BorderBrushTuileVNextProperty =
           DependencyProperty.Register("BorderBrushTuileVNext", typeof(SolidColorBrush), typeof(TuileVNext), new UIPropertyMetadata(Brushes.Transparent));

        /// <summary>
        /// bordure de le tuile
        /// </summary>
        public SolidColorBrush BorderBrushTuileVNext
        {
            get { return (SolidColorBrush)GetValue(BorderBrushTuileVNextProperty); }
            set { SetValue(BorderBrushTuileVNextProperty, value); }
        }

        /// <summary>
        /// Null by default; nothing in this class executes or checks the command.
        /// </summary>
        public static readonly DependencyProperty ClickCommandButtonTuileVNextProperty =
          DependencyProperty.Register("ClickCommandButtonTuileVNext", typeof(ICommand), typeof(TuileVNext), new UIPropertyMetadata(null));
        /// <summary>
        /// Commande de le tuile
        /// </summary>
        public ICommand ClickCommandButtonTuileVNext
        {
            get { return (ICommand)GetValue(ClickCommandButtonTuileVNextProperty); }
            set { SetValue(ClickCommandButtonTuileVNextProperty, value); }
        }

        /// <summary>
        /// Defaults to false and is a separate value from the inherited UIElement.IsEnabled, which
        /// this class does not touch.
        /// </summary>
        public static readonly DependencyProperty IsEnabledTuileVNextProperty =
          DependencyProperty.Register("IsEnabledTuileVNext", typeof(bool), typeof(TuileVNext), new UIPropertyMetadata(false));
        /// <summary>
        /// Activation de le tuile
        /// </summary>
        public bool IsEnabledTuileVNext
        {
            get { return (bool)GetValue(IsEnabledTuileVNextProperty); }
            set { SetValue(IsEnabledTuileVNextProperty, value); }
        }

        public static readonly DependencyProperty LibelleTuileVNextProperty =
          DependencyProperty.Register("LibelleTuileVNext", typeof(string), typeof(TuileVNext), new UIPropertyMetadata(string.Empty));
        /// <summary>
        /// Libelle de le tuile
        /// </summary>
        public string LibelleTuileVNext
        {
            get { return (string)GetValue(LibelleTuileVNextProperty); }
            set { SetValue(LibelleTuileVNextProperty, value); }
        }


        /// <summary>
        /// Source icone de le tuile
        /// </summary>
        public static readonly DependencyProperty IconeTuileVNextProperty =
          DependencyProperty.Register("IconeTuileVNext",
          typeof(string),typeof(TuileVNext),new UIPropertyMetadata(null));
        /// <summary>
        /// Null by default, unlike LibelleTuileVNext which defaults to an empty string, so code
        /// reading the icon must allow for null.
        /// </summary>
        public string IconeTuileVNext
        {
            get 
            { 
                return (string)GetValue(IconeTuileVNextProperty);
            }
            set 
            {
                SetValue(IconeTuileVNextProperty, value); 
            }
        }


        /// <summary>
        /// Both font properties are registered without a default value and read as null until set.
        /// </summary>
        public static readonly DependencyProperty FontFamilyTuileIconeProperty =
           DependencyProperty.Register("FontFamilyTuileIcone", typeof(FontFamily), typeof(TuileVNext), new UIPropertyMetadata());
        /// <summary>
        /// Police de l'icone de le tuile
        /// </summary>
        public FontFamily FontFamilyTuileIcone
        {
            get { return (FontFamily)GetValue(FontFamilyTuileIconeProperty); }
            set { SetValue(FontFamilyTuileIconeProperty, value); }
        }

        public static readonly DependencyProperty FontFamilyTuileLibelleProperty =
          DependencyProperty.Register("FontFamilyTuileLibelle", typeof(FontFamily), typeof(TuileVNext), new UIPropertyMetadata());
        /// <summary>
        /// Police du libelle de le tuile
        /// </summary>
        public FontFamily FontFamilyTuileLibelle
        {
            get { return (FontFamily)GetValue(FontFamilyTuileLibelleProperty); }
            set { SetValue(FontFamilyTuileLibelleProperty, value); }
        }
        /// <summary>
        /// Couleur du hover
        /// </summary>
        public static readonly DependencyProperty HoverBrushProperty =
          DependencyProperty.Register("HoverBrush",
          typeof(Brush), typeof(TuileVNext),
          new UIPropertyMetadata(null));
        /// <summary>
        /// The three hover brushes are typed Brush and default to null, so no hover value exists
        /// until a caller supplies one.
        /// </summary>
        public Brush HoverBrush
        {
            get { return (Brush)GetValue(HoverBrushProperty); }
            set { SetValue(HoverBrushProperty, value); }
        }

        /// <summary>
        /// Couleur du texte au survol
        /// </summary>
        public static readonly DependencyProperty ForegroundHoverProperty =
          DependencyProperty.Register("ForegroundHover",
          typeof(Brush), typeof(TuileVNext),
          new UIPropertyMetadata(null));
        public Brush ForegroundHover
        {
            get { return (Brush)GetValue(ForegroundHoverProperty); }
            set { SetValue(ForegroundHoverProperty, value); }
        }

        /// <summary>
        /// Epaisseur des bordure
        /// </summary>
        public static readonly DependencyProperty BorderThicknessTuileProperty =
          DependencyProperty.Register("BorderThicknessTuile",
          typeof(int),
          typeof(TuileVNext),
          new UIPropertyMetadata(0));
        /// <summary>
        /// Stored as an int rather than a Thickness; the default 0 is an int literal, matching the
        /// registered type as Register requires.
        /// </summary>
        public int BorderThicknessTuile
        {
            get { return (int)GetValue(BorderThicknessTuileProperty); }
            set { SetValue(BorderThicknessTuileProperty, value); }
        }

        /// <summary>
        /// Couleur des bordures au survol
        /// </summary>
        public static readonly DependencyProperty BorderBrushHoverProperty =
          DependencyProperty.Register("BorderBrushHover",
          typeof(Brush), typeof(TuileVNext),
          new UIPropertyMetadata(null));
        public Brush BorderBrushHover
        {
            get { return (Brush)GetValue(BorderBrushHoverProperty); }
            set { SetValue(BorderBrushHoverProperty, value); }
        }

        /// <summary>
        /// Angle des bordures
        /// </summary>
        public static readonly DependencyProperty CornerRadiusButtonProperty =
         DependencyProperty.Register("CornerRadiusButton",
         typeof(int),
         typeof(TuileVNext),
         new UIPropertyMetadata(10));
        /// <summary>
        /// Also an int rather than a CornerRadius, defaulting to 10; any conversion to an actual
        /// radius is left to whoever consumes the value.
        /// </summary>
        public int CornerRadiusButton
        {
            get { return (int)GetValue(CornerRadiusButtonProperty); }
            set { SetValue(CornerRadiusButtonProperty, value); }
        }

        /// <summary>
        /// InitializeComponent loads the markup; no DataContext is set here, so the tile inherits
        /// its parent's DataContext.
        /// </summary>
        public TuileVNext()
        {
            InitializeComponent();
        }
    }
}
