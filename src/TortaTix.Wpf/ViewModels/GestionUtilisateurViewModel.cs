/*
 * Drives the user administration screen: it lists non-administrator users, opens a detail popup to
 * view, edit or create a user, and deletes users. NavigateLoaded must run first, because it loads
 * the connected user, the CRM contacts, the remaining licence counts and the toolbar actions.
 * Viewing a user reloads it from the database, makes sure a matching CRM contact exists (creating
 * one if needed) and rebuilds its software list from the CRM products. Creating a user first
 * refreshes the licence counts and turns them into per-software permissions for the popup.
 * Deleting a user unlinks its CRM products, hands its clients, studies and hypotheses to the user
 * with Id 1, removes its items and then the user row.
 */
namespace TortaTix.Wpf.ViewModels
{
    #region Usings

	using System;
	using TortaTix.Wpf.Services.Interfaces;
	using System.Collections.Generic;
	using TortaTix.Wpf.Helpers;
	using Welvovo.Model.Entity;
	using System.Diagnostics;
	using System.Threading.Tasks;
	using Welvovo.Controls.Base.ToolBar;
	using Welvovo.FontWelvovo;
	using GalaSoft.MvvmLight.Command;
	using Welvovo.Controls.VNext.ControlesUtilisateur.Models;
	using Welvovo.Model.CustomListView;
	using System.Collections.ObjectModel;
	using System.Linq;
	using Welvovo.Model.DocumentModels;
	using MvvmDialogs;
	using System.Windows;
	using TortaTix.Wpf.Navigation;
	using Microsoft.ApplicationInsights.DataContracts;

    
    #endregion
    
    public class GestionUtilisateurViewModel : NavigationFrameViewModel<User>
    {
        #region Fields

        /// <summary>
        /// Data access shared by every command here; also passed on to each
        /// DetailUtilisateurViewModel the popups create.
        /// </summary>
        private readonly IDataService _dataService;
        private readonly IDialogService _dialogService;
        private readonly ICrmService _crmService;
        /// <summary>
        /// Maps a CRM product id (key) to a software name (value); loaded once in the constructor
        /// and read when licence permissions are computed.
        /// </summary>
        private readonly Dictionary<string, string> _dicoLogicielsWithIdRaldavia;
        private readonly INotificationService _notificationService;
        /// <summary>
        /// Client code read once from the first parameters row; every CRM lookup, contact creation
        /// and licence refresh in this class is scoped by it.
        /// </summary>
        private readonly string _codeClientWelvovo;

        #endregion

        #region Propriétés

        /// <summary>
        /// CRM contacts for the client code, replaced on each NavigateLoaded.
        /// </summary>
        public TelviVelRaldavia.Model.ContactRecord[] ContactsRaldavia { get; internal set; }

        #region bindées

        #region dot

        /// <summary>
        /// Captured at each NavigateLoaded and only used there to choose visibilities; the commands
        /// ask NavigationService for the current user instead.
        /// </summary>
        private User ConnectedUser { get; set; }

        public TelviVelRaldavia.Model.ContactRecord ContactToSaveInRaldavia { get; set; }

        #endregion dot

        #region actions

        #region Shared

        #region AddUserVisibility

        /// <summary>
        /// The <see cref="AddUserVisibility" /> property's name.
        /// </summary>
        public const string AddUserVisibilityPropertyName = "AddUserVisibility";

        private Visibility _addUserVisibility = default;

        public Visibility AddUserVisibility
        {
            get => _addUserVisibility;

            set
            {
                // Each setter in this class returns early when the value is unchanged, so bindings
                // are only notified on a real change; for the list and dictionary properties this
                // is a reference comparison, so edits made inside the same instance raise no
                // notification.
                if (_addUserVisibility == value)
                {
                    return;
                }

                _addUserVisibility = value;
                RaisePropertyChanged(AddUserVisibilityPropertyName);
            }
        }

        #endregion

        #region ListItemsCheckBox

        /// <summary>
        /// The <see cref="ListItemsCheckBox" /> property's name.
        /// </summary>
        public const string ListItemsCheckBoxPropertyName = "ListItemsCheckBox";

        private List<ListCheckBoxItem> _listItemsCheckBox = default;

        public List<ListCheckBoxItem> ListItemsCheckBox
        {
            get => _listItemsCheckBox;

            set
            {
                if (_listItemsCheckBox == value)
                {
                    return;
                }

                _listItemsCheckBox = value;
                RaisePropertyChanged(ListItemsCheckBoxPropertyName);
            }
        }

        #endregion

        #region VisibilityRetourListeUtilisateurs

        /// <summary>
        /// The <see cref="VisibilityRetourListeUtilisateurs" /> property's name.
        /// </summary>
        public const string VisibilityRetourListeUtilisateursPropertyName = "VisibilityRetourListeUtilisateurs";

        private Visibility _visibilityRetourListeUtilisateurs = default;

        public Visibility VisibilityRetourListeUtilisateurs
        {
            get => _visibilityRetourListeUtilisateurs;

            set
            {
                if (_visibilityRetourListeUtilisateurs == value)
                {
                    return;
                }

                _visibilityRetourListeUtilisateurs = value;
                RaisePropertyChanged(VisibilityRetourListeUtilisateursPropertyName);
            }
        }

        #endregion

        /// <summary>
        /// Backing field for VisibilityMsgAdmin; starts Collapsed and is set to Visible in
        /// NavigateLoaded only when the connected user is an administrator.
        /// </summary>
        private Visibility _visibilityMsgAdmin = Visibility.Collapsed;

        #endregion

        #region Add

        #region VisibilityMsgAdmin

        /// <summary>
        /// The <see cref="VisibilityMsgAdmin" /> property's name.
        /// </summary>
        public const string VisibilityMsgAdminPropertyName = "VisibilityMsgAdmin";


        public Visibility VisibilityMsgAdmin
        {
            get => _visibilityMsgAdmin;

            set
            {
                if (_visibilityMsgAdmin == value)
                {
                    return;
                }

                _visibilityMsgAdmin = value;
                RaisePropertyChanged(VisibilityMsgAdminPropertyName);
            }
        }

        #endregion

        #region DicoLogicielsAutorisesPourUtilisateur

        /// <summary>
        /// The <see cref="DicoLogicielsAutorisesPourUtilisateur" /> property's name.
        /// </summary>
        public const string DicoLogicielsAutorisesPourUtilisateurPropertyName = "DicoLogicielsAutorisesPourUtilisateur";

