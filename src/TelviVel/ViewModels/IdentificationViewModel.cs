/*
 * Runs the login screen: the constructor prepares the login and password fields, works out whether
 * the licence and the update deadline have expired, and starts an asynchronous account refresh
 * that is followed by a search for updates. Authenticate checks the credentials against the local
 * user table, optionally through LDAP first, and then sends the session to the main page or the
 * admin page. The view is driven only through Messenger tokens such as getLogin, getPassword,
 * clearPasswordBox, displayMessageBoxWarning and showUC. Client settings are shared through the
 * static DorvoTor.ObjParametresClient and DorvoTor.ObjFichierConfig, which this class both reads
 * and writes. The update region finds a newer version either from a web service or from files in a
 * local folder, and exposes a launch link and a visibility flag.
 */
using TelviVel.Model;
using TelviVel.Services;
using GalaSoft.MvvmLight;
using GalaSoft.MvvmLight.CommandWpf;
using GalaSoft.MvvmLight.Messaging;
using System;
using System.Collections;
using System.Collections.ObjectModel;
using System.Configuration;
using System.Net;
using System.Threading.Tasks;
using System.Windows;
using System.Windows.Input;
using Microsoft.ApplicationInsights.DataContracts;
using ZendaTro;
using ZendaTro.LDAP;
using TelviVel.ServiceWelvovoClients;
using System.ServiceModel;
using System.Reflection;
using ZendaTro.Welvovo.Core;
using Version = System.Version;
using TortaTix.Wpf.Model;

namespace TelviVel.ViewModels
{
    public class IdentificationViewModel : ViewModelBase
    {
        /// <summary>
        /// Filled lazily from App.theApplicationInsightHelper by the two telemetry methods. While
        /// the application helper is null, telemetry is silently skipped.
        /// </summary>
        ApplicationInsightHelper applicationInsightHelper;
        IDataService _dataService;

        /// <summary>
        /// Both flags start true and only the constructor's checks set them to false. Those checks
        /// do not run when the constructor returns early on a first launch or when client
        /// parameters are missing.
        /// </summary>
        bool licenceExpiree = true;
        /// <summary>
        /// Filled by reference through VerifieValiditeMaj together with rappel. Authenticate
        /// refuses login while it is true.
        /// </summary>
        bool majExpiree = true;
        bool rappel;

        /// <summary>
        /// Set to true only for the three built-in administrator logins that have no user record.
        /// It sends the session straight to AdminPage, and it is reset to false at the start of
        /// each Authenticate.
        /// </summary>
        bool AdministrateurSansAccesOutils;

        /// <summary>
        /// The field is public, so writing it directly skips the PropertyChanged notification that
        /// the property setter raises.
        /// </summary>
        public UtilisateurModel _utilisateurCourant;

        public UtilisateurModel UtilisateurCourant
        {
            get { return _utilisateurCourant; }
            private set
            {
                _utilisateurCourant = value;
                RaisePropertyChanged(() => UtilisateurCourant);
            }
        }

        /// <summary>
        /// InscrireNouveauClient reads this trimmed licence number on a first launch, after
        /// Authenticate has sent the "getLicence" message.
        /// </summary>
        public string NumeroLicence
        {
            get { return _NumeroLicence; }
            set
            {
                _NumeroLicence = value;
                RaisePropertyChanged(() => NumeroLicence);
            }
        }

        private string _NumeroLicence = string.Empty;

        private bool _IsAuthenticated;

        private Visibility _Connexion1ereVisible = Visibility.Collapsed;
        /// <summary>
        /// Shown only when the constructor detects a first launch. This class never collapses it
        /// again after that.
        /// </summary>
        public Visibility Connexion1ereVisible
        {
            get
            {
                return _Connexion1ereVisible;
            }

            set
            {
                if (value != _Connexion1ereVisible)
                {
                    _Connexion1ereVisible = value;
                    RaisePropertyChanged("Connexion1ereVisible");
                }
            }
        }

        /// <summary>
        /// _version keeps the assembly version as text. VersionCourante starts with the same value,
        /// but FindMaj replaces it with the commercial version from configuration, and _version
        /// does not follow that change.
        /// </summary>
        private string _version = System.Reflection.Assembly.GetExecutingAssembly().GetName().Version.ToString();
        System.Version VersionCourante = System.Reflection.Assembly.GetExecutingAssembly().GetName().Version;
        /// <summary>
        /// The private setter raises no change notification, so a binding would not see a new
        /// value.
        /// </summary>
        public string Version
        {
            get { return _version; }
            private set
            {
                if (value != _version)
                {
                    _version = value;
                }
            }
        }

        /// <summary>
        /// Raises both names because IsNotAuthenticated is computed from this value and has no
        /// setter of its own.
        /// </summary>
        public bool IsAuthenticated
        {
            get
            {
                return _IsAuthenticated;
            }

            set
            {
                if (value != _IsAuthenticated)
                {
                    _IsAuthenticated = value;
                    RaisePropertyChanged("IsAuthenticated");
                    RaisePropertyChanged("IsNotAuthenticated");
                }
            }
        }

