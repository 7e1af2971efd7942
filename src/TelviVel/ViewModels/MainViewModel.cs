/*
 * Backs the home window: it holds the current user, the enabled state of each licensed tool and
 * the latest news date, and turns button commands into actions. Most actions either start a file,
 * web page or store app with Process.Start or send MVVM Light Messenger messages on string tokens
 * that the views listen for. The constructor pulls the user, web service status and info lines
 * from the data service, wires every command, builds the title and news caption, then sends
 * "closeSplashScreen" last. The can-methods recompute the licence flags from the user's Logiciel
 * flags each time WPF re-queries the commands. Each action sends an Application Insights page-view
 * or event record.
 */
#region Reference

using ZendaTro;
using System;
using System.Reflection;
using System.IO;
using System.Windows;
using TelviVel.Services;
using GalaSoft.MvvmLight;
using GalaSoft.MvvmLight.CommandWpf;
using GalaSoft.MvvmLight.Messaging;
using TelviVel.Model;
using System.Windows.Input;
using Welvovo.Windows8AppUtils;
using System.Xml;
using System.Linq;
using ZendaTro.Welvovo.Core;
using System.ServiceModel;
using Microsoft.ApplicationInsights.DataContracts;
using Microsoft.ApplicationInsights;
using Microsoft.ApplicationInsights.Extensibility;
using TelviVel.Views;
using System.Collections.Generic;
using System.Configuration;
using System.Diagnostics;
using System.Security.Principal;
using System.Security.AccessControl;
using Microsoft.VisualBasic.Devices;


#endregion

namespace TelviVel.ViewModels
{
    public class MainViewModel : ViewModelBase
    {
        #region Fields

        /// <summary>
        /// Instance Initialization of The ApplicationInsightHelper Helper "Singleton Design Pattern"
        /// </summary>
        private ApplicationInsightHelper applicationInsightHelper;

        /// <summary>
        /// Injected through the constructor and used for the user, the web service start-up, the
        /// info lines and the Internet check before the news page opens.
        /// </summary>
        private IDataService _dataService;

        /// <summary>
        /// Taken from ViewModelLocator in the constructor; left null if that lookup throws, and
        /// read later by Logout and CanDoLogout.
        /// </summary>
        private IdentificationViewModel IdentVM;

        private bool _progressRingVisible;

        /// <summary>
        /// The Is...Enabled flags below are not set from the constructor;
        /// canLoadMethodesCommerciales and canLoadArgummentairescommerciaux rewrite them each time
        /// the matching command's CanExecute is queried.
        /// </summary>
        private bool _isMethodCommercEnabled;

        private bool _isMethodCoStatDirigeantEnabled;

        private bool _isMethodCoStatConjointEnabled;

        private bool _isMethodCoStratRemuEnabled;

        private bool _isMethodCoStratRetrEnabled;

        private bool _isMethodCoEREEnabled;

        private bool _isArgCommercEnabled;

        private bool _isArgCRetraiteExpressEnabled;

        private bool _isArgCAuditEnabled;

        /// <summary>
        /// Drives the news badge; only CheckNewActuNotification sets it.
        /// </summary>
        private bool _isNotifActuVisible;

        #endregion Fields

        #region Properties

        public bool ProgressRingVisible
        {
            get
            {
                return _progressRingVisible;
            }
            set
            {
                if (value == _progressRingVisible)
                {
                    return;
                }

                _progressRingVisible = value;
                RaisePropertyChanged(() => ProgressRingVisible);
            }
        }

        public bool IsMethodCommercEnabled
        {
            get
            {
                return _isMethodCommercEnabled;
            }
            set
            {
                // The equality guard matters here because the can-methods assign these flags on
                // every command re-query, so unchanged values must not raise PropertyChanged and
                // refresh the bindings each time.
                if (value == _isMethodCommercEnabled)
                {
                    return;
                }

                _isMethodCommercEnabled = value;
                RaisePropertyChanged(() => IsMethodCommercEnabled);
            }
        }

        public bool IsMethodCoStatDirigeantEnabled
        {
            get
            {
                return _isMethodCoStatDirigeantEnabled;
            }
            set
            {
                if (value == _isMethodCoStatDirigeantEnabled)
                {
                    return;
                }

                _isMethodCoStatDirigeantEnabled = value;
                RaisePropertyChanged(() => IsMethodCoStatDirigeantEnabled);
            }
        }

        public bool IsMethodCoStatConjointEnabled
        {
            get
            {
                return _isMethodCoStatConjointEnabled;
            }
            set
            {
                if (value == _isMethodCoStatConjointEnabled)
                {
                    return;
                }

                _isMethodCoStatConjointEnabled = value;
                RaisePropertyChanged(() => IsMethodCoStatConjointEnabled);
            }
        }

        public bool IsMethodCoStratRemuEnabled
        {
            get
            {
                return _isMethodCoStratRemuEnabled;
            }
            set
            {
                if (value == _isMethodCoStratRemuEnabled)
                {
                    return;
                }

                _isMethodCoStratRemuEnabled = value;
                RaisePropertyChanged(() => IsMethodCoStratRemuEnabled);
            }
        }

        public bool IsMethodCoStratRetrEnabled
        {
            get
            {
                return _isMethodCoStratRetrEnabled;
            }
            set
            {
                if (value == _isMethodCoStratRetrEnabled)
                {
                    return;
                }

                _isMethodCoStratRetrEnabled = value;
                RaisePropertyChanged(() => IsMethodCoStratRetrEnabled);
            }
        }

        public bool IsMethodCoEREEnabled
        {
            get
            {
                return _isMethodCoEREEnabled;
            }
            set
            {
                if (value == _isMethodCoEREEnabled)
                {
                    return;
                }

                _isMethodCoEREEnabled = value;
                RaisePropertyChanged(() => IsMethodCoEREEnabled);
            }
        }

        public bool IsArgCommercEnabled
        {
            get
            {
                return _isArgCommercEnabled;
            }
            set
            {
                if (value == _isArgCommercEnabled)
                {
                    return;
                }

                _isArgCommercEnabled = value;
                RaisePropertyChanged(() => IsArgCommercEnabled);
            }
        }

        public bool IsArgCRetraiteExpressEnabled
        {
            get
            {
                return _isArgCRetraiteExpressEnabled;
            }
            set
            {
                if (value == _isArgCRetraiteExpressEnabled)
                {
                    return;
                }

                _isArgCRetraiteExpressEnabled = value;
                RaisePropertyChanged(() => IsArgCRetraiteExpressEnabled);
            }
        }

        public bool IsArgCAuditEnabled
        {
            get
            {
                return _isArgCAuditEnabled;
            }
            set
            {
                if (value == _isArgCAuditEnabled)
                {
                    return;
                }

                _isArgCAuditEnabled = value;
                RaisePropertyChanged(() => IsArgCAuditEnabled);
            }
        }

