/*
 * View model for the user-management screen. It lists users, lets the operator select, create,
 * edit or delete one, and edits that user's tool licence flags, images and default role. The
 * constructor builds the commands, disables every control, then loads the list. Selecting a user
 * arms Modify and Delete. Add and Edit open the text fields. Apply validates with VerifZones,
 * confirms and saves through EnregistrerModification and EnregistrerUtilisateur, then resets
 * through InitGestionUtilisateur. The licence sub-screen is bracketed by ManageLicences, which
 * snapshots the user, and by ValiderLicences or ClosePage. The view is driven through
 * MessengerInstance tokens such as fillPasswordBox, getPasswordBox, showUCAdmin and showMsg.
 */
using TelviVel.Model;
using TelviVel.Services;
using TelviVel.Views;
using GalaSoft.MvvmLight;
using GalaSoft.MvvmLight.CommandWpf;
using GalaSoft.MvvmLight.Ioc;
using Microsoft.ApplicationInsights.Extensibility;
using ZendaTro;
using ZendaTro.Welvovo.Core;
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Drawing;
using System.Linq.Expressions;
using System.Windows;
using System.Windows.Forms;
using static ZendaTro.DorvoTor;

namespace TelviVel.ViewModels
{
    public class GestionUtilisateurViewModel : ViewModelBase
    {
        ApplicationInsightHelper applicationInsightHelper = null;
        /// <summary>
        /// Caption for the licence button while a user is being created or edited;
        /// CONSULTER_OUTIL_LABEL is the read-only caption used otherwise.
        /// </summary>
        static readonly string ACTIVER_OUTIL_LABEL = "Activer vos outils";
        static readonly string CONSULTER_OUTIL_LABEL = "Consulter vos outils";
        /// <summary>
        /// Login captured whenever a non-null user is selected or assigned. VerifZones compares
        /// against it to see whether the login changed, and EnregistrerUtilisateur uses it to tell
        /// whether the logged-in user is the one being saved.
        /// </summary>
        string loginUtilAvantModif = string.Empty;

        IDataService _dataService;

        /// <summary>
        /// True from AddUser until a successful insert; it picks between Insert and Update and
        /// between the two confirmation texts.
        /// </summary>
        bool modeCreation;
        /// <summary>
        /// Value CheckAllItems writes into the flags; it flips on each call and is reset to false
        /// by InitGestionUtilisateur and ClosePage.
        /// </summary>
        bool cocher;
        /// <summary>
        /// Set by ManageLicences so that the next InitGestionUtilisateur keeps the editing state
        /// instead of resetting the screen.
        /// </summary>
        bool ucLicencesLoad;
        /// <summary>
        /// Set by ValiderLicences so that returning from the licence screen re-enables Apply.
        /// </summary>
        bool isModify;
        /// <summary>
        /// Clone taken by ManageLicences; ClosePage puts it back into aUser, discarding unsaved
        /// licence changes.
        /// </summary>
        Utilisateur saveUser;
        public UtilisateurModel _utilisateurCourant;
        bool _isBtNouveauEnabled;
        bool _isBtModifierEnabled;
        bool _isBtSupprimerEnabled;
        bool _isBtAppliquerEnabled;
        bool _isBtAnnulerEnabled;
        bool _isManageEnabled;
        bool _isTextBoxEnabled;
        bool _isCbUserEnabled;
        Utilisateur _aUserSelected;

        /// <summary>
        /// The setter replaces the whole collection reference, which is how ChargeLvUtilisateur
        /// publishes a reloaded list.
        /// </summary>
        public ObservableCollection<Utilisateur> theUsersList
        {
            get { return _theUsersList; }
            set
            {
                if (value != _theUsersList)
                {
                    _theUsersList = value;
                    RaisePropertyChanged("theUsersList");
                }
            }
        }

        /// <summary>
        /// The user being shown and edited. After a selection it is the same instance as
        /// aUserSelected, so edits apply directly to the list item.
        /// </summary>
        public Utilisateur aUser
        {
            get { return _aUser; }
            set
            {
                if (value != _aUser)
                {
                    _aUser = value;
                    if (_aUser != null)
                    {
                        loginUtilAvantModif = _aUser.Login;
                    }
                    RaisePropertyChanged("aUser");
                }
            }
        }

        public List<string> RolesLst
        {
            get { return _rolesLst; }
        }

        public eRole SelectedRole
        {
            get { return _selectedRole; }
            set
            {
                if (value != _selectedRole)
                {
                    _selectedRole = value;
                    RaisePropertyChanged("SelectedRole");
                }
            }
        }

