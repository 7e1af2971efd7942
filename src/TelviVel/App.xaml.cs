/*
 * Runs the whole application start-up from the App constructor. It probes for the splash screen
 * view model, runs InitApplication to load settings, connect the customer database, sync stored
 * paths and optionally back up, then creates the telemetry helper. After that it sets the embedded
 * browser's emulation values in the user registry, opens the main window modally and tracks its
 * page view. Unhandled exceptions and process exit are wired to telemetry. OnExit may run a
 * closing backup and cleans up the view models.
 */
using System;
using System.Net;
using System.Windows;
using GalaSoft.MvvmLight.Messaging;
using Microsoft.Win32;
using ZendaTro;
using TelviVel.ViewModels;
using TelviVel.Views;
using Microsoft.ApplicationInsights.DataContracts;

namespace TelviVel
{
    public partial class App
    {
        /// <summary>
        /// Null until the constructor reaches the line that creates it, so anything that reads
        /// theApplicationInsightHelper during InitApplication gets null.
        /// </summary>
        private static ApplicationInsightHelper _applicationInsightHelper;

        private bool _arretDemande;

        public static ApplicationInsightHelper theApplicationInsightHelper
        {
            get
            {
                return _applicationInsightHelper;
            }
        }


        public App()
        {
            InitializeComponent();

            var withSplashScreen = true;

            // If the locator throws while building the splash screen view model, start-up
            // continues without a splash screen.
            try
            {
                var splvm = ViewModelLocator.SplashScreenVM;
            }
            catch
            {
                withSplashScreen = false;
            }

            InitApplication(withSplashScreen);
            // Created after InitApplication, so start-up errors are logged only through
            // LoggingManager, not through telemetry.
            _applicationInsightHelper = new ApplicationInsightHelper();

            //Mode d'émulation du navigateur intégré
            try
            {
                var cheminFeature = @"SOFTWARE\Microsoft\Internet Explorer\Main\FeatureControl\FEATURE_BROWSER_EMULATION";
                // Opens the key writable under the current user. If it is missing, it is created
                // and then reopened writable.
                RegistryKey cleFeature = Registry.CurrentUser.OpenSubKey(cheminFeature, true);
                if (cleFeature == null)
                {
                    Registry.CurrentUser.CreateSubKey(cheminFeature);
                    cleFeature = Registry.CurrentUser.OpenSubKey(cheminFeature, true);
                }

                // Values are written only when absent, so a value already present is kept.
                if (cleFeature.GetValue("TortaTix.exe") == null)
                {
                    cleFeature.SetValue("TortaTix.exe", 11001u, RegistryValueKind.DWord);
                }

                if (cleFeature.GetValue("TortaTix.vshost.exe") == null)
                {
                    cleFeature.SetValue("TortaTix.vshost.exe", 11001u, RegistryValueKind.DWord);
                }
            }
            catch (Exception ex)
            {
                // Registry failures are reported as fatal exceptions but do not stop start-up.
                _applicationInsightHelper.TrackFatalException(ex);
            }

            if (_arretDemande) return;

            var ident = new TelviVel.Views.MainWindow();

            var PremierePageVue = new PageViewTelemetry("IdentPage");
            _applicationInsightHelper.TrackPageView(PremierePageVue);

            AppDomain currentDomain = AppDomain.CurrentDomain;
            // Attached before the modal window opens, so crashes during the session are tracked
            // and flushed.
            currentDomain.UnhandledException += new UnhandledExceptionEventHandler(CurrentDomainUnhandledException);
            currentDomain.ProcessExit += CurrentDomain_ProcessExit;

            // ShowDialog blocks here, so the constructor returns only after the main window
            // closes.
            ident.ShowDialog();
        }

        protected override void OnStartup(StartupEventArgs e)
        {
            // The application shuts down when the main window closes rather than when the last
            // window closes, so the splash screen alone keeps nothing running.
            ShutdownMode = ShutdownMode.OnMainWindowClose;
            base.OnStartup(e);
        }

