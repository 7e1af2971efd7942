/*
 * Code-behind for a drop-down user control: a label, a box showing the current choice, and a popup
 * list of items. Appearance values are plain dependency properties. ListItems, SelectedItem and
 * DisplayMemberPath drive the data flow: setting ListItems while nothing is selected picks the
 * first element, and each new SelectedItem recomputes the DisplayItem text by reading
 * DisplayMemberPath through reflection. When the popup loads, it starts following its window's
 * moves and rebuilds ListItemsConverted. A pick in the list writes SelectedItem and then runs
 * SelectionChangedCommand. Because the callbacks read DisplayMemberPath at the moment they run, it
 * should be set before ListItems or SelectedItem.
 */
using System.Collections;
using System.Linq;
using System.Windows;
using System.Windows.Input;
using System.Windows.Media;
using System.Windows.Controls;
using System.Collections.Generic;

using Welvovo.Model;
using System.Windows.Controls.Primitives;

namespace Welvovo.Controls.VNext.ControlesUtilisateur
{
    /// <summary>
    /// Logique d'interaction pour DropBoxVNext.xaml
    /// </summary>
    public partial class DropBoxVNext : UserControl
    {
        public DropBoxVNext()
        {
            // Builds the control's element tree, including the popup and list view whose handlers
            // appear at the end of the class; nothing may touch those elements before this call.
            InitializeComponent();
        }

        #region DependencyProperty UI

        #region MarginLabelDropBoxVNext 
        /// <summary>
        /// Every property in this region has the same three parts: a name constant, the registered
        /// dependency property with its default, and a CLR wrapper. The wrapper only forwards to
        /// GetValue/SetValue, so bindings and styles, which skip the wrapper, behave the same as
        /// code that uses it.
        /// </summary>
        public const string MarginLabelDropBoxVNextPropertyName = "MarginLabelDropBoxVNext";
        public static readonly DependencyProperty MarginLabelDropBoxVNextProperty = DependencyProperty.Register(MarginLabelDropBoxVNextPropertyName, typeof(Thickness), typeof(DropBoxVNext), new UIPropertyMetadata(new Thickness(0)));

        public Thickness MarginLabelDropBoxVNext
        {
            get => (Thickness)GetValue(MarginLabelDropBoxVNextProperty);
            set => SetValue(MarginLabelDropBoxVNextProperty, value);
        }
        #endregion

        #region FontSizeLabelDropDownBox
        public const string FontSizeLabelDropDownBoxPropertyName = "FontSizeLabelDropDownBox";
        /// <summary>
        /// Defaults to 15 device-independent units, unlike the selected text, which defaults to 22.
        /// </summary>
        public static readonly DependencyProperty FontSizeLabelDropDownBoxProperty = DependencyProperty.Register(FontSizeLabelDropDownBoxPropertyName, typeof(double), typeof(DropBoxVNext), new UIPropertyMetadata(15d));

        public double FontSizeLabelDropDownBox
        {
            get => (double)GetValue(FontSizeLabelDropDownBoxProperty);
            set => SetValue(FontSizeLabelDropDownBoxProperty, value);
        }
        #endregion

        #region FontFamilyLabelDropBoxVNext

        public const string FontFamilyLabelDropBoxVNextPropertyName = "FontFamilyLabelDropBoxVNext";
        /// <summary>
        /// Defaults to null, so this property supplies no font family until one is set.
        /// </summary>
        public static readonly DependencyProperty FontFamilyLabelDropBoxVNextProperty = DependencyProperty.Register(FontFamilyLabelDropBoxVNextPropertyName, typeof(FontFamily), typeof(DropBoxVNext), new UIPropertyMetadata(null));


        public FontFamily FontFamilyLabelDropBoxVNext
        {
            get => (FontFamily)GetValue(FontFamilyLabelDropBoxVNextProperty);
            set => SetValue(FontFamilyLabelDropBoxVNextProperty, value);
        }
        #endregion

        #region CornerRadiusPopupDropBoxVNext

        public const string CornerRadiusPopupDropBoxVNextPropertyName = "CornerRadiusPopupDropBoxVNext";
        /// <summary>
        /// Defaults to a uniform radius of 10 on all four corners, the same as the main box's
        /// radius.
        /// </summary>
        public static readonly DependencyProperty CornerRadiusPopupDropBoxVNextProperty = DependencyProperty.Register(CornerRadiusPopupDropBoxVNextPropertyName, typeof(CornerRadius), typeof(DropBoxVNext), new UIPropertyMetadata(new CornerRadius(10)));