        /// <summary>
        /// Starts as an empty dictionary rather than null, so bindings read an empty set before any
        /// creation has been prepared.
        /// </summary>
        private Dictionary<string, bool> _DicoLogicielsAutorisesPourUtilisateur = new Dictionary<string, bool>();

        public Dictionary<string, bool> DicoLogicielsAutorisesPourUtilisateur
        {
            get
            {
                return _DicoLogicielsAutorisesPourUtilisateur;
            }

            set
            {
                // Because only a new reference raises PropertyChanged, ExecuteAddUserCommand
                // builds a fresh dictionary and assigns it instead of editing this one.
                if (_DicoLogicielsAutorisesPourUtilisateur == value)
                {
                    return;
                }

                _DicoLogicielsAutorisesPourUtilisateur = value;
                RaisePropertyChanged(DicoLogicielsAutorisesPourUtilisateurPropertyName);
            }
        }

        /// <summary>
        /// Remaining licence count per CRM product id (key); replaced, never edited, by
        /// NavigateLoaded, RefreshDicoProductId_LicencesRestantes and therefore by the add and
        /// delete flows. It may become null or empty, which ExecuteAddUserCommand treats as no
        /// licence left.
        /// </summary>
        private Dictionary<string, int> DicoProductId_LicencesRestantes = new Dictionary<string, int>();

        #endregion

        /// <summary>
        /// The <see cref="AddVisibility" /> property's name.
        /// </summary>
        public const string AddVisibilityPropertyName = "AddVisibility";

        private Visibility _addVisibility = default;

        public Visibility AddVisibility
        {
            get => _addVisibility;

            set
            {
                if (_addVisibility == value)
                {
                    return;
                }

                _addVisibility = value;
                RaisePropertyChanged(AddVisibilityPropertyName);
            }
        }

        #endregion

        #region Detail

        /// <summary>
        /// The <see cref="SelectedUser" /> property's name.
        /// </summary>
        public const string SelectedUserPropertyName = "SelectedUser";

        /// <summary>
        /// Set by VerificationsUser from a fresh database read and by ExecuteModifierCommand from
        /// the command argument; it is the user handed to the detail popup.
        /// </summary>
        private User _selectedUser = default;

        public User SelectedUser
        {
            get => _selectedUser;

            set
            {
                if (_selectedUser == value)
                {
                    return;
                }

                _selectedUser = value;
                RaisePropertyChanged(SelectedUserPropertyName);
            }
        }

        /// <summary>
        /// The <see cref="SelectedUserBeforeModification" /> property's name.
        /// </summary>
        public const string SelectedUserBeforeModificationPropertyName = "SelectedUserBeforeModification";

        private User _selectedUserBeforModification = default;

        public User SelectedUserBeforeModification
        {
            get => _selectedUserBeforModification;

            set
            {
                if (_selectedUserBeforModification == value)
                {
                    return;
                }

                _selectedUserBeforModification = value;
                RaisePropertyChanged(SelectedUserBeforeModificationPropertyName);
            }
        }

        #region IsInCreation

        /// <summary>
        /// The <see cref="IsInCreation" /> property's name.
        /// </summary>
        public const string IsInCreationPropertyName = "IsInCreation";

        private bool _isInCreation = false;

        public bool IsInCreation
        {
            get => _isInCreation;

            set
            {
                if (_isInCreation == value)
                {
                    return;
                }

                _isInCreation = value;
                RaisePropertyChanged(IsInCreationPropertyName);
            }
        }

        /// <summary>
        /// The <see cref="IsInRead" /> property's name.
        /// </summary>
        public const string IsInReadPropertyName = "IsInRead";

        private bool _isInRead = false;

        public bool IsInRead
        {
            get => _isInRead;

            set
            {
                if (_isInRead == value)
                {
                    return;
                }

                _isInRead = value;

                // Only a change to true touches VisibilityInRead; switching read mode off leaves
                // that visibility as it was.
                if (_isInRead)
                {
                    VisibilityInRead = Visibility.Visible;
                }

                RaisePropertyChanged(IsInReadPropertyName);
            }
        }

        /// <summary>
        /// The <see cref="IsInModification" /> property's name.
        /// </summary>
        public const string IsInModificationPropertyName = "IsInModification";

        private bool _isInModification = false;

        public bool IsInModification
        {
            get => _isInModification;

            set
            {
                if (_isInModification == value)
                {
                    return;
                }

                _isInModification = value;

                // Writes the backing field directly, bypassing the VisibilityInRead setter, and
                // raises both notifications below. The read-only panel is hidden while editing and
                // shown again otherwise, and its notification fires even when the value did not
                // change.
                if (_isInModification)
                {
                    _visibilityInRead = Visibility.Collapsed;
                }
                else
                {
                    _visibilityInRead = Visibility.Visible;
                }

                RaisePropertyChanged(IsInModificationPropertyName);
                RaisePropertyChanged(VisibilityInReadPropertyName);
            }
        }

        #endregion

        #region VisibilityInRead

        /// <summary>
        /// The <see cref="VisibilityInRead" /> property's name.
        /// </summary>
        public const string VisibilityInReadPropertyName = "VisibilityInRead";

        private Visibility _visibilityInRead = default;

        public Visibility VisibilityInRead
        {
            get => _visibilityInRead;

            set
            {
                if (_visibilityInRead == value)
                {
                    return;
                }

                _visibilityInRead = value;
                RaisePropertyChanged(VisibilityInReadPropertyName);
            }
        }

        #endregion

        #endregion

        #region List

        #region ListOfUsers

        /// <summary>
        /// The <see cref="ListOfUsers" /> property's name.
        /// </summary>
        public const string ListOfUsersPropertyName = "ListOfUsers";

        /// <summary>
        /// Filled by RefreshListUsers and GoBackToListUsers; both leave out users with the
        /// ADMINISTRATEUR role.
        /// </summary>
        private ObservableCollection<User> _listOfUsers = default;

        public ObservableCollection<User> ListOfUsers
        {
            get => _listOfUsers;

            set
            {
                if (_listOfUsers == value)
                {
                    return;
                }

                _listOfUsers = value;
                RaisePropertyChanged(ListOfUsersPropertyName);
            }
        }

        #endregion

        #region ListActionsToolBarUtilisateurPropertyName

        public const string ListActionsToolBarUtilisateurPropertyName = "ListActionsToolBarUtilisateur";

        /// <summary>
        /// Toolbar buttons for the list, rebuilt by SetToolBarUtilisateursListActions at each
        /// NavigateLoaded.
        /// </summary>
        private List<ActionBaseType> actionBaseTypes = new List<ActionBaseType>();

