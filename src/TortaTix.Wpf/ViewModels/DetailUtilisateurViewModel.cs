/*
 * Creates or edits one application user and keeps that user's contact and product links in the CRM
 * behind _crmService in step with the local store behind _dataService. The constructor loads the
 * client code, the CRM product dictionary and the remaining licence counts. NavigateLoaded then
 * runs Init, which builds the per-product authorisation map, sets the IsEnabled flags from it,
 * loads the stored user, re-ticks boxes from its CRM products and takes a snapshot for cancel.
 * Saving goes through SaveUserCommand, which validates and then calls ExecuteSaveUserCommand: it
 * relinks the contact's products from the ticked boxes, updates the contact fields and only then
 * saves locally. Each IsChecked setter stores its value ANDed with its IsEnabled flag, so the
 * enable flags must be computed before any box is ticked.
 */
using TortaTix.Wpf.Converters;
using TortaTix.Wpf.Helpers;
using TortaTix.Wpf.Services.Interfaces;
using TortaTix.Wpf.Navigation;
using Welvovo.Model.Entity;
using GalaSoft.MvvmLight.Command;
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Linq;
using System.Threading.Tasks;
using MvvmDialogs;
using System.Windows;
using System.Windows.Input;
using TelviVelRaldavia;
using System.Collections.ObjectModel;
using Welvovo.Controls.VNext.ControlesUtilisateur.Models;
using System.Globalization;
using TelviVelRaldavia.Model;
using Microsoft.ApplicationInsights.DataContracts;

namespace TortaTix.Wpf.ViewModels
{
    /// <summary>
    /// Cette vue permet de gérer l'utilisateur, soit de le créer
    /// soit de le modifier
    /// </summary>
    /// <seealso cref="TortaTix.Wpf.ViewModels.NavigationFrameViewModel{Welvovo.Model.Entity.User}" />
    public class DetailUtilisateurViewModel : NavigationFrameViewModel<User>
    {
        #region fields

        /// <summary>
        /// Shows the modal message boxes for validation failures and for a CRM contact that could
        /// not be created; this view model is passed as owner.
        /// </summary>
        private readonly IDialogService _dialogService;

        /// <summary>
        /// Created once and called directly from GetEnabledValueConverted, which turns
        /// DicoLogicielsAutorisesPourUtilisateur plus a product key into the bool that each
        /// IsEnabled setter stores.
        /// </summary>
        private readonly LogicielsAutorisesPourUtilisateurConverter _logicielsAutorisesPourUtilisateurConverter = new LogicielsAutorisesPourUtilisateurConverter();

        /// <summary>
        /// Local store, used for Parametres, the user list, loading one user and saving users.
        /// </summary>
        private readonly IDataService _dataService;

        private readonly INotificationService _notificationService;

        /// <summary>
        /// CRM gateway for contacts, product links, the product dictionaries and licence counts;
        /// most calls here are keyed by _codeClientWelvovo.
        /// </summary>
        private readonly ICrmService _crmService;

        /// <summary>
        /// Read once in the constructor from the first Parametres row. It is the account key for
        /// every contact lookup, contact creation and licence count, and it may not be used as a
        /// login.
        /// </summary>
        private readonly string _codeClientWelvovo;

        // empêcher l'utilisateur de mettre le code client comme login
        private readonly string _adminWelvovo = "welvovo";

        /// <summary>
        /// CRM product dictionary. Keys are product ids matched against
        /// DicoProductId_LicencesRestantes; values are the labels that become keys of the
        /// authorisation map. Entries whose label starts with 'MethodesCo' are left out of the
        /// per-product pass and handled by the grouped pass.
        /// </summary>
        private readonly Dictionary<string, string> _dicoLogicielsWithIdRaldavia;

        /// <summary>
        /// Fixed label-to-number table filled by CreateDicoLogicielWithIdBombarde during
        /// construction.
        /// </summary>
        private readonly Dictionary<string, int> _dicoLogicielWithIdBombarde;

        /// <summary>
        /// Remaining licence count per CRM product id for this client code. It is filled in the
        /// constructor and refreshed in Init and on save. Init reads it to build the authorisation
        /// map, so a stale table gives stale enable flags.
        /// </summary>
        private Dictionary<string, int> DicoProductId_LicencesRestantes;

        /// <summary>
        /// Représente la civilité d'un utilisateur
        /// </summary>
        private string _selectedCivilite = string.Empty;

        /// <summary>
        /// Représente le mot de passe de la personne
        /// </summary>
        private string _passwordUser = string.Empty;

        /// <summary>
        /// Visibilité dans le mode modification
        /// </summary>
        private Visibility _visibilityInModification = Visibility.Collapsed;

        /// <summary>
        /// le texte qui apparait sur le busy indicator quand il y a un traitement
        /// </summary>
        private string _textBusyIndicator = string.Empty;

        #endregion fields

        #region constructors

        /// <summary>
        /// Initializes a new instance of the <see cref="DetailUtilisateurViewModel"/> class.
        /// </summary>
        /// <param name="dialogService">The dialog service.</param>
        /// <param name="dataService">The data service.</param>
        public DetailUtilisateurViewModel(IDialogService dialogService, IDataService dataService,
            ICrmService crmService, INotificationService notificationService, User user = null,
            bool isInModification = false, bool isInCreation = false)
        {
            // Services are assigned first because every later step in the constructor calls
            // _dataService or _crmService.
            _notificationService = notificationService;
            _dialogService = dialogService;
            _dataService = dataService;
            _crmService = crmService;
            // Get the codeClient from the database
            var parametres = _dataService.GetParametres().FirstOrDefault();
            // parametres comes from FirstOrDefault, so an empty Parametres table throws a
            // NullReferenceException here before anything else is loaded.
            _codeClientWelvovo = parametres.CodeClientWelvovo;
            // Loaded before any licence check because both VerifLogiciels methods iterate this
            // dictionary.
            _dicoLogicielsWithIdRaldavia = _crmService.GetProductDictionaryFromXml();
            _dicoLogicielWithIdBombarde = CreateDicoLogicielWithIdBombarde();

            // The IsInModification setter also flips the two visibility backing fields, so this
            // flag decides whether the view opens in edit or read layout.
            IsInModification = isInModification;
            IsInCreation = isInCreation;
            // Starts fully opaque; the save path dims to 0.7 and restores 1.
            ControlOpacity = 1;
            // Must be set before Init runs, because Init and the SelectedCivilite, PasswordUser
            // and role setters all write through to SelectedUser.
            SelectedUser = user;
            // Blocks on Result so that the licence table is filled before the constructor returns.
            // Init then reloads it asynchronously anyway.
            DicoProductId_LicencesRestantes = _crmService.GetLicencesRestantes(_codeClientWelvovo).Result;
        }

        #endregion constructors

        #region methods

        /// <summary>
        /// Navigation calls this. Because it is async void, the caller does not wait for Init, and
        /// an exception from Init is not returned to it.
        /// </summary>
        public override async void NavigateLoaded()
        {
            App.InsightHelper.TrackPageView(new PageViewTelemetry("Liste de clients"));
            // The base load runs before Init, so anything the base sets up is ready before the
            // checkbox and user state is built.
            base.NavigateLoaded();
            await Init();
        }

        /// <summary>
        /// The order is required. Licences are refreshed, the authorisation map is built, the
        /// IsEnabled flags are computed from it, and only then does VerificationsUser tick boxes,
        /// since a tick stored while its product is disabled becomes false.
        /// </summary>
        private async Task Init()
        {
            // Uses fresh counts so that a licence consumed by another user since construction is
            // reflected in the enable flags.
            await RefreshDicoProductId_LicencesRestantes();
            // This pass covers ordinary products. The next pass adds the 'ArgCo' and 'KitsCo'
            // keys, each of which summarises several product ids.
            Dictionary<string, bool> result = VerifLogicielsNotMethodesCoAutorisesPourUtilisateur();
            // The map is passed by reference so the grouped entries are added to the same
            // dictionary.
            VerifLogicielsMethodesCoAutorisesPourUtilisateur(ref result);
            DicoLogicielsAutorisesPourUtilisateur = result;
            // The select-all box is enabled when at least one product may be ticked. For example
            // {A:false, ArgCo:true} enables it, while an empty map or all-false entries disable
            // it.
            IsChekedAllEnabled = DicoLogicielsAutorisesPourUtilisateur.Values.Any(val => val == true);
            // Must follow the assignment of DicoLogicielsAutorisesPourUtilisateur, because every
            // IsEnabled setter reads it through the converter.
            SetEnabledLogiciel();
            // May swap SelectedUser for the stored instance and then rebuild its Logiciel list and
            // ticks from the CRM. A failure there is logged and rethrown, so the rest of Init is
            // skipped.
            await VerificationsUser(SelectedUser);
            // Unfiltered list, including every role. IsMailExist scans it during creation.
            ListOfUsers = _dataService.GetUsers();
            ListCivilite = new List<string> { "Madame", "Monsieur" };

            // A new user without a civility gets the first entry, 'Madame', so that the match
            // below finds something.
            if (IsInCreation && string.IsNullOrEmpty(SelectedUser.Civilite))
            {
                SelectedUser.Civilite = ListCivilite.FirstOrDefault();
            }
            // Uses substring matching: the stored civility must be contained in a list entry. A
            // null Civilite makes Contains throw. When nothing matches, null is assigned and the
            // setter writes null back into SelectedUser.Civilite.
            SelectedCivilite = ListCivilite.FirstOrDefault(x => x.Contains(SelectedUser.Civilite));

            // save user's information before modify it
            SelectedUserBeforeModification = new User
            {
                Id = SelectedUser.Id,
                Login = SelectedUser.Login,
                Mdp = SelectedUser.Mdp,
                Nom = SelectedUser.Nom,
                Prenom = SelectedUser.Prenom,
                Mail = SelectedUser.Mail,
                Role = SelectedUser.Role,
                Civilite = SelectedUser.Civilite
            };
            // Built after VerificationsUser, so the items reflect the Logiciel list just rebuilt
            // from the CRM products rather than the one the user was opened with.
            ListItemsCheckBox = ListConversionHelper.LogicielListToCheckBoxItemList(SelectedUser.Logiciel.ToList());
            // Any role other than User.ERole.User counts as admin. Setting true runs the
            // IsCheckedAdmin setter, which writes User.ERole.Admin into SelectedUser.Role, so any
            // other non-Wordpress role is rewritten as Admin at this point.
            IsCheckedAdmin = SelectedUser.Role != User.ERole.User;
            // Kept opposite to the admin flag. When this becomes true, its setter writes
            // User.ERole.User into the role.
            IsCheckedUser = !IsCheckedAdmin;
            // The setter writes back into SelectedUser.Mdp. SaveUser later compares that value
            // with the snapshot to choose the last save argument.
            PasswordUser = SelectedUser.Mdp;

            // Read-only mode depends on the logged-in session user, not on the user being edited.
            var user = NavigationService.Instance.GetUser();
            // A session whose role is Wordpress gets false here. A true value also switches
            // VisibilityInRead on through the IsNotInRead setter.
            IsNotInRead = user.Role != User.ERole.User;
        }

