/*
 * Declares the bindable settings of a list-view control: an item click command and its flag, a
 * source list that can be grouped by a GroupLetter property, toolbar visibility, text, font size,
 * colour and actions, and a test title. Only SourceListeItems runs logic. When a non-empty list is
 * assigned while ByGroup is already true, that list's default collection view is regrouped by
 * GroupLetter. The other properties only hold values, and no code in this class reads them.
 * PropertyChanged notifications go out through OnPropertyChanged.
 */
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Runtime.CompilerServices;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Data;
using System.Windows.Input;
using System.Windows.Media;

namespace Welvovo.Controls.Base.ControlesUtilisateur
{
    /// <summary>
    /// Logique d'interaction pour CustomListView.xaml
    /// </summary>
    ///
    public partial class CustomListView : UserControl, INotifyPropertyChanged
    {
        //********************************* NOMS DES PROPRIETES *********************************
        public const string ClickItemCommandPropertyName = "ClickItemCommand";
        public const string IsAllowClickItemPropertyName = "IsAllowClickItem";
        public const string ByGroupPropertyName = "ByGroup";             // nom des propriétés

        public const string SourceListeItemsPropertyName = "SourceListeItems";

        //********************************* MODE PAGE GENERAL *********************************

        public const string ToolBarActionsVisibilityPropertyName = "ToolBarActionsVisibility";

        public const string ToolbarEtudeFirstButtonTextVisibilityPropertyName = "ToolbarEtudeFirstButtonTextVisibility";

        public const string ToolBarEtudeFontSizePropertyName = "ToolBarEtudeFontSize";

        public const string ToolBarEtudeBrushPropertyName = "ToolBarEtudeBrush";

        public const string ToolBarActionsPropertyName = "ToolBarActions";


        //********************************* PROPRIETES DE DEPENDANCE *********************************
        public static readonly DependencyProperty ClickItemCommandProperty =
            DependencyProperty.Register(ClickItemCommandPropertyName, typeof(ICommand), typeof(CustomListView),
                                        new UIPropertyMetadata(null));

        /// <summary>
        /// No default command is set, so the value stays null until a binding or caller supplies
        /// one.
        /// </summary>
        public ICommand ClickItemCommand
        {
            get { return (ICommand)GetValue(ClickItemCommandProperty); }
            set { SetValue(ClickItemCommandProperty, value); }
        }


        //********************************* PROPRIETES DE DEPENDANCE *********************************
        public static readonly DependencyProperty IsAllowClickItemProperty = // clique ok
            DependencyProperty.Register(IsAllowClickItemPropertyName, typeof(bool), typeof(CustomListView),
                                        new UIPropertyMetadata(false));

        public bool IsAllowClickItem
        {
            get { return (bool)GetValue(IsAllowClickItemProperty); }
            set { SetValue(IsAllowClickItemProperty, value); }
        }

        //********************************* PROPRIETES DE DEPENDANCE *********************************
        public static readonly DependencyProperty ByGroupProperty = // le grouping du listview
            DependencyProperty.Register(ByGroupPropertyName, typeof(bool), typeof(CustomListView),
                                        new UIPropertyMetadata());

        /// <summary>
        /// This property has no change callback, so switching it after the list is assigned does
        /// not regroup. It must be true before SourceListeItems is set for grouping to happen.
        /// </summary>
        public bool ByGroup
        {
            get { return (bool)GetValue(ByGroupProperty); }
            set { SetValue(ByGroupProperty, value); }
        }

        /// <summary>
        /// A reference-type default in metadata is a single instance, so every CustomListView that
        /// leaves this property unset shares the same empty list.
        /// </summary>
        public static readonly DependencyProperty SourceListeItemsProperty =// source de la liste
            DependencyProperty.Register(SourceListeItemsPropertyName, typeof(IList), typeof(CustomListView),
                                        new UIPropertyMetadata(new List<object>(), SourceListeItemsChangedCallback));

        public IList SourceListeItems
        {
            get { return (IList)GetValue(SourceListeItemsProperty); }
            set { SetValue(SourceListeItemsProperty, value); }
        }

        private static void SourceListeItemsChangedCallback(DependencyObject obj, DependencyPropertyChangedEventArgs eventargs)
        {
            var instance = obj as CustomListView;

            // A null value or a value that is not an IList is ignored, and so is an empty list;
            // earlier grouping on another list's view is not undone.
            if (instance != null && eventargs.NewValue != null)
            {
                var o = eventargs.NewValue as IList;
                if (o != null && o.Count > 0)
                {
                    if (instance.ByGroup)
                    {
                        // GetDefaultView returns the one view WPF keeps per collection, so any
                        // other control bound to the same list gets these groups too. The cast
                        // works because a view over an IList is a ListCollectionView, which
                        // derives from CollectionView.
                        var collectionViewSource = (CollectionView)CollectionViewSource.GetDefaultView(instance.SourceListeItems);
                        // Clearing first stops repeated assignments of the same list from stacking
                        // several GroupLetter levels.
                        collectionViewSource.GroupDescriptions.Clear();
                        // Each item must expose a property named GroupLetter; its value becomes
                        // the group heading. For example, items with values A, A, B give two
                        // groups.
                        var propertyGroupDescription = new PropertyGroupDescription("GroupLetter");
                        collectionViewSource.GroupDescriptions.Add(propertyGroupDescription);
                    }
                }
            }
        }

