/*
 * Extends Button with properties for a font-glyph icon and its size and colour, a hover brush, a
 * tooltip with its text, placement and background, an enabled flag and a visibility value. Each
 * property is a plain dependency property with a fixed default and no callback, so values are only
 * stored and take effect where the markup or a style binds to them. ButtonVisibility and
 * IsEnabledButtonRetraiteCTA are separate from the inherited Visibility and IsEnabled, and nothing
 * here links them.
 */
namespace Welvovo.Controls.VNext.ControlesUtilisateur.Boutons.Retraite
{
    using System;
    using System.Windows;
    using System.Windows.Controls;
    using System.Windows.Media;

    /// <summary>
    /// ButtonCTA est un bouton de couleur "vert" sous forme de losange.
    /// Il contient une icone située en bord du losange.
    /// Il est utilisé pour lancer les actions principales.
    /// </summary>
    public partial class ButtonCta : Button
    {
        /// <summary>
        /// These constants must match the registered names. ButtonVisibility has no such constant,
        /// so its name appears only as the Register string.
        /// </summary>
        public const string FontIconValuePropertyName = "FontIconValue";
        public const string FontIconSizePropertyName = "FontIconSize";
        public const string IsMouseOverColorPropertyName = "IsMouseOverColor";
        public const string ButtonToolTipPropertyName = "ButtonToolTip";
        public const string ButtonToolTipPlacementPropertyName = "ButtonToolTipPlacement";
        public const string ButtonToolTipBackgroundPropertyName = "ButtonToolTipBackground";
        public const string FontIconForegroundPropertyName = "FontIconForeground";
        public const string IsEnabledButtonRetraiteCTAPropertyName = "IsEnabledButtonRetraiteCTA";

        public static readonly DependencyProperty FontIconValueProperty =
            DependencyProperty.Register("FontIconValue",
                                        typeof(string),
                                        typeof(ButtonCta),
                                        new UIPropertyMetadata(String.Empty));

        /// <summary>
        /// A double property needs the double literal 0.0 as its default; an int default would fail
        /// at type initialization. A size of 0 is stored as is.
        /// </summary>
        public static readonly DependencyProperty FontIconSizeProperty =
            DependencyProperty.Register("FontIconSize",
                                        typeof(double),
                                        typeof(ButtonCta),
                                        new UIPropertyMetadata(0.0));

        /// <summary>
        /// Brushes.White is a shared, frozen instance, so every button starts with the same
        /// unmodifiable brush. To change the colour, assign a new brush rather than modifying this
        /// one.
        /// </summary>
        public static readonly DependencyProperty IsMouseOverColorProperty =
            DependencyProperty.Register("IsMouseOverColor",
                                        typeof(Brush),
                                        typeof(ButtonCta),
                                        new UIPropertyMetadata(Brushes.White));

        /// <summary>
        /// Stored as plain text rather than an object, so only a string can be assigned.
        /// </summary>
        public static readonly DependencyProperty ButtonToolTipProperty =
            DependencyProperty.Register("ButtonToolTip",
                                        typeof(string),
                                        typeof(ButtonCta),
                                        new UIPropertyMetadata(string.Empty));

        /// <summary>
        /// Fully qualified because only System.Windows.Controls is imported, not its Primitives
        /// namespace. The default, Mouse, places the tooltip relative to the pointer.
        /// </summary>
        public static readonly DependencyProperty ButtonToolTipPlacementProperty =
            DependencyProperty.Register("ButtonToolTipPlacement",
                                        typeof(System.Windows.Controls.Primitives.PlacementMode),
                                        typeof(ButtonCta),
                                        new UIPropertyMetadata(System.Windows.Controls.Primitives.PlacementMode.Mouse));

        /// <summary>
        /// Defaults to the shared, frozen transparent brush.
        /// </summary>
        public static readonly DependencyProperty ButtonToolTipBackgroundProperty =
            DependencyProperty.Register("ButtonToolTipBackground",
                                        typeof(Brush),
                                        typeof(ButtonCta),
                                        new UIPropertyMetadata(Brushes.Transparent));

        /// <summary>
        /// Icon colour, kept separate from the hover brush and from Foreground. White by default.
        /// </summary>
        public static readonly DependencyProperty FontIconForegroundProperty =
            DependencyProperty.Register("FontIconForeground",
                                        typeof(Brush),
                                        typeof(ButtonCta),
                                        new UIPropertyMetadata(Brushes.White));

        public static readonly DependencyProperty IsEnabledButtonRetraiteCTAProperty =
            DependencyProperty.Register("IsEnabledButtonRetraiteCTA",
                                        typeof(bool),
                                        typeof(ButtonCta),
                                        new UIPropertyMetadata(true));

        /// <summary>
        /// Default is Visible. Registered with PropertyMetadata rather than UIPropertyMetadata;
        /// both accept the default value the same way.
        /// </summary>
        public static readonly DependencyProperty ButtonVisibilityProperty =
            DependencyProperty.Register("ButtonVisibility",
                                        typeof(System.Windows.Visibility),
                                        typeof(ButtonCta),
                                        new PropertyMetadata(Visibility.Visible));

        // constructeur
        public ButtonCta()
        {
            // Loads the markup. The dependency properties are already registered by the static
            // field initializers, which run before any instance is built.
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

        public Brush IsMouseOverColor
        {
            get => (Brush)GetValue(IsMouseOverColorProperty);
            set => SetValue(IsMouseOverColorProperty, value);
        }

        public string ButtonToolTip
        {
            get => (string)GetValue(ButtonToolTipProperty);
            set => SetValue(ButtonToolTipProperty, value);
        }

        public System.Windows.Controls.Primitives.PlacementMode ButtonToolTipPlacement
        {
            get => (System.Windows.Controls.Primitives.PlacementMode)GetValue(ButtonToolTipPlacementProperty);
            set => SetValue(ButtonToolTipPlacementProperty, value);
        }

        public Brush ButtonToolTipBackground
        {
            get => (Brush)GetValue(ButtonToolTipBackgroundProperty);
            set => SetValue(ButtonToolTipBackgroundProperty, value);
        }

        public Brush FontIconForeground
        {
            get => (Brush)GetValue(FontIconForegroundProperty);
            set => SetValue(FontIconForegroundProperty, value);
        }

        public bool IsEnabledButtonRetraiteCTA
        {
            get => (bool)GetValue(IsEnabledButtonRetraiteCTAProperty);
            set => SetValue(IsEnabledButtonRetraiteCTAProperty, value);
        }

        /// <summary>
        /// Typed as Visibility, so Visible, Hidden and Collapsed are the values the enum defines.
        /// </summary>
        public Visibility ButtonVisibility
        {
            get => (Visibility)GetValue(ButtonVisibilityProperty);
            set => SetValue(ButtonVisibilityProperty, value);
        }
    }
}
