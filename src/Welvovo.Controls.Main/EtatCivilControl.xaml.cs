/*
 * Lets the user maintain two editable lists, addresses and relations, each held in an
 * ObservableCollection dependency property so the XAML lists update as items are added or removed.
 * The constructor makes the control its own data context and seeds each list with one placeholder
 * entry. The add handlers append a default entry, and the remove handlers take the item from the
 * clicked button's Tag and drop it from the matching list.
 */
namespace Welvovo.Controls.Main
{
    using System.Collections.ObjectModel;
    using System.Windows;
    using System.Windows.Controls;
    using System.Windows.Input;

    /// <summary>
    /// Logique d'interaction pour EtatCivil.xaml
    /// </summary>
    public partial class EtatCivilControl : UserControl
    {
        public const string ListRelationsPropertyName = "ListRelations";
        /// <summary>
        /// The default collection in this metadata is a single instance shared by every
        /// EtatCivilControl; the constructor assigns a fresh list to each control, so entries added
        /// in one control never show up in another.
        /// </summary>
        public static readonly DependencyProperty ListRelationsProperty = DependencyProperty.Register(
            ListRelationsPropertyName,
            typeof(ObservableCollection<Relation>),
            typeof(EtatCivilControl),
            new UIPropertyMetadata(new ObservableCollection<Relation>()));

        public const string ListAdressesPropertyName = "ListAdresses";
        public static readonly DependencyProperty ListAdressesProperty = DependencyProperty.Register(
            ListAdressesPropertyName,
            typeof(ObservableCollection<Adresse>),
            typeof(EtatCivilControl),
            new UIPropertyMetadata(new ObservableCollection<Adresse>()));

        public EtatCivilControl()
        {
            this.InitializeComponent();
            // With the control as its own data context, the XAML binds to ListAdresses and
            // ListRelations directly, and any data context a parent would pass down is overridden.
            this.DataContext = this;
            this.ListAdresses = new ObservableCollection<Adresse>
                                    {
                                        new Adresse
                                            {
                                                AdresseName = "Type d'adresse (Bureau, Domicile...)",
                                                AdresseLigne = "10 rue de l'Exemple",
                                                CodePostal = "00000",
                                                Ville = "Exempleville"
                                            }
                                    };
            this.ListRelations =
                new ObservableCollection<Relation>
                    {
                        new Relation { TypeRelation = "Type de relation (Conjoint, Associé...)" }
                    };
        }

        public ObservableCollection<Relation> ListRelations
        {
            get => (ObservableCollection<Relation>)this.GetValue(ListRelationsProperty);

            set => this.SetValue(ListRelationsProperty, value);
        }

        public ObservableCollection<Adresse> ListAdresses
        {
            get => (ObservableCollection<Adresse>)this.GetValue(ListAdressesProperty);

            set => this.SetValue(ListAdressesProperty, value);
        }

        /// <summary>
        /// Appends a blank address whose type is preset to Domicile, leaving the line, postal code
        /// and town empty.
        /// </summary>
        private void lbAddAdresse(object sender, MouseButtonEventArgs e)
        {
            this.ListAdresses.Add(
                new Adresse
                    {
                        AdresseName = "Domicile",
                        AdresseLigne = "",
                        CodePostal = "",
                        Ville = ""
                    });
        }

        /// <summary>
        /// The clicked button's Tag carries the entry to remove. Remove compares by reference,
        /// since Adresse does not override Equals, so only that exact object goes; a missing or
        /// non-Adresse tag does nothing.
        /// </summary>
        private void SupprAdress_Click(object sender, RoutedEventArgs e)
        {
            var button = sender as Button;
            if (button != null)
            {
                var adresse = button.Tag as Adresse;
                if (adresse != null)
                {
                    this.ListAdresses.Remove(adresse);
                }
            }
        }

        private void lbAddRelation(object sender, MouseButtonEventArgs e)
        {
            // New relations start with the type Conjoint; removal below follows the same Tag and
            // reference-equality rule as addresses.
            this.ListRelations.Add(new Relation { TypeRelation = "Conjoint" });
        }

        private void SupprRelation_Click(object sender, RoutedEventArgs e)
        {
            var button = sender as Button;
            if (button != null)
            {
                var relation = button.Tag as Relation;
                if (relation != null)
                {
                    this.ListRelations.Remove(relation);
                }
            }
        }
    }

    /// <summary>
    /// Plain mutable data with no change notification, so edits made in code to an item already
    /// displayed do not refresh the screen.
    /// </summary>
    public class Adresse
    {
        public string AdresseName { get; set; }

        public string AdresseLigne { get; set; }

        public string CodePostal { get; set; }

        public string Ville { get; set; }
    }

    public class Relation
    {
        public string TypeRelation { get; set; }
    }
}
