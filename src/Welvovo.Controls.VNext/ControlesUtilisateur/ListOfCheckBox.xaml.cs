/*
 * Keeps a master checkbox and a list of ListCheckBoxItem entries in step. Clicking the master
 * copies its state to every enabled item and rebinds the list to a new collection holding the same
 * items. Clicking within the list ticks the master as soon as any item is checked.
 * IsFirstCheckBoxChecked, the master label and ItemsSource are dependency properties that the host
 * binds.
 */
using Welvovo.Controls.VNext.ControlesUtilisateur.Models;
using System.Collections.ObjectModel;
using System.Linq;
using System.Windows;
using System.Windows.Controls;

namespace Welvovo.Controls.VNext.ControlesUtilisateur
{
    /// <summary>
    /// Logique d'interaction pour ListOfCheckBox.xaml
    /// </summary>
    public partial class ListOfCheckBox : UserControl
    {
        #region  Propriétés

        /// <summary>
        /// Permet de savoir si la checkbox du haut est cochée ou non
        /// </summary>
        public bool IsFirstCheckBoxChecked
        {
            get { return (bool)GetValue(IsFirstCheckBoxCheckedProperty); }
            set { SetValue(IsFirstCheckBoxCheckedProperty, value); }
        }

        /// <summary>
        /// Permet de mettre le libelle de la checkbox 1
        /// </summary>
        public string LibelleFirstCheckbox
        {
            get { return (string)GetValue(LibelleFirstCheckboxProperty); }
            set { SetValue(LibelleFirstCheckboxProperty, value); }
        }

        /// <summary>
        /// Source de la liste
        /// </summary>
        public ObservableCollection<ListCheckBoxItem> ItemsSource
        {
            get { return (ObservableCollection<ListCheckBoxItem>)GetValue(ItemsSourceProperty); }
            set { SetValue(ItemsSourceProperty, value); }
        }

        public const string IsFirstCheckBoxCheckedPropertyName = "IsFirstCheckBoxChecked";
        public const string LibelleFirstCheckboxPropertyName = "LibelleFirstCheckbox";
        public const string ItemsSourcePropertyName = "ItemsSource";

        #endregion

        #region  Dependency Propeties

        /// <summary>
        /// The master starts checked before the host sets anything.
        /// </summary>
        public static readonly DependencyProperty IsFirstCheckBoxCheckedProperty =
            DependencyProperty.Register("IsFirstCheckBoxChecked", typeof(bool), typeof(ListOfCheckBox), new UIPropertyMetadata(true));

        public static readonly DependencyProperty LibelleFirstCheckboxProperty =
            DependencyProperty.Register("LibelleFirstCheckbox", typeof(string), typeof(ListOfCheckBox), new UIPropertyMetadata("LibelleFirstCheckBox"));

        public static readonly DependencyProperty ItemsSourceProperty =
            DependencyProperty.Register("ItemsSource", typeof(ObservableCollection<ListCheckBoxItem>), typeof(ListOfCheckBox), new UIPropertyMetadata(null));

        #endregion

        #region  Constructeur

        public ListOfCheckBox()
        {
            InitializeComponent();
        }

        #endregion

        #region  Events

        /// <summary>
        /// Only ever sets the master to checked; when no item is left checked, the master keeps
        /// whatever state it had.
        /// </summary>
        private void ListofCheckBoxVNext_Click(object sender, RoutedEventArgs e)
        {
            if (ItemsSource.Any(el => el.IsChecked))
            {
                IsFirstCheckBoxChecked = true;
            }
        }

        /// <summary>
        /// Disabled items keep their own state but are still copied into the new collection, so
        /// they stay in the list.
        /// </summary>
        private void CheckBoxVNext_Click(object sender, RoutedEventArgs e)
        {
            var maCollection = new ObservableCollection<ListCheckBoxItem>();
            var checkbox = sender as CheckBoxVNext;

            if (checkbox != null)
            {
                foreach (var item in ItemsSource)
                {
                    if (item.IsEnabled)
                    {
                        item.IsChecked = checkbox.IsChecked.Value;
                    }
                    maCollection.Add(item);
                }
            }

            // Handing the list a new collection makes it regenerate its rows from the items'
            // current IsChecked values. When the sender is not a CheckBoxVNext, the collection
            // stays empty and the list shows no rows.
            maListe.ItemsSource = maCollection;
        }

        #endregion
    }
}
