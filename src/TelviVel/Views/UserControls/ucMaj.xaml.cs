/*
 * Displays update notes grouped by tool. A dependency property holds the list of MajInfo items,
 * and whenever a new non-empty list is assigned, the callback regroups its default collection view
 * by the Outil property. The control also implements INotifyPropertyChanged for plain properties.
 */
using System.ComponentModel;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Data;
using System.Collections.ObjectModel;
using TelviVel.Model;
using TortaTix.Wpf.Model;

namespace TelviVel.Views.UserControls
{
    public partial class ucMaj : UserControl, INotifyPropertyChanged
    {
        #region Membres de gestion des évènements

        public event PropertyChangedEventHandler PropertyChanged;

        // Create the OnPropertyChanged method to raise the event
        public void RaisePropertyChanged(string propertyName = "")
        {
            // With no subscribers the event is null, so raising it without this check would throw.
            if (PropertyChanged != null)
            {
                // The default empty name tells WPF bindings that all properties may have changed.
                PropertyChanged(this, new PropertyChangedEventArgs(propertyName));
            }
        }

        #endregion

        #region constructeur
        public ucMaj()
        {
            // Required to initialize variables
            InitializeComponent();
        }
        #endregion

        #region DependencyProperties
        /// <summary>
        /// Must match the name passed to DependencyProperty.Register below.
        /// </summary>
        public const string SourceListeItemsPropertyName = "SourceListeItems";

        /// <summary>
        /// The default collection in the metadata is a single instance that every ucMaj shares
        /// until SourceListeItems is assigned.
        /// </summary>
        public static readonly DependencyProperty SourceListeItemsProperty =
            DependencyProperty.Register(
            "SourceListeItems",
            typeof(ObservableCollection<MajInfo>),
            typeof(ucMaj),
            new UIPropertyMetadata(new ObservableCollection<MajInfo>(), SourceListeItemsChangedCallback));

        public ObservableCollection<MajInfo> SourceListeItems
        {
            get { return (ObservableCollection<MajInfo>)GetValue(SourceListeItemsProperty); }
            set { SetValue(SourceListeItemsProperty, value); }
        }

        #endregion

        #region PropertyChangedCallbacks
        /// <summary>
        /// Runs only when the property value is replaced, not when items are added to the current
        /// collection. An empty list assigned first and filled later therefore stays ungrouped.
        /// </summary>
        private static void SourceListeItemsChangedCallback(DependencyObject obj, DependencyPropertyChangedEventArgs eventargs)
        {
            ucMaj mon_ucmaj = obj as ucMaj;
            if (mon_ucmaj != null && eventargs.NewValue != null)
            {
                ObservableCollection<MajInfo> listeItems = eventargs.NewValue as ObservableCollection<MajInfo>;
                if (listeItems != null && listeItems.Count > 0)
                {
                    // The default view belongs to the collection, so any other control bound to
                    // the same collection sees this grouping too.
                    CollectionView View = (CollectionView)CollectionViewSource.GetDefaultView(mon_ucmaj.SourceListeItems);
                    // Clearing first keeps the Outil grouping from being added twice when the same
                    // view is regrouped.
                    View.GroupDescriptions.Clear();
                    PropertyGroupDescription groupDescription = new PropertyGroupDescription("Outil");
                    View.GroupDescriptions.Add(groupDescription);

                }
            }
        }
        #endregion        
    }
}
