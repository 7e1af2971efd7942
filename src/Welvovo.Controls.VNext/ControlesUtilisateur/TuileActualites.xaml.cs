/*
 * Defines a dashboard tile control whose whole configuration is a set of dependency properties:
 * title, fill and border brushes, an icon, a list of items with a selected item, a command for
 * item clicks, and an optional button with its own command, image, tooltip and visibility. The
 * code-behind holds no logic beyond registering these properties and loading the markup in the
 * constructor. Anything that displays the values or runs the commands reads them from these
 * properties. Each property is paired with a string constant that must match the name given to
 * Register.
 */
using Welvovo.FontWelvovo;
using System.Collections;
using System.Collections.Generic;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using System.Windows.Media;

namespace Welvovo.Controls.VNext.ControlesUtilisateur
{
    /// <summary>
    /// Logique d'interaction pour TuileActualites.xaml
    /// </summary>
    public partial class TuileActualites : UserControl
    {
        #region DependencyProperties
        /// <summary>
        /// Registered with a null default, so item clicks do nothing until a command is supplied;
        /// the name passed to Register must equal the wrapper property's name for bindings in
        /// markup to resolve.
        /// </summary>
        public static readonly DependencyProperty OnClickItemCommandProperty = DependencyProperty.Register("OnClickItemCommand", typeof(ICommand), typeof(TuileActualites), new UIPropertyMetadata(null));
        public ICommand OnClickItemCommand
        {
            // WPF bindings and markup call GetValue/SetValue directly and skip this wrapper, so
            // any logic added to the getter or setter would be bypassed; use property metadata
            // callbacks instead.
            get { return (ICommand)GetValue(OnClickItemCommandProperty); }
            set { SetValue(OnClickItemCommandProperty, value); }
        }
        // Using a DependencyProperty as the backing store for OnClickItemCommand.  This enables animation, styling, binding, etc...
        public const string OnClickItemCommandPropertyName = "OnClickItemCommand";

        /// <summary>
        /// Title
        /// </summary>
        public static readonly DependencyProperty TitleProperty = DependencyProperty.Register("Title", typeof(string), typeof(TuileActualites), new UIPropertyMetadata(string.Empty));
        /// <summary>
        /// Defaults to an empty string rather than null, so code reading an unset title gets "".
        /// </summary>
        public string Title
        {
            get { return (string)GetValue(TitleProperty); }
            set { SetValue(TitleProperty, value); }
        }
        /// <summary>
        /// Must stay equal to the string passed to Register; if the two drift apart, code that
        /// refers to the property through this constant points at nothing.
        /// </summary>
        public const string TitlePropertyName = "Title";

        /// <summary>
        /// TuileColor
        /// </summary>
        public static readonly DependencyProperty TuileColorProperty = DependencyProperty.Register("TuileColor", typeof(System.Windows.Media.Brush), typeof(TuileActualites), new UIPropertyMetadata(System.Windows.Media.Brushes.White));
        /// <summary>
        /// The default is the shared Brushes.White instance, which is frozen, so an unset value
        /// must be replaced by assigning a new brush, never by modifying the returned one.
        /// </summary>
        public System.Windows.Media.Brush TuileColor
        {
            get { return (System.Windows.Media.Brush)GetValue(TuileColorProperty); }
            set { SetValue(TuileColorProperty, value); }
        }
        public const string TuileColorPropertyName = "TuileColor";

        /// <summary>
        /// BorderColor
        /// </summary>
        public static readonly DependencyProperty BorderColorProperty = DependencyProperty.Register("BorderColor", typeof(System.Windows.Media.Brush), typeof(TuileActualites), new UIPropertyMetadata(System.Windows.Media.Brushes.White));
        /// <summary>
        /// Same white default as TuileColor, so border and fill look identical until one of them is
        /// set.
        /// </summary>
        public System.Windows.Media.Brush BorderColor
        {
            get { return (System.Windows.Media.Brush)GetValue(BorderColorProperty); }
            set { SetValue(BorderColorProperty, value); }
        }
        public const string BorderColorPropertyName = "BorderColor";

        /// <summary>
        ///TuileIcon
        /// </summary>
        public static readonly DependencyProperty TuileIconProperty = DependencyProperty.Register("TuileIcon", typeof(FontWelvovoIconEnum), typeof(TuileActualites), new UIPropertyMetadata(FontWelvovoIconEnum.Welvovo));
        /// <summary>
        /// Defaults to one fixed member of the icon enumeration when no icon is given.
        /// </summary>
        public FontWelvovoIconEnum TuileIcon
        {
            get { return (FontWelvovoIconEnum)GetValue(TuileIconProperty); }
            set { SetValue(TuileIconProperty, value); }
        }
        public const string TuileIconPropertyName = "TuileIcon";