        public bool IsNotAuthenticated
        {
            get { return !IsAuthenticated; }
        }

        /// <summary>
        /// FindMaj replaces the whole collection when an update is found. Items are never added to
        /// it one by one.
        /// </summary>
        private ObservableCollection<MajInfo> _InfosMaj;
        public ObservableCollection<MajInfo> InfosMaj
        {
            get
            {
                return _InfosMaj;
            }

            set
            {
                if (value != _InfosMaj)
                {
                    _InfosMaj = value;
                    RaisePropertyChanged("InfosMaj");
                }
            }
        }

        /// <summary>
        /// Returns before creating any command if client parameters were never loaded, so every
        /// command property stays null in that case. On a first launch it returns right after
        /// showing the registration panel, which skips LoadMaj, the login prefill and the licence
        /// check.
        /// </summary>
        public IdentificationViewModel(IDataService dataService)
        {
            if (DorvoTor.ObjParametresClient == null) return;
            
            _dataService = dataService;

            // definition des commandes concernant la page d'authentification
            AuthenticateCommand = new RelayCommand(Authenticate);
            GetTbLoginFocusCommand = new RelayCommand(GetTbLoginFocus);
            LoadMajPageCommand = new RelayCommand(LoadMajPage);
            LoadHotlinePageCommand = new RelayCommand(LoadHotlinePage);
            GetMajCommand = new RelayCommand(GetMaj);

            VisibilityMaj = Visibility.Collapsed;

            Connexion1ereVisible = Visibility.Collapsed;

            // Everything below dereferences UtilisateurCourant.unUtilisateur without a null check,
            // so the data service must return a user model with an inner user.
            UtilisateurCourant = _dataService.GetUtilisateur();

            if (EstPremierLancement())
            {
                Connexion1ereVisible = Visibility.Visible;
                return;
            }

            // LoadMaj is async void and is not awaited. The constructor carries on while the
            // account request is pending, and FindMaj runs later in the continuation.
            LoadMaj();

            // In LDAP mode the login defaults to the Windows user name. If exactly one local
            // record matches that name, its stored password is copied in, so the password field
            // can be prefilled.
            if (DorvoTor.ObjParametresClient.AuthentificationLDAP)
            {
                UtilisateurCourant.unUtilisateur.Login = Environment.UserName;

                ArrayList listeUtilisateur = Utilisateur.ListeUtilisateur(Environment.UserName, null, null, null, false);
                if (listeUtilisateur.Count == 1)
                {
                    UtilisateurCourant.unUtilisateur.Mdp = ((Utilisateur)listeUtilisateur[0]).Mdp;
                }
            }
            else
            {
                UtilisateurCourant.unUtilisateur.Login = DorvoTor.ObjFichierConfig.NomUtilisateur;
            }

            // Puts the focus on the password box when a login is already known, and on the login
            // box otherwise.
            if (!string.IsNullOrEmpty(UtilisateurCourant.unUtilisateur.Login))
            {
                Messenger.Default.Send<string>(string.Empty, "getPasswordBoxFocus");
            }
            else
            {
                Messenger.Default.Send<string>(string.Empty, "getLoginBoxFocus");
            }

            if (DorvoTor.ObjParametresClient != null)
            {
                //Vérifre date de fin licence
                DateTime dFin = DorvoTor.ObjParametresClient.DateExpirationLicence;
                // The single & evaluates both operands. The comparison uses dates only, so a
                // licence that expires on day D still allows login on day D and is expired from
                // day D+1. An inactive account counts as expired whatever its date.
                if (DorvoTor.ObjParametresClient.DateExpirationLicence.Date < System.DateTime.Now.Date | !DorvoTor.ObjParametresClient.Actif)
                {
                    licenceExpiree = true;
                }
                else
                {
                    licenceExpiree = false;
                }
            }

            //Vérifre date limite MAJ
            ZendaTro.DorvoTor.VerifieValiditeMaj(null, ref majExpiree, ref rappel);            
        }

        /// <summary>
        /// Sends an event tracking telemetry to Azure
        /// </summary>
        public void SendEventTrackingTelemetry(string eventMsg)
        {
            // Caches the application helper on first use, so later calls reuse it.
            if (applicationInsightHelper == null) { applicationInsightHelper = App.theApplicationInsightHelper; }
            if (applicationInsightHelper != null)
            {
                EventTelemetry evt = new EventTelemetry(eventMsg);
                applicationInsightHelper.TrackEvent(evt);
            }
        }

        /// <summary>
        /// Records a page view. Authenticate calls this with "MainPage" only after SetUserName, so
        /// the view is tied to the user.
        /// </summary>
        public void SendTrackingTelemetry(string pageName)
        {
            if (applicationInsightHelper == null) { applicationInsightHelper = App.theApplicationInsightHelper; }
            if (applicationInsightHelper != null)
            {
                PageViewTelemetry pageView = new PageViewTelemetry(pageName);
                applicationInsightHelper.TrackPageView(pageView);
            }
        }

