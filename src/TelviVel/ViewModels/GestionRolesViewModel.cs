/*
 * Drives a role-review screen: the constructor wires three commands to private flags and loads the
 * current user once from the data service, and Init reloads the profile list and returns
 * everything to read-only. Modifier sets the flags that enable saving and cancelling, and that
 * disables Modifier itself. Appliquer confirms, saves the selected profile and, once it is saved,
 * syncs the user's own profile when the roles match, then sends a messenger token chosen by the
 * user's admin right.
 * Annuler confirms, then calls Init only when the user answers Yes.
 */
using TelviVel.Model;
using TelviVel.Services;
using GalaSoft.MvvmLight;
using GalaSoft.MvvmLight.CommandWpf;
using System.Collections.Generic;

namespace TelviVel.ViewModels
{
    public class GestionRolesViewModel : ViewModelBase
    {
        public UtilisateurModel aUser { 
            get
            {
                return _aUser;
            }
            set
            {
                if (value != _aUser)
                {
                    _aUser = value;
                    RaisePropertyChanged("aUser");
                }
            }
        }
        
        /// <summary>
        /// Unlike aUser, this setter raises the change notification even when the same profile is
        /// assigned again.
        /// </summary>
        public ZendaTro.Profil aProfilSelected
        {
            get
            {
                return _aProfilSelected;
            }
            set
            {
                _aProfilSelected = value;
                RaisePropertyChanged("aProfilSelected");
            }
        }

        public bool BokChkEnabled
        {
            get { return _bokChkEnabled; }
            private set
            {
                _bokChkEnabled = value;
                RaisePropertyChanged(() => BokChkEnabled);
            }
        }

        public List<ZendaTro.Profil> aProfilList
        {
            get { return _aProfilList; }
            private set
            {
                _aProfilList = value;
                RaisePropertyChanged(() => aProfilList);
            }
        }

        public RelayCommand ModifierCommand { get; set; }
        public RelayCommand AppliquerCommand { get; set; }
        public RelayCommand AnnulerCommand { get; set; }

        private UtilisateurModel _aUser = new UtilisateurModel();
        /// <summary>
        /// The observer-role profile is the default selection, and Init and Annuler reset to it.
        /// </summary>
        private ZendaTro.Profil _aProfilSelected = ZendaTro.Profil.renvoiProfil(ZendaTro.DorvoTor.eRole.Observateur);

        private ApplicationInsightHelper applicationInsightHelper = null;
        private IDataService aDataService = null;

        private List<ZendaTro.Profil> _aProfilList = new List<ZendaTro.Profil>();

        /// <summary>
        /// These two flags feed the CanExecute checks of AppliquerCommand and AnnulerCommand; they
        /// raise no notification, so buttons update only when WPF re-queries the commands.
        /// </summary>
        private bool bokAppliquer = false;
        private bool bokAnnuler = false;
        private bool _bokChkEnabled = false;

        public GestionRolesViewModel(IDataService _dataService)
        {
            ModifierCommand = new RelayCommand(Modifier, canModifier);
            AppliquerCommand = new RelayCommand(Appliquer, canAppliquer);
            AnnulerCommand = new RelayCommand(Annuler, canAnnuler);

            aDataService = _dataService;
            applicationInsightHelper = App.theApplicationInsightHelper;

            // The user is read only here, so Init does not refresh it.
            aUser = aDataService.GetUtilisateur();
        }

        public void Init()
        {
            FillProfilList();
            aProfilSelected = ZendaTro.Profil.renvoiProfil(ZendaTro.DorvoTor.eRole.Observateur);
            bokAppliquer = false;
            bokAnnuler = false;
            BokChkEnabled = false;
        }

        private void FillProfilList()
        {
            // The existing list is cleared and refilled in place, so the private setter and its
            // aProfilList notification are bypassed.
            aProfilList.Clear();
            var aListProfil = ZendaTro.Profil.ListeProfils(ZendaTro.DorvoTor.eRole.Inconnu, false, null, null, null);
            foreach (ZendaTro.Profil aProfil in aListProfil)
            {
                aProfilList.Add(aProfil);
            }
        }

        private bool canAnnuler()
        {
            return bokAnnuler;
        }

        private void Annuler()
        {
            if (System.Windows.MessageBox.Show("Voulez-vous vraiment annuler vos modification ?", "Espace Welvovo", System.Windows.MessageBoxButton.YesNo, System.Windows.MessageBoxImage.Question) == System.Windows.MessageBoxResult.Yes)
            {
                aProfilSelected = ZendaTro.Profil.renvoiProfil(ZendaTro.DorvoTor.eRole.Observateur);
                // Only a Yes leaves edit mode and reloads the list; No keeps the edits.
                Init();
            }
        }

        private bool canAppliquer()
        {
            return bokAppliquer;
        }

        private void Appliquer()
        {
            if (System.Windows.MessageBox.Show("Voulez-vous vraiment enregistrer les modifications ?", "Espace Welvovo", System.Windows.MessageBoxButton.YesNo, System.Windows.MessageBoxImage.Question) == System.Windows.MessageBoxResult.Yes)
            {
                // A failed save shows an error and stops there: the unsaved profile is not given
                // to the user and the screen stays in edit mode.
                if (!EnregistrerProfil())
                {
                    System.Windows.MessageBox.Show("Erreur lors de l'enregistrement des modifications !", "Espace Welvovo", System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Error);
                    return;
                }
                // When the edited profile has the user's own role, it replaces the user's profile,
                // so the admin check uses the new rights. For example, an observer user whose
                // edited observer profile now has DroitAdmin is sent showUCAdmin.
                if (aUser.theProfil.Role == aProfilSelected.Role)
                {
                    aUser.theProfil = aProfilSelected;
                }
                if (aUser.theProfil.DroitAdmin)
                {
                    MessengerInstance.Send<string>(string.Empty, "showUCAdmin");
                }
                else
                {
                    MessengerInstance.Send<string>(string.Empty, "showUC");
                }
            }
        }

        private bool EnregistrerProfil()
        {
            // Update returning -1 means failure; any other value counts as saved.
            if (aProfilSelected.Update() == -1)
            {
                return false;
            }
            return true;
        }

        private bool canModifier()
        {
            // Modifier is available only while not editing, because the cancel flag marks edit
            // mode.
            if (canAnnuler())
            {
                return false;
            }
            return true;
        }

        private void Modifier()
        {
            // Only BokChkEnabled notifies the view; the other two flags reach the UI through the
            // command checks.
            bokAnnuler = true;
            BokChkEnabled = true;
            bokAppliquer = true;
        }

        /// <summary>
        /// Only the base cleanup runs; nothing held here is released.
        /// </summary>
        public override void Cleanup()
        {
            base.Cleanup();
        }
    }
}