        public List<ActionBaseType> ListActionsToolBarUtilisateur
        {
            get => actionBaseTypes;

            set
            {
                if (actionBaseTypes == value)
                {
                    return;
                }

                actionBaseTypes = value;
                RaisePropertyChanged(ListActionsToolBarUtilisateurPropertyName);
            }
        }

        #endregion

        #endregion

        #region Role

        /// <summary>
        /// The <see cref="Role" /> property's name.
        /// </summary>
        public const string RolePropertyName = "Role";

        private User.ERole _role = default;

        public User.ERole Role
        {
            get => _role;

            set
            {
                if (_role == value)
                {
                    return;
                }

                _role = value;
                RaisePropertyChanged(RolePropertyName);
            }
        }

        #endregion

        #region Busy Indicator

        private string _textBusyIndicator = string.Empty;

        public string TextBusyIndicator
        {
            get => _textBusyIndicator;
            set
            {
                if (_textBusyIndicator == value)
                {
                    return;
                }

                _textBusyIndicator = value;
                RaisePropertyChanged(TextBusyIndicatorPropertyName);
            }
        }

        /// <summary>
        /// The <see cref="TextBusyIndicator" /> property's name.
        /// </summary>
        public const string TextBusyIndicatorPropertyName = "TextBusyIndicator";

        #endregion


        #endregion

        #endregion

        #endregion

        #region Commandes

        #region ClickCommand

        /// <summary>
        /// Created lazily on first read and reused afterwards; the other commands in this class
        /// follow the same pattern.
        /// </summary>
        private RelayCommand<ContentItem> _clickCommand;

        /// <summary>
        ///     Gets the ClickCommand.
        /// </summary>
        public RelayCommand<ContentItem> ClickCommand => _clickCommand ?? (_clickCommand =
                                                              new RelayCommand<ContentItem>(
                                                                  async contentItem =>
                                                                  {
                                                                      // Shows the busy text, then the short delay yields
                                                                      // to the dispatcher so the overlay can render before
                                                                      // the loading work starts.
                                                                      TextBusyIndicator =
                                                                          "Préparation pour l'affichage du détail de l'utilisateur";
                                                                      IsBusy = true;
                                                                      await Task.Delay(200);
                                                                      ViewModelLocator.MainWindowVM
                                                                          .ChangeWindowOpacity();
                                                                      // The returned task is awaited so that a failure is
                                                                      // logged and the busy state cleared.
                                                                      try
                                                                      {
                                                                          await ExecuteClickCommand(contentItem);
                                                                      }
                                                                      catch (Exception exception)
                                                                      {
                                                                          LogHelper.MessageError(exception);
                                                                          StopBusy();
                                                                      }
                                                                  }));

        /// <summary>
        /// Méthode pour charger un utilisateur.
        /// </summary>
        public async Task ExecuteClickCommand(ContentItem contentItem)
        {
            var sw = Stopwatch.StartNew();
            // A null item skips loading and the popup but still stops the busy state and records
            // the timing.
            if (contentItem != null)
            {
                // AttachedObject must hold a User; any other type makes this cast throw
                // InvalidCastException.
                var objectAttached = (User) contentItem.AttachedObject;

                #region controle si utilisateur existe en BD ou pas.

                // Replaces SelectedUser with the database copy, switches to read mode and syncs
                // the CRM contact and software list, so it must finish before the popup view model
                // is built from SelectedUser.
                await VerificationsUser(objectAttached);

                #endregion

                #region Génération du Popup pour la visu en lecture

                var isInModification = false;
                var isInCreation = false;
                var popupList = new List<ListPopupVNextItem>();
                // Both flags false open the shared detail view model in read-only mode.
                var vm = new DetailUtilisateurViewModel(_dialogService, _dataService, _crmService, _notificationService, SelectedUser, isInModification, isInCreation);
                popupList.Add(new ListPopupVNextItem
                              {
                                  ContentToDisplayLabel = "Utilisateur", ContentToDisplay = new Views.UserControls.ucDetailUtilisateur(),
                                  DataContextForContent = vm
                              });
                // The popup size is fixed at 1192 by 868, the same as the edit and creation
                // popups.
                NavigationService.Instance.ShowPopupVNext("Détails de l'utilisateur", popupList, 1192, 868);

                #endregion
            }

            StopBusy();
            sw.Stop();
            // Records the elapsed seconds as a telemetry event named after this class and command.
            App.InsightHelper.TrackEvent(new EventTelemetry($"{nameof(GestionUtilisateurViewModel)}/ClickCommand"), sw.Elapsed.TotalSeconds);
        }

        #endregion

        #region ModifierCommand

        private RelayCommand<User> _modifierCommand;

        /// <summary>
        ///     Gets the ModifierCommand.
        /// </summary>
        public RelayCommand<User> ModifierCommand => _modifierCommand ?? (_modifierCommand = new RelayCommand<User>(
                                                           async user =>
                                                           {
                                                               TextBusyIndicator = "Préparation pour la modification d'un utilisateur...";
                                                               IsBusy = true;
                                                               await Task.Delay(200);
                                                               ViewModelLocator.MainWindowVM.ChangeWindowOpacity();
                                                               // The COMMERCIAL role may not edit; the busy overlay
                                                               // and window opacity are reset before returning,
                                                               // since neither ExecuteModifierCommand nor StopBusy
                                                               // will run.
                                                               if (NavigationService.Instance.GetUser().Role == User.ERole.COMMERCIAL)
                                                               {
                                                                   _dialogService.ShowMessageBox(this, "Vous ne pouvez pas modifier un utilisateur. Vous devez être administrateur.", "Modification impossible", MessageBoxButton.OK, MessageBoxImage.Warning);
                                                                   IsBusy = false;
                                                                   ViewModelLocator.MainWindowVM.ResetWindowOpacity();
                                                                   return;
                                                               }

                                                               // A user with an empty or null Mail is opened with
                                                               // modifUserImported set, which hides the add panel
                                                               // before the popup opens.
                                                               if (string.IsNullOrEmpty(user.Mail))
                                                                   ExecuteModifierCommand(user, true);
                                                               else
                                                                   ExecuteModifierCommand(user);
                                                           }));