        /// <summary>
        /// The steps must stay in this order. Settings must be loaded before the DLL globals are
        /// initialised, the database must be connected before the schema update and parameter read,
        /// and the parameters must be read before the path sync and backup. Any exception that
        /// reaches the outer catch is logged and skips every later step.
        /// </summary>
        private void InitApplication(bool withSplashScreen)
        {
            try
            {
                if (withSplashScreen)
                {
                    var theSplashScreen = new Views.SplashScreen();
                    theSplashScreen.Show();
                    // Splash messages travel through the Messenger token "changeMessageSplScn",
                    // which the splash screen presumably listens on.
                    Messenger.Default.Send("Initialisation en cours...", "changeMessageSplScn");
                }

                var cfgs = (System.Configuration.ClientSettingsSection)System.Configuration.ConfigurationManager.OpenExeConfiguration(System.Configuration.ConfigurationUserLevel.None).GetSection("applicationSettings/Dordabex.My.MySettings");
                if (cfgs != null)
                {
                    // Runs only when the settings section exists; otherwise PathParametres keeps
                    // whatever value it already had.
                    DorvoTor.PathParametres = cfgs.Settings.Get("PathParametres").Value.ValueXml.InnerText;
                    _ = cfgs.Settings.Get("Version").Value.ValueXml.InnerText;
                }

                // Must run before ObjFichierConfig and the path properties are read below.
                DorvoTor.InitialiseVariablesGlobalesDLL(DorvoTor.PathParametres);

                // HTTP requests from this process send their body without first waiting for a
                // 100-Continue reply.
                System.Net.ServicePointManager.Expect100Continue = false;

                // A second instance shows a message and requests shutdown instead of continuing.
                if (DorvoTor.AppliDejaLancee())
                {
                    MessageBox.Show("L'TortaTix est déjà lancé.", "TortaTix", MessageBoxButton.OK, MessageBoxImage.Information);
                    _arretDemande = true;
                    Application.Current.Shutdown();
                }
                else
                {
                    VariablesConstantesOnyx.NomApplication = "TortaTix";

                    if (withSplashScreen)
                    {
                        Messenger.Default.Send("Chargement de la base de données...", "changeMessageSplScn");
                    }

                    //Connexion à la Base Client
                    if (DorvoTor.ObjFichierConfig.BDPilote == VariablesConstantesOnyx.etypeBaseDonnees.ACCESS)
                    {
                        // For Access, the configured server value is resolved to a database path
                        // before connecting.
                        DorvoTor.ObjFichierConfig.BDServeur = DorvoTor.RenvoiCheminBase(DorvoTor.ObjFichierConfig.BDServeur);
                        try
                        {
                            if (!DorvoTor.ConnexionBD())
                            {
                                MessageBox.Show($"Echec de la connection à la base de données.{Environment.NewLine}L'application va être fermée.{Environment.NewLine}Parametres: {DorvoTor.PathParametres}{Environment.NewLine}Serveur: {DorvoTor.ObjFichierConfig.BDServeur}{Environment.NewLine}");
                                _arretDemande = true;
                                Application.Current.Shutdown();
                                return;
                            }
                        }
                        catch (Exception ex)
                        {
                            // Only this runtime error opens the download dialog. Any other
                            // exception thrown while connecting to Access closes the application
                            // and is passed on to the outer catch, which logs it.
                            if (ex.Message.Contains("Erreur avec le Runtime Access"))
                            {
                                var theWindow = new MsgBoxLink();
                                ViewModelLocator.MsgBoxLinkVM.Message = string.Format("Echec de la connexion à la base de données.{0}Pour résoudre ce problème, il convient d'installer le moteur de base de données Access redistribuable 32bits, avant de relancer l'TortaTix.{0}{0}Pour cela cliquez sur le bouton 'Télécharger maintenant'.{0}{0}Si vous avez déjà installé ce composant, contactez l'assistance technique Welvovo.{0}{0}Parametres: {1}{0}Serveur: {2}{0}", Environment.NewLine, DorvoTor.PathParametres, DorvoTor.ObjFichierConfig.BDServeur);
                                ViewModelLocator.MsgBoxLinkVM.Link = "http://download.microsoft.com/download/2/3/F/23F451FD-B61B-4DE4-82EB-ED79AA80DFF1/AccessDatabaseEngine.exe";
                                theWindow.ShowDialog();
                                _arretDemande = true;
                                Application.Current.Shutdown();
                                return;
                            }
                            MessageBox.Show($"Echec de la connection à la base de données.{Environment.NewLine}L'application va être fermée.{Environment.NewLine}Parametres: {DorvoTor.PathParametres}{Environment.NewLine}Serveur: {DorvoTor.ObjFichierConfig.BDServeur}{Environment.NewLine}");
                            _arretDemande = true;
                            Application.Current.Shutdown();
                            throw;
                        }
                    }
                    else
                    {
                        // The SQL Server branch has no inner catch, so an exception there goes to
                        // the outer catch and skips the remaining steps.
                        if (!DorvoTor.ConnexionBD())
                        {
                            MessageBox.Show("Echec de la connection à la base de données SQL Server." + Environment.NewLine + "L'application va être fermée." + Environment.NewLine + "Parametres: " + DorvoTor.PathParametres + Environment.NewLine + "Serveur: " + DorvoTor.ObjFichierConfig.BDServeur);
                            _arretDemande = true;
                            Application.Current.Shutdown();
                            return;
                        }
                    }

                    // Shares the client database handle with the other library before the schema
                    // update uses it.
                    VariablesConstantesOnyx.ObjGestionBD = DorvoTor.ObjGestionBDClient;
                    DorvoTor.MiseAJourBaseClient();

                    if (withSplashScreen)
                    {
                        Messenger.Default.Send("Chargement de vos paramètres...", "changeMessageSplScn");
                    }
                    DorvoTor.ObjParametresClient = ParametresClient.ListeParametresClient();

                    if (DorvoTor.ObjParametresClient != null)
                    {
                        var bSauver = false;
                        // Each stored path is compared with the current run's path and overwritten
                        // when they differ. bSauver records whether anything changed, so the save
                        // happens once at most.
                        if (DorvoTor.ObjParametresClient.CheminFichesActions != DorvoTor.PathUserData)
                        {
                            DorvoTor.ObjParametresClient.CheminFichesActions = DorvoTor.PathUserData;
                            bSauver = true;
                        }
                        if (DorvoTor.ObjParametresClient.CheminMAJ != DorvoTor.PathApplicationMaj)
                        {
                            DorvoTor.ObjParametresClient.CheminMAJ = DorvoTor.PathApplicationMaj;
                            bSauver = true;
                        }
                        if (DorvoTor.ObjParametresClient.CheminPrincipal != DorvoTor.PathApplicationExe)
                        {
                            DorvoTor.ObjParametresClient.CheminPrincipal = DorvoTor.PathApplicationExe;
                            bSauver = true;
                        }
                        if (DorvoTor.ObjParametresClient.CheminReseau != DorvoTor.PathApplicationData)
                        {
                            DorvoTor.ObjParametresClient.CheminReseau = DorvoTor.PathApplicationData;
                            bSauver = true;
                        }
                        // Derived from the data path; for example, a data path of "D:\Data\" gives
                        // "D:\Data\Outils\".
                        if (DorvoTor.ObjParametresClient.CheminDordabex != DorvoTor.PathApplicationData + @"Outils\")
                        {
                            DorvoTor.ObjParametresClient.CheminDordabex = DorvoTor.PathApplicationData + @"Outils\";
                            bSauver = true;
                        }

                        // Saves the parameters and updates the configuration file paths only when
                        // at least one path changed.
                        if (bSauver) DorvoTor.ObjParametresClient.UpdateParametresClient(false);
                        if (bSauver) DorvoTor.ObjFichierConfig.MajCheminsAppli();

                        // A silent startup backup runs only when a backup path is set and startup
                        // backup is enabled.
                        if (!string.IsNullOrEmpty(DorvoTor.ObjParametresClient.SauvegardeChemin) && (DorvoTor.ObjParametresClient.SauvegardeDemarrage))
                        {
                            SauvegardeDonnees.SauvegarderSilencieusement();
                        }
                    }
                }

                if (withSplashScreen)
                {
                    Messenger.Default.Send("Démarrage de l'TortaTix...", "changeMessageSplScn");
                }
            }
            catch (Exception ex)
            {
                ZendaTro.Welvovo.Core.LoggingManager.LogException(ex, "TortaTix.Main : ");
            }
        }

        private void CurrentDomain_ProcessExit(object sender, EventArgs e)
        {
            _applicationInsightHelper.FlushData();
        }

        /// <summary>
        /// Tracks the crash and flushes immediately, since the process may end before a normal
        /// flush.
        /// </summary>
        private void CurrentDomainUnhandledException(object sender, UnhandledExceptionEventArgs e)
        {
            _applicationInsightHelper.TrackFatalException(e.ExceptionObject as Exception);
            _applicationInsightHelper.FlushData();
        }

        /// <summary>
        /// The backup path is read fresh from the database, while the close-time flag comes from
        /// the parameters cached at start-up. The backup runs before the view-model cleanup.
        /// </summary>
        protected override void OnExit(ExitEventArgs e)
        {
            //Sauvegarde des données
            if (DorvoTor.ObjParametresClient != null && !String.IsNullOrEmpty(ZendaTro.ParametresClient.ListeParametresClient()?.SauvegardeChemin) && (DorvoTor.ObjParametresClient.SauvegardeFermeture))
            {
                SauvegardeDonnees.SauvegarderSilencieusement();
            }

            ViewModelLocator.Cleanup();
            base.OnExit(e);
        }
    }
}
