/*
 * Shows one of several named item lists at a time. AllList holds every list with its name;
 * CurrentList, a plain property that raises PropertyChanged itself, holds the list shown. When the
 * control loads, CurrentList becomes the first list's items, or an empty list if there is none. A
 * click on a Border whose Tag text equals a list's name switches CurrentList to that list, and
 * when a ListView loads with items its first item is selected.
 */
using Welvovo.Controls.VNext.ControlesUtilisateur.Models;

using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using System.Windows.Media;

namespace Welvovo.Controls.VNext.ControlesUtilisateur
{
    /// <summary>
    /// Logique d'interaction pour TuileAOnglet.xaml
    /// </summary>
    public partial class TuileAOnglet : UserControl, INotifyPropertyChanged
    {
        #region DependencyProperties
        /// <summary>
        /// Empty metadata leaves the default null, so item clicks do nothing until a command is
        /// bound.
        /// </summary>
        public static readonly DependencyProperty OnClickItemCommandProperty = DependencyProperty.Register("OnClickItemCommand", typeof(ICommand), typeof(TuileAOnglet), new UIPropertyMetadata());
        public ICommand OnClickItemCommand
        {
            get { return (ICommand)GetValue(OnClickItemCommandProperty); }
            set { this.SetValue(OnClickItemCommandProperty, value); }
        }
        // Using a DependencyProperty as the backing store for OnClickItemCommand.  This enables animation, styling, binding, etc...
        public const string OnClickItemCommandPropertyName = "OnClickItemCommand";

        /// <summary>
        /// TitleFontFamily
        /// </summary>
        public static readonly DependencyProperty TitleFontFamilyProperty = DependencyProperty.Register("TitleFontFamily", typeof(FontFamily), typeof(TuileAOnglet), new UIPropertyMetadata());
        /// <summary>
        /// No default font family is registered, so the value is null until set.
        /// </summary>
        public FontFamily TitleFontFamily
        {
            get { return (FontFamily)GetValue(TitleFontFamilyProperty); }
            set { SetValue(TitleFontFamilyProperty, value); }
        }
        public const string TitleFontFamilyPropertyName = "TitleFontFamily";

        /// <summary>
        ///TitleFontSize
        /// </summary>
        public static readonly DependencyProperty TitleFontSizeProperty = DependencyProperty.Register("TitleFontSize", typeof(double), typeof(TuileAOnglet), new UIPropertyMetadata(20.0));
        /// <summary>
        /// The default must be the double 20.0: Register throws if the default's type differs from
        /// double, as it would with the int 20.
        /// </summary>
        public double TitleFontSize
        {
            get { return (double)GetValue(TitleFontSizeProperty); }
            set { SetValue(TitleFontSizeProperty, value); }
        }
        public const string TitleFontSizePropertyName = "TitleFontSize";

        /// <summary>
        ///TextRightHorizontalAlignment
        /// </summary>
        public static readonly DependencyProperty TextRightHorizontalAlignmentProperty = DependencyProperty.Register("TextRightHorizontalAlignment", typeof(System.Windows.HorizontalAlignment), typeof(TuileAOnglet), new UIPropertyMetadata(HorizontalAlignment.Right));
        /// <summary>
        /// The three alignment properties default to Right, Center and Left for the right, middle
        /// and left texts; each can be overridden on its own.
        /// </summary>
        public HorizontalAlignment TextRightHorizontalAlignment
        {
            get { return (HorizontalAlignment)GetValue(TextRightHorizontalAlignmentProperty); }
            set { SetValue(TextRightHorizontalAlignmentProperty, value); }
        }
        public const string TextRightHorizontalAlignmentPropertyName = "TextRightHorizontalAlignment";


        /// <summary>
        ///TextMiddleHorizontalAlignment
        /// </summary>
        public static readonly DependencyProperty TextMiddleHorizontalAlignmentProperty = DependencyProperty.Register("TextMiddleHorizontalAlignment", typeof(System.Windows.HorizontalAlignment), typeof(TuileAOnglet), new UIPropertyMetadata(HorizontalAlignment.Center));
        public HorizontalAlignment TextMiddleHorizontalAlignment
        {
            get { return (HorizontalAlignment)GetValue(TextMiddleHorizontalAlignmentProperty); }
            set { SetValue(TextMiddleHorizontalAlignmentProperty, value); }
        }
        public const string TextMiddleHorizontalAlignmentPropertyName = "TextMiddleHorizontalAlignment";
        /// <summary>
        ///TextLeftHorizontalAlignment
        /// </summary>
        public static readonly DependencyProperty TextLeftHorizontalAlignmentProperty = DependencyProperty.Register("TextLeftHorizontalAlignment", typeof(System.Windows.HorizontalAlignment), typeof(TuileAOnglet), new UIPropertyMetadata(HorizontalAlignment.Left));
        public HorizontalAlignment TextLeftHorizontalAlignment
        {
            get { return (HorizontalAlignment)GetValue(TextLeftHorizontalAlignmentProperty); }
            set { SetValue(TextLeftHorizontalAlignmentProperty, value); }
        }
        public const string TextLeftHorizontalAlignmentPropertyName = "TextLeftHorizontalAlignment";