        /// <summary>
        /// Opens the page through the shell with the default handler for the URL, then logs an
        /// event.
        /// </summary>
        private void LoadMajPage()
        {
            System.Diagnostics.Process.Start("http://www.editeur.example/maj.html");
            SendEventTrackingTelemetry("Chargement de Maj.Html");
        }

        private void LoadHotlinePage()
        {
            System.Diagnostics.Process.Start("http://www.editeur.example/assistance-welvovo.html");
            SendEventTrackingTelemetry("Chargement de Assistance Page HTML");
        }

        /// <summary>
        /// Uses the same focus rule as the constructor, so after a failed attempt a known login
        /// sends the user back to the password box.
        /// </summary>
        private void GetTbLoginFocus()
        {
            if (!string.IsNullOrEmpty(UtilisateurCourant.unUtilisateur.Login))
            {
                Messenger.Default.Send<string>(string.Empty, "getPasswordBoxFocus");
            }
            else
            {
                Messenger.Default.Send<string>(string.Empty, "getLoginBoxFocus");
            }
        }

        /// <summary>
        /// Checks run in a fixed order: registration on a first launch, user lookup, LDAP check and
        /// provisioning, local password, licence, update deadline, then role. When no record
        /// matches, the built-in administrator logins are tried. Any exception is logged and
        /// reported as a generic error, and the finally block always restores the cursor, including
        /// on early returns.
        /// </summary>
        private void Authenticate()
        {
            if (DorvoTor.ObjParametresClient == null) return;

            // MvvmLight delivers these messages synchronously, so the view's handlers have written
            // the login and password into UtilisateurCourant before the next line runs.
            Messenger.Default.Send<string>(string.Empty, "getLogin");
            Messenger.Default.Send<string>(string.Empty, "getPassword");

            ArrayList listeUtilisateur = null;

            // Indique si l'administrateur n'a pas accés à la fiche opérateur et par conséquent a directement accés à l'interface d'administration.
            AdministrateurSansAccesOutils = false;
            // Set only in the normal user branch. For the built-in administrator logins it keeps
            // its default value when it is passed to Profil.renvoiProfil.
            DorvoTor.eRole roleUtilisateur = default(DorvoTor.eRole);

            try
            {
                Messenger.Default.Send<Cursor>(Cursors.Wait, "changeCursor");

                // On a first launch the typed login and password are treated as client account
                // credentials plus a licence. If registration fails, the attempt ends with a
                // warning.
                if (EstPremierLancement())
                {
                    Messenger.Default.Send<string>(string.Empty, "getLicence");

                    if (InscrireNouveauClient())
                    {
                        // Reloads client parameters after a successful registration so the checks
                        // below see what registration stored.
                        DorvoTor.ObjParametresClient = ParametresClient.ListeParametresClient();
                    }
                    else
                    {
                        Messenger.Default.Send<string>("Identifiants incorrects.", "displayMessageBoxWarning");
                        IsAuthenticated = false;
                        Messenger.Default.Send<string>(null, "clearPasswordBox");
                        GetTbLoginFocus();
                        return;
                    }
                }

                // Recherche de l'utilisateur
                listeUtilisateur = Utilisateur.ListeUtilisateur(UtilisateurCourant.unUtilisateur.Login.Trim(), null, null, null, false);

                if (DorvoTor.ObjParametresClient.AuthentificationLDAP)
                {
                    LDAPAuthentification objLDAP = new LDAPAuthentification();
                    LDAPUtilisateur unUtilisateurLDAP = new LDAPUtilisateur();
                    // A null result means the directory rejected the login and password. Both are
                    // trimmed before they are sent.
                    unUtilisateurLDAP = objLDAP.Authentifier(UtilisateurCourant.unUtilisateur.Login.Trim(), UtilisateurCourant.unUtilisateur.Mdp.Trim());

                    if (unUtilisateurLDAP != null)
                    {
                        Utilisateur LDAPUser = null;
                        // For an existing local user, the record is kept and its stored password
                        // is replaced by the one the directory accepted. This lets the local
                        // password comparison further down succeed.
                        if (listeUtilisateur.Count == 1)
                        {
                            LDAPUser = (Utilisateur)listeUtilisateur[0];
                            LDAPUser.Mdp = UtilisateurCourant.unUtilisateur.Mdp.Trim();
                        }
                        else
                        {
                            // A first LDAP login creates a new local record of type LDAP. The
                            // Collaborateur role passed here is replaced by the group mapping
                            // below.
                            LDAPUser = new Utilisateur(UtilisateurCourant.unUtilisateur.Login, unUtilisateurLDAP.Nom, unUtilisateurLDAP.Prenom, UtilisateurCourant.unUtilisateur.Mdp, string.Empty, string.Empty, string.Empty, DateTime.Now, string.Empty, DateTime.Now, string.Empty, false, string.Empty, null, false, string.Empty, string.Empty, string.Empty, DorvoTor.eRole.Collaborateur, Utilisateur.eTypeConnexion.LDAP);
                        }

                        ArrayList tabProfils = Profil.ListeProfils(DorvoTor.eRole.Inconnu, false);

                        //déclaration variables profils
                        Profil LDAPAdmin = null;
                        Profil LDAPContributeur = null;
                        Profil LDAPUser2 = null;

                        //attribution rôle par défaut
                        LDAPUser.RoleParDefaut = DorvoTor.eRole.Inconnu;

                        // Cancelled profiles are ignored. An administrator group match always
                        // wins, whatever the list order. A supervisor or collaborator match
                        // applies only while the role is still Inconnu, so between those two the
                        // profile listed first wins. With no matching group the role stays
                        // Inconnu, and login is later refused with the "no role" message.
                        foreach (Profil unProfil in tabProfils)
                        {
                            if ((unProfil.Annulation == false) & (unProfil.Role == DorvoTor.eRole.Administrateur))
                            {
                                LDAPAdmin = unProfil;
                                if (unUtilisateurLDAP.Groupes.Contains(LDAPAdmin.GroupeLDAP))
                                {
                                    LDAPUser.RoleParDefaut = LDAPAdmin.Role;
                                }
                            }

                            if ((unProfil.Annulation == false) & (unProfil.Role == DorvoTor.eRole.Superviseur))
                            {
                                LDAPContributeur = unProfil;
                                if (unUtilisateurLDAP.Groupes.Contains(LDAPContributeur.GroupeLDAP) & (LDAPUser.RoleParDefaut == DorvoTor.eRole.Inconnu))
                                {
                                    LDAPUser.RoleParDefaut = LDAPContributeur.Role;
                                }
                            }

                            if ((unProfil.Annulation == false) & (unProfil.Role == DorvoTor.eRole.Collaborateur))
                            {
                                LDAPUser2 = unProfil;
                                if (unUtilisateurLDAP.Groupes.Contains(LDAPUser2.GroupeLDAP) & (LDAPUser.RoleParDefaut == DorvoTor.eRole.Inconnu))
                                {
                                    LDAPUser.RoleParDefaut = LDAPUser2.Role;
                                }
                            }

                        }

                        // Saves the record as an update when it already existed and as an insert
                        // when it is new. Reading it back afterwards gives the local check a count
                        // of 1 and the stored password.
                        if (listeUtilisateur.Count == 1)
                        {
                            LDAPUser.Update();
                        }
                        else
                        {
                            LDAPUser.Insert();
                        }

                        listeUtilisateur = Utilisateur.ListeUtilisateur(UtilisateurCourant.unUtilisateur.Login.Trim(), null, null, null, false);
                    }
                    else if (listeUtilisateur.Count == 1)
                    {
                        // The directory refused the credentials. A local record of type LDAP is
                        // rejected at once, while records of other types fall through to the local
                        // password check.
                        if (((Utilisateur)(listeUtilisateur[0])).typeConnexion == Utilisateur.eTypeConnexion.LDAP)
                        {
                            Messenger.Default.Send<string>("Login incorrect.", "displayMessageBoxWarning");
                            IsAuthenticated = false;
                            Messenger.Default.Send<string>(null, "clearPasswordBox");
                            GetTbLoginFocus();
                            return;
                        }
                    }
                }

                // The stored password is compared exactly, and case-sensitively, with the trimmed
                // input.
                if (listeUtilisateur.Count == 1)
                {
                    if (((Utilisateur)(listeUtilisateur[0])).Mdp == UtilisateurCourant.unUtilisateur.Mdp.Trim())
                    {
                        // A licence or update-deadline failure only shows a message. These two
                        // branches do not change IsAuthenticated or clear the password box.
                        if (!licenceExpiree)
                        {
                            if (!majExpiree)
                            {
                                if (((Utilisateur)(listeUtilisateur[0])).RoleParDefaut != DorvoTor.eRole.Inconnu)
                                {
                                    IsAuthenticated = true;
                                    // Replaces the typed credentials with the full database
                                    // record. Later steps, such as saving the login to the config
                                    // file, read this record.
                                    UtilisateurCourant.unUtilisateur = (Utilisateur)listeUtilisateur[0];
                                    //On utilise les rôles Admin (Administrateur), User (Contributeur) ou Gestionnaire (Utilisateur)
                                    roleUtilisateur = UtilisateurCourant.unUtilisateur.RoleParDefaut;
                                    if (roleUtilisateur == DorvoTor.eRole.Administrateur)
                                    {
                                        UtilisateurCourant.IsAdmin = true;
                                    }
                                    else
                                    {
                                        UtilisateurCourant.IsAdmin = false;
                                    }
                                }
                                else
                                {
                                    Messenger.Default.Send<string>("Aucun rôle n'a été défini pour cet utilisateur. Veuillez contacter l'administrateur du logiciel.", "displayMessageBoxWarning");
                                    IsAuthenticated = false;
                                    Messenger.Default.Send<string>(null, "clearPasswordBox");
                                    GetTbLoginFocus();
                                }
                            }
                            else
                            {
                                Messenger.Default.Send<string>("La date de validité de votre mise à jour est dépassée.", "displayMessageBoxWarning");
                            }
                        }
                        else
                        {
                            Messenger.Default.Send<string>("Votre licence est expirée.", "displayMessageBoxWarning");
                        }
                    }
                    else
                    {
                        IsAuthenticated = false;
                        Messenger.Default.Send<string>(null, "clearPasswordBox");
                        GetTbLoginFocus();
                        Messenger.Default.Send<string>("Mot de passe incorrect.", "displayMessageBoxWarning");
                    }
                }
                else
                {
                    //Si l'utilisateur est l'administrateur Welvovo, on lui donne directement accés à l'interface d'administration.
                    if ((UtilisateurCourant.unUtilisateur.Login.Trim().ToUpper() == "EDITEUR") & (UtilisateurCourant.unUtilisateur.Mdp.Trim().ToUpper() == "<MOT_DE_PASSE_MAINTENANCE>"))
                    {
                        // The first built-in pair, compared after trimming and upper-casing, so
                        // case does not matter. It builds an in-memory administrator record of
                        // connection type Espace with Onyx set, and no database record is
                        // involved.
                        AdministrateurSansAccesOutils = true;
                        IsAuthenticated = true;
                        UtilisateurCourant.unUtilisateur = new Utilisateur("EDITEUR", "Administrateur EDITEUR", String.Empty, "<mot_de_passe_maintenance>", String.Empty, String.Empty, String.Empty, System.DateTime.Now, "Admin", System.DateTime.Now, "Admin", false, String.Empty, null, true, String.Empty, String.Empty, String.Empty, DorvoTor.eRole.Administrateur, Utilisateur.eTypeConnexion.Espace);
                        UtilisateurCourant.IsAdmin = true;
                        UtilisateurCourant.unUtilisateur.Onyx = true;
                    }
                    //Si l'utilisateur est l'administrateur client, on lui donne directement accés à l'interface d'administration.
                    else if ((UtilisateurCourant.unUtilisateur.Login.Trim().ToUpper() == "WELVOVO") & (UtilisateurCourant.unUtilisateur.Mdp.Trim().ToUpper() == "<MOT_DE_PASSE_ADMIN>"))
                    {
                        // The second built-in pair is handled the same way, but the record it
                        // builds uses the login "Admin" instead of the typed one.
                        AdministrateurSansAccesOutils = true;
                        IsAuthenticated = true;
                        UtilisateurCourant.unUtilisateur = new Utilisateur("Admin", "Administrateur WELVOVO", String.Empty, "<mot_de_passe_admin>", String.Empty, String.Empty, String.Empty, System.DateTime.Now, "Admin", System.DateTime.Now, "Admin", false, String.Empty, null, true, String.Empty, String.Empty, String.Empty, DorvoTor.eRole.Administrateur, Utilisateur.eTypeConnexion.Espace);
                        UtilisateurCourant.IsAdmin = true;
                        UtilisateurCourant.unUtilisateur.Onyx = true;
                    }
                    //Si l'utilisateur est l'administrateur client, on lui donne directement accés à l'interface d'administration.
                    else if ((UtilisateurCourant.unUtilisateur.Login.ToUpper() == DorvoTor.ObjParametresClient.CodeClient.ToUpper()) & (UtilisateurCourant.unUtilisateur.Mdp.ToUpper() == DorvoTor.ObjParametresClient.Mdp.ToUpper()))
                    {
                        // Checks against the client code and password stored in client parameters.
                        // Unlike the two pairs above, the input is upper-cased but not trimmed,
                        // and Onyx is not set.
                        AdministrateurSansAccesOutils = true;
                        IsAuthenticated = true;
                        UtilisateurCourant.unUtilisateur = new Utilisateur(DorvoTor.ObjParametresClient.CodeClient, "Administrateur" + DorvoTor.ObjParametresClient.Nom, String.Empty, DorvoTor.ObjParametresClient.Mdp, String.Empty, String.Empty, String.Empty, System.DateTime.Now, "Admin", System.DateTime.Now, "Admin", false, String.Empty, null, true, String.Empty, String.Empty, String.Empty, DorvoTor.eRole.Administrateur, Utilisateur.eTypeConnexion.Espace);
                        UtilisateurCourant.IsAdmin = true;
                    }
                    else
                    {
                        Messenger.Default.Send<string>("Login incorrect.", "displayMessageBoxWarning");
                        IsAuthenticated = false;
                        Messenger.Default.Send<string>(null, "clearPasswordBox");
                        GetTbLoginFocus();
                    }
                }
                if (IsAuthenticated)
                {
                    // Looks up the profile for the role. On the built-in administrator path the
                    // role is still its default value.
                    UtilisateurCourant.theProfil = Profil.renvoiProfil(roleUtilisateur);

                    if (AdministrateurSansAccesOutils == true)
                    {
                        // Dans le cas de l'utilisateur de maintenance, on gère les ACLs et on affiche directement la page d'administration.
                        // Il n'existe pas de fiche utilisateur corespondant à ce login.
                        ViewModelLocator.AdminPageVM.IsCloseEnabled = false;
                        // Built-in administrator sessions go straight to the admin page with
                        // closing disabled. They do not set DorvoTor.UtilisateurCourant and send
                        // no main-page telemetry.
                        Messenger.Default.Send<string>("AdminPage", "showUC");
                    }
                    else
                    {
                        // Publishes the database user globally before the main page, the news
                        // check and telemetry use it.
                        DorvoTor.UtilisateurCourant = UtilisateurCourant.unUtilisateur;
                        // Contrôle des actualités welvovo
                        ViewModelLocator.MainVM.CheckNewActuNotification();

                        // placé ici pour que le UserName de l'application soit setté pour le loggin de nouvelle connexion sur Azure
                        App.theApplicationInsightHelper.SetUserName();
                        // Sent after SetUserName so the page view is linked to the logged-in user.
                        SendTrackingTelemetry("MainPage");

                        Messenger.Default.Send<string>(string.Empty, "loadBandeauDeroulant");

                        Messenger.Default.Send<string>(string.Empty, "loadRotationAlerteActu");

                        // Mise à jour du fichier de config pour l'ouverture en mode application de Welvovo avec l'utilisateur courant.
                        if (UtilisateurCourant.unUtilisateur.Login.Trim().ToUpper() != DorvoTor.ObjParametresClient.CodeClient.ToUpper())
                        {
                            // Remembers the login in the config file unless it is the client code.
                            // The next non-LDAP start prefills it from NomUtilisateur in the
                            // constructor.
                            DorvoTor.ObjFichierConfig.NomUtilisateur = UtilisateurCourant.unUtilisateur.Login.Trim();
                            DorvoTor.ObjFichierConfig.majNomUtilisateur(UtilisateurCourant.unUtilisateur.Login.Trim());
                        }
                    }
                }

            }

            catch (Exception ex)
            {
                // Any failure, including one inside the LDAP, profile or database calls, is logged
                // under the WPF category and shown as a generic warning.
                LoggingManager.LogException(ex, string.Format("IdentificationViewModel.Authenticate : "), LoggingManager.eTypeLogApplication.WPF);
                Messenger.Default.Send<string>("Une erreur est survenue lors de l'identification.", "displayMessageBoxWarning");
            }
            finally
            {
                // Sending a null cursor returns the view to its normal cursor.
                Messenger.Default.Send<Cursor>(null, "changeCursor");
            }
        }