        public UtilisateurModel UtilisateurCourant
        {
            get
            {
                return _utilisateurCourant;
            }

            set
            {
                _utilisateurCourant = value;
                RaisePropertyChanged(() => UtilisateurCourant);
            }
        }

        public bool IsBtNouveauEnabled
        {
            get { return _isBtNouveauEnabled; }
            private set
            {
                if (value != _isBtNouveauEnabled)
                {
                    _isBtNouveauEnabled = value;
                    RaisePropertyChanged("IsBtNouveauEnabled");
                }
            }
        }

        public bool IsBtModifierEnabled
        {
            get { return _isBtModifierEnabled; }
            private set
            {
                if (value != _isBtModifierEnabled)
                {
                    _isBtModifierEnabled = value;
                    RaisePropertyChanged("IsBtModifierEnabled");
                }
            }
        }

        public bool IsBtSupprimerEnabled
        {
            get { return _isBtSupprimerEnabled; }
            private set
            {
                if (value != _isBtSupprimerEnabled)
                {
                    _isBtSupprimerEnabled = value;
                    RaisePropertyChanged("IsBtSupprimerEnabled");
                }
            }
        }

        public bool IsBtAppliquerEnabled
        {
            get { return _isBtAppliquerEnabled; }
            private set
            {
                if (value != _isBtAppliquerEnabled)
                {
                    _isBtAppliquerEnabled = value;
                    RaisePropertyChanged("IsBtAppliquerEnabled");
                }
            }
        }

        public bool IsBtAnnulerEnabled
        {
            get { return _isBtAnnulerEnabled; }
            private set
            {
                if (value != _isBtAnnulerEnabled)
                {
                    _isBtAnnulerEnabled = value;
                    RaisePropertyChanged("IsBtAnnulerEnabled");
                }
            }
        }

        /// <summary>
        /// Unlike the other flags, this one raises no PropertyChanged. It re-queries
        /// ManageLicencesCommand instead, so the button follows canManage, and the command must
        /// therefore exist before this setter changes the value.
        /// </summary>
        public bool IsManageEnabled
        {
            get { return _isManageEnabled; }
            private set
            {
                if (value != _isManageEnabled)
                {
                    _isManageEnabled = value;
                    ManageLicencesCommand.RaiseCanExecuteChanged();
                }
            }
        }

        public bool IsTextBoxEnabled
        {
            get { return _isTextBoxEnabled; }
            set
            {
                if (value != _isTextBoxEnabled)
                {
                    _isTextBoxEnabled = value;
                    RaisePropertyChanged("IsTextBoxEnabled");
                }
            }
        }

        public bool ModeCreation
        {
            get { return modeCreation; }
            set
            {
                if (value != modeCreation)
                {
                    modeCreation = value;
                    RaisePropertyChanged("ModeCreation");
                }
            }
        }

        public Color CbLabelForeground
        {
            get { return _cbLabelForeground; }
            set
            {
                if (value != _cbLabelForeground)
                {
                    _cbLabelForeground = value;
                    RaisePropertyChanged("CbLabelForeground");
                }
            }
        }

        public bool IsCbUserEnabled
        {
            get { return _isCbUserEnabled; }
            private set
            {
                if (value != _isCbUserEnabled)
                {
                    _isCbUserEnabled = value;
                    RaisePropertyChanged("IsCbUserEnabled");
                }
            }
        }

        /// <summary>
        /// Selecting a user enables Modify, Delete and licence consultation, pushes the stored
        /// password to the view through fillPasswordBox, and copies the user and its role into
        /// aUser and SelectedRole. Selecting null clears aUser but leaves loginUtilAvantModif as it
        /// was.
        /// </summary>
        public Utilisateur aUserSelected
        {
            get { return _aUserSelected; }
            set
            {
                if (value != _aUserSelected)
                {
                    _aUserSelected = value;
                    if (_aUserSelected != null)
                    {
                        IsBtModifierEnabled = true;
                        IsBtSupprimerEnabled = true;
                        IsManageEnabled = true;

                        ManageLicenceBtText = CONSULTER_OUTIL_LABEL;
                        MessengerInstance.Send(_aUserSelected.Mdp, "fillPasswordBox");

                        loginUtilAvantModif = _aUserSelected.Login;
                        aUser = aUserSelected;
                        SelectedRole = aUser.RoleParDefaut;
                    }
                    else
                    {
                        aUser = null;
                    }
                    RaisePropertyChanged("aUserSelected");
                }
            }
        }

