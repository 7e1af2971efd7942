/*
 * Suggests matching entries as the user types. Each new text, whether it comes from InputText or
 * from the text box, filters ListItems down to at most 25 entries that start with it, ignoring
 * case. The matches are published through ListItemsToDisplay, and IsPopupOpened controls the
 * dropdown. Clicking a suggestion stores its full text in SelectedItem and closes the
 * dropdown, and writes its first five characters back into InputText, which filters again. Losing
 * focus closes the dropdown, clears SelectedItem when the text is empty, and clears the text when
 * nothing matched. Plain fields raise PropertyChanged; the rest are dependency properties.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using System.Runtime.CompilerServices;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using System.Windows.Media;

namespace Welvovo.Controls.VNext.ControlesUtilisateur
{
    /// <summary>
    /// Logique d'interaction pour InputDropBox.xaml
    /// </summary>
    public partial class InputDropBox : UserControl, INotifyPropertyChanged
    {
        #region Attributes private || Proprietes
        /// <summary>
        /// Backing list for the suggestions; it starts empty so Clear and Count never meet null.
        /// </summary>
        private List<string> _listItemsToDisplay = new List<string>();

        public List<string> ListItemsToDisplay
        {
            get { return _listItemsToDisplay; }
            set
            {
                // Compared by reference: only a new list instance raises the notification, so
                // changes made inside the current list, such as Clear, are not announced.
                if (_listItemsToDisplay == value)
                {
                    return;
                }
                _listItemsToDisplay = value;
                RaisePropertyChanged(ListItemsToDisplayPropertyName);
            }
        }

        public string InputText
        {
            get { return (string)GetValue(InputTextProperty); }
            set { SetValue(InputTextProperty, value); }
        }

        public static readonly DependencyProperty InputTextProperty =
            DependencyProperty.Register("InputText", typeof(string), typeof(InputDropBox)
                  , new UIPropertyMetadata(string.Empty, CallbackInputText));

        /// <summary>
        /// Runs whenever InputText takes a different value, so the suggestions follow the text even
        /// when it is set from code.
        /// </summary>
        private static void CallbackInputText(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            (d as InputDropBox).SetListItemsToDisplay((e.NewValue as string) ?? string.Empty);
        }

        /// <summary>
        /// Filters ListItems by case-insensitive prefix and keeps list order. With value "du",
        /// "Dupont" and "DURAND" match and "Adu" does not. An empty value matches every entry, so
        /// the first 25 are kept. When ListItems is null or empty, the current list is only emptied
        /// in place.
        /// </summary>
        private void SetListItemsToDisplay(string value)
        {

            ListItemsToDisplay.Clear();
            if (ListItems != null && ListItems.Any())
            {
                List<string> list = new List<string>();
                int countList = 0;
                foreach (var v in ListItems)
                {
                    // The counter caps the result at 25, while the loop still walks the rest of
                    // ListItems.
                    if (countList < 25 && v.ToUpper().StartsWith(value.ToUpper()))
                    {
                        list.Add(v);
                        countList += 1;
                    }
                }
                // Assigning a new instance is what makes the setter notify the view.
                ListItemsToDisplay = list;
            }
        }

        public bool IsPopupOpened
        {
            get { return _isPopupOpened; }
            set
            {
                if (_isPopupOpened == value) return;
                _isPopupOpened = value;
                RaisePropertyChanged(IsPopupOpenedPropertyName);
            }
        }
        private bool _isPopupOpened = false;

        public double InputHeight
        {
            get { return (double)GetValue(InputHeightProperty); }
            set { SetValue(InputHeightProperty, value); }
        }

        public static readonly DependencyProperty InputHeightProperty =
            DependencyProperty.Register("InputHeight", typeof(double), typeof(InputDropBox)
            , new UIPropertyMetadata(29D));

        public List<string> ListItems
        {
            get { return (List<string>)GetValue(ListItemsProperty); }
            set { SetValue(ListItemsProperty, value); }
        }

        public static readonly DependencyProperty ListItemsProperty =
            DependencyProperty.Register("ListItems", typeof(List<string>), typeof(InputDropBox)
            , new UIPropertyMetadata(null, CallBackListItems));

        private static void CallBackListItems(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            d.SetValue(ListItemsProperty, e.NewValue);
        }

        public string LabelDropBox
        {
            get { return (string)GetValue(LabelDropBoxProperty); }
            set { SetValue(LabelDropBoxProperty, value); }
        }

        public static readonly DependencyProperty LabelDropBoxProperty =
            DependencyProperty.Register("LabelDropBox", typeof(string), typeof(InputDropBox)
                  , new UIPropertyMetadata("LabelDropBox"));

        public string SelectedItem
        {
            get { return (string)GetValue(SelectedItemProperty); }
            set { SetValue(SelectedItemProperty, value); }
        }

        public static readonly DependencyProperty SelectedItemProperty =
            DependencyProperty.Register("SelectedItem", typeof(string), typeof(InputDropBox),
            new UIPropertyMetadata(string.Empty, CallBackSelectedItem));

        /// <summary>
        /// Any new selection closes the dropdown; WPF calls this only when the stored value differs
        /// from the previous one.
        /// </summary>
        private static void CallBackSelectedItem(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            (d as InputDropBox).IsPopupOpened = false;
        }
        public Brush BackgroundInput
        {
            get { return (Brush)GetValue(BackgroundInputProperty); }
            set { SetValue(BackgroundInputProperty, value); }
        }

        public static readonly DependencyProperty BackgroundInputProperty =
            DependencyProperty.Register("BackgroundInput", typeof(Brush), typeof(InputDropBox)
                  , new UIPropertyMetadata(Brushes.White));

        public Brush ForegroundInput
        {
            get { return (Brush)GetValue(ForegroundInputProperty); }
            set { SetValue(ForegroundInputProperty, value); }
        }

        public static readonly DependencyProperty ForegroundInputProperty =
            DependencyProperty.Register("ForegroundInput", typeof(Brush), typeof(InputDropBox)
                  , new UIPropertyMetadata(Brushes.White));

        public Brush BorderBrushInput
        {
            get { return (Brush)GetValue(BorderBrushInputProperty); }
            set { SetValue(BorderBrushInputProperty, value); }
        }

        public static readonly DependencyProperty BorderBrushInputProperty =
            DependencyProperty.Register("BorderBrushInput", typeof(Brush), typeof(InputDropBox)
                  , new UIPropertyMetadata(Brushes.White));

        #endregion

        #region CTor
        public InputDropBox()
        {
            InitializeComponent();
        }
        #endregion

        #region Methods || Events
        /// <summary>
        /// Mise a jour de la vue
        /// </summary>
        /// <param name="propertyName"></param>
        public void RaisePropertyChanged([CallerMemberName] string propertyName = "")
        {
            PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(propertyName));
        }

        /// <summary>
        /// Non-empty text refreshes the suggestions and opens the dropdown; empty text empties them
        /// and closes it.
        /// </summary>
        private void TextBox_TextChanged(object sender, TextChangedEventArgs e)
        {
            TextBox tb = sender as TextBox;
            if (tb != null && !string.IsNullOrEmpty(tb.Text))
            {
                SetListItemsToDisplay(tb.Text);
                IsPopupOpened = true;
            }
            else
            {
                ListItemsToDisplay.Clear();
                IsPopupOpened = false;
            }
        }

        /// <summary>
        /// Closes the dropdown first, then applies two independent checks: an empty text clears the
        /// selection and raises this control's own LostFocus event, and a text with no suggestions
        /// is wiped.
        /// </summary>
        private void ucInputDropBox_LostFocus(object sender, RoutedEventArgs e)
        {
            IsPopupOpened = false;

            if (string.IsNullOrEmpty(InputText))
            {
                SetValue(SelectedItemProperty, string.Empty);
                LostFocus?.Invoke(sender, e);
            }

            if (ListItemsToDisplay.Count == 0)
            {
                // If the text was not already empty, this runs CallbackInputText with an empty
                // prefix, which refills the suggestions with the first 25 entries.
                InputText = string.Empty;
            }
        }

        /// <summary>
        /// Takes the clicked entry's text as the selection, then writes at most its first five
        /// characters into InputText: "Dupont" gives "Dupon", and "Lee" stays "Lee". That new text
        /// filters the suggestions again through CallbackInputText.
        /// </summary>
        private void TextBlock_PreviewMouseLeftButtonDown(object sender, MouseButtonEventArgs e)
        {
            if (sender != null)
            {
                TextBlock textBlock = sender as TextBlock;
                if (textBlock != null)
                {
                    SetValue(SelectedItemProperty, textBlock.Text);
                    IsPopupOpened = false;
                    InputText = SelectedItem.Substring(0, Math.Min(5, SelectedItem.Length));
                }
            }
        }
        #endregion


        #region INotifyPropertyChanged Members

        public event PropertyChangedEventHandler PropertyChanged;
        /// <summary>
        /// Hides UIElement.LostFocus for code holding an InputDropBox reference; it is raised only
        /// by ucInputDropBox_LostFocus, and only when the text is empty.
        /// </summary>
        public new event RoutedEventHandler LostFocus;

        /// <summary>
        /// Names passed to RaisePropertyChanged; each must match its property name exactly for
        /// bindings to refresh.
        /// </summary>
        public const string ListItemsToDisplayPropertyName = "ListItemsToDisplay";
        public const string InputTextPropertyName = "InputText";
        public const string IsPopupOpenedPropertyName = "IsPopupOpened";
        public const string InputHeightPropertyName = "InputHeight";
        public const string ListItemsPropertyName = "ListItems";
        public const string LabelDropBoxPropertyName = "LabelDropBox";
        public const string SelectedItemPropertyName = "SelectedItem";
        public const string BackgroundInputPropertyName = "BackgroundInput";
        public const string ForegroundInputPropertyName = "ForegroundInput";
        public const string BorderBrushInputPropertyName = "BorderBrushInput";
        #endregion

    }
}