        /// <summary>
        /// Méthode pour modifier un utilisateur.
        /// </summary>
        public void ExecuteModifierCommand(User user, bool modifUserImported = false)
		{
			var sw = Stopwatch.StartNew();
            if (modifUserImported)
            {
                AddVisibility = Visibility.Collapsed;
            }

            // Unlike the read flow, the command argument is used as it is, without reloading it
            // from the database or checking the CRM.
            SelectedUser = user;
            #region Génération du Popup pour la visu en lecture

            // Modification true and creation false opens the detail view model in edit mode for an
            // existing user.
            var isInModification = true;
			var isInCreation = false;
			var popupList = new List<ListPopupVNextItem>();
            var vm = new DetailUtilisateurViewModel(_dialogService, _dataService, _crmService, _notificationService, SelectedUser, isInModification, isInCreation);
            popupList.Add(new ListPopupVNextItem
            {
                ContentToDisplayLabel = "Utilisateur",
                ContentToDisplay = new Views.UserControls.ucDetailUtilisateur(),
                DataContextForContent = vm
            });

            // The busy overlay is cleared before the popup is shown here, whereas the read flow
            // clears it after the popup call.
            StopBusy();
            NavigationService.Instance.ShowPopupVNext("Modification d'un utilisateur", popupList, 1192, 868, false, null);

            #endregion
            sw.Stop();
            App.InsightHelper.TrackEvent(new EventTelemetry($"{nameof(GestionUtilisateurViewModel)}/ModifierCommand"), sw.Elapsed.TotalSeconds);

        }

		#endregion

		#region SupprimerCommand

		private RelayCommand<User> _supprimerCommand;

		/// <summary>
		///     Gets the SupprimerCommand.
		/// </summary>
		public RelayCommand<User> SupprimerCommand => _supprimerCommand ?? (_supprimerCommand =
		                                                  new RelayCommand<User>(
		                                                      async user =>
		                                                      {
			                                                      ViewModelLocator.MainWindowVM.ChangeWindowOpacity();
                                                                  #region Gère la suppression d'un utilisateur
                                                                  // Matching is by Mail, so a user without a mail is
                                                                  // never caught by this check; SetUserNull later
                                                                  // handles a match by Id.
                                                                  if (!string.IsNullOrEmpty(user.Mail))
                                                                  {
                                                                      if (NavigationService.Instance.GetUser().Mail == user.Mail)
                                                                      {
                                                                          _dialogService.ShowMessageBox(this, "Vous ne pouvez pas supprimer l'utilisateur avec lequel vous êtes connecté.", "Suppression impossible", MessageBoxButton.OK, MessageBoxImage.Stop);
                                                                          ViewModelLocator.MainWindowVM.ResetWindowOpacity();
                                                                          return;
                                                                      }
                                                                  }
                                                                  // Role check after the self-deletion check: a
                                                                  // COMMERCIAL user is refused even on a confirmed
                                                                  // request.
                                                                  if (NavigationService.Instance.GetUser().Role == User.ERole.COMMERCIAL)
                                                                  {
                                                                      _dialogService.ShowMessageBox(this, "Vous ne pouvez pas supprimer un utilisateur. Vous devez être administrateur.", "Suppression impossible", MessageBoxButton.OK, MessageBoxImage.Stop);
                                                                      ViewModelLocator.MainWindowVM.ResetWindowOpacity();
                                                                      return;
                                                                  }
                                                                  var question = _dialogService.ShowMessageBox(this,
                                                                                "Etes-vous sûr de vouloir supprimer cet utilisateur ? ", "Confirmation de suppression",
                                                                                MessageBoxButton.YesNo);
                                                                  // Any answer other than Yes skips the deletion and
                                                                  // only restores the window opacity.
                                                                  if (question == MessageBoxResult.Yes)
                                                                  {
                                                                      TextBusyIndicator = "Suppression de l'utilisateur " + user.Nom + " en cours...";
                                                                      IsBusy = true;
                                                                      ViewModelLocator.MainWindowVM.ChangeWindowOpacity();
                                                                      // The deletion runs on a thread-pool thread; StopBusy
                                                                      // runs whether that task completed or faulted, and a
                                                                      // failure is logged and shown to the user.
                                                                      try
                                                                      {
                                                                          await Task.Run(() => ExecuteSupprimerCommand(user));
                                                                      }
                                                                      catch (Exception exception)
                                                                      {
                                                                          LogHelper.MessageError(exception);
                                                                          _dialogService.ShowMessageBox(this, "La suppression de l'utilisateur n'a pas pu aboutir.", "Suppression impossible", MessageBoxButton.OK, MessageBoxImage.Error);
                                                                      }
                                                                      finally
                                                                      {
                                                                          StopBusy();
                                                                      }
                                                                  }
                                                                  #endregion
		                                                          ViewModelLocator.MainWindowVM.ResetWindowOpacity();

                                                              }));