        public CornerRadius CornerRadiusPopupDropBoxVNext
        {
            get => (CornerRadius)GetValue(CornerRadiusPopupDropBoxVNextProperty);
            set => SetValue(CornerRadiusPopupDropBoxVNextProperty, value);
        }
        #endregion

        #region BorderBrushPopupDropBoxVNext

        public const string BorderBrushPopupDropBoxVNextPropertyName = "BorderBrushPopupDropBoxVNext";
        public static readonly DependencyProperty BorderBrushPopupDropBoxVNextProperty = DependencyProperty.Register(BorderBrushPopupDropBoxVNextPropertyName, typeof(Brush), typeof(DropBoxVNext), new UIPropertyMetadata(Brushes.White));


        public Brush BorderBrushPopupDropBoxVNext
        {
            get => (Brush)GetValue(BorderBrushPopupDropBoxVNextProperty);
            set => SetValue(BorderBrushPopupDropBoxVNextProperty, value);
        }
        #endregion

        #region BorderThicknessPopupDropBoxVNext

        public const string BorderThicknessPopupDropBoxVNextPropertyName = "BorderThicknessPopupDropBoxVNext";
        /// <summary>
        /// A full Thickness, so each side of the popup border can differ; the main box's border
        /// thickness is a single double.
        /// </summary>
        public static readonly DependencyProperty BorderThicknessPopupDropBoxVNextProperty = DependencyProperty.Register(BorderThicknessPopupDropBoxVNextPropertyName, typeof(Thickness), typeof(DropBoxVNext), new UIPropertyMetadata(new Thickness(0)));


        public Thickness BorderThicknessPopupDropBoxVNext
        {
            get => (Thickness)GetValue(BorderThicknessPopupDropBoxVNextProperty);
            set => SetValue(BorderThicknessPopupDropBoxVNextProperty, value);
        }
        #endregion

        #region HeightIconDropBoxVNext
        public const string HeightIconDropBoxVNextPropertyName = "HeightIconDropBoxVNext";
        /// <summary>
        /// Together with the Collapsed default of VisibilityIconDropBoxVNext, a height of 0 keeps
        /// the icon hidden until both are changed.
        /// </summary>
        public static readonly DependencyProperty HeightIconDropBoxVNextProperty = DependencyProperty.Register(HeightIconDropBoxVNextPropertyName, typeof(double), typeof(DropBoxVNext), new UIPropertyMetadata(0d));

        public double HeightIconDropBoxVNext
        {
            get => (double)GetValue(HeightIconDropBoxVNextProperty);
            set => SetValue(HeightIconDropBoxVNextProperty, value);
        }
        #endregion

        #region SelectedItemFontSize
        public const string SelectedItemFontSizePropertyName = "SelectedItemFontSize";
        public static readonly DependencyProperty SelectedItemFontSizeProperty = DependencyProperty.Register(SelectedItemFontSizePropertyName, typeof(double), typeof(DropBoxVNext), new UIPropertyMetadata(22d));

        public double SelectedItemFontSize
        {
            get => (double)GetValue(SelectedItemFontSizeProperty);
            set => SetValue(SelectedItemFontSizeProperty, value);
        }
        #endregion

        #region ForegroundIconDropBoxVNext
        public const string ForegroundIconDropBoxVNextPropertyName = "ForegroundIconDropBoxVNext";
        /// <summary>
        /// Transparent by default, so even a visible icon shows no colour until a brush is set.
        /// </summary>
        public static readonly DependencyProperty ForegroundIconDropBoxVNextProperty = DependencyProperty.Register(ForegroundIconDropBoxVNextPropertyName, typeof(Brush), typeof(DropBoxVNext), new UIPropertyMetadata(Brushes.Transparent));


        public Brush ForegroundIconDropBoxVNext
        {
            get => (Brush)GetValue(ForegroundIconDropBoxVNextProperty);
            set => SetValue(ForegroundIconDropBoxVNextProperty, value);
        }
        #endregion

        #region VisibilityIconDropBoxVNext

        public const string VisibilityIconDropBoxVNextPropertyName = "VisibilityIconDropBoxVNext";
        public static readonly DependencyProperty VisibilityIconDropBoxVNextProperty = DependencyProperty.Register(VisibilityIconDropBoxVNextPropertyName, typeof(Visibility), typeof(DropBoxVNext), new UIPropertyMetadata(Visibility.Collapsed));