        public bool IsNotifActuVisible
        {
            get
            {
                return _isNotifActuVisible;
            }
            set
            {
                if (value == _isNotifActuVisible)
                {
                    return;
                }

                _isNotifActuVisible = value;
                RaisePropertyChanged(() => IsNotifActuVisible);
            }
        }

        private string _version = System.Reflection.Assembly.GetExecutingAssembly().GetName().Version.ToString();
        public string Version {
            get { return _version; }
            // The private setter stores a new value without raising PropertyChanged, so a binding
            // would not see a change made here.
            private set
            {
                if (value != _version)
                {
                    _version = value;
                }
            }
        }


        public IEnumerable<string> _theInfos;
        /// <summary>
        /// Set once from _dataService.GetInfos in the constructor; the setter raises
        /// PropertyChanged on every assignment, even for the same sequence.
        /// </summary>
        public IEnumerable<string> theInfos
        {
            get { return _theInfos; }
            private set
            {
                _theInfos = value;
                RaisePropertyChanged(() => theInfos);
            }
        }

        public int _theInfosSize;
        public int theInfosSize
        {
            get { return _theInfosSize; }
            private set
            {
                _theInfosSize = value;
                RaisePropertyChanged(() => theInfosSize);
            }
        }

        public UtilisateurModel _utilisateurCourant;
        /// <summary>
        /// Assigned from the data service in the constructor; its unUtilisateur flags decide every
        /// licence flag, and its DateLogiciel10 and DateLogiciel15 dates are stamped and saved by
        /// LoadGPS and LoadAlertesActuPage.
        /// </summary>
        public UtilisateurModel UtilisateurCourant { get { return _utilisateurCourant; } set { _utilisateurCourant = value; RaisePropertyChanged(() => UtilisateurCourant); } }


        #region Visiblility Booleans

        private bool _graphiqueVisible;

        public bool GraphiqueVisible
        {
            get
            {
                return _graphiqueVisible;
            }
            set
            {
                if (value == _graphiqueVisible)
                {
                    return;
                }

                _graphiqueVisible = value;
                RaisePropertyChanged(() => GraphiqueVisible);
            }
        }

        #endregion Visibility Booleans

        #region Titles
        private string _titleTortaTix;

        /// <summary>
        /// Written only by GetCommercialeVersion; it stays null when Settings.xml cannot be read.
        /// </summary>
        public string TitleTortaTix
        {
            get { return _titleTortaTix; }
            private set {
                if (value != _titleTortaTix) {
                    _titleTortaTix = value;

                    RaisePropertyChanged(() => TitleTortaTix);
                }
            }
        }
        #endregion Titles

        #region Actus

        private string _lastActu;
        /// <summary>
        /// Built in the constructor from the first news item's date string, split over three lines
        /// for the tile.
        /// </summary>
        public string LastActu
        {
            get { return _lastActu; }
            set
            {
                if (value != _lastActu)
                {
                    _lastActu = value;

                    RaisePropertyChanged(() => LastActu);
                }
            }
        }

        #endregion

        #endregion

        #region Commands

        public RelayCommand NavigateToDocumentation
        {
            get;
            private set;
        }

        public RelayCommand CreateReport
        {
            get;
            private set;
        }

        /// <summary>
        /// The command parameter picks which simulation tool LoadSoftware starts.
        /// </summary>
        public RelayCommand<DorvoTor.eApplicationTorveren> LoadSoftwareCommand { get; set; }
        public RelayCommand LogoutCommand { get; set; }
        public RelayCommand LoadAlertesActuPageCommand { get; set; }
        public RelayCommand LoadAdminPageCommand { get; set; }
        public RelayCommand LoadGPSCommand { get; set; }
        public RelayCommand LoadSollariaWebsiteRevueDePresseCommand { get; set; }
        public RelayCommand LoadOptimiseursMadelinCommand { get; set; }
        public RelayCommand LoadPerpCommand { get; set; }
        public RelayCommand LoadRachatCommand { get; set; }
        public RelayCommand<string> ShowPopUpCommand { get; set; }
        public RelayCommand ClosePopupCommand { get; set; }
        public RelayCommand<string> OpenKitAnimationCommand { get; set; }
        public RelayCommand LoadMethodesCommercialesCommand { get; set; }

        public RelayCommand LoadAnnuaireSollariaCommand { get; set; }
        public RelayCommand<string> LoadArgumentairesCommerciauxCommand { get; set; }
        public RelayCommand LoadClubPageCommand { get; set; }
        /// <summary>
        /// ChangeFontSizeCommand, LoadRachatCommand and ClosePopupCommand are built with no
        /// CanExecute method, so they are always enabled.
        /// </summary>
        public RelayCommand<int> ChangeFontSizeCommand { get; set; }
        #endregion

        #region Generic Methods