		/// <summary>
        /// Méthode asynchone pour supprimer un utilisateur.
        /// </summary>
        private async Task ExecuteSupprimerCommand(User user)
        {
            var sw = Stopwatch.StartNew();
            #region Déclarations

            // The CRM contact is looked up before any deletion, because the lookup may fill
            // IdRaldavia from an email match and GererLiensProduitsRaldavia relies on that id.
            var userDBAsupprimer = user;
            var contactRaldaviaAModifier =
                await GetContactIfExistInRaldavia(userDBAsupprimer, _codeClientWelvovo);

            #endregion

            // user is a reference copy of the command argument; a null user skips the whole
            // deletion and leaves the stopwatch untracked.
            if (userDBAsupprimer != null)
            {
                #region Prises des études à transférer

                var popupTransfertUserEtudes = ViewModelLocator.PopupTransfertUserEtudesVM;

                ModalViewModel modalViewModel = ViewModelLocator.ModalVM;
                modalViewModel.ViewModelControl = popupTransfertUserEtudes;
                modalViewModel.Title = "A quel utilisateur souhaitez-vous attribuer les études ?";

                #endregion

                #region controle Produit et suppression du contact

                // CRM clean-up comes first: the user's products are unlinked and the "utilisateur"
                // title is removed from the contact while the local row still exists.
                await GererLiensProduitsRaldavia(userDBAsupprimer, contactRaldaviaAModifier);

                #endregion

                // The user with Id 1 receives everything the deleted user owned; FirstOrDefault
                // gives null if no such user exists.
                var admin = _dataService.GetUsers().FirstOrDefault(obj => obj.Id == 1);

                #region transfert des études

                // The filters are applied in memory over the full lists returned by the data
                // service; clients, hypothesis results, hypotheses and archived studies are
                // matched on IdUtilisateurModification, and studies from GetEtudes(true) on
                // IdUtilisateur.
                var clients = _dataService.GetClients().Where(obj => obj.IdUtilisateurModification == userDBAsupprimer.Id).ToList();
                var etudes = _dataService.GetEtudes(true).Where(obj => obj.IdUtilisateur == userDBAsupprimer.Id).ToList();
                var etudesArchive = _dataService.GetEtudes(false).Where(obj => obj.IdUtilisateurModification == userDBAsupprimer.Id).ToList();
                // These two queries stay deferred and are evaluated when the loops below enumerate
                // them, after the client reassignment.
                var resultatHypothesesCreatedBy = _dataService.GetAllResultatsHypothese().Where(result => result.IdUtilisateurModification == userDBAsupprimer.Id);
                var hypothesesCreatedBy = _dataService.GetAllHypotheses().Where(result => result.IdUtilisateurModification == userDBAsupprimer.Id);

                foreach (var client in clients)
                {
                    // AttachEntities is given the entity, the name of the property to change and
                    // the new value, so the property name must match the entity's property
                    // exactly.
                    _dataService.AttachEntities(client, "IdUtilisateurModification", admin.Id);
                }

                foreach (var resultatHypothese in resultatHypothesesCreatedBy)
                {
                    _dataService.AttachEntities(resultatHypothese, nameof(ResultatHypothese.IdUtilisateurModification), admin.Id);
                }

                foreach (var hypothese in hypothesesCreatedBy.ToList())
                {
                    _dataService.AttachEntities(hypothese, nameof(Hypothese.IdUtilisateurModification), admin.Id);
                }

                // Studies from GetEtudes(true) change owner through IdUtilisateur, while archived
                // ones below only change IdUtilisateurModification.
                foreach (var etude in etudes)
                {
                    _dataService.AttachEntities(etude, "IdUtilisateur", admin.Id);
                }

                foreach (var etude in etudesArchive)
                {
                    _dataService.AttachEntities(etude, "IdUtilisateurModification", admin.Id);
                }

                #endregion

                #region suppression des liens logiciels

                var logiciels = _dataService.GetLogociels().Where(obj => obj.IdUtilisateur == userDBAsupprimer.Id);
                foreach (var logiciel in logiciels)
                {
                    _dataService.SupprimerLogiciel(logiciel);
                }

                #endregion

                #region suppression d'items

                // Runs before SupprimerUser, while the user's Id still identifies its items.
                RemoveItemsUser(userDBAsupprimer);

                #endregion

                #region suppression de l'utilisateur

                _dataService.SupprimerUser(userDBAsupprimer);

                #endregion

                #region On set SelectedUser à null si user connecté égal au user supprimé

                var user1 = NavigationService.Instance.GetUser();
                // If the connected user was the one deleted, the selection and the navigation user
                // are cleared.
                SetUserNull(userDBAsupprimer, user1);

                #endregion

                #region mets à jour la liste des utilisateurs

                // Rebuilt after the deletion so the removed user leaves the list.
                RefreshListUsers();

                #endregion

                // Unlinking products in the CRM changes the remaining counts, so they are read
                // again before the next creation check.
                await RefreshDicoProductId_LicencesRestantes();

                IsInModification = false;

                sw.Stop();
                App.InsightHelper.TrackEvent(new EventTelemetry($"{nameof(GestionUtilisateurViewModel)}/SupprimerCommand"),
                    sw.Elapsed.TotalSeconds);
            }
        }


        /// <summary>
        /// Does nothing when no CRM contact was found; otherwise it reads the user's products by
        /// IdRaldavia, blocking on the task, and passes them on for unlinking.
        /// </summary>
        private async Task GererLiensProduitsRaldavia(User userDBAsupprimer, TelviVelRaldavia.Model.ContactRecord contactRaldaviaAModifier)
        {
            if (contactRaldaviaAModifier != null)
            {
                #region suppression des anciens produits

                var products = _crmService.GetProductsAsync(userDBAsupprimer.IdRaldavia).Result;
                await RemoveProductsLinks(userDBAsupprimer, contactRaldaviaAModifier, products);

                #endregion
            }
        }

        /// <summary>
        /// Compares by Id, so a match is caught even for a user without a mail, which the mail
        /// check in SupprimerCommand lets through.
        /// </summary>
        private void SetUserNull(User userDBAsupprimer, User userLogged)
        {
            if (userLogged != null)
            {
                if (userLogged.Id == userDBAsupprimer.Id)
                {
                    SelectedUser = null;
                    NavigationService.Instance.SetUser(null);
                }
            }
        }

        private void RemoveItemsUser(User userDBAsupprimer)
        {
            // Reads every user item to check for at least one belonging to this user before asking
            // for the bulk deletion.
            var hasItemsUser = _dataService.GetAllItemsUser().Any(obj => obj.IdUser == userDBAsupprimer.Id);
            if (hasItemsUser)
            {
                _dataService.SupprimerAllItemsUser(userDBAsupprimer.Id);
            }
        }

        private async Task RemoveProductsLinks(User userDBAsupprimer, TelviVelRaldavia.Model.ContactRecord contactRaldaviaAModifier,
            TelviVelRaldavia.Model.ProductRecords[] products)
        {
            // A null or empty product array skips the unlinking, but the contact's title is still
            // updated.
            if (products != null
                && products.Any())
            {
                foreach (var product in products)
                {
                    // Unlinks are awaited one at a time, in the order the CRM returned the
                    // products.
                    await _crmService.RemoveLinkProduct(userDBAsupprimer.IdRaldavia, product.id);
                }
            }
            await SupprimerFonctionInRaldavia(contactRaldaviaAModifier, "utilisateur");
        }

        /// <summary>
        /// Removes the given entry from the contact's title collection if it is there, then writes
        /// the whole contact back to the CRM.
        /// </summary>
        private async Task SupprimerFonctionInRaldavia(TelviVelRaldavia.Model.ContactRecord contactASupprimer, string utilisateur)
        {
            contactASupprimer.title.Remove(utilisateur);
            await _crmService.UpdateContactAsync(contactASupprimer, false);
        }
        #endregion

        #region AddUserCommand

        private RelayCommand _addUserCommand;