        public Visibility VisibilityIconDropBoxVNext
        {
            get => (Visibility)GetValue(VisibilityIconDropBoxVNextProperty);
            set => SetValue(VisibilityIconDropBoxVNextProperty, value);
        }
        #endregion

        #region MarginSelectedTextInputDropBoxVNext

        public const string MarginSelectedTextInputDropBoxVNextPropertyName = "MarginSelectedTextInputDropBoxVNext";
        public static readonly DependencyProperty MarginSelectedTextInputDropBoxVNextProperty = DependencyProperty.Register(MarginSelectedTextInputDropBoxVNextPropertyName, typeof(Thickness), typeof(DropBoxVNext), new UIPropertyMetadata(new Thickness(0)));

        public Thickness MarginSelectedTextInputDropBoxVNext
        {
            get => (Thickness)GetValue(MarginSelectedTextInputDropBoxVNextProperty);
            set => SetValue(MarginSelectedTextInputDropBoxVNextProperty, value);
        }
        #endregion

        #region ForegroundSelectedTextDropBoxVNext

        public const string ForegroundSelectedTextDropBoxVNextPropertyName = "ForegroundSelectedTextDropBoxVNext";
        /// <summary>
        /// White by default, while the label and background default to transparent.
        /// </summary>
        public static readonly DependencyProperty ForegroundSelectedTextDropBoxVNextProperty = DependencyProperty.Register(ForegroundSelectedTextDropBoxVNextPropertyName, typeof(Brush), typeof(DropBoxVNext), new UIPropertyMetadata(Brushes.White));


        public Brush ForegroundSelectedTextDropBoxVNext
        {
            get => (Brush)GetValue(ForegroundSelectedTextDropBoxVNextProperty);
            set => SetValue(ForegroundSelectedTextDropBoxVNextProperty, value);
        }
        #endregion

        #region ForegroundLabelDropBoxVNext
        public const string ForegroundLabelDropBoxVNextPropertyName = "ForegroundLabelDropBoxVNext";
        public static readonly DependencyProperty ForegroundLabelDropBoxVNextProperty = DependencyProperty.Register(ForegroundLabelDropBoxVNextPropertyName, typeof(Brush), typeof(DropBoxVNext), new UIPropertyMetadata(Brushes.Transparent));

        public Brush ForegroundLabelDropBoxVNext
        {
            get => (Brush)GetValue(ForegroundLabelDropBoxVNextProperty);
            set => SetValue(ForegroundLabelDropBoxVNextProperty, value);
        }
        #endregion

        #region BackgroundDropBoxVNext
        public const string BackgroundDropBoxVNextPropertyName = "BackgroundDropBoxVNext";
        public static readonly DependencyProperty BackgroundDropBoxVNextProperty = DependencyProperty.Register(BackgroundDropBoxVNextPropertyName, typeof(Brush), typeof(DropBoxVNext), new UIPropertyMetadata(Brushes.Transparent));


        public Brush BackgroundDropBoxVNext

        {
            get => (Brush)GetValue(BackgroundDropBoxVNextProperty);
            set => SetValue(BackgroundDropBoxVNextProperty, value);
        }
        #endregion

        #region BorderThicknessDropBoxVNext
        public const string BorderThicknessDropBoxVNextPropertyName = "BorderThicknessDropBoxVNext";
        /// <summary>
        /// Typed double rather than Thickness, so this is one value for the main box's border,
        /// defaulting to 2.
        /// </summary>
        public static readonly DependencyProperty BorderThicknessDropBoxVNextProperty = DependencyProperty.Register(BorderThicknessDropBoxVNextPropertyName, typeof(double), typeof(DropBoxVNext), new UIPropertyMetadata(2d));


        public double BorderThicknessDropBoxVNext
        {
            get => (double)GetValue(BorderThicknessDropBoxVNextProperty);
            set => SetValue(BorderThicknessDropBoxVNextProperty, value);
        }
        #endregion

        #region CornerRadiusDropBoxVNext
        public const string CornerRadiusDropBoxVNextPropertyName = "CornerRadiusDropBoxVNext";
        public static readonly DependencyProperty CornerRadiusDropBoxVNextProperty = DependencyProperty.Register(CornerRadiusDropBoxVNextPropertyName, typeof(CornerRadius), typeof(DropBoxVNext), new UIPropertyMetadata(new CornerRadius(10)));


        public CornerRadius CornerRadiusDropBoxVNext
        {
            get => (CornerRadius)GetValue(CornerRadiusDropBoxVNextProperty);
            set => SetValue(CornerRadiusDropBoxVNextProperty, value);
        }
        #endregion