        //END PROPERTIES

        // Constructeur
        public CustomListView()
        {
            InitializeComponent();
        }


        //********************************* MODE PAGE GENERAL ************************************
        public static readonly DependencyProperty ToolBarActionsVisibilityProperty = // visibilité du toolbar - 1 visible -0 caché
            DependencyProperty.Register(ToolBarActionsVisibilityPropertyName, typeof(int), typeof(CustomListView),
                                        new UIPropertyMetadata(1));

        /// <summary>
        /// An int rather than a Visibility value, so anything that shows or hides the toolbar has
        /// to turn 1 and 0 into a visibility.
        /// </summary>
        public int ToolBarActionsVisibility
        {
            get { return (int)GetValue(ToolBarActionsVisibilityProperty); }
            set { SetValue(ToolBarActionsVisibilityProperty, value); }
        }


        public static readonly DependencyProperty ToolbarEtudeFirstButtonTextVisibilityProperty = // visibilité du texte dans le toolbar - 1 visible -0 caché
            DependencyProperty.Register(ToolbarEtudeFirstButtonTextVisibilityPropertyName, typeof(bool), typeof(CustomListView),
                                        new UIPropertyMetadata(false));

        public bool ToolbarEtudeFirstButtonTextVisibility
        {
            get { return (bool)GetValue(ToolbarEtudeFirstButtonTextVisibilityProperty); }
            set { SetValue(ToolbarEtudeFirstButtonTextVisibilityProperty, value); }
        }

        public static readonly DependencyProperty ToolBarEtudeFontSizeProperty = // taille de la font du bouton dans le toolbar 
            DependencyProperty.Register(ToolBarEtudeFontSizePropertyName, typeof(double), typeof(CustomListView),
                                        new UIPropertyMetadata(20d));

        /// <summary>
        /// Defaults to 20 device-independent units.
        /// </summary>
        public double ToolBarEtudeFontSize
        {
            get { return (double)GetValue(ToolBarEtudeFontSizeProperty); }
            set { SetValue(ToolBarEtudeFontSizeProperty, value); }
        }
        public static readonly DependencyProperty ToolBarEtudeBrushProperty = // tcouleur du bouton dans le toolbar  
          DependencyProperty.Register(ToolBarEtudeBrushPropertyName, typeof(Brush), typeof(CustomListView),
                                      new UIPropertyMetadata(Brushes.Black));

        /// <summary>
        /// Defaults to the shared, frozen black brush from Brushes.
        /// </summary>
        public Brush ToolBarEtudeBrush
        {
            get { return (Brush)GetValue(ToolBarEtudeBrushProperty); }
            set { SetValue(ToolBarEtudeBrushProperty, value); }
        }

        public static readonly DependencyProperty ToolBarActionsProperty = // bouton dans le toolbar 
            DependencyProperty.Register(ToolBarActionsPropertyName, typeof(IList), typeof(CustomListView),
                                        new UIPropertyMetadata());

        /// <summary>
        /// Registered without a default, so the value is null until a list is supplied.
        /// </summary>
        public IList ToolBarActions
        {
            get { return (IList)GetValue(ToolBarActionsProperty); }
            set { SetValue(ToolBarActionsProperty, value); }
        }

        #region INotifyPropertyChanged Members
        public event PropertyChangedEventHandler PropertyChanged;

        /// <summary>
        /// Force le déclenchement de l'évènement PropertyChanged
        /// </summary>
        /// <param name="propertyName"></param>
        public void OnPropertyChanged([CallerMemberName] string propertyName = "")
        {
            // Because of CallerMemberName, a property setter that calls this with no argument
            // raises the event for its own name; with no subscribers, the null-conditional call
            // does nothing.
            PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(propertyName));
        }
        #endregion

        #region TOOLBARTEST

        /// <summary>
        /// DP de la propriété
        /// </summary>
        public static readonly DependencyProperty TextTitreTestProperty =
                DependencyProperty.Register("TextTitreTest", typeof(string), typeof(CustomListView),
                    new PropertyMetadata("texte par défaut"));

        /// <summary>
        /// CLR de la propriété
        /// </summary>
        public string TextTitreTest
        {
            // Returns "texte par défaut" until a value is set or bound.
            get { return (string)GetValue(TextTitreTestProperty); }
            set { SetValue(TextTitreTestProperty, value); }
        }

        #endregion
    }
}