        public string ManageLicenceBtText
        {
            get { return _manageLicenceBtText; }
            private set
            {
                if (value != _manageLicenceBtText)
                {
                    _manageLicenceBtText = value;
                    RaisePropertyChanged("ManageLicenceBtText");
                }
            }
        }

        public RelayCommand AddCommand
        {
            get;
            set;
        }
        public RelayCommand EditCommand
        {
            get;
            set;
        }
        public RelayCommand DeleteCommand
        {
            get;
            set;
        }
        public RelayCommand ApplyCommand
        {
            get;
            set;
        }
        public RelayCommand CancelCommand
        {
            get;
            set;
        }
        public RelayCommand<string> ManageLicencesCommand
        {
            get;
            set;
        }
        public RelayCommand<string> ClosePageCommand
        {
            get;
            set;
        }
        public RelayCommand CheckedAllItemsCommand
        {
            get;
            set;
        }
        public RelayCommand<string> ValiderLicencesCommand
        {
            get;
            set;
        }
        public RelayCommand<string> LoadImageCommand
        {
            get;
            set;
        }
        public RelayCommand<string> ClearImageCommand
        {
            get;
            set;
        }
        public RelayCommand TextChangedTBCommand
        {
            get;
            set;
        }
        public RelayCommand LoadPersonnalisationRapportsCommand { get; set; }

        /// <summary>
        /// Licence numbers, as exact strings such as "3" or "21", whose flags CheckAllItems leaves
        /// unchanged.
        /// </summary>
        public List<string> listChkRed = new List<string>();

        ObservableCollection<Utilisateur> _theUsersList = new ObservableCollection<Utilisateur>();
        Utilisateur _aUser = new Utilisateur();
        /// <summary>
        /// Display labels for the role selector; the chosen role itself is held as an eRole in
        /// SelectedRole.
        /// </summary>
        List<string> _rolesLst = new List<string>() { "Administrateur", "Collaborateur", "Superviseur" };
        eRole _selectedRole = eRole.Collaborateur;
        Color _cbLabelForeground = System.Drawing.SystemColors.ControlDark;
        string _manageLicenceBtText = CONSULTER_OUTIL_LABEL;

        /// <summary>
        /// The commands are created before InitControls because the IsManageEnabled setter
        /// dereferences ManageLicencesCommand.
        /// </summary>
        public GestionUtilisateurViewModel(IDataService aDateService)
        {
            _dataService = aDateService;
            applicationInsightHelper = App.theApplicationInsightHelper;
            UtilisateurCourant = _dataService.GetUtilisateur();
            AddCommand = new RelayCommand(AddUser, canAdd);
            EditCommand = new RelayCommand(EditUser, canEdit);
            DeleteCommand = new RelayCommand(DeleteUser, canDelete);
            ApplyCommand = new RelayCommand(ApplyModification, canApply);
            CancelCommand = new RelayCommand(CancelModification, canCancel);
            TextChangedTBCommand = new RelayCommand(TextChangedTB);
            ManageLicencesCommand = new RelayCommand<string>(ManageLicences, canManage);
            LoadImageCommand = new RelayCommand<string>(LoadImage, canLoadImage);
            ClearImageCommand = new RelayCommand<string>(ClearImage, canClearImage);
            ClosePageCommand = new RelayCommand<string>(ClosePage);
            CheckedAllItemsCommand = new RelayCommand(CheckAllItems);
            ValiderLicencesCommand = new RelayCommand<string>(ValiderLicences);
            LoadPersonnalisationRapportsCommand = new RelayCommand(LoadPersonnalisationRapport, canPersonnalisationRapport);

            // InitControls disables everything; only the user list and the New button are then
            // re-enabled before the list is loaded.
            InitControls();
            IsCbUserEnabled = true;
            IsBtNouveauEnabled = true;
            ChargeLvUtilisateur();
        }

        /// <summary>
        /// Requires a selected user and delegates to canApply, which may itself recompute
        /// IsBtAppliquerEnabled.
        /// </summary>
        private bool canPersonnalisationRapport()
        {
            if (aUserSelected != null && canApply())
            {
                return true;
            }
            return false;
        }