        /// <summary>
        /// Constructeur de MainWindowsViewModel
        /// </summary>
        /// <param name="aDateService">service de données</param>
        public MainViewModel(IDataService aDateService)
        {
            // The order below matters: the user and the info lines must be loaded before any
            // can-method reads them, and the splash screen is only told to close after everything
            // else has run.
            this._dataService = aDateService;
            try
            {
                IdentVM = ViewModelLocator.IdentificationVM;
            }
            catch (Exception ex)
            {
                // A null IdentVM lets the window open; CanDoLogout then keeps logout disabled.
                IdentVM = null;
            }

            // The can-methods dereference UtilisateurCourant.unUtilisateur, so this has to be
            // assigned before the commands are first queried.
            UtilisateurCourant = _dataService.GetUtilisateur();

            // The result is kept so the news caption is only built when the web service started.
            bool resultInitWs = _dataService.InitWS();

            GetInfos();
            
            // Each command is tied to an action and, where given, a can-method that WPF calls to
            // enable the button.
            LoadSoftwareCommand = new RelayCommand<DorvoTor.eApplicationTorveren>(LoadSoftware, canLoadSoftware);
            LogoutCommand = new RelayCommand(Logout, CanDoLogout);
            LoadAlertesActuPageCommand = new RelayCommand(LoadAlertesActuPage, canLoadAlertesActus);
            LoadAdminPageCommand = new RelayCommand(LoadAdminPage, canLoadAdminPage);
            LoadGPSCommand = new RelayCommand(LoadGPS, canLoadGPS);
            LoadSollariaWebsiteRevueDePresseCommand = new RelayCommand(LoadSollariaWebsiteRevueDePresse, canLoadSollariaWebsiteRevueDePresse);
            LoadOptimiseursMadelinCommand = new RelayCommand(LoadOptimiseursMadelin, canLoadOptimieurMadelin);
            LoadPerpCommand = new RelayCommand(LoadPerp, canLoadPerp);
            ShowPopUpCommand = new RelayCommand<string>(ShowPopUp, canShowPopUp);
            ClosePopupCommand = new RelayCommand(ClosePopup);
            OpenKitAnimationCommand = new RelayCommand<string>(OpenKitAnimation, canOpenKitAnimation);
            LoadMethodesCommercialesCommand = new RelayCommand(LoadMethodesCommerciales, canLoadMethodesCommerciales);
            
            LoadAnnuaireSollariaCommand = new RelayCommand(LoadAnnuaireSollaria, canLoadAnnuaireSollaria);
            LoadArgumentairesCommerciauxCommand = new RelayCommand<string>(LoadArgumentairesCommerciaux, canLoadArgummentairescommerciaux);
            LoadClubPageCommand = new RelayCommand(LoadClubPage, canLoadClubPage);
            ChangeFontSizeCommand = new RelayCommand<int>(ChangeFontSize);
            LoadRachatCommand = new RelayCommand(LoadRachat);

            // Sets TitleTortaTix from Settings.xml, or leaves it unset on a read failure.
            GetCommercialeVersion();

            if (resultInitWs)
            {
                try
                {
                    // The news list is read from another view model; a null or empty list leaves
                    // LastActu null.
                    if (ViewModelLocator.AlerteActusVM.theActusList != null && ViewModelLocator.AlerteActusVM.theActusList.Any())
                    {
                        // Only the first item is used, so the list is taken to be newest first;
                        // its Date is shown as stored, with no parsing.
                        String dateActu = ViewModelLocator.AlerteActusVM.theActusList.FirstOrDefault().Date;
                        LastActu = "Dernière " + Environment.NewLine + "actu le : " + Environment.NewLine + dateActu;
                    }
                }
                catch (Exception ex) { LoggingManager.LogException(ex, "IdentificationViewModel.Constructor : "); }
            }

            // The empty payload carries no data; only the token matters to the splash screen
            // listener.
            Messenger.Default.Send<string>(string.Empty, "closeSplashScreen");
        }

        /// <summary>
        /// Vérification et paramétrage de l'initialisation de l'application
        /// </summary>
        /// <param name="withSplashScreen">L'application démarre depuis le SplashScreen</param>
        private void InitApplication(bool withSplashScreen)
        {
            // Prepares the runtime environment in order: config paths, global DLL variables,
            // single-instance check, database connection and schema update, then the client
            // parameters and an optional silent backup. With a splash screen, each stage sends a
            // progress line on "changeMessageSplScn". Any exception is logged and swallowed, so
            // the last progress line is not sent.
            try
            {
                // The splash screen is created and shown first so the progress messages below have
                // a listener.
                if (withSplashScreen)
                {
                    Views.SplashScreen sc = new Views.SplashScreen();
                    sc.Show();

                    Messenger.Default.Send<string>("Initialisation en cours...", "changeMessageSplScn");
                }

                // Reads the exe's own config file; a missing section leaves PathParametres at its
                // previous value.
                var settings = (ClientSettingsSection)ConfigurationManager.OpenExeConfiguration(ConfigurationUserLevel.None).GetSection("applicationSettings/Dordabex.My.MySettings");
                if (settings != null)
                {
                    DorvoTor.PathParametres = settings.Settings.Get("PathParametres").Value.ValueXml.InnerText;

                    if (settings.Settings.Get("Version").Value.ValueXml.InnerText != null)
                    {
                        var _version = settings.Settings.Get("Version").Value.ValueXml.InnerText;
                    }
                }

                // Everything after this reads ObjFichierConfig and the Path... members, which this
                // call fills from PathParametres.
                DorvoTor.InitialiseVariablesGlobalesDLL(DorvoTor.PathParametres);
                //On coupe le Expect100Continu sinon on a des messages d'erreurs "en attente de réponse".
                System.Net.ServicePointManager.Expect100Continue = false;

                // Stops a second copy: the user is told and shutdown is requested instead of
                // connecting to the database.
                if (DorvoTor.AppliDejaLancee())
                {
                    MessageBox.Show("L'Espace Welvovo est déjà lancé.", "Espace Welvovo", MessageBoxButton.OK, MessageBoxImage.Asterisk);
                    Application.Current.Shutdown();
                }
                else
                {
                    VariablesConstantesOnyx.NomApplication = "Espace Welvovo";

                    if (withSplashScreen)
                    {
                        Messenger.Default.Send<string>("Chargement de la base de données...", "changeMessageSplScn");
                    }

                    // The Access branch first resolves the configured BDServeur path, then
                    // connects; any other driver value goes straight to the SQL Server connection.
                    if (DorvoTor.ObjFichierConfig.BDPilote == VariablesConstantesOnyx.etypeBaseDonnees.ACCESS)
                    {
                        //Vérification du Path de la DB du fichier Config
                        DorvoTor.ObjFichierConfig.BDServeur = DorvoTor.RenvoiCheminBase(DorvoTor.ObjFichierConfig.BDServeur);
                        try
                        {
                            if (!DorvoTor.ConnexionBD())
                            {
                                MessageBox.Show(string.Format("Echec de la connection à la base de données.{0}L'application va être fermée.{0}Parametres: {1}{0}Serveur: {2}{0}", Environment.NewLine, DorvoTor.PathParametres, DorvoTor.ObjFichierConfig.BDServeur));
                                Application.Current.Shutdown();
                                return;
                            }
                        }
                        catch (Exception ex)
                        {
                            // Only this message text gets the download dialog; any other exception
                            // from the Access connection gets the plain failure message. Either
                            // way the application is closed.
                            if (ex.Message.Contains("Erreur avec le Runtime Access"))
                            {
                                MsgBoxLink msg = new MsgBoxLink();
                                ViewModelLocator.MsgBoxLinkVM.Message = string.Format("Echec de la connexion à la base de données.{0}Pour résoudre ce problème, il convient d'installer le moteur de base de données Access redistribuable 32bits, avant de relancer l'Espace Welvovo.{0}{0}Pour cela cliquez sur le bouton 'Télécharger maintenant'.{0}{0}Si vous avez déjà installé ce composant, contactez l'assistance technique Welvovo.{0}{0}Parametres: {1}{0}Serveur: {2}{0}", Environment.NewLine, DorvoTor.PathParametres, DorvoTor.ObjFichierConfig.BDServeur);
                                ViewModelLocator.MsgBoxLinkVM.Link = "http://download.microsoft.com/download/2/3/F/23F451FD-B61B-4DE4-82EB-ED79AA80DFF1/AccessDatabaseEngine.exe";
                                msg.ShowDialog();
                                Application.Current.Shutdown();
                            }
                            else
                            {
                                LoggingManager.LogException(ex, "TortaTix.Main : ");
                                MessageBox.Show(string.Format("Echec de la connection à la base de données.{0}L'application va être fermée.{0}Parametres: {1}{0}Serveur: {2}{0}", Environment.NewLine, DorvoTor.PathParametres, DorvoTor.ObjFichierConfig.BDServeur));
                                Application.Current.Shutdown();
                            }
                            return;
                        }
                        
                    }
                    else // Connexion par défaut sur la base SQL Serveur
                    {
                        // A failed connection shows the parameter path and server so support can
                        // see which configuration was used, then requests shutdown.
                        if (!DorvoTor.ConnexionBD())
                        {
                            MessageBox.Show("Echec de la connection à la base de données SQL Server." + Environment.NewLine + "L'application va être fermée." + Environment.NewLine + "Parametres: " + DorvoTor.PathParametres + Environment.NewLine + "Serveur: " + DorvoTor.ObjFichierConfig.BDServeur);
                            Application.Current.Shutdown();
                            return;
                        }
                    }
                    // The shared database handle is published before MiseAJourBaseClient and the
                    // parameter load, which use it.
                    VariablesConstantesOnyx.ObjGestionBD = DorvoTor.ObjGestionBDClient;
                    DorvoTor.MiseAJourBaseClient();

                    if (withSplashScreen)
                    {
                        Messenger.Default.Send<string>("Chargement de vos paramètres...", "changeMessageSplScn");
                    }
                    // Chargement des paramétres de l'application
                    DorvoTor.ObjParametresClient = ParametresClient.ListeParametresClient();

                    // Loads the stored parameters and re-aligns five stored folders with the paths
                    // worked out for this install.
                    if (DorvoTor.ObjParametresClient != null)
                    {
                        // Collects whether any folder differed so the parameters are saved at most
                        // once.
                        bool update = false;

                        if (DorvoTor.ObjParametresClient.CheminFichesActions != DorvoTor.PathUserData)
                        {
                            DorvoTor.ObjParametresClient.CheminFichesActions = DorvoTor.PathUserData;
                            update = true;
                        }
                        if (DorvoTor.ObjParametresClient.CheminMAJ != DorvoTor.PathApplicationMaj)
                        {
                            DorvoTor.ObjParametresClient.CheminMAJ = DorvoTor.PathApplicationMaj;
                            update = true;
                        }
                        if (DorvoTor.ObjParametresClient.CheminPrincipal != DorvoTor.PathApplicationExe)
                        {
                            DorvoTor.ObjParametresClient.CheminPrincipal = DorvoTor.PathApplicationExe;
                            update = true;
                        }
                        if (DorvoTor.ObjParametresClient.CheminReseau != DorvoTor.PathApplicationData)
                        {
                            DorvoTor.ObjParametresClient.CheminReseau = DorvoTor.PathApplicationData;
                            update = true;
                        }
                        // The tools folder is PathApplicationData plus "Outils\", the same folder
                        // LoadArgumentairesCommerciaux builds; LoadGPS and
                        // LoadMethodesCommerciales read it back through CheminDordabex.
                        string cheminOutils = DorvoTor.PathApplicationData + "Outils\\";
                        if (DorvoTor.ObjParametresClient.CheminDordabex != cheminOutils)
                        {
                            DorvoTor.ObjParametresClient.CheminDordabex = cheminOutils;
                            update = true;
                        }

                        // Example: if only CheminMAJ differed, update is true and both the
                        // parameter row and the config file paths are rewritten; if none differed,
                        // neither write happens.
                        if (update)
                        {
                            DorvoTor.ObjParametresClient.UpdateParametresClient(false);
                            DorvoTor.ObjFichierConfig.MajCheminsAppli();
                        }

                        //lancement Sauvegarde silencieuse
                        if (!String.IsNullOrEmpty(DorvoTor.ObjParametresClient.SauvegardeChemin) && DorvoTor.ObjParametresClient.SauvegardeDemarrage)
                        {
                            SauvegardeDonnees.SauvegarderSilencieusement();
                        }
                    }
                }

                if (withSplashScreen)
                {
                    Messenger.Default.Send<string>("Démarrage de l'Espace Welvovo...", "changeMessageSplScn");
                }
            }
            catch (Exception ex)
            {
                // Errors from any step end up here, so start-up keeps going with whatever state
                // was reached.
                LoggingManager.LogException(ex, "TortaTix.Main : ");
            }
        }
        #endregion Generic Methods