        /// <summary>
        ///     Gets the AddUserCommand.
        /// </summary>
        public RelayCommand AddUserCommand => _addUserCommand ?? (_addUserCommand = new RelayCommand(async () =>
                                                                                                         {
                                                                                                             // Same busy sequence as the other commands, with the
                                                                                                             // control also dimmed to 0.7 until
                                                                                                             // ExecuteAddUserCommand restores it.
                                                                                                             ViewModelLocator.MainWindowVM.ChangeWindowOpacity();
                                                                                                             TextBusyIndicator = "Préparation pour l'ajout d'un utilisateur...";
                                                                                                             IsBusy = true;
                                                                                                             ControlOpacity = 0.7;
                                                                                                             await Task.Delay(200);
                                                                                                             ViewModelLocator.MainWindowVM.ChangeWindowOpacity();
                                                                                                             // Called without awaiting; ExecuteAddUserCommand is
                                                                                                             // async void, so its own exceptions are not seen
                                                                                                             // here.
                                                                                                             ExecuteAddUserCommand();
                                                                                                         }));

        /// <summary>
        ///     Methode pour ajouter un utilisateur
        /// </summary>
        private async void ExecuteAddUserCommand()
        {
            var sw = Stopwatch.StartNew();
            var isInModification = true;
            var isInCreation = true;
            // Fresh counts are needed because another session or a deletion may have used or freed
            // licences since the screen loaded.
            await RefreshDicoProductId_LicencesRestantes();

            // Only a null or empty dictionary blocks creation; a dictionary whose counts are all
            // zero goes ahead, with every software marked as not allowed.
            if (DicoProductId_LicencesRestantes == null
                || !DicoProductId_LicencesRestantes.Any())
            {
                // The message box is sent through the dispatcher because this method can resume on
                // a non-UI thread after the await.
                Application.Current.Dispatcher.Invoke(() => _dialogService.ShowMessageBox(this,
                    "Le nombre de licences restantes ne permet pas de créer un nouvel utilisateur." + Environment.NewLine +
                    "Si le problème persiste veuillez contacter Orvalis.", "Licences"), System.Windows.Threading.DispatcherPriority.Render);
                StopBusy();
                ControlOpacity = 1;
                return;
            }

            // Non-"MethodesCo" software is checked first and the grouped entries ArgCo and KitsCo
            // are added to the same dictionary afterwards, so their keys must not clash with a
            // software name.
            var dicoLogicielsAutorisesPourUtilisateurResult = VerifLogicielsNotMethodesCoAutorisesPourUtilisateur();

            VerifLogicielsMethodesCoAutorisesPourUtilisateur(ref dicoLogicielsAutorisesPourUtilisateurResult);

            DicoLogicielsAutorisesPourUtilisateur = dicoLogicielsAutorisesPourUtilisateurResult;

            #region Génération du Popup pour la visu en lecture

            var popupList = new List<ListPopupVNextItem>();
            // A new empty User is passed with both modification and creation set, so the popup
            // opens as a blank creation form.
            var vm = new DetailUtilisateurViewModel(_dialogService, _dataService, _crmService, _notificationService, new User(), isInModification, isInCreation);
            popupList.Add(new ListPopupVNextItem
                          {
                              ContentToDisplayLabel = "Utilisateur",
                              ContentToDisplay = new Views.UserControls.ucDetailUtilisateur(),
                              DataContextForContent = vm
                          });
            NavigationService.Instance.ShowPopupVNext("Création d'un utilisateur", popupList, 1192, 868);

            #endregion

            StopBusy();
            // Runs right after the popup call, so the list shows users saved by that time.
            RefreshListUsers();
            sw.Stop();
            App.InsightHelper.TrackEvent(new EventTelemetry($"{nameof(GestionUtilisateurViewModel)}/AddUserCommand"), sw.Elapsed.TotalSeconds);
        }

        /// <summary>
        /// The button commands are read here, so this also creates the lazily built Modifier and
        /// Supprimer commands.
        /// </summary>
        private void SetToolBarUtilisateursListActions()
		{
			ListActionsToolBarUtilisateur = new List<ActionBaseType>
			                                {
				                                new EmbeddedActionButtonType
				                                {
					                                ButtonText = "Modifier utilisateur",
					                                ButtonIcon = FontWelvovoIconEnum.Edit50,
					                                ButtonCommand = ModifierCommand
				                                },
				                                new EmbeddedActionButtonType
				                                {
					                                ButtonText = "Supprimer utilsateur",
					                                ButtonIcon = FontWelvovoIconEnum.Trash50,
					                                ButtonCommand = SupprimerCommand
				                                }
			                                };
		}

        /// <summary>
        /// Builds a software-name-to-allowed map for every product whose name does not start with
        /// "MethodesCo". A product is allowed when its remaining count is above zero. Example:
        /// counts {A: 3, B: 0} with products A="X", B="Y", C="Z" give X true, Y false and Z false,
        /// as C has no count.
        /// </summary>
        private Dictionary<string, bool> VerifLogicielsNotMethodesCoAutorisesPourUtilisateur()
        {
            var dicoResult = new Dictionary<string, bool>();
            foreach (var produit in _dicoLogicielsWithIdRaldavia.Where(log => !log.Value.StartsWith("MethodesCo")))
            {
                if (DicoProductId_LicencesRestantes.Any(obj => obj.Key == produit.Key))
                {
                    var licenceId = DicoProductId_LicencesRestantes.FirstOrDefault(obj => obj.Key == produit.Key);
                    // A negative count matches neither branch, so that software gets no entry at
                    // all.
                    if (licenceId.Value == 0)
                    {
                        // Add throws ArgumentException if two products share the same software
                        // name, so names in the product dictionary must be unique.
                        dicoResult.Add(produit.Value, false);
                    }
                    else if (licenceId.Value > 0)
                    {
                        dicoResult.Add(produit.Value, true);
                    }
                }
                else
                {
                    dicoResult.Add(produit.Value, false);
                }
            }

            return dicoResult;
        }