        /// <summary>
        /// The shared report view model receives the user and the "Nom Prenom" title before the
        /// modal dialog opens, so the dialog shows that user's data from the start.
        /// </summary>
        private void LoadPersonnalisationRapport()
        {
            string titreString = aUserSelected.Nom + " " + aUserSelected.Prenom;
            PersonnalisationRapportView personnalisationRapportView = new PersonnalisationRapportView();
            ViewModelLocator.PersonnalisationRapportVM.SetUtilisateur(aUserSelected);
            ViewModelLocator.PersonnalisationRapportVM.SetLblTitreWithUserName(titreString);
            personnalisationRapportView.ShowDialog();
        }

        /// <summary>
        /// Unticking a base tool also unticks its companion flag numbered twenty higher: 01 to 21,
        /// 02 to 22, 03 to 23, 04 to 24, 05 to 25, 07 to 27 and 08 to 28. There is no pair for 06.
        /// </summary>
        private void ValiderLicences(string tag)
        {
            if (!aUser.Logiciel01)
            {
                aUser.Logiciel21 = false;
            }
            if (!aUser.Logiciel02)
            {
                aUser.Logiciel22 = false;
            }
            if (!aUser.Logiciel03)
            {
                aUser.Logiciel23 = false;
            }
            if (!aUser.Logiciel04)
            {
                aUser.Logiciel24 = false;
            }
            if (!aUser.Logiciel05)
            {
                aUser.Logiciel25 = false;
            }
            if (!aUser.Logiciel07)
            {
                aUser.Logiciel27 = false;
            }
            if (!aUser.Logiciel08)
            {
                aUser.Logiciel28 = false;
            }
            // isModify makes the InitGestionUtilisateur call below enable Apply, because
            // ucLicencesLoad is still true at that point and the call takes its non-reset branch.
            isModify = true;
            aUser.RoleParDefaut = SelectedRole;
            EnregistrerModification(true);
            // Leaves the licence sub-screen only after the save attempt has finished.
            MessengerInstance.Send(tag, "showUCAdmin");
            InitGestionUtilisateur(aUserSelected);
        }

        /// <summary>
        /// When fields are editable, the operator must confirm leaving; Cancel keeps the sub-screen
        /// open.
        /// </summary>
        private void ClosePage(string tag)
        {
            bool quitte = true;

            if (IsTextBoxEnabled)
            {
                if (System.Windows.MessageBox.Show("Attention, aucune modification en cours ne va être appliquée. Êtes-vous sûr de vouloir quitter ?", "Espace Welvovo", MessageBoxButton.OKCancel, MessageBoxImage.Question) == MessageBoxResult.Cancel)
                {
                    quitte = false;
                }
            }

            // Restoring saveUser undoes any flag changes made since ManageLicences. The aUser
            // setter also records that snapshot's login.
            if (quitte)
            {
                aUser = saveUser;
                cocher = false;
                MessengerInstance.Send(tag, "showUCAdmin");
            }
        }

        /// <summary>
        /// Each flag not listed in listChkRed is set to cocher, and cocher is then flipped, so
        /// successive calls alternate. For example, with cocher false and listChkRed holding "3",
        /// every flag except Logiciel03 becomes false and cocher becomes true. Covered flags are 01
        /// to 10, 12 to 15, 21 to 25, 27 and 28.
        /// </summary>
        private void CheckAllItems()
        {
            if (!listChkRed.Exists(obj => obj == "1"))
                aUser.Logiciel01 = cocher;
            if (!listChkRed.Exists(obj => obj == "2"))
                aUser.Logiciel02 = cocher;
            if (!listChkRed.Exists(obj => obj == "3"))
                aUser.Logiciel03 = cocher;
            if (!listChkRed.Exists(obj => obj == "4"))
                aUser.Logiciel04 = cocher;
            if (!listChkRed.Exists(obj => obj == "5"))
                aUser.Logiciel05 = cocher;
            if (!listChkRed.Exists(obj => obj == "6"))
                aUser.Logiciel06 = cocher;
            if (!listChkRed.Exists(obj => obj == "7"))
                aUser.Logiciel07 = cocher;
            if (!listChkRed.Exists(obj => obj == "8"))
                aUser.Logiciel08 = cocher;
            if (!listChkRed.Exists(obj => obj == "9"))
                aUser.Logiciel09 = cocher;
            if (!listChkRed.Exists(obj => obj == "10"))
                aUser.Logiciel10 = cocher;
            if (!listChkRed.Exists(obj => obj == "13"))
                aUser.Logiciel13 = cocher;
            if (!listChkRed.Exists(obj => obj == "12"))
                aUser.Logiciel12 = cocher;
            if (!listChkRed.Exists(obj => obj == "15"))
                aUser.Logiciel15 = cocher;
            if (!listChkRed.Exists(obj => obj == "14"))
                aUser.Logiciel14 = cocher;

            if (!listChkRed.Exists(obj => obj == "21"))
                aUser.Logiciel21 = cocher;
            if (!listChkRed.Exists(obj => obj == "22"))
                aUser.Logiciel22 = cocher;
            if (!listChkRed.Exists(obj => obj == "23"))
                aUser.Logiciel23 = cocher;
            if (!listChkRed.Exists(obj => obj == "24"))
                aUser.Logiciel24 = cocher;
            if (!listChkRed.Exists(obj => obj == "25"))
                aUser.Logiciel25 = cocher;
            if (!listChkRed.Exists(obj => obj == "27"))
                aUser.Logiciel27 = cocher;
            if (!listChkRed.Exists(obj => obj == "28"))
                aUser.Logiciel28 = cocher;

            cocher = !cocher;

            // The flags change on the same aUser instance, so the property is raised by name to
            // make bindings re-read them.
            RaisePropertyChanged("aUser");
        }