        #region Logout Methods

        private void Logout()
        {
            // Logs the user out, stops the two rotating displays through their tokens, then
            // records a page view for the identification page.
            IdentVM.Logout();
            //stop rotation alertes actus et ticker 
            Messenger.Default.Send<string>("STOP", "loadBandeauDeroulant");
            Messenger.Default.Send<string>("STOP", "loadRotationAlerteActu");

            SendTrackingTelemetry("IdentPage");
        }

        private bool CanDoLogout()
        {
            // Gates the logout button on the identification view model's authenticated state.
            return IdentVM != null && IdentVM.IsAuthenticated;
        }

        #endregion

        #region ChangeFontSize / ChangeFocus

        private void ChangeFontSize(int windowWidth)
        {
            // The window width is passed unchanged; the listener on "changeFontSize" decides the
            // size.
            Messenger.Default.Send<int>(windowWidth, "changeFontSize");
        }

        public void CheckNewActuNotification()
        {
            // With Logiciel14 off the badge is always hidden; with it on and a non-empty list, the
            // badge shows when the newest item's date is later than DateLogiciel15.
            if (UtilisateurCourant.unUtilisateur.Logiciel14)
            {                
                // A null or empty news list leaves IsNotifActuVisible at its last value.
                if (ViewModelLocator.AlerteActusVM.theActusList != null && ViewModelLocator.AlerteActusVM.theActusList.Any())
                {
                    // DateTime.Parse uses the current culture and throws on a date string it
                    // cannot read. Because LoadAlertesActuPage stamps DateLogiciel15 with the
                    // current time, a check made after opening the page hides the badge until a
                    // newer item arrives.
                    if (DateTime.Parse(ViewModelLocator.AlerteActusVM.theActusList.FirstOrDefault().Date) > UtilisateurCourant.unUtilisateur.DateLogiciel15)
                    {
                        IsNotifActuVisible = true;
                    }
                    else
                    {
                        IsNotifActuVisible = false;
                    }
                }
            }
            else
            {
                // Logiciel14 off always hides the badge, whatever the news list holds.
                IsNotifActuVisible = false;
            }
        }
        #endregion

        #region onClickMethods