        #endregion

        #region DependencyProperty

        #region DisplayMemberPath
        public const string DisplayMemberPathPropertyName = "DisplayMemberPath";
        /// <summary>
        /// Names a public instance property of the items. Both CallBackSelectedItem and
        /// BuildListItemsConverted read it by reflection. When it is empty, BuildListItemsConverted
        /// passes ListItems through unchanged.
        /// </summary>
        public static readonly DependencyProperty DisplayMemberPathProperty = DependencyProperty.Register(DisplayMemberPathPropertyName, typeof(string), typeof(DropBoxVNext), new UIPropertyMetadata(string.Empty));

        public string DisplayMemberPath
        {
            get => (string)GetValue(DisplayMemberPathProperty);
            set => SetValue(DisplayMemberPathProperty, value);
        }
        #endregion

        #region TextComboBox

        public const string TextComboBoxPropertyName = "TextComboBox";
        public static readonly DependencyProperty TextComboBoxProperty = DependencyProperty.Register(TextComboBoxPropertyName, typeof(string), typeof(DropBoxVNext), new UIPropertyMetadata(string.Empty));

        /// <summary>
        /// Fills ListItemsConverted with one display string per item when a property name is given;
        /// otherwise it stores ListItems itself. For example, with propertyName "Name" and two
        /// items whose Name values are "A" and "B", ListItemsConverted becomes the list ["A", "B"].
        /// It runs only from myPopup_Loaded, not when ListItems or DisplayMemberPath change.
        /// </summary>
        private void BuildListItemsConverted(string propertyName = null)
        {
            // Through interface covariance, a list of reference-type items passes this cast. A
            // list of value types such as List<int> does not, so it yields null and falls through
            // to the branch that stores the raw list.
            IEnumerable<object> listItems = ListItems as IEnumerable<object>;
            List<string> convertedListItem = new List<string>();

            // The projection needs a non-empty name and at least one item. A null, empty or
            // non-convertible list and an empty name all take the else branch.
            if (!string.IsNullOrEmpty(propertyName) && listItems != null && listItems.Any())
            {
                foreach (var items in listItems)
                {
                    // The property is looked up on each item's runtime type, so mixed item types
                    // work. Every item must expose a public property with that name whose value is
                    // not null, because the result is passed straight to ToString.
                    var projectedItem = items.GetType().GetProperty(propertyName).GetValue(items);
                    convertedListItem.Add(projectedItem.ToString());
                }
                SetListItemsConverted(convertedListItem);

            }
            else
            {
                // In this branch ListItemsConverted holds the original objects, not strings, and
                // is null when ListItems is null.
                SetListItemsConverted(ListItems);
            }
        }



        public string TextComboBox
        {
            get => (string)GetValue(TextComboBoxProperty);
            set => SetValue(TextComboBoxProperty, value);
        }
        #endregion

        #region SelectionChangedCommand
        public const string SelectionChangedCommandPropertyName = "SelectionChangedCommand";
        /// <summary>
        /// Defaults to null. ListView_SelectionChanged calls it through a null-conditional, so
        /// leaving it unset is allowed.
        /// </summary>
        public static readonly DependencyProperty SelectionChangedCommandProperty = DependencyProperty.Register(SelectionChangedCommandPropertyName, typeof(ICommand), typeof(DropBoxVNext), new UIPropertyMetadata(null));
        public ICommand SelectionChangedCommand
        {
            get => (ICommand)GetValue(SelectionChangedCommandProperty);
            set => SetValue(SelectionChangedCommandProperty, value);
        }
        #endregion

        #region DisplayItem
        public const string DisplayItemPropertyName = "DisplayItem";
        /// <summary>
        /// The text shown for the current choice. CallBackSelectedItem overwrites it on every
        /// non-null selection change, so a value set here directly lasts only until the next
        /// selection.
        /// </summary>
        public static readonly DependencyProperty DisplayItemProperty = DependencyProperty.Register(DisplayItemPropertyName, typeof(string), typeof(DropBoxVNext), new UIPropertyMetadata(string.Empty));


        public string DisplayItem
        {
            get => (string)GetValue(DisplayItemProperty);
            set => SetValue(DisplayItemProperty, value);
        }
        #endregion