        /// <summary>
        /// Stores an empty path, asks the view to clear the matching text box through clearTb, and
        /// enables Apply.
        /// </summary>
        private void ClearImage(string typeImage)
        {
            SetImage(typeImage, string.Empty);
            MessengerInstance.Send(typeImage, "clearTb");
            RaisePropertyChanged("aUser");
            IsBtAppliquerEnabled = true;
        }
        /// <summary>
        /// Only the selected file path is stored on the user, not the image content, and only when
        /// the dialog returns OK.
        /// </summary>
        private void LoadImage(string typeImage)
        {
            System.Windows.Forms.OpenFileDialog dlg = new System.Windows.Forms.OpenFileDialog();
            dlg.InitialDirectory = Environment.GetFolderPath(Environment.SpecialFolder.MyPictures);
            dlg.Title = "Choisir : " + typeImage;
            dlg.DefaultExt = "jpg";
            dlg.Filter = "jpg files (*.jpg)|*.jpg|gif files (*.gif)|*.gif|bmp files (*.bmp)|*.bmp|png files (*.png)|*.png|jpeg files (*.jpeg)|*.jpeg";
            dlg.FilterIndex = 1;
            // Neither the file nor its folder is checked for existence before the path is
            // accepted.
            dlg.CheckFileExists = false;
            dlg.CheckPathExists = false;
            dlg.Multiselect = false;
            if (dlg.ShowDialog() == System.Windows.Forms.DialogResult.OK)
            {
                SetImage(typeImage, dlg.FileName);
                RaisePropertyChanged("aUser");
                IsBtAppliquerEnabled = true;
            }
        }

        /// <summary>
        /// Takes the snapshot before any licence edit so ClosePage can revert, and aligns
        /// SelectedRole with it.
        /// </summary>
        private void ManageLicences(string tag)
        {
            saveUser = (Utilisateur)aUser.Clone();
            SelectedRole = saveUser.RoleParDefaut;

            MessengerInstance.Send(string.Empty, "setCheckBoxForeground");
            MessengerInstance.Send(tag, "showUCAdmin");
            // Set last so the next InitGestionUtilisateur, called by ValiderLicences, keeps the
            // current editing state.
            ucLicencesLoad = true;
        }

        /// <summary>
        /// Resets the screen and reloads the list with nothing selected, then drops the edited
        /// user.
        /// </summary>
        private void CancelModification()
        {
            InitGestionUtilisateur(null);
            aUser = null;
        }

        /// <summary>
        /// Exceptions are only logged, so a failure leaves the screen in whatever state it had
        /// reached.
        /// </summary>
        private void ApplyModification()
        {
            try
            {
                bool bok = false;
                // MVVM Light delivers Send synchronously, so any handler for getPasswordBox runs
                // before VerifZones reads the password.
                MessengerInstance.Send(string.Empty, "getPasswordBox");
                if (VerifZones())
                {
                    bok = EnregistrerModification(bok);
                }
                // Runs even when validation fails, which leaves edit mode. After a creation
                // aUserSelected is null, so nothing is reselected.
                InitGestionUtilisateur(aUserSelected);
            }
            catch (Exception ex)
            {
                LoggingManager.LogException(ex, "GestionUtilisateurVM.ApplyModification");
            }
        }