        /// <summary>
        /// Renvoie True si c'est le premier lancement de l'appli
        /// </summary>
        private bool EstPremierLancement()
        {
            // A first launch requires both conditions: the first-installation flag is set and no
            // client code has been stored yet.
            if (DorvoTor.ObjParametresClient.PremiereInstallation & string.IsNullOrEmpty(DorvoTor.ObjParametresClient.CodeClient))
            {
                return true;
            }
            return false;
        }

        /// <summary>
        /// Writes the typed login, password and licence into client parameters, then checks them.
        /// The licence must be at least 4 characters long, and its last 4 characters must pass
        /// VerifClesControle with the login and password. The parameters are then persisted, and
        /// the licence is interpreted with its dashes removed. For example, "ABCD-1234" sends
        /// "1234" to the key check and "ABCD1234" to InterpreteNumLicenceClient.
        /// </summary>
        private bool InscrireNouveauClient()
        {
            DorvoTor.ObjParametresClient.CodeClient = UtilisateurCourant.unUtilisateur.Login.Trim();
            DorvoTor.ObjParametresClient.Mdp = UtilisateurCourant.unUtilisateur.Mdp.Trim();
            DorvoTor.ObjParametresClient.DateDerniereConnexionOK = DateTime.Now;
            DorvoTor.ObjParametresClient.NumeroLicenceActuelle = NumeroLicence.Trim();
            // The && chain short-circuits, so Substring only runs on a string of 4 or more
            // characters, and nothing is persisted when the key check fails.
            if (!string.IsNullOrEmpty(DorvoTor.ObjParametresClient.NumeroLicenceActuelle) && DorvoTor.ObjParametresClient.NumeroLicenceActuelle.Length >= 4 && DorvoTor.VerifClesControle(DorvoTor.ObjParametresClient.NumeroLicenceActuelle.Substring(DorvoTor.ObjParametresClient.NumeroLicenceActuelle.Length - 4, 4), UtilisateurCourant.unUtilisateur.Login.Trim(), UtilisateurCourant.unUtilisateur.Mdp.Trim()) && DorvoTor.ObjParametresClient.UpdateParametresClient(false) >= 0)
            {
                if (DorvoTor.InterpreteNumLicenceClient(DorvoTor.ObjParametresClient.NumeroLicenceActuelle.Replace("-", string.Empty).Trim(), false))
                {
                    return true;
                }
                // The parameters were already saved above, so after an interpretation failure the
                // cleared values are saved again.
                DorvoTor.ObjParametresClient.CodeClient = string.Empty;
                DorvoTor.ObjParametresClient.Mdp = string.Empty;
                DorvoTor.ObjParametresClient.DateDerniereConnexionOK = default(DateTime);
                DorvoTor.ObjParametresClient.NumeroLicenceActuelle = string.Empty;
                DorvoTor.ObjParametresClient.UpdateParametresClient(false);
            }
            else
            {
                // Nothing was persisted on this path, so the fields are cleared in memory only.
                DorvoTor.ObjParametresClient.CodeClient = string.Empty;
                DorvoTor.ObjParametresClient.Mdp = string.Empty;
                DorvoTor.ObjParametresClient.DateDerniereConnexionOK = default(DateTime);
                DorvoTor.ObjParametresClient.NumeroLicenceActuelle = string.Empty;
            }
            return false;
        }