        private void LoadArgumentairesCommerciaux(string tag)
        {
            // The document is picked by tag from the tools folder under PathApplicationData.
            string strPath = DorvoTor.PathApplicationData + "Outils\\";
            // Tags are Retraite Express and Audit documents for three groups; an unknown or null
            // tag adds nothing, so the tools folder itself is passed to Process.Start.
            switch (tag)
            {
                case "RetraitExprSalarieArg":
                    strPath += "retraite_salaries.pdf";
                    break;
                case "AuditSalarieArg":
                    strPath += "prev_salaries.pdf";
                    break;
                case "RetraitExprRSIArg":
                    strPath += "retraite_rsi.pdf";
                    break;
                case "AuditRSIArg":
                    strPath += "prev_rsi.pdf";
                    break;
                case "RetraitExprProfArg":
                    strPath += "retraite_liberaux.pdf";
                    break;
                case "AuditProfArg":
                    strPath += "prev_liberaux.pdf";
                    break;

            }
            // Process.Start opens the file with its associated program; a missing file throws and
            // is reported below.
            try
            {
                System.Diagnostics.Process.Start(@strPath);
                // The event name holds the full resolved path, so telemetry shows exactly which
                // document was opened.
                SendEventTrackingTelemetry("Chargement Argumentaires Commerciaux : " + strPath);
            }
            catch (Exception ex)
            {
                LoggingManager.LogException(ex, "MainViewModel.LoadArgumentairesCommerciaux");
                MessageBox.Show("Fichier introuvable", "Espace Welvovo", MessageBoxButton.OK, MessageBoxImage.Hand);
            }
        }

        private void LoadRachat()
        {
            try
            {
                // ComputerInfo.OSFullName is the operating system's display name, for example
                // "Microsoft Windows 10 Pro".
                ComputerInfo myComputer = new Microsoft.VisualBasic.Devices.ComputerInfo();
                // A name containing "10", "11" or "8" first tries the installed store app; when it
                // launches, the method returns before telemetry is sent.
                if (myComputer.OSFullName.Contains("10") || myComputer.OSFullName.Contains("11") || myComputer.OSFullName.Contains("8"))
                {
                    if (TestAndLaunchAppOptimiseurMadelin("rachat")) return; //On a lancé l'application
                }

                //Echec du Launch                
                if (myComputer.OSFullName.Contains("10") || myComputer.OSFullName.Contains("11") || myComputer.OSFullName.Contains("8"))
                {
                    // Reached when the app is not installed: the store page opens instead.
                    System.Diagnostics.Process.Start("https://www.microsoft.com/fr-fr/store/p/optimiseur-rachat/9msqcfbphqz6");
                }
                else
                {
                    // Names with none of "10", "11" or "8" get a warning and still open the store page.
                    System.Windows.Forms.MessageBox.Show(string.Format("Nous ne détectons pas correctement la version de votre système d'exploitation.{0}Il se peut qu'il soit incompatible avec les optimiseurs.{0}Nous vous rappelons que les optimiseurs nécessitent Windows 8.1 au minimum.", Environment.NewLine), "OS incompatible ?", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Asterisk);
                    System.Diagnostics.Process.Start("https://www.microsoft.com/fr-fr/store/p/optimiseur-rachat/9msqcfbphqz6");
                }
                // Sent after the store page is opened, so in this method the event marks a
                // fallback rather than a launch.
                SendEventTrackingTelemetry("Chargement Optimiseur Rachat");
            }
            catch (Exception ex)
            {
                ZendaTro.Welvovo.Core.LoggingManager.LogException(ex, "frmDordabexEC.pbCalculateurs_Click");
            }
        }

        private void LoadAnnuaireSollaria()
        {
            try
            {
                // Opens the fixed portal site in the default browser; failures are only logged.
                System.Diagnostics.Process.Start("http://www.portail-prevoyance.example");
                SendEventTrackingTelemetry("Chargement site Sollaria");
            }
            catch (Exception ex)
            {
                LoggingManager.LogException(ex, "MainWindow Site Sollaria");
            }
        }

        private void LoadMethodesCommerciales()
        {
            try
            {
                // CheminDordabex is the tools folder path set in InitApplication, so this opens its
                // Kits\index.html.
                System.Diagnostics.Process.Start(DorvoTor.ObjParametresClient.CheminDordabex + "Kits\\index.html"); //ça marche sans espace à rajouter avant "\Kits"
                SendEventTrackingTelemetry("Chargement Methodes Commerciales");
            }
            catch (Exception ex)
            {
                LoggingManager.LogException(ex, "MainWindow LoadMethodesCommerciales");
                // Any exception, not only a missing file, shows the same "Fichier introuvable"
                // box.
                MessageBox.Show("Fichier introuvable", "Espace Welvovo", MessageBoxButton.OK, MessageBoxImage.Hand);;
            }
        }

        private void OpenKitAnimation(string tag)
        {
            try
            {
                // This path puts a backslash between PathApplicationData and Outils.
                string rootPath = DorvoTor.PathApplicationData + "\\Outils\\";

                // A null tag leaves through this return, so the ClosePopup call at the end is
                // skipped.
                if (tag == null)
                {
                    return;
                }

                // Each tag maps to one presentation file in the tools folder; an unknown tag opens
                // nothing but still sends telemetry and closes the popup.
                switch (tag.ToString())
                {
                    case "CER":
                        System.Diagnostics.Process.Start(string.Format("{0}PPT_CER.pptx", rootPath));
                        break;
                    case "RSI":
                        System.Diagnostics.Process.Start(string.Format("{0}PPT_prévoyance_RSI.pptx", rootPath));
                        break;
                    case "RetraitePPTX":
                        System.Diagnostics.Process.Start(string.Format("{0}PPT_retraite de base.pptx", rootPath));
                        break;
                    case "RachatsPPTX":
                        System.Diagnostics.Process.Start(string.Format("{0}PPT_rachats.pptx", rootPath));
                        break;
                    case "SASPPTX":
                        System.Diagnostics.Process.Start(string.Format("{0}Faut-il passer en SAS.pptx", rootPath));
                        break;
                }
                // tag cannot be null here, so ToString just returns the tag text.
                SendEventTrackingTelemetry("Chargement Kit Animation : " + tag.ToString());
            }
            catch (Exception ex)
            {
                LoggingManager.LogException(ex, "MainViewModel.OpenKtAnimation()");
                // The error goes to the main window through "showMsgMainWindow" rather than a
                // direct MessageBox.
                Messenger.Default.Send<string>(string.Format("Fichier introuvable.{0}Essayez de remettre à jour votre application ou contactez Welvovo.", Environment.NewLine), "showMsgMainWindow");
            }

            // Runs after both success and failure, so the popup closes once a kit has been chosen.
            ClosePopup();
        }

        private void ClosePopup()
        {
            // ShowPopUp sends true on the same token, so the listener toggles one popup.
            Messenger.Default.Send<bool>(false, "showPopUp");
        }