        /// <summary>
        /// Shows the confirmation that matches the mode and, if confirmed, saves; on a failed save
        /// it sends showMsg. Returns bok, which stays equal to the value passed in unless a
        /// confirmed save succeeds.
        /// </summary>
        private bool EnregistrerModification(bool bok)
        {
            if (modeCreation)
            {
                if (System.Windows.MessageBox.Show("Etes-vous sûr de vouloir ajouter cet utilisateur ?", "Espace Welvovo", MessageBoxButton.OKCancel, MessageBoxImage.Question) == MessageBoxResult.OK)
                {
                    if (!EnregistrerUtilisateur())
                    {
                        MessengerInstance.Send("Erreur lors de l'enregistrement de l'utilisateur !", "showMsg");
                    }
                    else
                    {
                        ModeCreation = false;
                        bok = true;
                    }
                }
            }
            else if (modeCreation == false)
            {
                if (System.Windows.MessageBox.Show("Voulez-vous vraiment enregistrer les modifications ?", "Espace Welvovo", MessageBoxButton.OKCancel, MessageBoxImage.Question) == MessageBoxResult.OK)
                {
                    if (!EnregistrerUtilisateur())
                    {
                        MessengerInstance.Send("Erreur lors de l'enregistrement des modifications !", "showMsg");
                    }
                    else
                    {
                        bok = true;
                    }
                }
            }
            // Read after EnregistrerUtilisateur may have replaced the session's user. For example,
            // if operators save their own account with a role whose profile lacks DroitAdmin, they
            // are sent back to the main screen through showUC.
            if (bok && !Profil.renvoiProfil(UtilisateurCourant.unUtilisateur.RoleParDefaut).DroitAdmin)
            {
                System.Windows.MessageBox.Show("Vous n'avez pas les droits d'administrateur, vous allez être redirigé à l'écran principal.", "Espace Welvovo", MessageBoxButton.OK, MessageBoxImage.Information);
                MessengerInstance.Send(string.Empty, "showUC");
            }

            return bok;
        }

        /// <summary>
        /// Deletes the user currently shown, then reloads the list with nothing selected.
        /// </summary>
        private void DeleteUser()
        {
            aUser.Delete();
            InitGestionUtilisateur(null);
        }

        /// <summary>
        /// Leaves ModeCreation false unless Apply was enabled, so Apply will update rather than
        /// insert. The admin menu is locked until InitGestionUtilisateur re-enables it.
        /// </summary>
        private void EditUser()
        {
            InitControls();
            ViewModelLocator.AdminPageVM.IsMenuEnabled = false;
            IsBtAnnulerEnabled = true;
            IsManageEnabled = true;
            ManageLicenceBtText = ACTIVER_OUTIL_LABEL;
            IsTextBoxEnabled = true;
        }

        /// <summary>
        /// Selection is cleared first, so the new blank user created next is not tied to any list
        /// item.
        /// </summary>
        private void AddUser()
        {
            InitControls();
            // This also sets aUser to null through the aUserSelected setter, which is why aUser is
            // assigned right after.
            aUserSelected = null;
            aUser = new Utilisateur();
            aUser.RoleParDefaut = eRole.Collaborateur;
            MessengerInstance.Send(string.Empty, "fillPasswordBox");
            ModeCreation = true;
            IsBtAnnulerEnabled = true;
            IsManageEnabled = true;
            ManageLicenceBtText = ACTIVER_OUTIL_LABEL;
            IsTextBoxEnabled = true;
            IsCbUserEnabled = false;
        }

        /// <summary>
        /// Any text change makes the pending edit applicable.
        /// </summary>
        private void TextChangedTB()
        {
            IsBtAppliquerEnabled = true;
        }

        /// <summary>
        /// Has a side effect: while fields are editable, it recomputes IsManageEnabled from the
        /// login and password, which in turn re-queries this same command.
        /// </summary>
        private bool canManage(string tag)
        {
            if (IsTextBoxEnabled)
            {
                IsManageEnabled = VerifieLoginEtMdp();
            }
            return IsManageEnabled;
        }

        /// <summary>
        /// True only when both Login and Mdp are non-empty. Both remaining branches return false.
        /// </summary>
        private bool VerifieLoginEtMdp()
        {
            MessengerInstance.Send(string.Empty, "getPasswordBox");

            if (!String.IsNullOrEmpty(aUser.Login) && !String.IsNullOrEmpty(aUser.Mdp))
            {
                return true;
            }
            else
            {
                if (!String.IsNullOrEmpty(aUser.Login) && String.IsNullOrEmpty(aUser.Mdp))
                {
                    return false;
                }
                else
                {
                    return false;
                }
            }
        }