        #region SelectedItem
        public const string SelectedItemPropertyName = "SelectedItem";
        /// <summary>
        /// The change callback fires only when the stored value actually changes, so setting the
        /// same item again does not recompute DisplayItem.
        /// </summary>
        public static readonly DependencyProperty SelectedItemProperty = DependencyProperty.Register(SelectedItemPropertyName, typeof(object), typeof(DropBoxVNext), new UIPropertyMetadata(null, CallBackSelectedItem));

        public object SelectedItem
        {
            get => GetValue(SelectedItemProperty);
            set => SetValue(SelectedItemProperty, value);
        }

        /// <summary>
        /// Static handler in which d is the control whose SelectedItem changed. A string item is
        /// shown as itself, so selecting "Paris" sets DisplayItem to "Paris". Any other item shows
        /// its own ToString while DisplayMemberPath is empty, as the list does, and otherwise the
        /// ToString of the property named by DisplayMemberPath, which must exist on the item and
        /// be non-null. A null new value leaves DisplayItem at its previous text rather than
        /// clearing it.
        /// </summary>
        private static void CallBackSelectedItem(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            if (e.NewValue != null)
            {
                if (e.NewValue is string dataString)
                    d.SetValue(DisplayItemProperty, dataString);
                else if (string.IsNullOrEmpty((string)d.GetValue(DisplayMemberPathProperty)))
                    d.SetValue(DisplayItemProperty, e.NewValue.ToString());
                else
                    d.SetValue(DisplayItemProperty,
                                e.NewValue.GetType().GetProperty(d.GetValue(DisplayMemberPathProperty).ToString()).GetValue(e.NewValue).ToString());
            }
        }
        #endregion

        #region WidthDropBoxVNext

        public const string WidthDropBoxVNextPropertyName = "WidthDropBoxVNext";
        public static readonly DependencyProperty WidthDropBoxVNextProperty = DependencyProperty.Register(WidthDropBoxVNextPropertyName, typeof(double), typeof(DropBoxVNext), new UIPropertyMetadata(double.NaN));


        public double WidthDropBoxVNext
        {
            get => (double)GetValue(WidthDropBoxVNextProperty);
            set => SetValue(WidthDropBoxVNextProperty, value);
        }
        #endregion

        #region HeightDropBoxVNext

        public const string HeightDropBoxVNextPropertyName = "HeightDropBoxVNext";
        /// <summary>
        /// The main box defaults to 54 units high, and the text inside it to 29 (TextHeight below).
        /// </summary>
        public static readonly DependencyProperty HeightDropBoxVNextProperty = DependencyProperty.Register(HeightDropBoxVNextPropertyName, typeof(double), typeof(DropBoxVNext), new UIPropertyMetadata(54d));


        public double HeightDropBoxVNext
        {
            get => (double)GetValue(HeightDropBoxVNextProperty);
            set => SetValue(HeightDropBoxVNextProperty, value);
        }
        #endregion

        #region TextHeight
        public const string TextHeightPropertyName = "TextHeight";
        public static readonly DependencyProperty TextHeightProperty = DependencyProperty.Register(TextHeightPropertyName, typeof(double), typeof(DropBoxVNext), new UIPropertyMetadata(29d));

        public double TextHeight
        {
            get => (double)GetValue(TextHeightProperty);
            set => SetValue(TextHeightProperty, value);
        }
        #endregion

        #region ListItems
        public const string ListItemsPropertyName = "ListItems";
        /// <summary>
        /// Typed IList so the change callback can read Count and index the first element.
        /// </summary>
        public static readonly DependencyProperty ListItemsProperty = DependencyProperty.Register(ListItemsPropertyName, typeof(IList), typeof(DropBoxVNext), new UIPropertyMetadata(null, CallBackListItems));

        public IList ListItems
        {
            get => (IList)GetValue(ListItemsProperty);
            set => SetValue(ListItemsProperty, value);
        }