        private void ShowPopUp(string tag)
        {
            if (tag == null)
            {
                return;
            }
            // The popup is opened first, then told which inner grid to show by tag; a null tag
            // sends neither message.
            Messenger.Default.Send<bool>(true, "showPopUp");
            Messenger.Default.Send<string>(tag.ToString(), "gridVisibilityInPopUp");
        }

        private void LoadPerp()
        {
            try
            {
                ComputerInfo myComputer = new Microsoft.VisualBasic.Devices.ComputerInfo();
                // Same flow as LoadRachat, with "perp" for the app check and the PERP store page
                // as fallback.
                if (myComputer.OSFullName.Contains("10") || myComputer.OSFullName.Contains("11") || myComputer.OSFullName.Contains("8"))
                {
                    if (TestAndLaunchAppOptimiseurMadelin("perp")) return; //On a lancé l'application
                }

                //Echec du Launch                
                if (myComputer.OSFullName.Contains("10") || myComputer.OSFullName.Contains("11") || myComputer.OSFullName.Contains("8"))
                {
                    System.Diagnostics.Process.Start("https://www.microsoft.com/fr-fr/store/p/optimiseur-perp/9nblggh4vnsz");
                }
                else
                {
                    System.Windows.Forms.MessageBox.Show(string.Format("Nous ne détectons pas correctement la version de votre système d'exploitation.{0}Il se peut qu'il soit incompatible avec les optimiseurs.{0}Nous vous rappelons que les optimiseurs nécessitent Windows 8.1 au minimum.", Environment.NewLine), "OS incompatible ?", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Asterisk);
                    System.Diagnostics.Process.Start("https://www.microsoft.com/fr-fr/store/p/optimiseur-perp/9nblggh4vnsz");
                }

                SendEventTrackingTelemetry("Chargement Optimiseur Perp");
            }
            catch (Exception ex)
            {
                ZendaTro.Welvovo.Core.LoggingManager.LogException(ex, "frmDordabexEC.pbCalculateurs_Click");
            }
        }

        private void LoadOptimiseursMadelin()
        {
            try
            {
                ComputerInfo myComputer = new Microsoft.VisualBasic.Devices.ComputerInfo();
                // Tries the installed Madelin app first; returning early skips both the store page
                // and telemetry.
                if (myComputer.OSFullName.Contains("10") || myComputer.OSFullName.Contains("11") || myComputer.OSFullName.Contains("8"))
                {
                    if (TestAndLaunchAppOptimiseurMadelin("madelin")) return; //On a lancé l'application
                }

                // Unlike the Perp and Rachat paths, "10" and "8" lead to different store links
                // here, and "10" is tested first.
                if (myComputer.OSFullName.Contains("10") || myComputer.OSFullName.Contains("11"))
                {
                    System.Diagnostics.Process.Start("https://www.microsoft.com/store/apps/9nblggh5xbrt");
                }
                else if(myComputer.OSFullName.Contains("8"))
                {
                    System.Diagnostics.Process.Start("http://apps.microsoft.com/windows/app/36007866-5a6c-4c00-9c8c-77314df83d66");
                }  
                else
                {
                    System.Windows.Forms.MessageBox.Show(string.Format("Nous ne détectons pas correctement la version de votre système d'exploitation.{0}Il se peut qu'il soit incompatible avec les optimiseurs.{0}Nous vous rappelons que les optimiseurs nécessitent Windows 8.1 au minimum.", Environment.NewLine), "OS incompatible ?", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Asterisk);
                    System.Diagnostics.Process.Start("http://apps.microsoft.com/windows/app/36007866-5a6c-4c00-9c8c-77314df83d66");
                }

                SendEventTrackingTelemetry("Chargement Optimiseur Madelin");
            }
            catch (Exception ex)
            {
                ZendaTro.Welvovo.Core.LoggingManager.LogException(ex, "frmDordabexEC.pbCalculateurs_Click");
            }
        }

        private bool TestAndLaunchAppOptimiseurMadelin(string optimiseurType)
        {
            // Each type string maps to one package name check and one launch call; it returns true
            // only after a launch call, so the caller can skip its store fallback.
            if (optimiseurType == "madelin")
            {
                if (AppUtils.IsAppInstalled("WELVOVO.OptimiseurMadelin"))
                {
                    AppUtils.LaunchAppOptimiseurMadelin();                    
                    return true;
                }
            }
            else if (optimiseurType == "perp")
            {
                if (AppUtils.IsAppInstalled("WELVOVO.OptimiseurPerp"))
                {
                    AppUtils.LaunchAppOptimiseurPerp();
                    return true;
                }
            }
            else if (optimiseurType == "rachat")
            {
                if (AppUtils.IsAppInstalled("WELVOVO.OptimiseurRachat"))
                {
                    AppUtils.LaunchAppOptimiseurRachat();
                    return true;
                }
            }            
            // Reached when the app is not installed or the type string is not one of the three
            // known values.
            return false;
        }

        private static readonly Uri uri = new Uri("com.welvovo.calculateurmadelin:");

        private static readonly Uri uriPerp = new Uri("com.welvovo.optimiseurperp:");

        private void LoadSollariaWebsiteRevueDePresse()
        {
            try
            {
                // Opens the press review page in the default browser; failures are only logged,
                // with no message to the user.
                System.Diagnostics.Process.Start("https://www.portail-prevoyance.example/revue-de-presse.html");
                SendEventTrackingTelemetry("Chargement Revue de presse Sollaria");
            }
            catch (Exception ex)
            {
                LoggingManager.LogException(ex, "MainWindow LoadSollaria Revue de Presse");
            }
        }

        private void LoadGPS()
        {
            try
            {
                // Opens GPS\index.html from the tools folder; when the start succeeds,
                // DateLogiciel10 is stamped with the current time and saved.
                System.Diagnostics.Process.Start(DorvoTor.ObjParametresClient.CheminDordabex + "GPS\\index.html");
                // Runs only after Process.Start returned, so a failed open leaves the stored date
                // unchanged.
                UtilisateurCourant.unUtilisateur.DateLogiciel10 = DateTime.Now;
                UtilisateurCourant.unUtilisateur.Update();
                SendEventTrackingTelemetry("Chargement GPS");
            }
            catch (Exception ex)
            {
                LoggingManager.LogException(ex, "MainWindow LoadGPS");
                MessageBox.Show("Fichier introuvable", "Espace Welvovo", MessageBoxButton.OK, MessageBoxImage.Hand); ;
            }
        }
        
        #endregion

        #region Methods

        private void GetInfos()
        {
            // Setting the property raises PropertyChanged so the bound list refreshes.
            theInfos = _dataService.GetInfos();
        }

