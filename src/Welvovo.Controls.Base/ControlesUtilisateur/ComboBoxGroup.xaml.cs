/*
 * Wraps one combo box that shows a list of Regime items with duplicates removed, split into
 * groups. Assigning ItemsSource or WithAllFilter rebuilds that list: RefreshItemsCollection keeps
 * the first Regime of each Id, can put a "Tous" entry built by reflection in front, wraps the
 * result in a ListCollectionView grouped by GroupMemberPath and gives it to the inner combo box.
 * Changing GroupMemberPath later only swaps the group description on the view that already exists.
 * Selection changes on the inner combo box are passed on to the delegate held in the
 * SelectionChanged property.
 */
using Welvovo.Model.Entity;
using System;
using System.Collections;
using System.Collections.Generic;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Data;

namespace Welvovo.Controls.Base.ControlesUtilisateur
{
    public partial class ComboBoxGroup : UserControl
    {
        public const string GroupMemberPathPropertyName = "GroupMemberPath";  // nom de la propriété de groupe choisie (regimeId, poleId,..)
        /// <summary>
        /// A blank new path leaves the current grouping as it is. Before the first refresh
        /// ItemsCollectionView is null, so the null-conditional calls do nothing and the path is
        /// only picked up when RefreshItemsCollection builds the view.
        /// </summary>
        public static readonly DependencyProperty GroupMemberPathProperty =  // permettant de passer un type de group
            DependencyProperty.Register(GroupMemberPathPropertyName, typeof(string), typeof(ComboBoxGroup),
                new UIPropertyMetadata(string.Empty, new PropertyChangedCallback((depObj, depPropChangedArgs) =>
                {
                    var instance = depObj as ComboBoxGroup;
                    if (instance != null && !string.IsNullOrWhiteSpace(depPropChangedArgs.NewValue as string))
                    {
                        // Clearing first keeps a single grouping level, because adding a second
                        // description without clearing would nest the new groups inside the old
                        // ones.
                        instance.ItemsCollectionView?.GroupDescriptions.Clear();
                        instance.ItemsCollectionView?.GroupDescriptions.Add(new PropertyGroupDescription(depPropChangedArgs.NewValue.ToString()));
                    }
                })));


        public const string DisplayMemberPathPropertyName = "DisplayMemberPath";
        /// <summary>
        /// When WithAllFilter is true this must name a writable string property on the item type,
        /// since the refresh writes "Tous" into it by reflection.
        /// </summary>
        public static readonly DependencyProperty DisplayMemberPathProperty =
            DependencyProperty.Register(DisplayMemberPathPropertyName, typeof(string), typeof(ComboBoxGroup),
                                          new UIPropertyMetadata(string.Empty));

        public const string WithAllFilterPropertyName = "WithAllFilter";  // nom de la propriété pour inserer le all true false
        public static readonly DependencyProperty WithAllFilterProperty =
            DependencyProperty.Register(WithAllFilterPropertyName, typeof(bool), typeof(ComboBoxGroup), new UIPropertyMetadata(false, new PropertyChangedCallback((depObj, depPropChangedArgs) =>
            {
                var instance = depObj as ComboBoxGroup;
                if (instance != null)
                {
                    var newValue = depPropChangedArgs.NewValue;
                    // Any change of the bool, to true or to false, rebuilds the list, so switching
                    // the filter off removes the "Tous" entry again.
                    if (newValue is bool)
                    {
                        instance.RefreshItemsCollection();
                    }
                }
            })));


        public const string ItemsSourcePropertyName = "ItemsSource";
        public static readonly DependencyProperty ItemsSourceProperty =
            DependencyProperty.Register(ItemsSourcePropertyName, typeof(IList), typeof(ComboBoxGroup),
                 new UIPropertyMetadata(new PropertyChangedCallback((depObj, depPropChangedArgs) =>
                 {
                     var instance = depObj as ComboBoxGroup;
                     // Only a non-null IList starts a rebuild, so setting the source to null
                     // leaves the combo box showing its previous items.
                     if (instance != null && depPropChangedArgs.NewValue is IList)
                     {
                         instance.RefreshItemsCollection();
                     }
                 })));

        public const string SelectedValuePropertyName = "SelectedValue";
        /// <summary>
        /// Binds two-way by default and pushes each change to the source at once instead of waiting
        /// for focus loss.
        /// </summary>
        public static readonly DependencyProperty SelectedValueProperty =
            DependencyProperty.Register(SelectedValuePropertyName, typeof(object), typeof(ComboBoxGroup),
                     new FrameworkPropertyMetadata
                     {
                         BindsTwoWayByDefault = true,
                         DefaultUpdateSourceTrigger = UpdateSourceTrigger.PropertyChanged
                     }
                 );