        private bool canCancel()
        {
            return IsBtAnnulerEnabled;
        }

        /// <summary>
        /// Has a side effect: while fields are editable, Apply is re-enabled or disabled from
        /// VerifieLoginEtMdp each time the command is queried.
        /// </summary>
        private bool canApply()
        {
            if (IsTextBoxEnabled)
            {
                IsBtAppliquerEnabled = VerifieLoginEtMdp();
            }

            return IsBtAppliquerEnabled;
        }

        private bool canDelete()
        {
            return IsBtSupprimerEnabled;
        }

        private bool canEdit()
        {
            return IsBtModifierEnabled;
        }

        private bool canAdd()
        {
            return IsBtNouveauEnabled;
        }

        private bool canClearImage(string typeImage)
        {
            return IsTextBoxEnabled;
        }

        private bool canLoadImage(string typeImage)
        {
            return IsTextBoxEnabled;
        }

        private bool canShowSignature()
        {
            return IsTextBoxEnabled;
        }

        /// <summary>
        /// Disables every button and text field and restores the read-only licence caption.
        /// </summary>
        private void InitControls()
        {
            // Checked before Apply is reset below, so a creation with Apply still enabled keeps
            // creation mode.
            if (IsBtAppliquerEnabled == false)
                ModeCreation = false;
            IsCbUserEnabled = false;
            IsManageEnabled = false;
            IsBtSupprimerEnabled = false;
            IsBtNouveauEnabled = false;
            IsBtModifierEnabled = false;
            IsBtAppliquerEnabled = false;
            IsBtAnnulerEnabled = false;
            IsTextBoxEnabled = false;

            ManageLicenceBtText = CONSULTER_OUTIL_LABEL;
        }

        /// <summary>
        /// Only the tags "Signature" and "Logo" are handled. Any other tag leaves the user
        /// unchanged.
        /// </summary>
        private void SetImage(string typeImage, string imageValue)
        {
            if (typeImage == "Signature")
            {
                aUser.Signature = imageValue;
            }
            else if (typeImage == "Logo")
            {
                aUser.Logo = imageValue;
            }
        }

        /// <summary>
        /// Checks run in order and most are guarded by bok, so only the first failure among the
        /// name, login, empty password and cabinet checks is reported. The login-conflict and
        /// password-space checks run whatever bok is.
        /// </summary>
        public bool VerifZones()
        {
            bool bok = true;
            if (String.IsNullOrEmpty(aUser.Nom) && bok)
            {
                MessengerInstance.Send("Vous devez renseigner le nom de l'utilisateur !", "showMsg");
                MessengerInstance.Send("Nom", "GiveFocus");
                bok = false;
            }
            // A login equal to "ONYX" or to the trimmed client code, compared case-insensitively,
            // goes to the final else and is rejected as already taken.
            if (String.IsNullOrEmpty(aUser.Login) && bok)
            {
                MessengerInstance.Send("Vous devez renseigner un login à l'utilisateur !", "showMsg");
                MessengerInstance.Send("Login", "GiveFocus");
                bok = false;
            }
            else if (aUser.Login.ToUpper() != "ONYX" && aUser.Login.ToUpper() != DorvoTor.ObjParametresClient.CodeClient.Trim().ToUpper())
            {
                // A new user's login is always checked for uniqueness. An existing user's login is
                // checked only when it differs from loginUtilAvantModif. For example, keeping
                // "jdupont" skips the query, while renaming it to "mmartin" rejects the save if
                // ListeUtilisateur("mmartin") returns any entry.
                if (modeCreation)
                {
                    if (Utilisateur.ListeUtilisateur(aUser.Login).Count != 0)
                    {
                        MessengerInstance.Send("Il existe déjà un utilisateur possédant ce login !", "showMsg");
                        MessengerInstance.Send("Login", "GiveFocus");
                        MessengerInstance.Send("Login", "clearTb");
                        bok = false;
                    }
                }
                else if (loginUtilAvantModif != aUser.Login)
                {
                    if (Utilisateur.ListeUtilisateur(aUser.Login).Count != 0)
                    {                    
                        MessengerInstance.Send("Il existe déjà un utilisateur possédant ce login !", "showMsg");
                        MessengerInstance.Send("Login", "GiveFocus");
                        MessengerInstance.Send("Login", "clearTb");
                        bok = false;
                    }
                }

            }
            else
            {
                // Reached for reserved logins.
                MessengerInstance.Send("Il existe déjà un utilisateur possédant ce login !", "showMsg");
                MessengerInstance.Send("Login", "GiveFocus");
                MessengerInstance.Send("Login", "clearTb");
                bok = false;
            }
            // Besides an empty password, any password containing a space is refused.
            if (String.IsNullOrEmpty(aUser.Mdp) && bok)
            {
                MessengerInstance.Send("Vous devez définir un mot de passe pour l'utilisateur !", "showMsg");
                MessengerInstance.Send("Mdp", "GiveFocus");
                bok = false;
            }
            else if(aUser.Mdp.IndexOf(" ") != -1)
            {
                MessengerInstance.Send("Les espaces sont interdits dans le mot de passe !", "showMsg");
                MessengerInstance.Send("Mdp", "GiveFocus");
                bok = false;
            }
            if (String.IsNullOrEmpty(aUser.Cabinet) && bok)
            {
                MessengerInstance.Send("Vous devez renseigner le cabinet de l'utilisateur !", "showMsg");
                bok = false;
            }

            return bok;
        }