        private void GetCommercialeVersion() {
            // The prefix is kept even when no Version setting is found; the title then ends with
            // "v".
            String strVersion = "Espace Welvovo v";
            bool versionFound = false;

            // Settings.xml is loaded by relative path, so it is looked up in the process's current
            // directory.
            XmlDocument myDocument = new XmlDocument();
            try
            {
                myDocument.Load("Settings.xml");
                // Walks each setting element under the settings root and stops at the first one
                // that has any attribute whose value is exactly "Version".
                foreach (var xMlNode in myDocument.SelectNodes("/Dordabex.My.MySettings/setting"))
                {
                    XmlNode node = xMlNode as XmlNode;

                    foreach (var xMlAttribute in node.Attributes)
                    {
                        // The attribute name is not checked, only its value, so any attribute
                        // equal to "Version" matches.
                        if ((xMlAttribute as XmlAttribute).Value == "Version")
                        {
                            // InnerText joins all text under the node; for a setting holding one
                            // value "2.3", the title becomes the prefix followed by "2.3".
                            strVersion += node.InnerText;
                            versionFound = true;
                            break;
                        }
                    }

                    if (versionFound)
                    {
                        break;
                    }
                }
            }
            catch (Exception ex)
            {
                LoggingManager.LogException(ex, "MainViewModel.GetCommercialeVersion");
                // On a read or parse failure the title is left as it was instead of showing the
                // bare prefix.
                return;
            }


            TitleTortaTix = strVersion;
        }

        private void LoadSoftware(DorvoTor.eApplicationTorveren logiciel)
        {
            // Stays empty for an enum value outside the switch; that tool is still started with no
            // framework check.
            String strEventName = String.Empty;
            // Decides whether the framework version check runs before the start.
            bool bCheckFmkWork = false;

            try
            {
                // The wait cursor is shown through the messenger, and every normal exit below
                // sends null to restore it.
                Messenger.Default.Send<Cursor>(Cursors.Wait, "changeCursor");

                switch (logiciel)
                {
                    case DorvoTor.eApplicationTorveren.Sim1:
                        strEventName = "STATUT DU DIRIGEANT";
                        bCheckFmkWork = true;
                        break;
                    case DorvoTor.eApplicationTorveren.Sim2:
                        strEventName = "STRATEGIE RETRAITE";
                        bCheckFmkWork = true; 
                        break;
                    case DorvoTor.eApplicationTorveren.Sim3:
                        strEventName = "STRATEGIE REMUNERATION";
                        bCheckFmkWork = true;
                        break;
                    case DorvoTor.eApplicationTorveren.Sim4:
                        strEventName = "STATUT CONJOINT";
                        // Sim4 and Sim7 only need the framework check when their
                        // config flag (Dordabex4 or Dordabex7) equals "OUI" in any case; otherwise
                        // they start directly.
                        if (DorvoTor.ObjFichierConfig.Dordabex4.ToUpper() == "OUI")
                        {
                            bCheckFmkWork = true;
                        }
                        break;
                    case DorvoTor.eApplicationTorveren.Sim5:
                        strEventName = "EPARGNE RETRAITE ENTREPRISE";
                        bCheckFmkWork = true;
                        break;
                    case DorvoTor.eApplicationTorveren.Sim6:
                        strEventName = "BONUS";
                        bCheckFmkWork = true;
                        break;
                    case DorvoTor.eApplicationTorveren.Sim7:
                        strEventName = "RETRAITE EXPRESS";
                        if (DorvoTor.ObjFichierConfig.Dordabex7.ToUpper() == "OUI")
                        {
                            bCheckFmkWork = true;
                        }
                        break;
                    case DorvoTor.eApplicationTorveren.Sim8:
                        strEventName = "AUDIT PREVOYANCE";
                        bCheckFmkWork = true;
                        break;
                }

                // When the check is needed and VersionFmwkEstaumoins4 returns false, the link
                // message view is shown and nothing is started.
                if (bCheckFmkWork && !DorvoTor.VersionFmwkEstaumoins4())
                {
                    //on envoi le message pour extérioriser la view lors du changement de Focus
                    Messenger.Default.Send<string>(string.Empty, "loadMsgBoxLinkView");
                    Messenger.Default.Send<Cursor>(null, "changeCursor");
                    return;
                }

                // The empty string is passed as LanceApplication's second argument.
                DorvoTor.LanceApplication(logiciel, "");
                SendEventTrackingTelemetry("Chargement logiciel : " + strEventName);
                // The cursor is reset on this path, the early return and the catch below.
                Messenger.Default.Send<Cursor>(null, "changeCursor");
            }
            catch (Exception ex)
            {
                LoggingManager.LogException(ex, "MainViewModel.LoadSoftware");
                Messenger.Default.Send<Cursor>(null, "changeCursor");
                Messenger.Default.Send<string>("Le logiciel n'a pas pu être lancé.", "showMsgMainWindow");
            }
        }

        private void LoadAdminPage()
        {
            // The main window swaps in the user control named by the payload on the "showUC"
            // token.
            Messenger.Default.Send<String>("AdminPage", "showUC");
        }

        private void LoadAlertesActuPage()
        {
            // Without an Internet connection the page is not opened and DateLogiciel15 is left
            // unchanged.
            if (!_dataService.CheckConnection())
            {
                Messenger.Default.Send<string>("Aucune connexion Internet n'a été détectée. Les Alertes Actualités ne peuvent être ouvertes.", "showMsgMainWindow");
                return;
            }

            // The badge is hidden through the messenger before the page opens.
            Messenger.Default.Send<bool>(false, "showAlerteActuNotif");

            // Stamping and saving DateLogiciel15 marks the news as seen; CheckNewActuNotification
            // compares the newest item's date against it.
            UtilisateurCourant.unUtilisateur.DateLogiciel15 = DateTime.Now;
            UtilisateurCourant.unUtilisateur.Update();

            // Shown after the save, so the stored date is already updated when the page appears.
            Messenger.Default.Send<String>("AlerteActuPage", "showUC");
        }

        /// <summary>
        /// Envoyer pour chaque page qui a été consultée dans l'app les stats vers la plateforme d'analyse
        /// </summary>
        /// <param name="pageName"></param>
        public void SendTrackingTelemetry(string pageName)
        {
            // The helper is fetched from App lazily on first use; while App still holds null,
            // nothing is sent and the fetch is retried on the next call.
            if (applicationInsightHelper == null)
            {
                applicationInsightHelper = App.theApplicationInsightHelper;
            }

            if (applicationInsightHelper != null)
            {
                // PageViewTelemetry is Application Insights' page-view record, named after the
                // page.
                PageViewTelemetry page = new PageViewTelemetry(pageName) {};
                applicationInsightHelper.TrackPageView(page);
            }
        }