        /// <summary>
        /// Adds two grouped entries to result, ArgCo over two fixed product keys and KitsCo over
        /// four. Each is true when at least one of its products has a remaining count above zero; a
        /// group with no count at all is false.
        /// </summary>
        private void VerifLogicielsMethodesCoAutorisesPourUtilisateur(ref Dictionary<string, bool> result)
        {
            var argumentairesCommerciaux = _dicoLogicielsWithIdRaldavia.Where(log =>
            log.Key == "3cf22c9c-c078-11e6-bf87-fa163e3d194a" || log.Key == "69f7d278-b7d1-11e6-90a9-fa163e3d194a");

            var kitsCommerciaux = _dicoLogicielsWithIdRaldavia.Where(log =>
                log.Key == "95de5688-b7d0-11e6-a62e-fa163e3d194a" ||
                log.Key == "ecc6622e-c077-11e6-875e-fa163e3d194a" || log.Key == "011ad14c-c078-11e6-8830-fa163e3d194a" ||
                log.Key == "da7324d6-c077-11e6-ad83-fa163e3d194a");

            // Both selections are deferred and are evaluated by the Any calls below against the
            // current licence dictionary.
            var valuesProduitsArgCo =
                DicoProductId_LicencesRestantes.Where(log => argumentairesCommerciaux.Any(log2 => log2.Key == log.Key));
            var valuesProduitsKitCo =
                DicoProductId_LicencesRestantes.Where(log => kitsCommerciaux.Any(log2 => log2.Key == log.Key));

            if (valuesProduitsArgCo != null
                && valuesProduitsArgCo.Any())
            {
                // Example: counts {first key: 0, second key: 2} make ArgCo true, since one
                // positive count is enough.
                if (valuesProduitsArgCo.Any(obj => obj.Value > 0))
                {
                    result.Add("ArgCo", true);
                }
                else
                {
                    result.Add("ArgCo", false);
                }
            }
            else
            {
                result.Add("ArgCo", false);
            }

            if (valuesProduitsKitCo != null
                && valuesProduitsKitCo.Any())
            {
                // Same rule as ArgCo: all four counts at zero, or none present, leave KitsCo
                // false.
                if (valuesProduitsKitCo.Any(obj => obj.Value > 0))
                {
                    result.Add("KitsCo", true);
                }
                else
                {
                    result.Add("KitsCo", false);
                }
            }
            else
            {
                result.Add("KitsCo", false);
            }
        }
        #endregion                                  

        #region GoBackToListUsers

        private RelayCommand _goBackToListUsers;

        /// <summary>
        ///     Gets the GoBackToListUsers.
        /// </summary>
        public RelayCommand GoBackToListUsers => _goBackToListUsers
                                                 ?? (_goBackToListUsers = new RelayCommand(() =>
                                                                                  {
                                                                                      // Rebuilds the list straight from the database with
                                                                                      // the same role filter as RefreshListUsers.
                                                                                      ListOfUsers = new ObservableCollection<User>(_dataService.GetUsers().Where(u => u.Role != User.ERole.Admin));
                                                                                  }));

        #endregion
        #endregion

        #region Constructuer 

        public GestionUtilisateurViewModel(IDataService dataService, IDialogService dialogService,
            ICrmService raldaviaService, INotificationService notificationService)
        {
            _crmService = raldaviaService;
            _dataService = dataService;
            _dialogService = dialogService;
            _notificationService = notificationService;
            // The product dictionary is read once here and used for every later permission check.
            _dicoLogicielsWithIdRaldavia = _crmService.GetProductDictionaryFromXml();
            // First throws when no parameters row exists, so the view model cannot be built
            // without one.
            _codeClientWelvovo = _dataService.GetParametres().First().CodeClientWelvovo;
        }
        #endregion

        #region Méthodes

        /// <summary>
        /// Méthode universelle à chaque changement de NavigationWindow.
        /// </summary>
        public override async void NavigateLoaded()
        {
            // async void override: the loading runs inside this try so the busy state is reset and
            // the exception logged before it is rethrown.
            try
            {
                App.InsightHelper.TrackPageView(new PageViewTelemetry("GestionUtilisateur"));
                ConnectedUser = NavigationService.Instance.GetUser();
                IsBusy = true;
                ControlOpacity = 0.7;
                TextBusyIndicator = "En cours de chargement...";
                await Task.Delay(500);

                // FirstOrDefault returns null when there is no parameters row, and the CRM calls
                // below would then throw and end in the catch block.
                var parametre = _dataService.GetParametres().FirstOrDefault();

                #region gère la visibilité du bouton Nouveau Utilisateur a suivant le role du user connecté

                // Every role except those not listed, for example COMMERCIAL, sees the button for
                // adding a user.
                if (ConnectedUser.Role == User.ERole.Admin || ConnectedUser.Role == User.ERole.User || ConnectedUser.Role == User.ERole.OEM)
                {
                    AddUserVisibility = Visibility.Visible;
                }
                else
                {
                    AddUserVisibility = Visibility.Collapsed;
                }

                #endregion

                // Contacts and licence counts are both scoped by the client code from the
                // parameters row.
                ContactsRaldavia = await _crmService.GetContactsFromCodeWelvovo(parametre.CodeClientWelvovo);
                DicoProductId_LicencesRestantes = await _crmService.GetLicencesRestantes(parametre.CodeClientWelvovo);

                Title = SettingsViewModel.ParametreTitle;

                // The search box is hidden for administrators and shown for every other role.
                NavigationService.Instance.TextBoxSearchVisibility =
                    ConnectedUser.Role == User.ERole.Admin ? Visibility.Collapsed : Visibility.Visible;
                NavigationService.Instance.ButtonRecupClientVisibility = Visibility.Collapsed;
                VisibilityMsgAdmin = ConnectedUser.Role == User.ERole.Admin ? Visibility.Visible : Visibility.Collapsed;
                VisibilityRetourListeUtilisateurs = ConnectedUser.Role == User.ERole.COMMERCIAL ? Visibility.Collapsed : Visibility.Visible;
                AddVisibility = ConnectedUser.Role == User.ERole.COMMERCIAL ? Visibility.Collapsed : Visibility.Visible;

                // Built before base.NavigateLoaded runs, so the toolbar commands exist when the
                // base class loads.
                SetToolBarUtilisateursListActions();

                base.NavigateLoaded();

                RefreshListUsers();
                VisibilityInRead = Visibility.Collapsed;
	            // Clears the busy flag directly, which unlike StopBusy leaves the main window
	            // opacity as it is.
	            IsBusy = false;
                ControlOpacity = 1;
                TextIsBusy = "En cours de chargement...";
            }
            catch (Exception exception)
            {
                LogHelper.MessageError(exception);
                IsBusy = false;
                ControlOpacity = 1;
                throw;
            }
        }

        /// <summary>
        /// Keeps only users whose role is not ADMINISTRATEUR and copies each one's Nom and Prenom
        /// into the title fields the list items display.
        /// </summary>
        public void RefreshListUsers()
        {
            ObservableCollection<User> listUser =
                new ObservableCollection<User>(_dataService.GetUsers().Where(u => u.Role != User.ERole.Admin));

            foreach (var user in listUser)
            {
                user.BigTitre = user.Nom;
                user.SousTitre1 = user.Prenom;
            }

            ListOfUsers = listUser;
        }

        #endregion    
        
        #region méthodes

        #region régionRaldavia

