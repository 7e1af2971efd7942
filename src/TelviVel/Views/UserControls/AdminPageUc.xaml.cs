/*
 * Switches the admin area between its panels in response to "showUCAdmin" messages, keeping at
 * most one panel visible. Each message first runs InitUc, which collapses every panel and
 * re-enables the menu. It then parses the tag as a menu number, prepares the matching view model
 * and shows that panel. Finally it sends a tracking frame with the panel's title. Panels 8 to 10
 * disable the menu afterwards through InitAdminPage, so the order InitUc first, InitAdminPage
 * second matters.
 */
using TelviVel.ViewModels;
using GalaSoft.MvvmLight;
using GalaSoft.MvvmLight.Messaging;
using System;
using System.Windows;
using System.Windows.Controls;

namespace TelviVel.Views.UserControls
{
    /// <summary>
    /// Logique d'interaction pour AdminPageUc.xaml
    /// </summary>
    public partial class AdminPageUc : UserControl
    {
        /// <summary>
        /// Page view model taken once from the locator; it holds the menu-enabled flag and sends
        /// the tracking frames.
        /// </summary>
        private AdminPageViewModel adminPageVM;

        public AdminPageUc()
        {
            InitializeComponent();
            adminPageVM = ViewModelLocator.AdminPageVM;
            // The general admin panel is the one visible before any message arrives.
            ucAdminGeneral.Visibility = Visibility.Visible;
            // Only messages sent with the "showUCAdmin" token reach ShowUC; the string payload is
            // the menu tag.
            Messenger.Default.Register<string>(this, "showUCAdmin", ShowUC);
		}
        private void ShowUC(string tag)
        {
            // Collapses everything first, so a null tag leaves no panel visible and sends no
            // tracking frame.
            InitUc();
           
            if (tag != null) { 
                // les tag des menus indique les choix
                int tagGest = -1;
                // An empty string keeps -1 and falls to the default panel; a non-numeric tag such
                // as "abc" fails TryParse, which sets tagGest to 0 and opens user management.
                if (!String.IsNullOrEmpty(tag)) int.TryParse(tag, out tagGest);
                
                //pour le tracking
                string titreUC = string.Empty;

                // Tag 6, negative tags and tags above 10 all reach the default general admin
                // panel.
                switch (tagGest)
                {
                    case 0:             // Gestion des utilisateurs
                        InitUc();
                        ViewModelLocator.GestionUtilisateurVM.InitGestionUtilisateur(null);
                        titreUC = "Gestion Utilisateur";
                        ucGU.Visibility = Visibility.Visible;
                        break;
                    case 1:               // Gestion des rôles
                        InitUc();
                        ViewModelLocator.GestionRolesVM.Init();
                        titreUC = "Gestion Rôle";
                        ucGestionRoles.Visibility = Visibility.Visible;
                        break;
                    case 2:             // Import Clients
                        InitUc();
                        ViewModelLocator.ImportClientsVM.Init();
                        titreUC = "Imports Clients";
                        ucImportsClients.Visibility = Visibility.Visible;
                        break;
                    case 3:             // Transfert Clients
                        InitUc();
                        ViewModelLocator.TransfertClientVM.Init();
                        titreUC = "Transferts Clients";
                        ucTransfertClient.Visibility = Visibility.Visible;
                        break;
                    case 4:             // Sauvegarde des données
                        InitUc();
                        ViewModelLocator.SauvegardeDonneesVM.Init(isSauvegardeDonneesUc: true);
                        titreUC = "Sauvegarde Données";
                        ucSauvegardeDonnees.Visibility = Visibility.Visible;
                        break;
                    case 5:             // Restauration des données à partir d'une archive
                        InitUc();
                        ViewModelLocator.SauvegardeDonneesVM.Init(isSauvegardeDonneesUc: false);
                        titreUC = "Restoration Données";
                        ucRestaurationDonnees.Visibility = Visibility.Visible;
                        break;
                    // Unlike the other cases, no view model is initialised before the licences
                    // panel is shown.
                    case 7:            // Gestion Licences Utilisateurs
                        InitUc();
                        titreUC = "Gestion Licences (utilisateur)";
                        ucGestionLicences.Visibility = Visibility.Visible;
                        break;
                    case 8:               // Dossier Appli
                        // Runs after InitUc has re-enabled the menu, so the menu ends up disabled
                        // while this panel is shown.
                        InitAdminPage();
                        titreUC = "Dossier Application";
                        ucDossierAppli.Visibility = Visibility.Visible;
                        break;
                    case 9:             // Licence et site de gestion des critéres
                        InitAdminPage();
                        titreUC = "Gestion Licences/Sites";
                        licencesSitesGR.Visibility = Visibility.Visible;
                        break;
                    case 10:             // Config Proxy
                        InitAdminPage();
                        titreUC = "Gestion Proxy/LDAP";
                        ucConfigProxyLDAP.Visibility = Visibility.Visible;
                        break;

                    // Every unmatched tag sends the same tracking title, so the frames can't tell
                    // them apart.
                    default:            // Admin Général

                        ViewModelLocator.AdminGeneralVM.Init();
                        titreUC = "Admin Generale";
                        ucAdminGeneral.Visibility = Visibility.Visible;
                        break;
                }

                // envoi trame tracking
                adminPageVM.SendTrackingTelemetry(titreUC);

            }
            
        }
        /// <summary>
        /// Disables the admin menu; it must run after InitUc, or InitUc sets the flag back to true.
        /// </summary>
        private void InitAdminPage()
        {
            adminPageVM.IsMenuEnabled = false;
        }
        /// <summary>
        /// Re-enables the menu and collapses all eleven panels. A panel missing from this list
        /// would stay visible next to the one shown next.
        /// </summary>
        private void InitUc()
        {
            adminPageVM.IsMenuEnabled = true;
            ucAdminGeneral.Visibility = Visibility.Collapsed;
            ucDossierAppli.Visibility = Visibility.Collapsed;
            ucGU.Visibility = Visibility.Collapsed;
            licencesSitesGR.Visibility = Visibility.Collapsed;
            ucConfigProxyLDAP.Visibility = Visibility.Collapsed;
            ucGestionRoles.Visibility = Visibility.Collapsed;
            ucGestionLicences.Visibility = Visibility.Collapsed;
            ucImportsClients.Visibility = Visibility.Collapsed;
            ucTransfertClient.Visibility = Visibility.Collapsed;
            ucSauvegardeDonnees.Visibility = Visibility.Collapsed;
            ucRestaurationDonnees.Visibility = Visibility.Collapsed;
        }
    }
}
