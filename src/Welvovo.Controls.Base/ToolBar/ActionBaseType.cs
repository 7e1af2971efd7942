/*
 * Describes one toolbar action as dependency properties, so that a view model can bind to it.
 * ToolBarTorveren lists them in Actions and moves those past its visible limit into Extras, which
 * only accepts the two button kinds.
 */
using System.Windows;
using System.Windows.Input;
using System.Windows.Media;
using Welvovo.FontWelvovo;

namespace Welvovo.Controls.Base.ToolBar
{
    /// <summary>
    /// Adds no members and serves only as a common base: every property lives on the two derived
    /// button types, and each registers its own fields under its own owner type.
    /// </summary>
    public class ActionBaseType : DependencyObject
    {
    }

    /// <summary>
    /// A button shown in the toolbar itself: icon, optional text, colour, size and alignment.
    /// </summary>
    public class ActionButtonType : ActionBaseType
    {
        /// <summary>
        /// Defaults to an empty string, not null. The name "ButtonText" is registered again for
        /// EmbeddedActionButtonType; WPF allows this because the owner types differ, and the two
        /// registrations are separate properties.
        /// </summary>
        public static readonly DependencyProperty ButtonTextProperty = DependencyProperty.Register("ButtonText", typeof(string), typeof(ActionButtonType), new UIPropertyMetadata(string.Empty));
        public string ButtonText
        {
            // The cast cannot fail on a stored value, because SetValue rejects any value that is
            // not a string or null for this property.
            get { return (string)GetValue(ButtonTextProperty); }
            set { SetValue(ButtonTextProperty, value); }
        }

        /// <summary>
        /// A bool, not a Visibility, that starts false, so the text stays off until a caller sets
        /// it. A view binding it to a Visibility needs a converter.
        /// </summary>
        public static readonly DependencyProperty ButtonTextVisibilityProperty = DependencyProperty.Register("ButtonTextVisibility", typeof(bool), typeof(ActionButtonType), new UIPropertyMetadata(false));
        public bool ButtonTextVisibility
        {
            get { return (bool)GetValue(ButtonTextVisibilityProperty); }
            set { SetValue(ButtonTextVisibilityProperty, value); }
        }

        /// <summary>
        /// Defaults to the enum's zero value, so an action with no icon set still carries that
        /// member.
        /// </summary>
        public static readonly DependencyProperty ButtonIconProperty = DependencyProperty.Register("ButtonIcon", typeof(FontWelvovoIconEnum), typeof(ActionButtonType), new UIPropertyMetadata(default(FontWelvovoIconEnum)));
        public FontWelvovoIconEnum ButtonIcon
        {
            get { return (FontWelvovoIconEnum)GetValue(ButtonIconProperty); }
            set { SetValue(ButtonIconProperty, value); }
        }

        /// <summary>
        /// Null until the view model assigns a command; nothing in this type checks or calls it.
        /// </summary>
        public static readonly DependencyProperty ButtonCommandProperty = DependencyProperty.Register("ButtonCommand", typeof(ICommand), typeof(ActionButtonType), new UIPropertyMetadata(null));
        public ICommand ButtonCommand
        {
            get { return (ICommand)GetValue(ButtonCommandProperty); }
            set { SetValue(ButtonCommandProperty, value); }
        }

        /// <summary>
        /// No brush by default; a caller must supply one for a colour to reach the view.
        /// </summary>
        public static readonly DependencyProperty ActionBrushProperty = DependencyProperty.Register("ActionBrush", typeof(Brush), typeof(ActionButtonType), new UIPropertyMetadata(null));
        public Brush ActionBrush
        {
            get { return (Brush)GetValue(ActionBrushProperty); }
            set { SetValue(ActionBrushProperty, value); }
        }

        /// <summary>
        /// The literal 0d makes the boxed default a double. An int 0 would not match the registered
        /// type, and Register would throw when the type is first initialised.
        /// </summary>
        public static readonly DependencyProperty ActionFontSizeProperty = DependencyProperty.Register("ActionFontSize", typeof(double), typeof(ActionButtonType), new UIPropertyMetadata(0d));
        public double ActionFontSize
        {
            get { return (double)GetValue(ActionFontSizeProperty); }
            set { SetValue(ActionFontSizeProperty, value); }
        }

        /// <summary>
        /// Stretch is the default; the property name keeps its spelling as registered, and bindings
        /// must use that exact spelling.
        /// </summary>
        public static readonly DependencyProperty ActionHorizontalAlignementProperty = DependencyProperty.Register("ActionHorizontalAlignement", typeof(HorizontalAlignment), typeof(ActionButtonType), new UIPropertyMetadata(HorizontalAlignment.Stretch));
        public HorizontalAlignment ActionHorizontalAlignement
        {
            get { return (HorizontalAlignment)GetValue(ActionHorizontalAlignementProperty); }
            set { SetValue(ActionHorizontalAlignementProperty, value); }
        }
    }

    /// <summary>
    /// A button shown inside a list or a tile (edit, delete): icon, text and command.
    /// </summary>
    public class EmbeddedActionButtonType : ActionBaseType
    {
        /// <summary>
        /// This embedded type has only text, icon and command: no visibility flag, brush, size or
        /// alignment.
        /// </summary>
        public static readonly DependencyProperty ButtonTextProperty = DependencyProperty.Register("ButtonText", typeof(string), typeof(EmbeddedActionButtonType), new UIPropertyMetadata(string.Empty));
        public string ButtonText
        {
            get { return (string)GetValue(ButtonTextProperty); }
            set { SetValue(ButtonTextProperty, value); }
        }

        public static readonly DependencyProperty ButtonIconProperty = DependencyProperty.Register("ButtonIcon", typeof(FontWelvovoIconEnum), typeof(EmbeddedActionButtonType), new UIPropertyMetadata(default(FontWelvovoIconEnum)));
        public FontWelvovoIconEnum ButtonIcon
        {
            get { return (FontWelvovoIconEnum)GetValue(ButtonIconProperty); }
            set { SetValue(ButtonIconProperty, value); }
        }

        /// <summary>
        /// Null by default, as on ActionButtonType.
        /// </summary>
        public static readonly DependencyProperty ButtonCommandProperty = DependencyProperty.Register("ButtonCommand", typeof(ICommand), typeof(EmbeddedActionButtonType), new UIPropertyMetadata(null));
        public ICommand ButtonCommand
        {
            get { return (ICommand)GetValue(ButtonCommandProperty); }
            set { SetValue(ButtonCommandProperty, value); }
        }
    }
}
