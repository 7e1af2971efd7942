/*
 * Wraps one ucAPSyntheseControl and supplies the titles its result buttons display. On load it
 * checks the inner control's default button, and on unload it raises a static event for any
 * subscribers.
 */
using TortaTix.Wpf.Helpers;
using TortaTix.Wpf.ViewModels;

using Welvovo.Controls.VNext.ControlesUtilisateur.Boutons;

using GalaSoft.MvvmLight;
using GalaSoft.MvvmLight.Command;

using System.Windows;
using System.Windows.Controls;

namespace TortaTix.Wpf.Views.UserControls.ucAP
{
    /// <summary>
    /// Logique d'interaction pour ucAPSynthese.xaml
    /// </summary>
    public partial class ucAPSynthese : UserControl
    {
        public delegate void CommandExecuteDelegate();
        /// <summary>
        /// Static, and separate from the event of the same name on ucAPNotrePropositionSynthese, so
        /// a handler must subscribe to each type it cares about.
        /// </summary>
        public static event CommandExecuteDelegate CommandExecuteEvent;
        public ucAPSynthese()
        {
            InitializeComponent();
            Loaded += UcAPSynthese_Loaded;
            Unloaded += UcAPSynthese_Unloaded;
        }

        private void UcAPSynthese_Unloaded(object sender, RoutedEventArgs e)
        {
            if (CommandExecuteEvent != null)
            {
                CommandExecuteEvent();
            }
        }

        private void UcAPSynthese_Loaded(object sender, RoutedEventArgs e)
        {
            ucAPSyntheseControl.Select();
        }
        /// <summary>
        /// ucAPSyntheseControl binds these strings to its buttons' Titre and also compares against
        /// them. Changing a value changes both the label and the match, e.g. RenteConjointTitre
        /// decides when the double chart grid appears.
        /// </summary>
        public const string IJTitre = "Indemnités journalières";
        public const string InvalTitre = "Invalidité";
        public const string RenteConjointTitre = "Décès en rente";
        public const string CapitalDecesTitre = "Capital décès";
        public const string RenteOrphanTitre = "Rente orphelin";
    }
}