        /// <summary>
        /// Hides the update banner and runs a fresh update search, without the account refresh,
        /// before clearing the password. The login is kept, so the focus goes back to the password
        /// box.
        /// </summary>
        public void Logout()
        {
            VisibilityMaj = Visibility.Collapsed;
            FindMaj();

            Messenger.Default.Send<string>(null, "clearPasswordBox");
            IsAuthenticated = false;
            Messenger.Default.Send<string>(string.Empty, "getPasswordBoxFocus");
        }

        #region Commands

        public RelayCommand AuthenticateCommand { get; set; }
        public RelayCommand GetTbLoginFocusCommand { get; set; }
        public RelayCommand LoadMajPageCommand { get; set; }
        public RelayCommand LoadHotlinePageCommand { get; set; }
        public RelayCommand GetMajCommand { get; set; }

        #endregion

        #region mise à jour

        /// <summary>
        /// VersionCourante is replaced by the configured commercial version before the comparison.
        /// IsMajDispo fills VersionMaj and MajLink, and the release notes are then requested for
        /// VersionMaj.
        /// </summary>
        private void FindMaj()
        {
            ObtenirVersionCommercialeActuelle(ref VersionCourante);

            if (IsMajDispo())
            {
                InfosMaj = new ObservableCollection<MajInfo>(_dataService.GetMajInfos(VersionMaj));

                VisibilityMaj = Visibility.Visible;
            }
        }