        /// <summary>
        ///ListItems
        /// </summary>
        public static readonly DependencyProperty ListItemsProperty = DependencyProperty.Register("ListItems", typeof(IList), typeof(TuileActualites), new UIPropertyMetadata(null));
        /// <summary>
        /// Typed as the non-generic IList so any list type can be assigned; defaults to null.
        /// Assigning a new list raises a property change, but adding items to an existing list is
        /// only seen by a view if the list itself raises collection-change notifications.
        /// </summary>
        public IList ListItems
        {
            get { return (IList)GetValue(ListItemsProperty); }
            set { SetValue(ListItemsProperty, value); }
        }
        public const string ListItemsPropertyName = "ListItems";

        /// <summary>
        ///ItemSelected
        /// </summary>
        public static readonly DependencyProperty ItemSelectedProperty = DependencyProperty.Register("ItemSelected", typeof(object), typeof(TuileActualites), new UIPropertyMetadata(null));
        /// <summary>
        /// Defaults to null and is never checked against ListItems, so it can hold an object that
        /// is not in the list.
        /// </summary>
        public object ItemSelected
        {
            get { return (object)GetValue(ItemSelectedProperty); }
            set { SetValue(ItemSelectedProperty, value); }
        }
        public const string ItemSelectedPropertyName = "ItemSelected";

        /// <summary>
        ///OptionalButtonToolTip
        /// </summary>
        public static readonly DependencyProperty OptionalButtonToolTipProperty = DependencyProperty.Register("OptionalButtonToolTip", typeof(string), typeof(TuileActualites), new UIPropertyMetadata(string.Empty));
        public string OptionalButtonToolTip
        {
            get { return (string)GetValue(OptionalButtonToolTipProperty); }
            set { SetValue(OptionalButtonToolTipProperty, value); }
        }
        public const string OptionalButtonToolTipPropertyName = "OptionalButtonToolTip";

        /// <summary>
        ///OptionalButtonCommand
        /// </summary>
        public static readonly DependencyProperty OptionalButtonCommandProperty = DependencyProperty.Register("OptionalButtonCommand", typeof(ICommand), typeof(TuileActualites), new UIPropertyMetadata());
        /// <summary>
        /// Metadata without a default leaves this null, so the optional button has no action until
        /// a command is set.
        /// </summary>
        public ICommand OptionalButtonCommand
        {
            get { return (ICommand)GetValue(OptionalButtonCommandProperty); }
            set { SetValue(OptionalButtonCommandProperty, value); }
        }
        public const string OptionalButtonCommandPropertyName = "OptionalButtonCommand";

        /// <summary>
        ///OptionalButtonVisibility
        /// </summary>
        public static readonly DependencyProperty OptionalButtonVisibilityProperty = DependencyProperty.Register("OptionalButtonVisibility", typeof(Visibility), typeof(TuileActualites), new UIPropertyMetadata(Visibility.Collapsed));
        /// <summary>
        /// Defaults to Collapsed: supplying a command, image or tooltip alone does not show the
        /// optional button; the caller must also set this to Visible.
        /// </summary>
        public Visibility OptionalButtonVisibility
        {
            get { return (Visibility)GetValue(OptionalButtonVisibilityProperty); }
            set { SetValue(OptionalButtonVisibilityProperty, value); }
        }
        public const string OptionalButtonVisibilityPropertyName = "OptionalButtonVisibility";

        /// <summary>
        ///OptionalButtonImg
        /// </summary>
        public static readonly DependencyProperty OptionalButtonImgProperty = DependencyProperty.Register("OptionalButtonImg", typeof(ImageSource), typeof(TuileActualites), new UIPropertyMetadata());
        public ImageSource OptionalButtonImg
        {
            get { return (ImageSource)GetValue(OptionalButtonImgProperty); }
            set { SetValue(OptionalButtonImgProperty, value); }
        }
        public const string OptionalButtonImgPropertyName = "OptionalButtonImg";


        #endregion


        /// <summary>
        /// Constructor
        /// </summary>
        public TuileActualites()
        {

            // Must run before any element declared in the markup is used.
            InitializeComponent();
        }

    }
}