        public const string SelectionChangedPropertyName = "SelectionChanged";
        /// <summary>
        /// Holds a delegate instead of a CLR event, so a handler can be supplied as a property
        /// value, including through a binding; ComboBox_SelectionChanged calls it.
        /// </summary>
        public static readonly DependencyProperty SelectionChangedProperty =
            DependencyProperty.Register(SelectionChangedPropertyName, typeof(EventHandler<SelectionChangedEventArgs>), typeof(ComboBoxGroup), new UIPropertyMetadata(null));

        //PROPERTIES
        private System.Windows.Data.ListCollectionView ItemsCollectionView { get; set; } // Regroupe la liste en groupe
        public string GroupMemberPath // regime id
        {
            get { return (string)GetValue(GroupMemberPathProperty); }
            set { SetValue(GroupMemberPathProperty, value); }
        }

        public string DisplayMemberPath
        {
            get { return (string)GetValue(DisplayMemberPathProperty); }
            set { SetValue(DisplayMemberPathProperty, value); }
        }

        public bool WithAllFilter
        {
            get { return (bool)GetValue(WithAllFilterProperty); }
            set { SetValue(WithAllFilterProperty, value); }
        }

        public IList ItemsSource
        {
            get { return (IList)GetValue(ItemsSourceProperty); }
            set { SetValue(ItemsSourceProperty, value); }
        }

        public object SelectedValue
        {
            get { return GetValue(SelectedValueProperty); }
            set { SetValue(SelectedValueProperty, value); }
        }


        public EventHandler<SelectionChangedEventArgs> SelectionChanged
        {
            get { return (EventHandler<SelectionChangedEventArgs>)GetValue(SelectionChangedProperty); }
            set { SetValue(SelectionChangedProperty, value); }
        }

        //END PROPERTIES
        // Constructeur
                public ComboBoxGroup()
        {
            InitializeComponent();
            // Makes any binding inside the inner combo box resolve against this control's own
            // properties instead of the DataContext it would inherit.
            comboBox.DataContext = this;
        }
        // Methodes

        private void ComboBox_SelectionChanged(object sender, SelectionChangedEventArgs e)
        {
            // The sender passed on is the inner combo box, not this user control; when no delegate
            // is set, nothing happens.
            SelectionChanged?.Invoke(sender, e);
        }

        /// <summary>
        /// Keeps only the items that are Regime instances and drops all others without notice. A
        /// Regime is added only if no item with the same Id is already in the list. For example,
        /// items with Ids 2, 2, 5 give a list of two items: the first Id 2 and then Id 5, in source
        /// order.
        /// </summary>
        private void RegroupeItems(IList collection, out List<Regime> maList) // Regroupe les items
        {
            // regimeList
            maList = new List<Regime>();
            foreach (var item in collection)
            {
                if (item is Regime regime)
                {
                    if (!maList.Exists(i => i.Id == regime.Id))
                    {
                        maList.Add(regime);
                    }
                }
            }
        }


        private void RefreshItemsCollection() // Update les items de la collection
        {
            // On a null or empty source the method returns before touching the combo box, so the
            // items it showed before stay in place.
            if (ItemsSource == null || ItemsSource.Count == 0) return;
            RegroupeItems(ItemsSource, out var collectionGroup);
            // The handler is detached while the items are replaced, because swapping a combo box's
            // ItemsSource can reset its selection and raise SelectionChanged; it is attached again
            // once the new view is set.
            comboBox.SelectionChanged -= ComboBox_SelectionChanged;

            var withAllItem = new List<object>(); // Insertion du item Tous dans la liste de la source
            if (WithAllFilter)
            {
                // The entry is created from the type of the first source item, so that type needs
                // a public parameterless constructor.
                object objet = Activator.CreateInstance(ItemsSource[0].GetType());
                objet.GetType().GetProperty(DisplayMemberPath).SetValue(objet, "Tous");
                // The type also needs an Id property that accepts an int. The entry gets the fixed
                // Id 31, and every other property keeps the default of a new instance, including
                // the one named by GroupMemberPath, which decides its group.
                objet.GetType().GetProperty("Id").SetValue(objet, 31);
                withAllItem.Add(objet);
            }
            // The "Tous" entry goes in first, so its group forms first and it shows above the
            // distinct Regime items, which keep their source order.
            withAllItem.AddRange(collectionGroup);

            ItemsCollectionView = new ListCollectionView(withAllItem);
            // Uses GroupMemberPath as it is at refresh time; later changes go through the
            // property's change callback.
            ItemsCollectionView.GroupDescriptions.Add(new PropertyGroupDescription(GroupMemberPath));
            comboBox.ItemsSource = ItemsCollectionView;
            comboBox.SelectionChanged += ComboBox_SelectionChanged;
        }

        /// <summary>
        /// Passes focus that reaches the user control on to the inner combo box, so keyboard input
        /// goes to the list.
        /// </summary>
        private void UserControl_GotFocus(object sender, RoutedEventArgs e)
        {
            comboBox.Focus();
        }
    }
}
