/*
 * A tile that lists the items in ListItems under a title and an icon, with its own brushes, a
 * command for clicking an item and an optional extra button. All state lives in dependency
 * properties with no change callbacks, so the code-behind only stores values and the XAML binds
 * them to the list, the selected item and the button. The optional button is Collapsed by default
 * and shows only when the caller sets OptionalButtonVisibility. The button's command, tooltip and
 * image are then used together.
 */
namespace Welvovo.Controls.Base.ControlesUtilisateur
{
    using System.Collections;
    using System.Windows;
    using System.Windows.Input;
    using System.Windows.Media;
    using Welvovo.FontWelvovo;

    public partial class ucTuileGeneriqueListe
    {
        public ucTuileGeneriqueListe()
        {
            InitializeComponent();
        }

        public const string OnClickItemCommandPropertyName = "OnClickItemCommand";
        /// <summary>
        /// No default, so the item-click command is null and there is nothing to execute until a
        /// command is bound.
        /// </summary>
        public static readonly DependencyProperty OnClickItemCommandProperty = DependencyProperty.Register(
            nameof(OnClickItemCommand),
            typeof(ICommand),
            typeof(ucTuileGeneriqueListe),
            new UIPropertyMetadata(propertyChangedCallback: null));

        public ICommand OnClickItemCommand
        {
            get => (ICommand) GetValue(OnClickItemCommandProperty);
            set => SetValue(OnClickItemCommandProperty, value);
        }

        public const string TitlePropertyName = "Title";
        /// <summary>
        /// Title defaults to an empty string.
        /// </summary>
        public static readonly DependencyProperty TitleProperty = DependencyProperty.Register(
            nameof(Title),
            typeof(string),
            typeof(ucTuileGeneriqueListe),
            new UIPropertyMetadata(string.Empty));

        public string Title
        {
            get => (string) GetValue(TitleProperty);
            set => SetValue(TitleProperty, value);
        }

        public const string TuileColorPropertyName = "TuileColor";
        /// <summary>
        /// The background defaults to Brushes.White.
        /// </summary>
        public static readonly DependencyProperty TuileColorProperty = DependencyProperty.Register(
            nameof(TuileColor),
            typeof(Brush),
            typeof(ucTuileGeneriqueListe),
            new UIPropertyMetadata(Brushes.White));

        public Brush TuileColor
        {
            get => (Brush) GetValue(TuileColorProperty);
            set => SetValue(TuileColorProperty, value);
        }

        public const string BorderColorPropertyName = "BorderColor";
        /// <summary>
        /// The border also defaults to Brushes.White, the same as the background, so no border
        /// color stands out until one is set.
        /// </summary>
        public static readonly DependencyProperty BorderColorProperty = DependencyProperty.Register(
            nameof(BorderColor),
            typeof(Brush),
            typeof(ucTuileGeneriqueListe),
            new UIPropertyMetadata(Brushes.White));

        public Brush BorderColor
        {
            get => (Brush) GetValue(BorderColorProperty);
            set => SetValue(BorderColorProperty, value);
        }

        public const string TuileIconPropertyName = "TuileIcon";
        /// <summary>
        /// The icon defaults to HelpSymbolCircle.
        /// </summary>
        public static readonly DependencyProperty TuileIconProperty = DependencyProperty.Register(
            nameof(TuileIcon),
            typeof(FontWelvovoIconEnum),
            typeof(ucTuileGeneriqueListe),
            new UIPropertyMetadata(FontWelvovoIconEnum.HelpSymbolCircle));

        public FontWelvovoIconEnum TuileIcon
        {
            get => (FontWelvovoIconEnum) GetValue(TuileIconProperty);
            set => SetValue(TuileIconProperty, value);
        }

        public const string ListItemsPropertyName = "ListItems";
        /// <summary>
        /// Typed as the non-generic IList, so any list such as List&lt;T&gt; or
        /// ObservableCollection&lt;T&gt; can be bound. The default is null, meaning no items.
        /// </summary>
        public static readonly DependencyProperty ListItemsProperty = DependencyProperty.Register(
            nameof(ListItems),
            typeof(IList),
            typeof(ucTuileGeneriqueListe),
            new UIPropertyMetadata(propertyChangedCallback: null));

        public IList ListItems
        {
            get => (IList) GetValue(ListItemsProperty);
            set => SetValue(ListItemsProperty, value);
        }

        public const string ItemSelectedPropertyName = "ItemSelected";
        /// <summary>
        /// Typed object so it can hold an item of any type from ListItems. It is null until an item
        /// is selected or assigned.
        /// </summary>
        public static readonly DependencyProperty ItemSelectedProperty = DependencyProperty.Register(
            nameof(ItemSelected),
            typeof(object),
            typeof(ucTuileGeneriqueListe),
            new UIPropertyMetadata(propertyChangedCallback: null));

        public object ItemSelected
        {
            get => GetValue(ItemSelectedProperty);
            set => SetValue(ItemSelectedProperty, value);
        }

        public const string OptionalButtonToolTipPropertyName = "OptionalButtonToolTip";
        /// <summary>
        /// The tooltip defaults to an empty string.
        /// </summary>
        public static readonly DependencyProperty OptionalButtonToolTipProperty = DependencyProperty.Register(
            nameof(OptionalButtonToolTip),
            typeof(string),
            typeof(ucTuileGeneriqueListe),
            new UIPropertyMetadata(string.Empty));

        public string OptionalButtonToolTip
        {
            get => (string) GetValue(OptionalButtonToolTipProperty);
            set => SetValue(OptionalButtonToolTipProperty, value);
        }

        public const string OptionalButtonCommandPropertyName = "OptionalButtonCommand";
        /// <summary>
        /// No default, so the optional button's command is null until one is bound.
        /// </summary>
        public static readonly DependencyProperty OptionalButtonCommandProperty = DependencyProperty.Register(
            nameof(OptionalButtonCommand),
            typeof(ICommand),
            typeof(ucTuileGeneriqueListe),
            new UIPropertyMetadata());

        public ICommand OptionalButtonCommand
        {
            get => (ICommand) GetValue(OptionalButtonCommandProperty);
            set => SetValue(OptionalButtonCommandProperty, value);
        }

        public const string OptionalButtonVisibilityPropertyName = "OptionalButtonVisibility";
        /// <summary>
        /// The optional button starts hidden; Collapsed also frees its layout space until it is
        /// made Visible.
        /// </summary>
        public static readonly DependencyProperty OptionalButtonVisibilityProperty = DependencyProperty.Register(
            nameof(OptionalButtonVisibility),
            typeof(Visibility),
            typeof(ucTuileGeneriqueListe),
            new UIPropertyMetadata(Visibility.Collapsed));

        public Visibility OptionalButtonVisibility
        {
            get => (Visibility) GetValue(OptionalButtonVisibilityProperty);
            set => SetValue(OptionalButtonVisibilityProperty, value);
        }

        public const string OptionalButtonImgPropertyName = "OptionalButtonImg";
        /// <summary>
        /// No default image, so the button has no picture until one is given.
        /// </summary>
        public static readonly DependencyProperty OptionalButtonImgProperty = DependencyProperty.Register(
            nameof(OptionalButtonImg),
            typeof(ImageSource),
            typeof(ucTuileGeneriqueListe),
            new UIPropertyMetadata());

        public ImageSource OptionalButtonImg
        {
            get => (ImageSource) GetValue(OptionalButtonImgProperty);
            set => SetValue(OptionalButtonImgProperty, value);
        }
    }
}