        public void SendEventTrackingTelemetry(string eventMsg)
        {
            if (applicationInsightHelper == null)
            {
                applicationInsightHelper = App.theApplicationInsightHelper;
            }

            if (applicationInsightHelper != null)
            {
                // Uses the same lazy helper as SendTrackingTelemetry; the message text becomes the
                // event name, so it should stay stable for reporting.
                EventTelemetry evt = new EventTelemetry(eventMsg) {};
                applicationInsightHelper.TrackEvent(evt);
            }
        }


        private void LoadClubPage()
        {
            // Shows the club control through the same "showUC" token as the admin and news pages.
            Messenger.Default.Send<String>("ClubPage", "showUC");
        }

        #endregion Methods

        #region canMethods


        private bool canLoadClubPage()
        {
            return true;
        }

        private bool canLoadArgummentairescommerciaux(String arg)
        {
            // Starts with all three flags enabled and clears each one whose licence pair is
            // missing; the command itself is always enabled.
            IsArgCommercEnabled = true;
            IsArgCAuditEnabled = true;
            IsArgCRetraiteExpressEnabled = true;

            // The main argument flag needs at least one of Logiciel27 and Logiciel28 and at least
            // one of Logiciel07 and Logiciel08.
            if (!UtilisateurCourant.unUtilisateur.Logiciel27 &&
                !UtilisateurCourant.unUtilisateur.Logiciel28)
            {
                IsArgCommercEnabled = false;
            }

            if (!UtilisateurCourant.unUtilisateur.Logiciel07 &&
               !UtilisateurCourant.unUtilisateur.Logiciel08)
            {
                IsArgCommercEnabled = false;
            }

            // Retraite Express needs both Logiciel27 and Logiciel07; Audit needs both Logiciel28
            // and Logiciel08. Example: with 07 and 27 on and 08 and 28 off, the main and Retraite
            // Express flags stay true and Audit becomes false.
            if (!UtilisateurCourant.unUtilisateur.Logiciel27)
            {
                IsArgCRetraiteExpressEnabled = false;
            }
            if (!UtilisateurCourant.unUtilisateur.Logiciel07)
            {
                IsArgCRetraiteExpressEnabled = false;
            }
            if (!UtilisateurCourant.unUtilisateur.Logiciel28)
            {
                IsArgCAuditEnabled = false;
            }
            if (!UtilisateurCourant.unUtilisateur.Logiciel08)
            {
                IsArgCAuditEnabled = false;
            }

            // Always true, so the flags only affect bindings, not whether the command can run.
            return true;
        }


        private bool canLoadAnnuaireSollaria()
        {
            return true;
        }

        private bool canLoadMethodesCommerciales()
        {
            // Same pattern as the argument flags: all six start true and are cleared per licence
            // on each re-query.
            IsMethodCommercEnabled = true;
            IsMethodCoEREEnabled = true;
            IsMethodCoStatConjointEnabled = true;
            IsMethodCoStatDirigeantEnabled = true;
            IsMethodCoStratRemuEnabled = true;
            IsMethodCoStratRetrEnabled = true;
                        

            // The main flag needs at least one of Logiciel21 to Logiciel25 and at least one of
            // Logiciel01 to Logiciel05.
            if (!UtilisateurCourant.unUtilisateur.Logiciel21 &&
                !UtilisateurCourant.unUtilisateur.Logiciel22 &&
                !UtilisateurCourant.unUtilisateur.Logiciel23 &&
                !UtilisateurCourant.unUtilisateur.Logiciel24 &&
                !UtilisateurCourant.unUtilisateur.Logiciel25)
            {
                IsMethodCommercEnabled = false;                
            }

            if (!UtilisateurCourant.unUtilisateur.Logiciel01 &&
               !UtilisateurCourant.unUtilisateur.Logiciel02 &&
               !UtilisateurCourant.unUtilisateur.Logiciel03 &&
               !UtilisateurCourant.unUtilisateur.Logiciel04 &&
               !UtilisateurCourant.unUtilisateur.Logiciel05)
            {
                IsMethodCommercEnabled = false;
            }

            // Each sub-flag needs its own pair: 01 with 21, 02 with 22, 03 with 23, 04 with 24, 05
            // with 25. Example: with only 01 and 22 on, the main flag stays true while every
            // sub-flag becomes false.
            if (!UtilisateurCourant.unUtilisateur.Logiciel01)
            {
                IsMethodCoStatDirigeantEnabled = false;
            }
            if (!UtilisateurCourant.unUtilisateur.Logiciel21)
            {
                IsMethodCoStatDirigeantEnabled = false;
            }

            if (!UtilisateurCourant.unUtilisateur.Logiciel02)
            {
                IsMethodCoStratRetrEnabled = false;
            }
            if (!UtilisateurCourant.unUtilisateur.Logiciel22)
            {
                IsMethodCoStratRetrEnabled = false;
            }

            if (!UtilisateurCourant.unUtilisateur.Logiciel03)
            {
                IsMethodCoStratRemuEnabled = false;
            }
            if (!UtilisateurCourant.unUtilisateur.Logiciel23)
            {
                IsMethodCoStratRemuEnabled = false;
            }

            if (!UtilisateurCourant.unUtilisateur.Logiciel04)
            {
                IsMethodCoStatConjointEnabled = false;
            }
            if (!UtilisateurCourant.unUtilisateur.Logiciel24)
            {
                IsMethodCoStatConjointEnabled = false;
            }

            if (!UtilisateurCourant.unUtilisateur.Logiciel05)
            {
                IsMethodCoEREEnabled = false;
            }
            if (!UtilisateurCourant.unUtilisateur.Logiciel25)
            {
                IsMethodCoEREEnabled = false;
            }


            // Always true; the six flags drive the individual buttons rather than the command.
            return true;
        }



        /// <summary>
        /// Vérifier si le Click sur le bouton Kit Animation : IsClickable
        /// </summary>
        /// <param name="arg"></param>
        /// <returns></returns>
        private bool canOpenKitAnimation(String arg)
        {
            return true;
        }

        private bool canShowPopUp(String arg)
        {
            return true;
        }

        private bool canLoadPerp()
        {
            return true;
        }

        private bool canLoadSollariaWebsiteRevueDePresse()
        {
            return true;
        }

        private bool canLoadOptimieurMadelin()
        {
            return true;
        }

        private bool canLoadGPS()
        {
            return true;
        }

        private bool canLoadAdminPage()
        {
            return true;
        }

        private bool canLoadAlertesActus()
        {
            return true;
        }

        private bool canLoadSoftware(DorvoTor.eApplicationTorveren arg)
        {
            // Always true, so every tool button stays enabled; LoadSoftware handles the framework
            // check itself.
            return true;
        }

        #endregion

        /// <summary>
        /// Cleans up the ViewModel. In this case, unregister from the MessengerInstance.
        /// </summary>
        public override void Cleanup()
        {
            base.Cleanup();
        }
    }
}