        /// <summary>
        /// Tries a direct lookup by IdRaldavia first, awaiting the task; when that gives
        /// nothing, it searches the client's contacts for one whose email1 or email2 equals the
        /// user's Mail. A match writes its id into the user's IdRaldavia. Any exception is logged
        /// and turns into a null result.
        /// </summary>
        private async Task<TelviVelRaldavia.Model.ContactRecord> GetContactIfExistInRaldavia(User selectedUser, string codeClient)
        {
            try
            {
                if (selectedUser.IdRaldavia != null)
                {
                    var result = await _crmService.GetContact(selectedUser.IdRaldavia);
                    if (result != null)
                    {
                        return result;
                    }
                }

                var contactRaldavia = 
                    (await _crmService.GetContactsFromCodeWelvovo(codeClient)).FirstOrDefault(obj => 
                        obj.email1 == selectedUser.Mail || obj.email2 == selectedUser.Mail);

                // A contact found by email but with an empty id is treated as not found.
                if (!string.IsNullOrEmpty(contactRaldavia?.id))
                {
                    selectedUser.IdRaldavia = contactRaldavia.id;
                    return contactRaldavia;
                }

                return null;
            }
            catch (Exception e)
            {
                LogHelper.MessageInfo("Exception levée lors de la vérification d'un utilisateur en base Raldavia");
                LogHelper.MessageError(e);
                return null;
            }
        }

        /// <summary>
        /// Maps the user onto a new CRM contact attached to the first account of the client code;
        /// First throws when that code has no account.
        /// </summary>
        private async Task<TelviVelRaldavia.Model.ContactRecord> TransformUserToCativeaContact(User selectedUser)
        {
            var account = (await _crmService.GetIdAccounts(_codeClientWelvovo)).First();

            return new TelviVelRaldavia.Model.ContactRecord
                   {
                       account_id = account.id, id = selectedUser.IdRaldavia, prenom_utilisateur_c = selectedUser.Prenom, nom_utilisateur_c = selectedUser.Nom,
                       email1 = selectedUser.Mail, email2 = string.Empty, title = {"utilisateur"}, salutation = GetUserRaldaviaCivilite(selectedUser.Civilite),
                       first_name = selectedUser.Prenom, last_name = selectedUser.Nom
                   };
        }

        /// <summary>
        /// Maps the civility text to the CRM salutation code; any other value, null included, falls
        /// back to "m", the same code as "Monsieur".
        /// </summary>
        private string GetUserRaldaviaCivilite(string civilite)
        {
            switch (civilite)
            {
                case "Monsieur":
                    return "m";
                case "Madame":
                    return "mme";
                case "Maître":
                    return "me";
                default:
                    return "m";
            }
        }
        #endregion

        /// <summary>
        /// Reloads the user by Id, switches to read mode, makes sure a CRM contact exists, then
        /// replaces the user's software list with the CRM products it recognises. Errors inside the
        /// CRM part are logged and rethrown to the caller.
        /// </summary>
        private async Task VerificationsUser(User user)
        {
            #region controle si utilisateur existe en BD ou pas.
            if (user != null)
            {
                // SelectedUser becomes the database copy rather than the list item, and is null if
                // the Id no longer exists.
                SelectedUser = _dataService.GetUsers().FirstOrDefault(obj => obj.Id == user.Id);
                IsInModification = false;
                IsInCreation = false;
                IsInRead = true;
                try
                {
                    // The lookup may set IdRaldavia from an email match; when no contact turns up
                    // at all, one is created so the product read below has an id to use.
                    if (await GetContactIfExistInRaldavia(SelectedUser, _codeClientWelvovo) == null)
                    {
                        await GererUserRaldaviaNull();
                    }

                    var products = await _crmService.GetProductsAsync(SelectedUser.IdRaldavia);

                    if (products != null)
                    {
                        // Only a non-null product answer clears and rebuilds the list; a null
                        // answer leaves the previous software entries as they are.
                        SelectedUser.Logiciel.Clear();
                        var productsRaldavia = _crmService.GetDictionaryELogiciel_ProductId();
                        foreach (var product in products)
                        {
                            // Products whose id is not in the software-to-product dictionary are
                            // skipped; for known ones, the dictionary's enum key gives
                            // CodeLogiciel and the product dictionary's key gives the name.
                            if (productsRaldavia.Any(obj => obj.Value == product.id))
                            {
                                SelectedUser.Logiciel.Add(new Logiciel
                                                          {
                                                              CodeLogiciel = (int)_crmService.GetDictionaryELogiciel_ProductId().First(obj => obj.Value == product.id).Key,
                                                              Nom = _crmService.ProductDictionary.First(obj => obj.Value == product.id).Key
                                                          });
                            }
                        }
                    }
                }
                catch (Exception error)
                {
                    LogHelper.MessageInfo("Pb dans la fonction  private VerificationsUser(User user)");
                    LogHelper.MessageError(error);
                    throw;
                }
            }
            #endregion
        }

        /// <summary>
        /// Sends SelectedUser to the CRM as a new contact; on success its new id is stored and the
        /// user is saved locally, so the next view uses a direct lookup.
        /// </summary>
        private async Task GererUserRaldaviaNull()
        {
            var userRaldaviaSaved = await _crmService.CreateContact(_codeClientWelvovo, await TransformUserToCativeaContact(SelectedUser));
            // A null answer from the CRM only shows a message asking the administrator to complete
            // and save the user again; nothing is saved.
            if (userRaldaviaSaved == null)
            {
                _dialogService.ShowMessageBox(this, "Une propriété est manquante à votre utilisateur, veuillez le modifier et de le réenregistrer",
                    "Utilisateur incomplet");                
            }
            else
            {
                SelectedUser.IdRaldavia = userRaldaviaSaved.id;
                _dataService.SauvegarderUser(SelectedUser, false);
            }
        }

        /// <summary>
        /// Common exit for the busy sequences: clears the busy overlay and restores the main window
        /// opacity set at their start.
        /// </summary>
        private void StopBusy()
        {
            IsBusy = false;
            ViewModelLocator.MainWindowVM.ResetWindowOpacity();
        }

        /// <summary>
        /// Replaces the whole dictionary, which may come back null or empty; ExecuteAddUserCommand
        /// checks for both.
        /// </summary>
        private async Task RefreshDicoProductId_LicencesRestantes()
        {
            DicoProductId_LicencesRestantes = await _crmService.GetLicencesRestantes(_codeClientWelvovo);
        }

        #endregion
    }
}
