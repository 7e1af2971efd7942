/*
 * Civil-status tab of the client record popup; its DataContext (EtatCivilViewModel) is given by
 * NavigationService.GoFicheClient.
 */
using GalaSoft.MvvmLight.Messaging;
using System.Windows.Controls;
using TortaTix.Wpf.ViewModels;

namespace TortaTix.Wpf.Views.UserControls
{
    public partial class ucEtatCivil : UserControl
    {
        public ucEtatCivil()
        {
            InitializeComponent();
            // Any string sent with the "GotFocusErreur" token moves focus to the first invalid
            // field; the message text is ignored.
            Messenger.Default.Register<string>(this, "GotFocusErreur", msg => FocusErreur());
        }

        private void FocusErreur()
        {
            var vm = DataContext as EtatCivilViewModel;
            if (vm == null) return;
            // Checks run in order (name, first name, birth date), so only the first invalid field
            // gets focus; if all are valid, focus does not move.
            if (!vm.IsValidName) tbNom.Focus();
            else if (!vm.IsValidFirstName) tbPrenom.Focus();
            else if (!vm.IsValidDateNaissance) dpDateNaissance.Focus();
        }
    }
}