        /// <summary>
        /// Derives the Admin flag from the role, inserts or updates, and treats -1 as failure. On
        /// success, when the saved user is the logged-in one, it refreshes the session user, admin
        /// flag and profile.
        /// </summary>
        private bool EnregistrerUtilisateur()
        {
            bool bOk = false;
            if (aUser.RoleParDefaut == eRole.Administrateur)
            {
                aUser.Admin = true;
            }
            else
            {
                aUser.Admin = false;
            }
            if (modeCreation)
            {
                if (aUser.Insert() != -1)
                {
                    bOk = true;
                }
                else
                {
                    bOk = false;
                }
            }
            else
            {
                if (aUser.Update() != -1)
                {
                    bOk = true;
                }
                else
                {
                    bOk = false;
                }
            }

            // The session is refreshed only when the logged-in login equals the login captured at
            // selection. For example, if "admin" edits the "admin" account, the session picks up
            // the new role at once.
            if (bOk && UtilisateurCourant.unUtilisateur.Login == loginUtilAvantModif)
            {
                UtilisateurCourant.unUtilisateur = aUser;
                UtilisateurCourant.IsAdmin = aUser.Admin;
                UtilisateurCourant.theProfil = Profil.renvoiProfil(aUser.RoleParDefaut);
            }

            return bOk;
        }

        private void ChargeLvUtilisateur()
        {
            // Cleared first, so the list stays empty if loading fails or returns no users.
            theUsersList.Clear();

            try
            {

                // The loaded users are wrapped in a new collection so that the theUsersList setter
                // raises its change notification.
                if (Utilisateur.ListeUtilisateur() != null && Utilisateur.ListeUtilisateur().Count > 0)
                {
                    List<Utilisateur> TheUserList = new List<Utilisateur>();
                    foreach (Utilisateur unUtilisateur in Utilisateur.ListeUtilisateur())
                    {
                        TheUserList.Add(unUtilisateur);
                    }
                    theUsersList = new ObservableCollection<Utilisateur>(TheUserList);
                }
            }
            catch (Exception ex)
            {
                LoggingManager.LogException(ex, "GestionUtilisateurViewModel.ChargeLvUtilisateur");
            }
        }

        /// <summary>
        /// Full reset mode: disables controls, clears the selection and password box, reloads the
        /// list, reselects the given user and unlocks the admin menu.
        /// </summary>
        public void InitGestionUtilisateur(Utilisateur unUtilisateurSelectionne = null)
        {
            if (!ucLicencesLoad)
            {
                InitControls();
                aUserSelected = null;
                MessengerInstance.Send(string.Empty, "fillPasswordBox");
                IsCbUserEnabled = true;
                IsBtNouveauEnabled = true;
                ChargeLvUtilisateur();
                aUserSelected = unUtilisateurSelectionne;
                ViewModelLocator.AdminPageVM.IsMenuEnabled = true;
            }
            else
            {
                // Returning from the licence screen: the editing state is kept, and only a save by
                // ValiderLicences re-enables Apply.
                if (isModify)
                {
                    IsBtAppliquerEnabled = true;
                }
            }
            // These flags are reset in both branches, so the licence-screen mode applies to a
            // single call.
            isModify = false;
            ucLicencesLoad = false;
            cocher = false;
        }

        public override void Cleanup()
        {
            base.Cleanup();
        }
    }
}