        /// <summary>
        /// MajLink holds either a download URL or a local file path, and either one is opened
        /// through the shell.
        /// </summary>
        private void GetMaj()
        {
            System.Diagnostics.Process.Start(MajLink);
        }

        /// <summary>
        /// Searches for updates only after the account refresh succeeds or is skipped.
        /// </summary>
        private async void LoadMaj()
        {
            if (await MettreLicenceEnConformiteAsync())
            {
                FindMaj();
            }
        }

        /// <summary>
        /// Returns true in design mode or when there is no connection, because the check is then
        /// skipped. It also returns true once the server answers "OK", even if sending install
        /// information fails. Any other answer is logged and returns false, which suppresses the
        /// update search.
        /// </summary>
        private async Task<bool> MettreLicenceEnConformiteAsync()
        {
            if (!IsInDesignMode && _dataService.CheckConnection())
            {
                string reponse = await _dataService.RecupererInfoCompteClientAsync(DorvoTor.ObjFichierConfig.TestProduction);
                if (reponse == "OK")
                {
                    try
                    {
                        // A failure here is logged in two places but does not stop the
                        // last-connection date from being recorded.
                        _dataService.MAJInfoInstallClient();
                    }
                    catch (Exception ex)
                    {
                        LoggingManager.LogException(ex, string.Format("IdentificationViewModel.MAJInfoInstallClient(): Problème de mise à jour des infos d'install du client : {0}", reponse), LoggingManager.eTypeLogApplication.WPF);
                        LoggingManager.LogException(string.Format("IdentificationViewModel.MAJInfoInstallClient(): Problème de mise à jour des infos d'install du client : {0}", reponse), DorvoTor.ObjParametresClient);
                    }
                    // Records a successful contact with the client account and persists it.
                    DorvoTor.ObjParametresClient.DateDerniereConnexionOK = DateTime.Now;
                    DorvoTor.ObjParametresClient.UpdateParametresClient(false);
                }
                else
                {
                    LoggingManager.LogException(string.Format("IdentificationViewModel.MettreLicenceEnConformite(): Problème d'accès au compte client : {0}", reponse), DorvoTor.ObjParametresClient);
                    return false;
                }
            }

            return true;
        }