        /// <summary>
        /// Auto-selects the first element only when no item is selected yet. Replacing the list
        /// while an item is selected keeps the old selection, even if it is not in the new list. An
        /// empty list leaves SelectedItem null. For example, assigning [x, y] with nothing selected
        /// sets SelectedItem to x, which in turn triggers CallBackSelectedItem.
        /// </summary>
        private static void CallBackListItems(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {

            if (d.GetValue(SelectedItemProperty) == null && e.NewValue != null)
            {
                // The property is registered as IList, so any non-null value reaching this point
                // is already an IList.
                IList listInput = e.NewValue as IList;
                if (listInput.Count > 0)
                {
                    var selectedItem = listInput[0];
                    d.SetValue(SelectedItemProperty, selectedItem);
                }
            }
        }
        #endregion

        #region ListItemsConverted
        public const string ListItemsConvertedPropertyName = "ListItemsConverted";
        /// <summary>
        /// Has no public CLR wrapper. It is written only through SetListItemsConverted, so outside
        /// code sees it only through the dependency property.
        /// </summary>
        public static readonly DependencyProperty ListItemsConvertedProperty = DependencyProperty.Register(ListItemsConvertedPropertyName, typeof(IList), typeof(DropBoxVNext), new UIPropertyMetadata(null));

        private void SetListItemsConverted(IList value)
        {
            SetValue(ListItemsConvertedProperty, value);
        }
        #endregion

        #region LabelDropBoxVNext

        public const string LabelDropBoxVNextPropertyName = "LabelDropBoxVNext";
        public static readonly DependencyProperty LabelDropBoxVNextProperty = DependencyProperty.Register(LabelDropBoxVNextPropertyName, typeof(string), typeof(DropBoxVNext), new UIPropertyMetadata(string.Empty));

        public string LabelDropBoxVNext
        {
            get => (string)GetValue(LabelDropBoxVNextProperty);
            set => SetValue(LabelDropBoxVNextProperty, value);
        }
        #endregion

        #endregion

        #region Event

        /// <summary>
        /// Runs each time the popup loads. It first hooks the popup to its window's moves, then
        /// rebuilds the converted list from the current ListItems and DisplayMemberPath.
        /// </summary>
        private void myPopup_Loaded(object sender, RoutedEventArgs e)
        {
            Popup myPopup = (Popup)sender;
            AncrageDeLaPopup(myPopup);
            BuildListItemsConverted(DisplayMemberPath);
        }

        private Window _ancrageWindow;
        private System.EventHandler _ancrageHandler;

        /// <summary>
        /// Verrouille la position de la popup par rapport à la dropbox.
        /// </summary>
        private void AncrageDeLaPopup(Popup myPopup)
        {
            // Finds the window holding the popup's placement target. When the target is null or
            // not inside a window, no handler is attached and the popup does not follow moves.
            var _parentWindow = Window.GetWindow(myPopup.PlacementTarget);

            DetacherAncrage();

            if (_parentWindow != null)
            {
                // The lambda captures this popup, so every later move of the window repositions
                // this same instance.
                _ancrageHandler = new System.EventHandler((object senderBis, System.EventArgs args) =>
                {
                    // Permet de forcer le refresh de la popup
                    var horizOffset = myPopup.HorizontalOffset;
                    // A popup is shown in its own window and does not follow its owner when the
                    // owner moves. Setting a different offset and then restoring it makes the
                    // popup recompute its position. Writing the unchanged value alone would raise
                    // no change and do nothing.
                    myPopup.HorizontalOffset = horizOffset + 1;
                    myPopup.HorizontalOffset = horizOffset;
                });
                _ancrageWindow = _parentWindow;
                _parentWindow.LocationChanged += _ancrageHandler;
            }
        }

        /// <summary>
        /// Stops following the window's moves when the popup unloads; myPopup_Loaded hooks it
        /// again if the popup loads again.
        /// </summary>
        private void myPopup_Unloaded(object sender, RoutedEventArgs e)
        {
            DetacherAncrage();
        }

        private void DetacherAncrage()
        {
            if (_ancrageWindow != null)
                _ancrageWindow.LocationChanged -= _ancrageHandler;
            _ancrageWindow = null;
            _ancrageHandler = null;
        }

        /// <summary>
        /// Any mouse button press inside the popup closes it. Because this is the tunnelling
        /// Preview event and Handled is not set, the press still reaches the list view and can
        /// change its selection.
        /// </summary>
        private void myPopup_PreviewMouseDown(object sender, MouseButtonEventArgs e)
        {
            Popup myPopup = (Popup)sender;

            if (myPopup != null)
            {
                myPopup.IsOpen = false;
            }

        }

        /// <summary>
        /// Writing SelectedItem first runs CallBackSelectedItem, so DisplayItem is already updated
        /// when the command executes. The command receives the new item as its parameter and is
        /// executed without a CanExecute check.
        /// </summary>
        private void ListView_SelectionChanged(object sender, SelectionChangedEventArgs e)
        {

            // The pattern guard skips the body when the event comes from anything other than a
            // ListView.
            if (sender is ListView listView)
            {
                SelectedItem = listView.SelectedItem;

                SelectionChangedCommand?.Execute(SelectedItem);

            }
        }
        #endregion


    }
}