        /// <summary>
        /// Each assignment of true only gets past the setter's equality test. The stored flag is
        /// then recomputed by GetEnabledValueConverted, so a product with no licence and no current
        /// assignment ends up false. A flag that is already true is left as it is, because the
        /// setter returns early.
        /// </summary>
        private void SetEnabledLogiciel()
        {
            IsEnabledZoomCarriere = true;
            // IsEnabledSSD and IsEnabledStatutRem below both read the 'StatutRem' entry.
            IsEnabledSSD = true;
            IsEnabledSRet = true;
            IsEnabledSRem = true;
            IsEnabledKitsCo = true;
            IsEnabledKitReunion = true;
            IsEnabledGPS = true;
            IsEnabledBD = true;
            IsEnabledArguCo = true;
            IsEnabledAP = true;
            IsEnabledStatutRem = true;
        }

        /// <summary>
        /// Maps a product label to an integer. These numbers are separate from the CodeLogiciel
        /// values in CheckLogiciel and AddLogicielIfChecked; for example 'GPS' maps to 10 here,
        /// while the GPS tick uses code 9.
        /// </summary>
        private Dictionary<string, int> CreateDicoLogicielWithIdBombarde()
        {
            return new Dictionary<string, int>()
            {
               {"Strategie Retraite", 2 },
               {"Statut social du dirigeant" ,1 },
               {"Audit prévoyance" , 8 },
               {"Stratégie de rémunération", 3 },
               {"Bonus du dirigeant", 7 },
               {"Statut social du conjoint" ,4 },
               {"Epargne retraite entreprise" ,5 },
               {"GPS",  10},
               {"Kits de commercialisation",  11},
               {"Kits de réunion client" ,12 },
               {"Argumentaires commerciaux" , 13},
               {"Statut Rem", 14}
            };
        }

        /// <summary>
        /// Vérification de l'existence de l'utilisateur
        /// Si l'utilisateur n'existe pas alors on le rajoute dans la BD
        /// </summary>
        /// <param name="user">l'utilisateur sur lequel on fait la vérification</param>
        private async Task VerificationsUser(User user)
        {
            // A null user leaves SelectedUser untouched and does no CRM work.
            if (user != null)
            {
                // on va chercher dans la base de données
                SelectedUser = _dataService.GetUsers().FirstOrDefault(obj => obj.Id == user.Id);
                // No stored row with that Id, which is the case for a user being created: the
                // passed-in object is kept and the CRM sync is skipped.
                if (SelectedUser == null)
                {
                    SelectedUser = user;
                }
                else
                {// gestion des produits
                    // For a stored user, a CRM contact is found or created first so that
                    // IdRaldavia is set. Then that contact's products are read and turned into the
                    // local Logiciel list and the ticks.
                    try
                    {
                        // regarder s il existe dans raldavia si SelectedUser.idRaldavia est null

                        await GetUserRaldavia();

                        // Reads products by the IdRaldavia that GetUserRaldavia may just have
                        // filled, either from the stored id, from a mail match or from a newly
                        // created contact.
                        ProductRecords[] products = await _crmService.GetProductsAsync(SelectedUser.IdRaldavia);

                        // Rebuilds SelectedUser.Logiciel and the IsChecked flags from the CRM
                        // product list.
                        AffectLogiciel(products);
                    }
                    catch (Exception ex)
                    {
                        // Logs and rethrows, so Init stops before the user list, the civility and
                        // the snapshot are set.
                        LogHelper.MessageInfo("Pb dans la fonction  private VerificationsUser(User user)");
                        LogHelper.MessageError(ex);
                        throw;
                    }
                }
            }
        }

        /// <summary>
        /// With a product array, the local Logiciel list is replaced. Each CRM product id found in
        /// the ELogiciel-to-id map becomes a Logiciel whose code is that enum value and whose Nom
        /// is the matching ProductDictionary label, and unknown ids are skipped. A null array keeps
        /// the current list. In both cases the list is then replayed into the checkboxes.
        /// </summary>
        private void AffectLogiciel(ProductRecords[] products)
        {
            if (products != null)
            {
                // Cleared before refilling, so a product removed in the CRM also disappears
                // locally.
                SelectedUser.Logiciel.Clear();
                // Maps each ELogiciel value to its CRM product id; the product ids returned by the
                // CRM are looked up by value.
                var LogicielsWithProductId = _crmService.GetDictionaryELogiciel_ProductId();
                foreach (ProductRecords product in products)
                {
                    // The Any guard keeps the following First calls from throwing on unknown ids.
                    // ProductDictionary must also hold the same id, or the Nom lookup throws.
                    if (LogicielsWithProductId.Any(obj => obj.Value == product.id))
                        SelectedUser.Logiciel.Add(new Logiciel
                        {
                            CodeLogiciel = (int)_crmService.GetDictionaryELogiciel_ProductId()
                            .First(obj => obj.Value == product.id).Key,
                            Nom = _crmService.ProductDictionary
                            .First(obj => obj.Value == product.id).Key
                        });
                }
                // Clears every tick whose product is authorised before re-ticking, so only
                // products still present in the CRM end up checked.
                UnChekAllLogiciels();
            }
            // Also runs when products is null, and then re-ticks from the list the user already
            // had.
            if (SelectedUser.Logiciel != null)
            {
                SelectedUser.Logiciel.ToList().ForEach(logiciel =>
                {
                    // Each code ticks its box. A box whose IsEnabled flag is false stays unticked,
                    // because the IsChecked setters AND the value with that flag.
                    CheckLogiciel(logiciel);
                });
            }
        }

        /// <summary>
        /// se fait quand on est dans la création d'utilisateur
        /// 
        /// à noter qu'il est fort probable que l'utilisateur existe déjà dans raldavia
        /// mais à ce stade il faut le récupérer, et ce pour des raisons techniques (requete SOAP)
        /// </summary>
        /// <returns></returns>
        private async Task GetUserRaldavia()
        {
            // Awaits the lookup. The lookup also writes IdRaldavia on
            // SelectedUser when it finds the contact by mail.
            ContactRecord contactRecord = await GetContactIfExistInRaldavia(SelectedUser, _codeClientWelvovo);

            // A new CRM contact is created only when neither the stored id nor a mail match found
            // one.
            if (contactRecord == null)
            {
                // TransformUserToCativeaContact runs first to fetch the account id for the client
                // code and to build the contact body.
                contactRecord =
                await _crmService.CreateContact(_codeClientWelvovo, await TransformUserToCativeaContact(SelectedUser));
                // A null result is reported to the user as an incomplete record. IdRaldavia stays
                // unset and nothing is saved locally.
                if (contactRecord == null)
                {
                    var result = _dialogService.ShowMessageBox(this,
                                                   "Une propriété est manquante à votre utilisateur, veuillez le modifier et de le réenregistrer",
                                                    "Utilisateur incomplet",
                                                    MessageBoxButton.OK,
                                                    MessageBoxImage.None);
                }
                else
                {
                    // The new contact id is kept on the user and written through _dataService at
                    // once, before any edit in this dialog is saved.
                    SelectedUser.IdRaldavia = contactRecord.id;

                    _dataService.SauvegarderUser(SelectedUser, false, false);
                }
            }
        }

        private void UnChekAllLogiciels()
        {
            // Delegates to CheckedAll, which only touches products whose authorisation entry is
            // true.
            CheckedAll(false);
        }

        /// <summary>
        /// Maps stored CodeLogiciel values to checkboxes, and several codes share one box: 3, 4 and
        /// 26 tick IsCheckedSRem, 13 to 16 tick IsCheckedKitCo, and 19 and 20 tick IsCheckedArguCo.
        /// Unlisted codes tick nothing. It only ever sets true, so callers clear the boxes first.
        /// </summary>
        private void CheckLogiciel(Logiciel logiciel)
        {
            if (logiciel.CodeLogiciel == 1)
                IsCheckedSRet = true;
            if (logiciel.CodeLogiciel == 8)
                IsCheckedAP = true;
            // AddLogicielIfChecked writes these same three codes for one IsCheckedSRem tick, so a
            // save followed by a reload lands on the same box.
            if (logiciel.CodeLogiciel == 3 || logiciel.CodeLogiciel == 4 || logiciel.CodeLogiciel == 26)
                IsCheckedSRem = true;
            if (logiciel.CodeLogiciel == 6)
                IsCheckedBD = true;
            if (logiciel.CodeLogiciel == 9)
                IsCheckedGps = true;
            if (logiciel.CodeLogiciel == 16 || logiciel.CodeLogiciel == 15
                || logiciel.CodeLogiciel == 14 || logiciel.CodeLogiciel == 13)
                IsCheckedKitCo = true;
            if (logiciel.CodeLogiciel == 17)
                IsCheckedKitReunion = true;
            if (logiciel.CodeLogiciel == 19 || logiciel.CodeLogiciel == 20)
                IsCheckedArguCo = true;
            // Code 11 reaches IsCheckedAnnuairePrevissima, whose setter has no IsEnabled gate, so
            // this tick always sticks.
            if (logiciel.CodeLogiciel == 11)
                IsCheckedAnnuairePrevissima = true;
            if (logiciel.CodeLogiciel == 21)
                IsCheckedZoomCarriere = true;
        }

        /// <summary>
        /// For each product not labelled 'MethodesCo…', a licence count above 0 gives true, exactly
        /// 0 gives false, and an id absent from the licence table gives false. A negative count
        /// adds no entry. For example, {id1:'GPS'} with licences {id1:2} yields {'GPS':true}, and
        /// with {id1:0} it yields {'GPS':false}. Two products sharing a label make Add throw.
        /// </summary>
        private Dictionary<string, bool> VerifLogicielsNotMethodesCoAutorisesPourUtilisateur()
        {
            Dictionary<string,  bool> result = new Dictionary<string, bool>();

            // Products whose label starts with 'MethodesCo' are left to
            // VerifLogicielsMethodesCoAutorisesPourUtilisateur, which groups them.
            var dicoWithoutMethodes = _dicoLogicielsWithIdRaldavia.Where(log => !log.Value.StartsWith("MethodesCo"));
            if (dicoWithoutMethodes != null)
            {
                foreach (var produit in dicoWithoutMethodes)
                {
                    // A dictionary holds at most one entry per key, so the pair found next is the
                    // only count for this product id.
                    if (DicoProductId_LicencesRestantes.Any(obj => obj.Key == produit.Key))
                    {
                        var productInDico = DicoProductId_LicencesRestantes.FirstOrDefault(obj => obj.Key == produit.Key);
                        if (productInDico.Value == 0)
                        {
                            result.Add(produit.Value, false); // false = le logiciel n'est pas autorisé pour l'utilisateur
                            
                        }
                        else if (productInDico.Value > 0) 
                        {
                            result.Add(produit.Value, true); //true = le logiciel est autorisé pour l'utilisateur
                        }
                        
                    }
                    else
                    {
                        result.Add(produit.Value, false);
                    }

                }
               
            }
            return result;
        }