        /// <summary>
        /// An empty string means no update was found. Each search method resets it before looking.
        /// </summary>
        private string MajLink { get; set; }

        private Version VersionMaj { get; set; }

        private Visibility _visibilityMaj = Visibility.Collapsed;
        public Visibility VisibilityMaj
        {
            get { return _visibilityMaj; }
            private set
            {
                _visibilityMaj = value;
                RaisePropertyChanged(() => VisibilityMaj);
            }
        }

        private bool IsMajDispo()
        {
            string path = ObtenirCheminMaj();

            if (IsCheminHttp(path))
            {
                return IsMajHttpDispo(path);
            }

            return IsMajLocaleDispo(path);
        }

        /// <summary>
        /// A configured update path takes priority over the built-in download address.
        /// </summary>
        private string ObtenirCheminMaj()
        {
            if (!string.IsNullOrEmpty(DorvoTor.PathApplicationMaj))
            {
                return DorvoTor.PathApplicationMaj;
            }
            return "http://www.editeur.example/telechargementMaj.ashx";
        }

        /// <summary>
        /// The link carries the escaped client code, the password and the first three version
        /// components, for example "5.3.1". Null credentials become empty strings.
        /// </summary>
        private bool IsMajHttpDispo(string cheminMaj)
        {
            MajLink = string.Empty;
            // ObtenirVersionMaj returns 0.0 on any error. That value never exceeds the current
            // version, so no link is built.
            VersionMaj = ObtenirVersionMaj();
            if (VersionMaj > VersionCourante)
            {
                MajLink = string.Format("{0}?cc={1}&p={2}&v={3}", cheminMaj, Uri.EscapeDataString(DorvoTor.ObjParametresClient.CodeClient ?? string.Empty), Uri.EscapeDataString(DorvoTor.ObjParametresClient.Mdp ?? string.Empty), VersionMaj.ToString(3));
            }

            return MajLink != string.Empty;
        }