        /// <summary>
        /// Field for CurrentList property
        /// </summary>
        private List<Models.ListViewItem> _currentList;
        /// <summary>
        /// Gets or sets the CurrentList property.
        /// </summary>
        public List<Models.ListViewItem> CurrentList
        {
            get => _currentList;
            set
            {
                // Compares references only: reassigning the same list instance returns early and
                // raises no change, so to refresh the view after editing a list, assign a new
                // list.
                if (_currentList == value)
                    return;

                _currentList = value;
                // Raised after the field is stored, so listeners reading CurrentList in their
                // handler see the new list.
                OnPropertyChanged(CurrentListPropertyName);
            }
        }
        /// <summary>
        /// The <see cref="CurrentList" /> property's name.
        /// </summary>
        public const string CurrentListPropertyName = "CurrentList";
        // Create the OnPropertyChanged method to raise the event
        public event PropertyChangedEventHandler PropertyChanged;
        protected virtual void OnPropertyChanged(string propertyName)
        {
            // Copying the delegate to a local means a handler unsubscribed between the null check
            // and the call cannot cause a NullReferenceException.
            PropertyChangedEventHandler handler = this.PropertyChanged;
            if (handler != null)
            {
                handler(this, new PropertyChangedEventArgs(propertyName));
            }
        }

        /// <summary>
        /// AllList
        /// </summary>
        public static readonly DependencyProperty AllListProperty = DependencyProperty.Register("AllList", typeof(List<ListeAOngletItem>), typeof(TuileAOnglet), new UIPropertyMetadata(null));
        /// <summary>
        /// Has no change callback: CurrentList is refreshed only on Loaded and on tab clicks, so
        /// replacing AllList after load leaves the previous list on screen until a tab is clicked.
        /// </summary>
        public List<ListeAOngletItem> AllList
        {
            get { return (List<ListeAOngletItem>)GetValue(AllListProperty); }
            set { SetValue(AllListProperty, value); }
        }
        public const string AllListPropertyName = "AllList";
        #endregion


        /// <summary>
        /// Constructor
        /// </summary>
        public TuileAOnglet()
        {

            InitializeComponent();
            // Loaded can fire again each time the control re-enters the visual tree, and each time
            // CurrentList is reset to the first list.
            this.Loaded += new RoutedEventHandler(TuileAOnglet_Loaded);

        }

        private void TuileAOnglet_Loaded(object sender, RoutedEventArgs e)
        {
            // Examples: AllList null gives null and then an empty list; AllList with a first entry
            // whose ListItems is null also gives an empty list; otherwise the first entry's items
            // are shown.
            var listItems = AllList?.FirstOrDefault()?.ListItems;
            CurrentList = listItems ?? new List<Models.ListViewItem>();
        }

        private void Button_Click(object sender, RoutedEventArgs e)
        {
            // Only a Border sender is handled; clicks from any other element are ignored.
            var bdOnglet = sender as Border;
            if (bdOnglet != null)
            {
                // Compares the Tag text with each ListName using ordinal string equality and takes
                // the first match. For Tag "B" and lists "A", "B", B's items are shown. With no
                // match, a null Tag with no null-named list, or a null AllList, CurrentList
                // becomes null, not an empty list as on load.
                CurrentList = AllList?.FirstOrDefault(list => list.ListName == bdOnglet.Tag?.ToString())?.ListItems;
            }
        }

        private void listView_Loaded(object sender, RoutedEventArgs e)
        {
            // The direct cast throws InvalidCastException if this handler is attached to anything
            // other than a ListView.
            var lv = (ListView)sender;
            // Selects the first item only when there are items, since an empty list has no index 0
            // to select.
            if (lv.HasItems)
                lv.SelectedIndex = 0;
        }
    }
}