        /// <summary>
        /// Adds two grouped keys to the map. 'ArgCo' is true when any id of the first fixed set has
        /// a licence count above 0, and 'KitsCo' does the same for the second set. For example,
        /// counts {first-set id: 0, other first-set id: 1} give ArgCo true. A set with no ids in
        /// the licence table gives false. The keys must not already be in result, or Add throws.
        /// </summary>
        private void VerifLogicielsMethodesCoAutorisesPourUtilisateur(ref Dictionary<string, bool> result)
        {
            // An id counts only if it appears both in the CRM product dictionary and in the
            // licence table.
            var argumentairesCommerciaux = _dicoLogicielsWithIdRaldavia
                .Where(log => log.Key == "3cf22c9c-c078-11e6-bf87-fa163e3d194a" ||
                              log.Key == "69f7d278-b7d1-11e6-90a9-fa163e3d194a");
            var kitsCommerciaux = _dicoLogicielsWithIdRaldavia
                .Where(log => log.Key == "95de5688-b7d0-11e6-a62e-fa163e3d194a" ||
                              log.Key == "ecc6622e-c077-11e6-875e-fa163e3d194a" ||
                              log.Key == "011ad14c-c078-11e6-8830-fa163e3d194a" ||
                              log.Key == "da7324d6-c077-11e6-ad83-fa163e3d194a");


            // Licence entries for the two-id set; this set feeds the 'ArgCo' key below.
            var kitsComLicence = DicoProductId_LicencesRestantes.Where(log => argumentairesCommerciaux.Any(log2 => log2.Key == log.Key));

            // Licence entries for the four-id set; this set feeds the 'KitsCo' key below.
            var methodeComLicence = DicoProductId_LicencesRestantes.Where(log => kitsCommerciaux.Any(log2 => log2.Key == log.Key));

            // An empty selection, meaning no matching id holds a licence row, falls to the else
            // branch and gives false.
            if (kitsComLicence != null && kitsComLicence.Any())
            {
                if (kitsComLicence.Any(obj => obj.Value > 0))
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

            // Same rule as above, applied to the four-id set: any positive count makes it true.
            if (methodeComLicence != null && methodeComLicence.Any())
            {
                if (methodeComLicence.Any(obj => obj.Value > 0))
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

        /// <summary>
        /// Required fields are Mail, Nom, Login, Mdp and Civilite; Prenom may be empty. Null and
        /// empty string both fail. A null SelectedUser returns false instead of throwing.
        /// </summary>
        private bool AllFieldsAreFill()
        {
            if (SelectedUser == null ||
            string.IsNullOrEmpty(SelectedUser.Mail) ||
            string.IsNullOrEmpty(SelectedUser.Nom) ||
            string.IsNullOrEmpty(SelectedUser.Login) ||
            string.IsNullOrEmpty(SelectedUser.Mdp) ||
            string.IsNullOrEmpty(SelectedUser.Civilite))
            {
                return false;
            }
            return true;
        }

        /// <summary>
        /// Je rafraichit la liste des utilisateurs dans le representent
        /// représentation pour symboliser que je ne veux pas avoir les admins
        /// </summary>
        public void RefreshListUsers()
        {
            // Drops users whose Role is the enum's default value and copies last name and first
            // name into BigTitre and SousTitre1 for the list rows.
            var listOfUsers =
                    new ObservableCollection<User>(_dataService.GetUsers().Where(u => u.Role != default(User.ERole)));

            foreach (var user in listOfUsers)
            {
                user.BigTitre = user.Nom;
                user.SousTitre1 = user.Prenom;
            }
            // Replacing the whole collection raises a single ListOfUsers change rather than one
            // per item.
            this.ListOfUsers = listOfUsers;
        }

        /// <summary>
        /// Runs the field validation again, which may show a message box, and saves nothing if it
        /// fails. The third argument is true when there is no snapshot or the password differs from
        /// the snapshot's Mdp. For example, editing only the mail keeps Mdp equal, so the call is
        /// SauvegarderUser(user, true, false).
        /// </summary>
        private void SaveUser(User user)
        {
            if (IsVerificationFieldsOk())
            {
                if (SelectedUserBeforeModification == null ||
                    SelectedUserBeforeModification.Mdp != SelectedUser.Mdp)
                {
                    _dataService.SauvegarderUser(user, true, true);
                }
                else
                {
                    _dataService.SauvegarderUser(user, true, false);
                }
            }
        }

        /// <summary>
        /// Saves the user command.
        /// </summary>
        internal async Task<bool> ExecuteSaveUserCommand()
        {
            // The order is CRM contact and product links first, then the contact fields, then the
            // local save, then a reload. Any exception is logged, only ControlOpacity is restored,
            // and false is returned; the command that calls this clears IsBusy afterwards.
            try
            { // code de l'indicator
                IsBusy = true;
                TextBusyIndicator = "Sauvegarde de l'utilisateur...";
                ControlOpacity = 0.7;

                // Times the whole save for the telemetry event sent at the end.
                Stopwatch stopwatch = Stopwatch.StartNew();

                // Passed to FillContactToSaveInRaldavia, which stops and restarts it around its
                // steps.
                Stopwatch watch = Stopwatch.StartNew();
                // Returns the existing or newly created contact with its product links already
                // rebuilt from the ticks. Its id is copied so that the local save stores the link.
                ContactToSaveInRaldavia = await VerifOrCreateContactAndAddLogiciel();
                SelectedUser.IdRaldavia = ContactToSaveInRaldavia.id;

                // Pushes name, civility, mail and the 'utilisateur' tag to the CRM. It may replace
                // IdRaldavia when the contact turns out to be missing.
                await FillContactToSaveInRaldavia(ContactToSaveInRaldavia, watch);
                watch.Restart();
                // Runs after the CRM changes, so when the local validation fails the CRM side has
                // already been updated.
                SaveUser(SelectedUser);
                // Reloads from the store so that the session user and later steps see the
                // persisted values.
                SelectedUser = _dataService.GetUser(SelectedUser);
                

                // When the edited user has the same Id as the session user, the session's user
                // object is replaced by the reloaded one.
                if (NavigationService.Instance.GetUser().Id == SelectedUser.Id)
                {
                    NavigationService.Instance.SetUser(SelectedUser);
                }
                watch.Stop();

                _notificationService.Show(string.Empty, "L'enregistrement de l'utilisateur a été effectué.", @"/TortaTix;component/images/information.png");

                // code de l'indicator
                var listOfUsers = new ObservableCollection<User>(_dataService.GetUsers().Where(u => u.Role != default(User.ERole)));
                // The bound collection is cleared and refilled in place, with the same Role filter
                // as RefreshListUsers, so views keep the same instance.
                ListOfUsers.Clear();

                foreach (var u in listOfUsers)
                {
                    u.BigTitre = u.Nom;
                    u.SousTitre1 = u.Prenom;
                    ListOfUsers.Add(u);
                }
                // Leaving edit mode switches the visibility fields back to the read layout.
                IsInModification = false;
                IsBusy = false;
                ControlOpacity = 1;

                stopwatch.Stop();
                // Sends the elapsed seconds of the whole save with the event.
                App.InsightHelper.TrackEvent(new EventTelemetry("GestionUtilisateurViewModel/SaveUserCommand"), stopwatch.Elapsed.TotalSeconds);

                return true;
            }
            catch (Exception ex)
            {
                LogHelper.MessageError(ex);
                ControlOpacity = 1;
                return false;
            }
        }

        /// <summary>
        /// Récupérer la fiche is elle existe d'un utilisateur dans raldavia
        /// </summary>
        /// <param name="selectedUser">The selected user.</param>
        /// <param name="codeClient">The client code.</param>
        /// <returns></returns>
        private async Task<ContactRecord> GetContactIfExistInRaldavia(User selectedUser, string codeClient)
        {
            // Tries two lookups in order: the stored IdRaldavia among the client's CRM contacts,
            // then a mail match against the contact list cached in GestionUtilisateurVM. Any
            // exception is logged and turned into null, so callers treat a failed lookup as not
            // found and may create a new contact.
            try
            {
                // A null argument falls back to SelectedUser.
                if (selectedUser == null && SelectedUser != null)
                {
                    selectedUser = SelectedUser;
                }

                // déjà enregistré en base (idCativea existant)
                if (selectedUser?.IdRaldavia != null)
                {
                    Parametres parametres = _dataService.GetParametres().FirstOrDefault();
                    // A null codeClient falls back to the first Parametres row. The match compares
                    // against SelectedUser.IdRaldavia.
                    ContactRecord contact = (await _crmService.GetContactsFromCodeWelvovo(codeClient ?? parametres.CodeClientWelvovo))
                                .FirstOrDefault(c => c.id == SelectedUser.IdRaldavia);
                    // An id that no longer matches any contact falls through to the mail lookup.
                    if (contact != null)
                    {
                        return contact;
                    }
                }

                // ou déjà dans raldavia (rajouté manuellement)

                ContactRecord result = ViewModelLocator.GestionUtilisateurVM.ContactsRaldavia
                           .FirstOrDefault(obj => obj.email1 == selectedUser.Mail || obj.email2 == selectedUser.Mail);
                // A match on either email1 or email2 counts. The found id is written into the
                // user, so the next call succeeds through the id branch. A contact without an id
                // is treated as not found.
                if (!string.IsNullOrEmpty(result?.id))
                {
                    selectedUser.IdRaldavia = result.id;
                    return result;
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
        /// Finds the client's CRM contact by email1, or creates one, and then replaces its product
        /// links: every existing link is removed, and one link per ticked product is added while
        /// SelectedUser.Logiciel is rebuilt alongside. Exceptions are logged and rethrown to
        /// ExecuteSaveUserCommand.
        /// </summary>
        private async Task<ContactRecord> VerifOrCreateContactAndAddLogiciel()
        {
            try
            {
                // Takes the client code from the first Parametres row; an empty table throws, and
                // the throw ends in the catch below.
                var parametres = _dataService.GetParametres().FirstOrDefault();

                ContactRecord[] contacts = await _crmService.GetContactsFromCodeWelvovo(parametres.CodeClientWelvovo);
                // Only email1 is compared here, whereas GetContactIfExistInRaldavia also accepts
                // email2.
                ContactRecord contact = contacts.FirstOrDefault(c => c.email1 == SelectedUser.Mail);
                if (contact == null)
                {
                    // Builds the contact body from the user, including the account id for the
                    // client code.
                    contact = await TransformUserToCativeaContact(SelectedUser);
                    // Blocks on Result. A null result makes the id read below throw, which ends in
                    // the catch.
                    contact = _crmService.CreateContact(_codeClientWelvovo, contact).Result;
                    SelectedUser.IdRaldavia = contact.id;
                }

                // la création du contact rajoute probablement un product, donc on nettoie systématiquement
                SelectedUser.Logiciel.Clear();
                // Licence counts are reloaded just before relinking products.
                await RefreshDicoProductId_LicencesRestantes();
                // Existing links are read by contact id and removed one call at a time, so a
                // contact with n products costs n removal calls.
                ProductRecords[] userProducts = await _crmService.GetProductsAsync(contact.id);
                if (userProducts != null && userProducts.Any())
                {
                    foreach (ProductRecords product in userProducts)
                    {
                        await _crmService.RemoveLinkProduct(contact.id, product.id);
                    }
                }

                // on rajoute les logiciels
                List<string> allProductsIdsList = new List<string>();
                // Fills the id list and the local Logiciel list together from the IsChecked flags.
                AddLogicielIfChecked(allProductsIdsList);


                // One call links every ticked product; when nothing is ticked, an empty list is
                // passed.
                await _crmService.LinkContactToProduct(contact, allProductsIdsList);

                return contact;
            }
            catch (Exception e)
            {
                LogHelper.MessageError(e);
                throw;
            }
        }

        /// <summary>
        /// Rajoute le logiciel s'il est coché
        /// </summary>
        private void AddLogicielIfChecked(List<string> allProductsIdsList)
        {
            // Each ticked box adds the CRM product id found by exact label in ProductDictionary
            // and a local Logiciel with the matching code. A label missing from ProductDictionary
            // makes First throw.
            if (IsCheckedSRet)
            {
                allProductsIdsList.Add(_crmService.ProductDictionary
            .First(obj => obj.Key == "Stratégie retraite").Value);
                // IdUtilisateur comes from SelectedUser.Id, and FillContactToSaveInRaldavia stamps
                // it again on every entry.
                SelectedUser.Logiciel.Add(new Logiciel
                {
                    CodeLogiciel = 1,
                    IdUtilisateur = SelectedUser.Id
                });
            }

            // Code 8 is what CheckLogiciel reads back to tick IsCheckedAP.
            if (IsCheckedAP == true)
            {
                allProductsIdsList.Add(_crmService.ProductDictionary
            .First(obj => obj.Key == "Audit prévoyance").Value);
                SelectedUser.Logiciel.Add(new Logiciel
                {
                    CodeLogiciel = 8,
                    IdUtilisateur = SelectedUser.Id
                });
            }
            // Code 6 maps back to IsCheckedBD in CheckLogiciel.
            if (IsCheckedBD)
            {
                allProductsIdsList.Add(_crmService.ProductDictionary
            .First(obj => obj.Key == "Bonus du dirigeant").Value);
                SelectedUser.Logiciel.Add(new Logiciel
                {
                    CodeLogiciel = 6,
                    IdUtilisateur = SelectedUser.Id
                });
            }

            // The first of three products added for one IsCheckedSRem tick, with codes 3, 4 and
            // 26.
            if (IsCheckedSRem)
            {
                allProductsIdsList.Add(_crmService.ProductDictionary
            .First(obj => obj.Key == "Stratégie de rémunération").Value);
                SelectedUser.Logiciel.Add(new Logiciel
                {
                    CodeLogiciel = 3,
                    IdUtilisateur = SelectedUser.Id
                });
            }

            // Same flag as the block above: one tick links a second product with code 4.
            if (IsCheckedSRem)
            {
                allProductsIdsList.Add(_crmService.ProductDictionary
            .First(obj => obj.Key == "Statut social du dirigeant").Value);
                SelectedUser.Logiciel.Add(new Logiciel
                {
                    CodeLogiciel = 4,
                    IdUtilisateur = SelectedUser.Id
                });
            }
            // The third product of the IsCheckedSRem group, code 26, which CheckLogiciel also maps
            // back to that box.
            if (IsCheckedSRem)
            {
                allProductsIdsList.Add(_crmService.ProductDictionary
            .First(obj => obj.Key == "Statut Rem").Value);
                SelectedUser.Logiciel.Add(new Logiciel
                {
                    CodeLogiciel = 26,
                    IdUtilisateur = SelectedUser.Id
                });
            }
            // Code 9 maps back to IsCheckedGps.
            if (IsCheckedGps)
            {
                allProductsIdsList.Add(_crmService.ProductDictionary
            .First(obj => obj.Key == "GPS").Value);
                SelectedUser.Logiciel.Add(new Logiciel
                {
                    CodeLogiciel = 9,
                    IdUtilisateur = SelectedUser.Id
                });
            }

            // Code 17 is what CheckLogiciel reads to tick IsCheckedKitReunion again.
            if (IsCheckedKitReunion)
            {
                allProductsIdsList.Add(_crmService.ProductDictionary
            .First(obj => obj.Key == "Kit d'animation conférence clients").Value);
                SelectedUser.Logiciel.Add(new Logiciel
                {
                    CodeLogiciel = 17,
                    IdUtilisateur = SelectedUser.Id
                });
            }

            // Only code 19 is written here, while CheckLogiciel accepts both 19 and 20 for this
            // box.
            if (IsCheckedArguCo)
            {
                allProductsIdsList.Add(_crmService.ProductDictionary
            .First(obj => obj.Key == "Argumentaires commerciaux Retraite express").Value);
                SelectedUser.Logiciel.Add(new Logiciel
                {
                    CodeLogiciel = 19,
                    IdUtilisateur = SelectedUser.Id
                });
            }

            // Its flag has no IsEnabled gate in the setter, so this block runs whenever the box
            // was set true.
            if (IsCheckedAnnuairePrevissima)
            {
                allProductsIdsList.Add(_crmService.ProductDictionary
            .First(obj => obj.Key == "Fiche Pro (Previssima)").Value);
                SelectedUser.Logiciel.Add(new Logiciel
                {
                    CodeLogiciel = 11,
                    IdUtilisateur = SelectedUser.Id
                });
            }

            // Code 21 maps back to IsCheckedZoomCarriere.
            if (IsCheckedZoomCarriere)
            {
                allProductsIdsList.Add(_crmService.ProductDictionary
            .First(obj => obj.Key == "Zoom Carrière").Value);
                SelectedUser.Logiciel.Add(new Logiciel
                {
                    CodeLogiciel = 21,
                    IdUtilisateur = SelectedUser.Id
                });
            }
        }

        private async Task RefreshDicoProductId_LicencesRestantes()
        {
            // Replaces the whole table. DicoLogicielsAutorisesPourUtilisateur is not rebuilt by
            // this method, so the enable flags keep the values they had when Init ran.
            DicoProductId_LicencesRestantes = await _crmService.GetLicencesRestantes(_codeClientWelvovo);
        }

        /// <summary>
        /// Permet de transformer un utilsateur welvovo en utilisateur raldavia
        /// </summary>
        /// <param name="selectedUser"></param>
        /// <returns></returns>
        private async Task<ContactRecord> TransformUserToCativeaContact(User selectedUser)
        {
            // Uses the first CRM account for the client code; when there is none, account_id stays
            // null.
            AccountsRecords account = (await _crmService.GetIdAccounts(_codeClientWelvovo))?.FirstOrDefault();

            // id carries IdRaldavia, which is null for a user never linked. The title collection
            // initializer calls Add on the list that ContactRecord already holds, adding
            // 'utilisateur'.
            var usertToCativeaContact = new ContactRecord
            {
                account_id = account?.id,
                id = selectedUser.IdRaldavia,
                prenom_utilisateur_c = selectedUser.Prenom,
                nom_utilisateur_c = selectedUser.Nom,
                email1 = selectedUser.Mail,
                email2 = string.Empty,
                title = { "utilisateur" },
                salutation = GetUserRaldaviaCivilite(selectedUser.Civilite),
                first_name = selectedUser.Prenom,
                last_name = selectedUser.Nom
            };
            return usertToCativeaContact;
        }

        /// <summary>
        /// Gets the user civilite.
        /// </summary>
        /// <param name="civilite">The civilite.</param>
        private string GetUserRaldaviaCivilite(string civilite)
        {
            // Maps the UI civility to a CRM salutation: 'Monsieur' to 'm', 'Madame' to 'mme',
            // 'Maître' to 'me'. Null or any other text falls back to 'm'. The switch is exact and
            // case-sensitive, so 'madame' also gives 'm'.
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

        /// <summary>
        /// Copies the editable fields onto the contact returned by
        /// VerifOrCreateContactAndAddLogiciel and sends the update. The result text decides the
        /// fallback: 'NotFound' creates the contact and stores its new id; 'UnAuthorised' builds a
        /// new RaldaviaWS client and retries the update once, creating the contact if that also
        /// says 'NotFound'. Any other text is not acted on.
        /// </summary>
        private async Task FillContactToSaveInRaldavia(ContactRecord ContactToSaveInRaldavia, Stopwatch watch)
        {
            // tous les champs pour raldavia
            ContactToSaveInRaldavia.nom_utilisateur_c = SelectedUser.Nom;
            // These fields and email1 are overwritten from the form on every save. first_name and
            // last_name are left as the contact had them.
            ContactToSaveInRaldavia.prenom_utilisateur_c = SelectedUser.Prenom;
            ContactToSaveInRaldavia.salutation = GetUserRaldaviaCivilite(SelectedUser.Civilite);
            ContactToSaveInRaldavia.email1 = SelectedUser.Mail;

            // Stops the shared timer; it is restarted only around the CRM update below.
            watch.Stop();

            // on linke l'utilisateur à ses logiciels pour pouvoir rendre accessible certaines fonctionnalités
            // comme la création des updates
            if (SelectedUser.Logiciel == null)
            {
                // A null list is replaced with an empty one so that the stamping loop and the
                // local save have a list to work on.
                SelectedUser.Logiciel = new List<Logiciel>();
            }
            if (SelectedUser.Logiciel.Any())
            {
                foreach (Logiciel log in SelectedUser.Logiciel)
                {
                    // Stamps every Logiciel with the user's Id so the local save links them to
                    // this user.
                    log.IdUtilisateur = SelectedUser.Id;
                }
            }

            watch.Restart();
            // Adds the 'utilisateur' tag only when it is missing, so repeated saves keep one copy.
            // A null title list throws here.
            if (!ContactToSaveInRaldavia.title.Any(obj => obj == "utilisateur"))
            {
                ContactToSaveInRaldavia.title.Add("utilisateur");
            }

            string resultMessage = string.Empty;
            // An empty first_name selects the overload with the extra true argument; otherwise the
            // single-argument update is used.
            if (string.IsNullOrEmpty(ContactToSaveInRaldavia.first_name))
            {

                resultMessage = await _crmService.UpdateContactAsync(ContactToSaveInRaldavia, true);
            }
            else
            {
                resultMessage = await _crmService.UpdateContactAsync(ContactToSaveInRaldavia);
            }
            watch.Stop();
            if (resultMessage == "NotFound")
            {
                // Runs before SaveUser, so the replacement id is the one stored locally.
                SelectedUser.IdRaldavia = (await _crmService.CreateContact(_codeClientWelvovo, ContactToSaveInRaldavia)).id;
            }
            if (resultMessage == "UnAuthorised")
            {
                // The fresh client is used only for this retry, and _crmService itself is left
                // unchanged.
                RaldaviaWS newRaldavia = await RaldaviaWS.BuildRaldaviaWSAsync();
                resultMessage = await newRaldavia.UpdateContactAsync(ContactToSaveInRaldavia);

                if (resultMessage == "NotFound")
                {
                    var contact = await newRaldavia.CreateContactAsync(_codeClientWelvovo, ContactToSaveInRaldavia);
                    SelectedUser.IdRaldavia = contact.id;
                }
            }
        }

        /// <summary>
        /// s'occupe de la verification du mail et du login
        /// qui n'ont pas à etre null
        /// et d'empêcher d'utiliser le nom welvovo comme log
        /// </summary>
        /// <returns></returns>
        private bool IsVerificationFieldsOk()
        {
            // Checks run in a fixed order and stop at the first failure, which shows a message
            // box: mail shape, reserved logins, login clash when creating, required fields, mail
            // clash when creating. The mail test only looks for a '.' and an '@' anywhere, so
            // 'a.b@c' passes and 'a@b' fails. A null Mail throws before any message appears.
            if (!SelectedUser.Mail.Contains(".") || !SelectedUser.Mail.Contains("@"))
            {
                _dialogService.ShowMessageBox(this,
                                              "L'adresse mail n'est pas valide",
                                               "Erreur d'identifiant",

                                               MessageBoxButton.OK,
                                               MessageBoxImage.None);

                return false;
            }
            // The login may equal neither the client code nor the fixed admin name; the comparison
            // is exact and case-sensitive.
            if (SelectedUser.Login == _codeClientWelvovo ||
        SelectedUser.Login == _adminWelvovo)
            {
                _dialogService.ShowMessageBox(this, "Cet identifiant ne peut pas être utilisé", "Erreur d'identifiant",
                     MessageBoxButton.OK, MessageBoxImage.None);

                return false;
            }
            // Login clashes are checked only during creation; when editing, the user's own login
            // is allowed.
            if (IsInCreation)
            {
                if (IsLoginExist(SelectedUser.Login, SelectedUser.Mail))
                {
                    _dialogService.ShowMessageBox(this, "Cet identifiant ne peut pas être utilisé car il est déjà utilisé par un autre utilisateur", "Erreur d'identifiant",
                        MessageBoxButton.OK, MessageBoxImage.None);

                    return false;
                }
            }

            // Required-field test, reached only when the mail and login checks have already
            // passed.
            if (!AllFieldsAreFill())
            {
                _dialogService.ShowMessageBox(this, "Vous devez remplir les champs 'Nom', 'Mail', 'Login' et 'Password'", "Enregistrement impossible",
          MessageBoxButton.OK, MessageBoxImage.None);

                return false;
            }
            // Mail clash check during creation, against the list loaded in Init.
            if (IsInCreation && IsMailExist(SelectedUser))
            {
                _dialogService.ShowMessageBox(this, "Un utilisateur ayant la même adresse mail existe déjà", "Enregistrement impossible",
          MessageBoxButton.OK, MessageBoxImage.None);

                return false;
            }
            return true;
        }

        private bool IsLoginExist(string login, string mail)
        {
            User user = _dataService.GetUsers()?.FirstOrDefault(u => u.Login == login);

            if (user != null && user.Mail != mail)
            {
                return true;
            }
            else
            {
                return false;
            }
        }

        /// <summary>
        /// Scans ListOfUsers for another Id with the same mail; the comparison is exact, so a
        /// difference in case is not caught. ListOfUsers must be non-null, which Init ensures.
        /// </summary>
        private bool IsMailExist(User user)
        {
            if (ListOfUsers.Any(obj => obj.Mail == user.Mail && obj.Id != user.Id))
            {
                return true;
            }
            return false;
        }

        /// <summary>
        /// Called on every IsCheckedAll assignment. It goes through each IsChecked setter, so
        /// disabled products stay unticked. IsCheckedAnnuairePrevissima is not touched.
        /// </summary>
        private void SetCheckedAll(bool isChecked)
        {
            IsCheckedAP = isChecked;
            IsCheckedArguCo = isChecked;
            IsCheckedBD = isChecked;
            IsCheckedGps = isChecked;
            IsCheckedKitCo = isChecked;
            IsCheckedKitReunion = isChecked;
            IsCheckedSRem = isChecked;
            IsCheckedSRet = isChecked;
            IsCheckedZoomCarriere = isChecked;
        }

        /// <summary>
        /// A product the user already holds stays enabled even when its licence count is 0.
        /// Otherwise the converter decides from the authorisation map, with the key passed as the
        /// converter parameter.
        /// </summary>
        private bool GetEnabledValueConverted(string parameter)
        {
            if (IsAlreadyChecked(parameter))
            {
                return true;
            }
            else
            {
                // The converter result is unboxed to bool, so it must return a boolean for every
                // key passed here.
                return (bool)_logicielsAutorisesPourUtilisateurConverter.Convert(DicoLogicielsAutorisesPourUtilisateur, typeof(Dictionary<string, bool>), parameter, CultureInfo.CurrentCulture);
            }
        }

        /// <summary>
        /// Runs during SetEnabledLogiciel, before VerificationsUser reloads the list, so it sees
        /// the Logiciel list the user was opened with. SelectedUser.Logiciel must be non-null.
        /// </summary>
        private bool IsAlreadyChecked(string parameter)
        {
            var codeLogiciel = ConvertLogToELogiciel(parameter);
            return SelectedUser.Logiciel.Any(log => log.CodeLogiciel == codeLogiciel);
        }

        /// <summary>
        /// Converts an enable key to the single code IsAlreadyChecked looks for. Keys not listed
        /// return 0, and matching is exact and case-sensitive.
        /// </summary>
        private int ConvertLogToELogiciel(string parameter)
        {
            if (parameter == "StatutSocialDirigeant")
            {
                return 4;
            }
            if (parameter == "ZoomCarriere")
            {
                return 21;
            }
            if (parameter == "StrategieRetraite")
            {
                return 1;
            }
            if (parameter == "StrategieRemuneration")
            {
                return 3;
            }
            // One code stands for the whole kits group here, although CheckLogiciel ticks that box
            // for codes 13 to 16.
            if (parameter == "KitsCo")
            {
                return 13;
            }
            if (parameter == "KitsAnimationConference")
            {
                return 17;
            }
            if (parameter == "GPS")
            {
                return 9;
            }
            if (parameter == "BonusDirigeant")
            {
                return 6;
            }
            if (parameter == "ArgCo")
            {
                return 19;
            }
            if (parameter == "AuditPrevoyance")
            {
                return 8;
            }
            if (parameter == "StatutRem")
            {
                return 22;
            }
            return 0;
        }

        /// <summary>
        /// Holds the contact produced by VerifOrCreateContactAndAddLogiciel so that
        /// ExecuteSaveUserCommand can pass it to FillContactToSaveInRaldavia.
        /// </summary>
        public ContactRecord ContactToSaveInRaldavia { get; set; }

        /// <summary>
        /// Map from product label or group key to whether it may be ticked, built in Init.
        /// CheckedAll and IsChekedAllEnabled read it directly, and every IsEnabled setter reads it
        /// through the converter.
        /// </summary>
        public Dictionary<string, bool> DicoLogicielsAutorisesPourUtilisateur { get; set; }

        #region RelayCommands

        private RelayCommand _annulerCommand;

        /// <summary>
        /// Gets the annuler command.
        /// </summary>
        public RelayCommand AnnulerCommand
        {
            get
            {
                // Created on first read and cached. The false argument is MVVM Light's
                // keepTargetAlive flag.
                return _annulerCommand
                    ?? (_annulerCommand = new RelayCommand(
                                          ExecuteAnnulerCommand, false));
            }
        }

        /// <summary>
        /// During creation, the draft user is dropped and the read layout hidden. When editing,
        /// SelectedUser is swapped for the snapshot from Init, which holds identity fields,
        /// password, role and civility but not Logiciel or IdRaldavia. The user list is then
        /// reloaded and the popup closed.
        /// </summary>
        private void ExecuteAnnulerCommand()
        {
            Stopwatch stopwatch = Stopwatch.StartNew();

            // Set first so the visibility fields switch to read layout before the creation branch
            // collapses VisibilityInRead.
            IsInModification = false;
            if (IsInCreation)
            {
                SelectedUser = null;
                VisibilityInRead = Visibility.Collapsed;
                IsInCreation = false;
            }
            else
            {
                // The snapshot is a separate object, so edits made in the form are dropped with
                // the swap.
                SelectedUser = SelectedUserBeforeModification;
            }
            // Same Role filter and title copying as RefreshListUsers.
            var listOfUsers = new ObservableCollection<User>(_dataService.GetUsers().Where(u => u.Role != default(User.ERole)));

            foreach (var user in listOfUsers)
            {
                user.BigTitre = user.Nom;
                user.SousTitre1 = user.Prenom;
            }
            ListOfUsers = listOfUsers;

            NavigationService.Instance.CloseWindow<Welvovo.Controls.VNext.ControlesUtilisateur.PopupVNext>();
            stopwatch.Stop();
            App.InsightHelper.TrackEvent(new EventTelemetry("GestionUtilisateurViewModel/AnnulerCommand"), stopwatch.Elapsed.TotalSeconds);
        }

        private RelayCommand _saveUserCommand;

        public RelayCommand SaveUserCommand
        {
            get
            {
                return _saveUserCommand
                    ?? (_saveUserCommand = new RelayCommand(
                                          async () =>
                                          {
                                              // Dims the main window and shows busy before
                                              // validating, so each early return below has to undo
                                              // the dimming and IsBusy.
                                              ViewModelLocator.MainWindowVM.ChangeWindowOpacity();
                                              TextBusyIndicator = "Sauvegarde de l'utilisateur en cours...";
                                              ControlOpacity = 0.7;
                                              IsBusy = true;
                                              // Fails fast on missing fields with the same message
                                              // that IsVerificationFieldsOk shows.
                                              if (!AllFieldsAreFill())
                                              {
                                                  _dialogService.ShowMessageBox(this, "Vous devez remplir les champs 'Nom', 'Mail', 'Login' et 'Password'", "Enregistrement impossible",
                                                    MessageBoxButton.OK, MessageBoxImage.None);
                                                  // Forces the arrow cursor back before returning.
                                                  Mouse.OverrideCursor = Cursors.Arrow;
                                                  ViewModelLocator.MainWindowVM.ResetWindowOpacity();
                                                  IsBusy = false;
                                                  ControlOpacity = 1;
                                                  return;
                                              }
                                              // Covers the mail shape, reserved logins and
                                              // duplicate checks before any CRM call is made.
                                              if (!IsVerificationFieldsOk())
                                              {
                                                  ViewModelLocator.MainWindowVM.ResetWindowOpacity();
                                                  IsBusy = false;
                                                  ControlOpacity = 1;
                                                  return;
                                              }


                                              // Runs the save on a thread-pool thread, while the
                                              // UI thread awaits the wrapper.
                                              bool isSaved = await Task.Run(() => ExecuteSaveUserCommand());
                                              if (!isSaved)
                                              {
                                                  _dialogService.ShowMessageBox(this, "L'enregistrement de l'utilisateur n'a pas pu être effectué.", "Enregistrement impossible",
                                                    MessageBoxButton.OK, MessageBoxImage.None);
                                                  ViewModelLocator.MainWindowVM.ResetWindowOpacity();
                                                  IsBusy = false;
                                                  ControlOpacity = 1;
                                                  return;
                                              }
                                              // Refreshes the list view model reached through
                                              // ViewModelLocator so that the list page shows the
                                              // saved user.
                                              ViewModelLocator.GestionUtilisateurVM.RefreshListUsers();
                                              ViewModelLocator.MainWindowVM.ResetWindowOpacity();
                                              IsBusy = false;
                                              ControlOpacity = 1;
                                              // Closes the popup after the busy state is cleared.
                                              NavigationService.Instance.CloseWindow<Welvovo.Controls.VNext.ControlesUtilisateur.PopupVNext>();
                                          }, false));
            }
        }

        #region Checked All 

        private RelayCommand _checkedAllCommand;

        /// <summary>
        /// Gets the checked all command.
        /// </summary>
        public RelayCommand CheckedAllCommand
        {
            get
            {
                // Created on first read and cached, the same way as the other commands.
                return _checkedAllCommand
                    ?? (_checkedAllCommand = new RelayCommand(
                                          ExecuteCheckedAllCommand, false));
            }
        }

        private void ExecuteCheckedAllCommand()
        {
            // Applies the current IsCheckedAll value to every authorised box.
            CheckedAll(IsCheckedAll);
        }

        /// <summary>
        /// Only products whose map entry is true are switched. For example, with {'X':false,
        /// 'ArgCo':true} only IsCheckedArguCo changes. Three keys feed IsCheckedSRem. Keys are
        /// matched exactly, and any other key falls to default.
        /// </summary>
        private void CheckedAll(bool isChecked)
        {
            foreach (var logiciel in DicoLogicielsAutorisesPourUtilisateur)
            {
                // A product without licences keeps its current tick, whether set or not.
                if (logiciel.Value == true)
                {
                    switch (logiciel.Key)
                    {
                        case "AuditPrevoyance":
                            IsCheckedAP = isChecked;
                            break;
                        case "AnnuairePrevissima":
                            IsCheckedAnnuairePrevissima = isChecked;
                            break;
                        case "ArgCo":
                            IsCheckedArguCo = isChecked;
                            break;
                        case "BonusDirigeant":
                            IsCheckedBD = isChecked;
                            break;
                        case "Gps":
                            IsCheckedGps = isChecked;
                            break;
                        case "KitsAnimationConference":
                            IsCheckedKitReunion = isChecked;
                            break;
                        case "StatutRem":
                            IsCheckedSRem = isChecked;
                            break;
                        case "StrategieRemuneration":
                            IsCheckedSRem = isChecked;
                            break;
                        case "StatutSocialDirigeant":
                            IsCheckedSRem = isChecked;
                            break;
                        case "StrategieRetraite":
                            IsCheckedSRet = isChecked;
                            break;
                        case "KitsCo":
                            IsCheckedKitCo = isChecked;
                            break;
                        case "ZoomCarriere":
                            IsCheckedZoomCarriere = isChecked;
                            break;
                        default:
                            break;
                    }
                }
            }
        }

        #endregion Checked All

        #endregion RelayCommands

        #region properties

        #region Gestion des propriété relative à l'activation des logiciels

        /// <summary>
        /// The <see cref="IsEnabledSRet" /> property's name.
        /// </summary>
        public const string IsEnabledSRetPropertyName = "IsEnabledSRet";

        /// <summary>
        /// Starts false, so the first assignment of true from SetEnabledLogiciel gets past the
        /// equality test.
        /// </summary>
        private bool _isEnabledSRet = false;

        /// <summary>
        /// Gets or sets a value indicating whether this instance is enabled s ret.
        /// /// </summary>
        public bool IsEnabledSRet
        {
            get
            {
                return _isEnabledSRet;
            }

            set
            {
                // The assigned value only gates entry to the setter.
                if (_isEnabledSRet == value)
                {
                    return;
                }
                // The stored flag is recomputed rather than taken from value, so setting true may
                // store false. Setting false while the flag is true also recomputes, and may leave
                // it true.
                _isEnabledSRet = GetEnabledValueConverted("StrategieRetraite");

                RaisePropertyChanged(IsEnabledSRetPropertyName);
            }
        }

        /// <summary>
        /// The <see cref="IsEnabledSSD" /> property's name.
        /// </summary>
        public const string IsEnabledSSDPropertyName = "IsEnabledSSD";

        private bool _isEnabledSSD = false;

        /// <summary>
        /// Gets or sets a value indicating whether this instance is enabled s s d.
        /// /// </summary>
        public bool IsEnabledSSD
        {
            get
            {
                return _isEnabledSSD;
            }

            set
            {
                if (_isEnabledSSD == value)
                {
                    return;
                }

                // Reads the 'StatutRem' entry, the same key IsEnabledStatutRem uses.
                _isEnabledSSD = GetEnabledValueConverted("StatutRem");

                RaisePropertyChanged(IsEnabledSSDPropertyName);
            }
        }

        /// <summary>
        /// The <see cref="IsEnabledAP" /> property's name.
        /// </summary>
        public const string IsEnabledAPPropertyName = "IsEnabledAP";

        private bool _isEnabledAP = false;

        /// <summary>
        /// Gets or sets a value indicating whether this instance is enabled ap.
        /// /// </summary>
        public bool IsEnabledAP
        {
            get
            {
                return _isEnabledAP;
            }

            set
            {
                if (_isEnabledAP == value)
                {
                    return;
                }

                // Gates IsCheckedAP; a false result makes any later tick on that box store false.
                _isEnabledAP = GetEnabledValueConverted("AuditPrevoyance");

                RaisePropertyChanged(IsEnabledAPPropertyName);
            }
        }

        /// <summary>
        /// The <see cref="IsEnabledStatutRem" /> property's name.
        /// </summary>
        public const string IsEnabledStatutRemPropertyName = "IsEnabledStatutRem";

        private bool _isEnabledStatutRem = false;

        /// <summary>
        /// Gets or sets a value indicating whether this instance is enabled statut rem.
        /// /// </summary>
        public bool IsEnabledStatutRem
        {
            get
            {
                return _isEnabledStatutRem;
            }

            set
            {
                if (_isEnabledStatutRem == value)
                {
                    return;
                }

                // Same key as IsEnabledSSD, so the two flags always agree after a recompute.
                _isEnabledStatutRem = GetEnabledValueConverted("StatutRem");

                RaisePropertyChanged(IsEnabledStatutRemPropertyName);
            }
        }

        /// <summary>
        /// The <see cref="IsEnabledSRem" /> property's name.
        /// </summary>
        public const string IsEnabledSRemPropertyName = "IsEnabledSRem";

        private bool _isEnabledSRem = false;

        /// <summary>
        /// Gets or sets a value indicating whether this instance is enabled s rem.
        /// /// </summary>
        public bool IsEnabledSRem
        {
            get
            {
                return _isEnabledSRem;
            }

            set
            {
                if (_isEnabledSRem == value)
                {
                    return;
                }

                // Gates IsCheckedSRem, the tick that links three products at save time.
                _isEnabledSRem = GetEnabledValueConverted("StatutREM");

                RaisePropertyChanged(IsEnabledSRemPropertyName);
            }
        }

        /// <summary>
        /// The <see cref="IsEnabledBD" /> property's name.
        /// </summary>
        public const string IsEnabledBDPropertyName = "IsEnabledBD";

        private bool _isEnabledBD = false;

        /// <summary>
        /// Gets or sets a value indicating whether this instance is enabled bd.
        /// /// </summary>
        public bool IsEnabledBD
        {
            get
            {
                return _isEnabledBD;
            }

            set
            {
                if (_isEnabledBD == value)
                {
                    return;
                }

                // Gates IsCheckedBD through the 'BonusDirigeant' entry and the code-6 check.
                _isEnabledBD = GetEnabledValueConverted("BonusDirigeant");

                RaisePropertyChanged(IsEnabledBDPropertyName);
            }
        }

        /// <summary>
        /// The <see cref="IsEnabledGPS" /> property's name.
        /// </summary>
        public const string IsEnabledGPSPropertyName = "IsEnabledGPS";

        private bool _isEnabledGPS = false;

        /// <summary>
        /// Gets or sets a value indicating whether this instance is enabled GPS.
        /// /// </summary>
        public bool IsEnabledGPS
        {
            get
            {
                return _isEnabledGPS;
            }

            set
            {
                if (_isEnabledGPS == value)
                {
                    return;
                }

                // Gates IsCheckedGps; the already-held test looks for code 9.
                _isEnabledGPS = GetEnabledValueConverted("GPS");

                RaisePropertyChanged(IsEnabledGPSPropertyName);
            }
        }

        /// <summary>
        /// The <see cref="IsEnabledKitsCo" /> property's name.
        /// </summary>
        public const string IsEnabledKitsCoPropertyName = "IsEnabledKitsCo";

        private bool _isEnabledKitsCo = false;

        /// <summary>
        /// Gets or sets a value indicating whether this instance is enabled kits co.
        /// /// </summary>
        public bool IsEnabledKitsCo
        {
            get
            {
                return _isEnabledKitsCo;
            }

            set
            {
                if (_isEnabledKitsCo == value)
                {
                    return;
                }

                // Gates IsCheckedKitCo; the grouped 'KitsCo' entry is true when any id of its set
                // has a licence.
                _isEnabledKitsCo = GetEnabledValueConverted("KitsCo");

                RaisePropertyChanged(IsEnabledKitsCoPropertyName);
            }
        }

        /// <summary>
        /// The <see cref="IsEnabledKitReunion" /> property's name.
        /// </summary>
        public const string IsEnabledKitReunionPropertyName = "IsEnabledKitReunion";

        private bool _isEnabledKitReunion = false;

        /// <summary>
        /// Gets or sets a value indicating whether this instance is enabled kit reunion.
        /// /// </summary>
        public bool IsEnabledKitReunion
        {
            get
            {
                return _isEnabledKitReunion;
            }

            set
            {
                if (_isEnabledKitReunion == value)
                {
                    return;
                }

                // Gates IsCheckedKitReunion; the already-held test looks for code 17.
                _isEnabledKitReunion = GetEnabledValueConverted("KitsAnimationConference");

                RaisePropertyChanged(IsEnabledKitReunionPropertyName);
            }
        }

        /// <summary>
        /// The <see cref="IsEnabledArguCo" /> property's name.
        /// </summary>
        public const string IsEnabledArguCoPropertyName = "IsEnabledArguCo";

        private bool _isEnabledArguCo = false;

        /// <summary>
        /// Gets or sets a value indicating whether this instance is enabled argu co.
        /// /// </summary>
        public bool IsEnabledArguCo
        {
            get
            {
                return _isEnabledArguCo;
            }

            set
            {
                if (_isEnabledArguCo == value)
                {
                    return;
                }

                // Gates IsCheckedArguCo through the grouped 'ArgCo' entry.
                _isEnabledArguCo = GetEnabledValueConverted("ArgCo");

                RaisePropertyChanged(IsEnabledArguCoPropertyName);
            }
        }

        /// <summary>
        /// The <see cref="IsEnabledZoomCarriere" /> property's name.
        /// </summary>
        public const string IsEnabledZoomCarrierePropertyName = "IsEnabledZoomCarriere";

        private bool _isEnabledZoomCarriere = false;

        /// <summary>
        /// Gets or sets a value indicating whether this instance is enabled zoom carriere.
        /// /// </summary>
        public bool IsEnabledZoomCarriere
        {
            get
            {
                return _isEnabledZoomCarriere;
            }

            set
            {
                if (_isEnabledZoomCarriere == value)
                {
                    return;
                }

                // Gates IsCheckedZoomCarriere; the already-held test looks for code 21.
                _isEnabledZoomCarriere = GetEnabledValueConverted("ZoomCarriere");

                RaisePropertyChanged(IsEnabledZoomCarrierePropertyName);
            }
        }

        #endregion Gestion des propriété relative à l'activation des logiciels

        /// <summary>
        /// The <see cref="IsChekedAllEnabled" /> property's name.
        /// </summary>
        public const string IsChekedAllEnabledPropertyName = "IsChekedAllEnabled";

        private bool _isChekedAllEnabled;

        /// <summary>
        /// Sets and gets the IsChekedAllEnabled property.
        /// Changes to that property's value raise the PropertyChanged event.
        /// </summary>
        public bool IsChekedAllEnabled
        {
            get
            {
                return _isChekedAllEnabled;
            }

            set
            {
                if (_isChekedAllEnabled == value)
                {
                    return;
                }

                // Set in Init from the authorisation map; true when at least one product may be
                // ticked.
                _isChekedAllEnabled = value;
                RaisePropertyChanged(IsChekedAllEnabledPropertyName);
            }
        }

        /// <summary>
        /// The <see cref="SelectedCivilite" /> property's name.
        /// </summary>
        public const string SelectedCivilitePropertyName = "SelectedCivilite";

        /// <summary>
        /// Sets and gets the SelectedCivilite property.
        /// Changes to that property's value raise the PropertyChanged event.
        /// </summary>
        public string SelectedCivilite
        {
            get
            {
                return _selectedCivilite;
            }

            set
            {
                if (_selectedCivilite == value)
                {
                    return;
                }

                _selectedCivilite = value;
                // Writes through to SelectedUser.Civilite, so SelectedUser must already be set; a
                // null SelectedUser throws here.
                SelectedUser.Civilite = value;
                RaisePropertyChanged(SelectedCivilitePropertyName);
            }
        }

        /// <summary>
        /// The <see cref="ListCivilite" /> property's name.
        /// </summary>
        public const string ListCivilitePropertyName = "ListCivilite";

        /// <summary>
        /// Filled in Init with the two values the salutation mapping knows besides 'Maître'.
        /// </summary>
        private List<string> _listCivilite;

        /// <summary>
        /// Sets and gets the ListCivilite property.
        /// Changes to that property's value raise the PropertyChanged event.
        /// </summary>
        public List<string> ListCivilite
        {
            get
            {
                return _listCivilite;
            }

            set
            {
                if (_listCivilite == value)
                {
                    return;
                }

                _listCivilite = value;
                RaisePropertyChanged(ListCivilitePropertyName);
            }
        }

        /// <summary>
        /// The <see cref="PasswordUser" /> property's name.
        /// </summary>
        public const string PasswordUserPropertyName = "PasswordUser";

        /// <summary>
        /// Sets and gets the PasswordUser property.
        /// Changes to that property's value raise the PropertyChanged event.
        /// </summary>
        public string PasswordUser
        {
            get
            {
                return _passwordUser;
            }

            set
            {
                if (_passwordUser == value)
                {
                    return;
                }
                _passwordUser = value;
                // Writes through to SelectedUser.Mdp, which is what AllFieldsAreFill checks and
                // what SaveUser compares with the snapshot.
                SelectedUser.Mdp = value;
                RaisePropertyChanged(PasswordUserPropertyName);
            }
        }

        /// <summary>
        /// The <see cref="SelectedUserBeforeModification" /> property's name.
        /// </summary>
        public const string SelectedUserBeforeModificationPropertyName = "SelectedUserBeforeModification";

        private User _selectedUserBeforModification;

        /// <summary>
        /// Sets and gets the SelectedUserBeforeModification property.
        /// Changes to that property's value raise the PropertyChanged event.
        /// </summary>
        public User SelectedUserBeforeModification
        {
            get
            {
                return _selectedUserBeforModification;
            }

            set
            {
                if (_selectedUserBeforModification == value)
                {
                    return;
                }
                // Set in Init. SaveUser compares its Mdp, and cancel restores it as SelectedUser.
                _selectedUserBeforModification = value;
                RaisePropertyChanged(SelectedUserBeforeModificationPropertyName);
            }
        }

        /// <summary>
        /// The <see cref="ListOfUsers" /> property's name.
        /// </summary>
        public const string ListOfUsersPropertyName = "ListOfUsers";

        private ObservableCollection<User> _listOfUsers;

        /// <summary>
        /// Sets and gets the ListOfUsers property.
        /// Changes to that property's value raise the PropertyChanged event.
        /// </summary>
        public ObservableCollection<User> ListOfUsers
        {
            get
            {
                return _listOfUsers;
            }

            set
            {
                if (_listOfUsers == value)
                {
                    return;
                }

                // Init assigns the unfiltered list, while the save and cancel paths assign or
                // refill it with the Role filter. IsMailExist scans whichever list is current.
                _listOfUsers = value;
                RaisePropertyChanged(ListOfUsersPropertyName);
            }
        }

        /// <summary>
        /// The <see cref="VisibilityInRead" /> property's name.
        /// </summary>
        public const string VisibilityInReadPropertyName = "VisibilityInRead";

        private Visibility _visibilityInRead;

        /// <summary>
        /// Sets and gets the VisibilityInRead property.
        /// Changes to that property's value raise the PropertyChanged event.
        /// </summary>
        public Visibility VisibilityInRead
        {
            get
            {
                return _visibilityInRead;
            }

            set
            {
                if (_visibilityInRead == value)
                {
                    return;
                }

                // Also written without notification by the IsInModification setter, which then
                // raises this property's name itself.
                _visibilityInRead = value;
                RaisePropertyChanged(VisibilityInReadPropertyName);
            }
        }

        /// <summary>
        /// Va judger si en mode modification il sera visible ou non
        /// </summary>
        public const string VisibilityInModificationPropertyName = "VisibilityInModification";

        /// <summary>
        /// Sets and gets the VisibilityInModification property.
        /// Changes to that property's value raise the PropertyChanged event.
        /// </summary>
        public Visibility VisibilityInModification
        {
            get
            {
                return _visibilityInModification;
            }

            set
            {
                if (_visibilityInModification == value)
                {
                    return;
                }

                _visibilityInModification = value;
                RaisePropertyChanged(VisibilityInModificationPropertyName);
            }
        }

        /// <summary>
        /// The <see cref="IsInCreation" /> property's name.
        /// </summary>
        public const string IsInCreationPropertyName = "IsInCreation";

        private bool _isInCreation;

        /// <summary>
        /// Gets or sets a value indicating whether this instance is in creation.
        /// /// </summary>
        public bool IsInCreation
        {
            get
            {
                return _isInCreation;
            }

            set
            {
                if (_isInCreation == value)
                {
                    return;
                }

                // Decides whether login and mail clashes are checked and whether cancel drops the
                // draft user.
                _isInCreation = value;

                RaisePropertyChanged(IsInCreationPropertyName);
            }
        }

        /// <summary>
        /// The <see cref="IsNotInRead" /> property's name.
        /// </summary>
        public const string IsNotInReadPropertyName = "IsNotInRead";

        private bool _isNotInRead;

        /// <summary>
        /// Represent if the view not is in Reading
        /// Sets and gets the IsNotInRead property.
        /// /// </summary>
        public bool IsNotInRead
        {
            get
            {
                return _isNotInRead;
            }

            set
            {
                if (_isNotInRead == value)
                {
                    return;
                }

                _isNotInRead = value;
                // Only switches VisibilityInRead on; false leaves it unchanged.
                if (_isNotInRead)
                {
                    VisibilityInRead = Visibility.Visible;
                }
                RaisePropertyChanged(IsNotInReadPropertyName);
            }
        }

        /// <summary>
        /// The <see cref="IsInModification" /> property's name.
        /// </summary>
        public const string IsInModificationPropertyName = "IsInModification";

        private bool _isInModification;

        /// <summary>
        /// Sets and gets the IsInModification property.
        /// Changes to that property's value raise the PropertyChanged event.
        /// /// </summary>
        public bool IsInModification
        {
            get
            {
                return _isInModification;
            }

            set
            {
                if (_isInModification == value)
                {
                    return;
                }

                _isInModification = value;
                if (_isInModification)
                {
                    // The backing fields are written directly and the three notifications are
                    // raised afterwards, so the view sees both visibilities change together.
                    _visibilityInModification = Visibility.Visible;
                    _visibilityInRead = Visibility.Collapsed;
                }
                else
                {
                    _visibilityInModification = Visibility.Collapsed;
                    _visibilityInRead = Visibility.Visible;
                }
                RaisePropertyChanged(IsInModificationPropertyName);
                RaisePropertyChanged(VisibilityInReadPropertyName);
                RaisePropertyChanged(VisibilityInModificationPropertyName);
            }
        }

        /// <summary>
        /// The <see cref="IsCheckedAll" /> property's name.
        /// </summary>
        public const string IsCheckedAllPropertyName = "IsCheckedAll";

        private bool _isCheckedAll;

        /// <summary>
        /// Sets and gets the IsCheckedAll property.
        /// Changes to that property's value raise the PropertyChanged event.
        /// </summary>
        public bool IsCheckedAll
        {
            get
            {
                return _isCheckedAll;
            }

            set
            {
                // SetCheckedAll runs before the equality test, so assigning the same value again
                // still pushes it to every box.
                SetCheckedAll(value);
                if (_isCheckedAll == value)
                {
                    return;
                }

                _isCheckedAll = value;
                RaisePropertyChanged(IsCheckedAllPropertyName);
            }
        }

        /// <summary>
        /// The <see cref="IsCheckedSRet" /> property's name.
        /// </summary>
        public const string IsCheckedSRetPropertyName = "IsCheckedSRet";

        private bool _isCheckedSRet;

        /// <summary>
        /// Sets and gets the IsCheckedSRet property.
        /// Changes to that property's value raise the PropertyChanged event.
        /// </summary>
        public bool IsCheckedSRet
        {
            get
            {
                return _isCheckedSRet;
            }

            set
            {
                if (_isCheckedSRet == value)
                {
                    return;
                }
                // Stores value AND IsEnabledSRet. A tick on a disabled product is stored as false,
                // and PropertyChanged still fires with that false.
                _isCheckedSRet = IsEnabledSRet && value;

                RaisePropertyChanged(IsCheckedSRetPropertyName);
            }
        }

        /// <summary>
        /// The <see cref="IsCheckedAP" /> property's name.
        /// </summary>
        public const string IsCheckedAPPropertyName = "IsCheckedAP";

        private bool _IsCheckedAP;

        /// <summary>
        /// Sets and gets the IsCheckedAP property.
        /// Changes to that property's value raise the PropertyChanged event.
        /// </summary>
        public bool IsCheckedAP
        {
            get
            {
                return _IsCheckedAP;
            }

            set
            {
                if (_IsCheckedAP == value)
                {
                    return;
                }

                // Same gate as the other ticks, here through IsEnabledAP.
                _IsCheckedAP = IsEnabledAP && value;

                RaisePropertyChanged(IsCheckedAPPropertyName);
            }
        }

        /// <summary>
        /// The <see cref="IsCheckedSRem" /> property's name.
        /// </summary>
        public const string IsCheckedSRemPropertyName = "IsCheckedSRem";

        private bool _IsCheckedSRem;

        /// <summary>
        /// Sets and gets the IsCheckedSRem property.
        /// Changes to that property's value raise the PropertyChanged event.
        /// </summary>
        public bool IsCheckedSRem
        {
            get
            {
                return _IsCheckedSRem;
            }

            set
            {
                if (_IsCheckedSRem == value)
                {
                    return;
                }

                // One flag for three products: AddLogicielIfChecked links codes 3, 4 and 26 when
                // this is true.
                _IsCheckedSRem = IsEnabledSRem && value;

                RaisePropertyChanged(IsCheckedSRemPropertyName);
            }
        }

        /// <summary>
        /// The <see cref="IsCheckedBD" /> property's name.
        /// </summary>
        public const string IsCheckedBDPropertyName = "IsCheckedBD";

        private bool _IsCheckedBD;

        /// <summary>
        /// Sets and gets the IsCheckedBD property.
        /// Changes to that property's value raise the PropertyChanged event.
        /// </summary>
        public bool IsCheckedBD
        {
            get
            {
                return _IsCheckedBD;
            }

            set
            {
                if (_IsCheckedBD == value)
                {
                    return;
                }

                // Gated by IsEnabledBD; code 6 on save.
                _IsCheckedBD = IsEnabledBD && value;

                RaisePropertyChanged(IsCheckedBDPropertyName);
            }
        }

        /// <summary>
        /// The <see cref="IsCheckedGps" /> property's name.
        /// </summary>
        public const string IsCheckedGpsPropertyName = "IsCheckedGps";

        private bool _isCheckedGps;

        /// <summary>
        /// Sets and gets the IsCheckedGps property.
        /// Changes to that property's value raise the PropertyChanged event.
        /// </summary>
        public bool IsCheckedGps
        {
            get
            {
                return _isCheckedGps;
            }

            set
            {
                if (_isCheckedGps == value)
                {
                    return;
                }

                // Gated by IsEnabledGPS; code 9 on save.
                _isCheckedGps = IsEnabledGPS && value;

                RaisePropertyChanged(IsCheckedGpsPropertyName);
            }
        }



        /// <summary>
        /// The <see cref="IsCheckedKitCo" /> property's name.
        /// </summary>
        public const string IsCheckedKitCoPropertyName = "IsCheckedKitCo";

        private bool _isCheckedKitCo;

        /// <summary>
        /// Sets and gets the IsCheckedKitCo property.
        /// Changes to that property's value raise the PropertyChanged event.
        /// </summary>
        public bool IsCheckedKitCo
        {
            get
            {
                return _isCheckedKitCo;
            }

            set
            {
                if (_isCheckedKitCo == value)
                {
                    return;
                }

                // Gated by IsEnabledKitsCo. CheckLogiciel ticks this box for codes 13 to 16.
                _isCheckedKitCo = IsEnabledKitsCo && value;

                RaisePropertyChanged(IsCheckedKitCoPropertyName);
            }
        }

        /// <summary>
        /// The <see cref="IsCheckedKitReunion" /> property's name.
        /// </summary>
        public const string IsCheckedKitReunionPropertyName = "IsCheckedKitReunion";

        private bool _isCheckedKitReunion;

        /// <summary>
        /// Sets and gets the IsCheckedKitReunion property.
        /// Changes to that property's value raise the PropertyChanged event.
        /// </summary>
        public bool IsCheckedKitReunion
        {
            get
            {
                return _isCheckedKitReunion;
            }

            set
            {
                if (_isCheckedKitReunion == value)
                {
                    return;
                }

                // Gated by IsEnabledKitReunion; code 17 on save.
                _isCheckedKitReunion = IsEnabledKitReunion && value;

                RaisePropertyChanged(IsCheckedKitReunionPropertyName);
            }
        }

        /// <summary>
        /// The <see cref="IsCheckedAnnuairePrevissima" /> property's name.
        /// </summary>
        public const string IsCheckedAnnuairePrevissimaPropertyName = "IsCheckedAnnuairePrevissima";

        private bool _isCheckedAnnuairePrevissima;

        /// <summary>
        /// Sets and gets the IsCheckedAnnuairePrevissima property.
        /// Changes to that property's value raise the PropertyChanged event.
        /// </summary>
        public bool IsCheckedAnnuairePrevissima
        {
            get
            {
                return _isCheckedAnnuairePrevissima;
            }

            set
            {
                if (_isCheckedAnnuairePrevissima == value)
                {
                    return;
                }

                // Unlike the other ticks, this one has no IsEnabled gate, so it is stored exactly
                // as assigned.
                _isCheckedAnnuairePrevissima = value;

                RaisePropertyChanged(IsCheckedAnnuairePrevissimaPropertyName);
            }
        }

        /// <summary>
        /// The <see cref="IsCheckedArguCo" /> property's name.
        /// </summary>
        public const string IsCheckedArguCoPropertyName = "IsCheckedArguCo";

        private bool _isCheckedArguCo;

        /// <summary>
        /// Sets and gets the IsCheckedArguCo property.
        /// Changes to that property's value raise the PropertyChanged event.
        /// </summary>
        public bool IsCheckedArguCo
        {
            get
            {
                return _isCheckedArguCo;
            }

            set
            {
                if (_isCheckedArguCo == value)
                {
                    return;
                }

                // Gated by IsEnabledArguCo; code 19 on save, while codes 19 and 20 tick it on
                // load.
                _isCheckedArguCo = IsEnabledArguCo && value;

                RaisePropertyChanged(IsCheckedArguCoPropertyName);
            }
        }

        /// <summary>
        /// The <see cref="IsCheckedZoomCarriere" /> property's name.
        /// </summary>
        public const string IsCheckedZoomCarrierePropertyName = "IsCheckedZoomCarriere";

        private bool _isCheckedZoomCarriere;

        /// <summary>
        /// Sets and gets the IsCheckedZoomCarriere property.
        /// Changes to that property's value raise the PropertyChanged event.
        /// </summary>
        public bool IsCheckedZoomCarriere
        {
            get
            {
                return _isCheckedZoomCarriere;
            }

            set
            {
                if (_isCheckedZoomCarriere == value)
                {
                    return;
                }

                // Gated by IsEnabledZoomCarriere; code 21 on save.
                _isCheckedZoomCarriere = IsEnabledZoomCarriere && value;

                RaisePropertyChanged(IsCheckedZoomCarrierePropertyName);
            }
        }

        /// <summary>
        /// The <see cref="SelectedUser" /> property's name.
        /// </summary>
        public const string SelectedUserPropertyName = "SelectedUser";

        private User _selectedUser;

        /// <summary>
        /// Utilisateur sélectionné
        /// Sets and gets the SelectedUser property.
        /// /// </summary>
        public User SelectedUser
        {
            get
            {
                return _selectedUser;
            }

            set
            {
                // Reference comparison. Replacing the user does not recompute the ticks or the
                // enable flags; Init and AffectLogiciel do that.
                if (_selectedUser == value)
                {
                    return;
                }

                _selectedUser = value;

                RaisePropertyChanged(SelectedUserPropertyName);
            }
        }

        /// <summary>
        /// The <see cref="TextBusyIndicator" /> property's name.
        /// </summary>
        public const string TextBusyIndicatorPropertyName = "TextBusyIndicator";

        /// <summary>
        /// Sets and gets the TextBusyIndicator property.
        /// Changes to that property's value raise the PropertyChanged event.
        /// </summary>
        public string TextBusyIndicator
        {
            get
            {
                return _textBusyIndicator;
            }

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
        /// The <see cref="IsCheckedUser" /> property's name.
        /// </summary>
        public const string IsCheckedUserPropertyName = "IsCheckedUser";

        private bool _isCheckedUser;

        /// <summary>
        /// Sets and gets the IsCheckedUser property.
        /// Changes to that property's value raise the PropertyChanged event.
        /// </summary>
        public bool IsCheckedUser
        {
            get
            {
                return _isCheckedUser;
            }

            set
            {
                if (_isCheckedUser == value)
                {
                    return;
                }

                _isCheckedUser = value;

                // Only true writes the role. Clearing this flag leaves the role to the
                // IsCheckedAdmin setter.
                if (_isCheckedUser)
                {
                    // Requires a non-null SelectedUser; the same role decides read-only mode for a
                    // session user in Init.
                    SelectedUser.Role = User.ERole.User;
                }

                RaisePropertyChanged(IsCheckedUserPropertyName);
            }
        }

        /// <summary>
        /// The <see cref="IsCheckedAdmin" /> property's name.
        /// </summary>
        public const string IsCheckedAdminPropertyName = "IsCheckedAdmin";

        private bool _isCheckedAdmin;

        /// <summary>
        /// Sets and gets the IsCheckedAdmin property.
        /// Changes to that property's value raise the PropertyChanged event.
        /// </summary>
        public bool IsCheckedAdmin
        {
            get
            {
                return _isCheckedAdmin;
            }

            set
            {
                if (_isCheckedAdmin == value)
                {
                    return;
                }

                _isCheckedAdmin = value;

                if (value)
                {
                    // Any admin tick writes User.ERole.Admin, whatever non-Wordpress role the user
                    // had before.
                    SelectedUser.Role = User.ERole.Admin;
                }

                RaisePropertyChanged(IsCheckedAdminPropertyName);
            }
        }

        /// <summary>
        /// The <see cref="ListItemsCheckBox" /> property's name.
        /// </summary>
        public const string ListItemsCheckBoxPropertyName = "ListItemsCheckBox";

        private ObservableCollection<ListCheckBoxItem> _listItemsCheckBox;

        /// <summary>
        /// Sets and gets the ListItemsCheckBox property.
        /// Changes to that property's value raise the PropertyChanged event.
        /// </summary>
        public ObservableCollection<ListCheckBoxItem> ListItemsCheckBox
        {
            get
            {
                return _listItemsCheckBox;
            }

            set
            {
                if (_listItemsCheckBox == value)
                {
                    return;
                }

                _listItemsCheckBox = value;

                // Filled in Init from the Logiciel list rebuilt from the CRM products.
                RaisePropertyChanged(ListItemsCheckBoxPropertyName);
            }
        }

        #endregion properties
        #endregion methods
    }
}