        /// <summary>
        /// Keeps the file with the highest version above the current one. For example, with current
        /// version 5.1.0, files setup_5.2.0.exe and setup_5.3.0.exe give setup_5.3.0.exe.
        /// Directory.GetFiles throws if the folder does not exist, and nothing here catches that.
        /// </summary>
        private bool IsMajLocaleDispo(string cheminMaj)
        {
            MajLink = string.Empty;
            // new Version() is 0.0, so any parsed file version above the current one replaces it.
            VersionMaj = new Version();

            foreach (string fileMaj in System.IO.Directory.GetFiles(cheminMaj))
            {
                Version versionFichier = ObtenirVersion(fileMaj);
                if (versionFichier > VersionCourante && versionFichier > VersionMaj)
                {
                    MajLink = fileMaj;
                    VersionMaj = versionFichier;
                }
            }

            return MajLink != string.Empty;
        }

        /// <summary>
        /// Reads the "Version" value from the applicationSettings section of the exe's
        /// configuration. If the section is missing, or on any error, the error is logged where
        /// relevant and the caller's version is left as it was.
        /// </summary>
        private void ObtenirVersionCommercialeActuelle(ref Version version)
        {
            try
            {
                ClientSettingsSection clientSettings = (ClientSettingsSection)System.Configuration.ConfigurationManager.OpenExeConfiguration(ConfigurationUserLevel.None).GetSection("applicationSettings/Dordabex.My.MySettings");

                if (clientSettings != null)
                {
                    version = new Version(clientSettings.Settings.Get("Version").Value.ValueXml.InnerText);
                }

            }
            catch (Exception ex)
            {
                LoggingManager.LogException(ex, "IdentificationVM.ObtenirVersionCommercialeActuelle()", LoggingManager.eTypeLogApplication.WPF);
            }
        }

        /// <summary>
        /// Parses the text between the last '_' and the last '.', for example "setup_5.3.0.exe"
        /// gives "5.3.0". A name without '_', a bad span such as one with no '.', or a single
        /// number like "5" all give 0.0.
        /// </summary>
        private Version ObtenirVersion(string nomFichier)
        {
            Version version;

            if (nomFichier.LastIndexOf('_') >= 0)
            {
                try
                {
                    version = new Version(nomFichier.Substring(nomFichier.LastIndexOf('_') + 1,
                                                        nomFichier.LastIndexOf('.') - nomFichier.LastIndexOf('_') - 1));
                }
                catch
                {
                    version = new Version();
                }
            }
            else
            {
                return new Version();
            }

            return version;
        }

        /// <summary>
        /// Sets the endpoint to use the default web proxy, replaces the process-wide
        /// WebRequest.DefaultWebProxy, and asks the service for the available version. The bool
        /// argument is true when TestProduction equals "OUI". On error the client is aborted, not
        /// closed, and 0.0 is returned.
        /// </summary>
        private Version ObtenirVersionMaj()
        {
            ServiceWelvovoClientsClient svc = null;
            try
            {
                svc = new ServiceWelvovoClientsClient();
                if (svc != null)
                {
                    ((BasicHttpBinding)svc.Endpoint.Binding).UseDefaultWebProxy = true;
                    WebRequest.DefaultWebProxy = Proxy.CreerProxy(false, null);
                    ServiceWelvovoClients.Version version = svc.ObtenirVersionMajDisponible(DorvoTor.ObjParametresClient.CodeClient, DorvoTor.ObjParametresClient.Mdp, DorvoTor.ObjFichierConfig.TestProduction == "OUI");
                    svc.Close();

                    return new Version(version._Major, version._Minor, version._Build);
                }
                else
                {
                    return new Version();
                }
            }
            catch (Exception ex)
            {
                if (svc != null)
                {
                    svc.Abort();
                }
                LoggingManager.LogException(ex, "ucMaj.ObtenirVersionMaj()", LoggingManager.eTypeLogApplication.WPF);
                return new Version();
            }
        }

        private bool IsCheminHttp(string adresse)
        {
            return adresse.StartsWith("http://") || adresse.StartsWith("https://");
        }

        #endregion

        /// <summary>
        /// Adds nothing beyond the base cleanup. Messenger registrations and the cached telemetry
        /// helper are left untouched.
        /// </summary>
        public override void Cleanup()
        {
            base.Cleanup();
        }
    }

}
