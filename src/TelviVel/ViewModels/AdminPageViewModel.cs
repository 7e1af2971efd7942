/*
 * Backs the administration page shell. The menu and close commands send tags on the showUCAdmin
 * and showUC messenger tokens, and logout hides the control it is given and re-enables closing.
 * AnalyseDonnees lets the user pick a folder and writes the client list there as a
 * semicolon-separated CSV through ExporterClientsCSV. It then opens the file with the program
 * associated with .csv and records a page view. ExporterClientsCSV returns the file path, or an
 * empty string on failure, and AnalyseDonnees uses that result to choose between opening the file
 * and showing an error.
 */
using System;
using System.Data;
using System.IO;
using System.Text;
using System.Windows.Controls;
using System.Windows.Forms;
using TelviVel.Model;
using TelviVel.Services;
using GalaSoft.MvvmLight;
using GalaSoft.MvvmLight.Command;
using GalaSoft.MvvmLight.Messaging;
using ZendaTro;
using ZendaTro.Welvovo.Core;
using Microsoft.ApplicationInsights.DataContracts;
using DataTable = System.Data.DataTable;
using Binding = System.Windows.Data.Binding;
using Clipboard = System.Windows.Clipboard;
using Cursors = System.Windows.Input.Cursors;
using MessageBox = System.Windows.MessageBox;
using MessageBoxImage = System.Windows.MessageBoxImage;
using MessageBoxButton = System.Windows.MessageBoxButton;

namespace TelviVel.ViewModels
{
    public class AdminPageViewModel : ViewModelBase
    {
        #region prop

        /// <summary>
        /// Taken from App at construction. SendTrackingTelemetry fetches it again if it was still
        /// null.
        /// </summary>
        private ApplicationInsightHelper applicationInsightHelper = null;

        private bool _isMenuEnabled = true;
        public RelayCommand AnalyseDonneesCommand { get; set; }
        public RelayCommand<string> ShowUcCommand { get; set; }
        public RelayCommand CloseAdminPageCommand { get; set; }
        public RelayCommand<System.Windows.Controls.UserControl> DeconnexionCommand { get; set; }
        private IDataService _dataService;

        #region Propriétés Auto
        public UtilisateurModel _utilisateurCourant;

        public UtilisateurModel UtilisateurCourant
        {
            get { return _utilisateurCourant; }
            set
            {
                _utilisateurCourant = value;
                RaisePropertyChanged(() => UtilisateurCourant);
            }
        }
       
        /// <summary>
        /// Détermine si le menu de gauche est cliquable ou non
        /// </summary>
        public bool IsMenuEnabled
        {
            get { return _isMenuEnabled; }
            set
            {
                // A notice is raised only when the value actually changes.
                if (value != _isMenuEnabled)
                {
                    _isMenuEnabled = value;
                    RaisePropertyChanged(() => IsMenuEnabled);
                }

            }
        }

        private bool isCloseEnabled = true;

        /// <summary>
        /// Setting it also raises IsNotCloseEnabled, which is derived from the same field and has
        /// no setter.
        /// </summary>
        public bool IsCloseEnabled
        {
            get => isCloseEnabled;

            set
            {
                isCloseEnabled = value;
                RaisePropertyChanged(() => IsCloseEnabled);
                RaisePropertyChanged(() => IsNotCloseEnabled);
            }
        }
        public bool IsNotCloseEnabled
        {
            get => !isCloseEnabled;

        }

        #endregion //Propriétés Auto


        #endregion //prop

        #region Constructeur
        /// <summary>
        /// Constructeur
        /// </summary>
        public AdminPageViewModel(IDataService aDateService)
        {
            _dataService = aDateService;
            applicationInsightHelper = App.theApplicationInsightHelper;

            UtilisateurCourant = _dataService.GetUtilisateur();

            //Actions bouttons
            ShowUcCommand = new RelayCommand<string>(ShowUc);
            CloseAdminPageCommand = new RelayCommand(CloseAdminPage);
            AnalyseDonneesCommand = new RelayCommand(AnalyseDonnees);
            DeconnexionCommand = new RelayCommand<System.Windows.Controls.UserControl>(Deconnexion);
            
        }
        /// <summary>
        /// Logs out through IdentificationVM, hides the control passed as command parameter and
        /// sets IsCloseEnabled back to true. uc must not be null, because its Visibility is set
        /// right after the logout.
        /// </summary>
        private void Deconnexion(System.Windows.Controls.UserControl uc)
        {
            ViewModelLocator.IdentificationVM.Logout();
            uc.Visibility = System.Windows.Visibility.Hidden;
            this.IsCloseEnabled=true;
        }

        #endregion


        /// <summary>
        /// The export runs only after the folder dialog returns OK. A cancelled dialog does
        /// nothing.
        /// </summary>
        private void AnalyseDonnees()
        {
            string pathExport = string.Empty;
            
            //On selectionne l'endroit où générer le fichier
            FolderBrowserDialog folderBrowser = new FolderBrowserDialog();
            // Browsing starts at the My Computer root.
            folderBrowser.RootFolder = Environment.SpecialFolder.MyComputer;
            folderBrowser.Description = "Sélectionnez un emplacement pour l'export du fichier d'analyse";

            if (folderBrowser.ShowDialog() == System.Windows.Forms.DialogResult.OK)
            {

                DirectoryInfo hDir = new DirectoryInfo(folderBrowser.SelectedPath);

                //Si le répertoire n'est pas en lecture seul
                if (hDir.Attributes != FileAttributes.ReadOnly)
                {
                    //On exporter dans ce répertoire
                    pathExport = ExporterClientsCSV(folderBrowser.SelectedPath);

                    //Si le fichier existe on l'ouvre avec excel
                    if (!String.IsNullOrEmpty(pathExport) && File.Exists(pathExport))
                    {
                        // Process.Start on a .csv path opens it with the program associated with
                        // that extension. The page view is tracked only after a successful export.
                        System.Diagnostics.Process.Start(pathExport);
                        SendTrackingTelemetry("Chargement Analyse Données");
                    }
                    else
                    {
                        // Shown when the export returned an empty path or the returned file is not
                        // found.
                        MessageBox.Show(string.Format("Les données n'ont pas pu être exportées correctement, car nous rencontrons un problème d’accès au répertoire indiqué :" +
                              "{0}Assurez-vous de lancer l’Espace Welvovo en tant qu'Administrateur{0} pour exécuter cette requête ou modifiez le chemin d’accès.", (Environment.NewLine)),
                              "Espace Welvovo", MessageBoxButton.OK, MessageBoxImage.Information);
                    }
                }
                else
                {
                    MessageBox.Show("Vous n'avez pas les droits en écriture sur ce dossier.", "Espace Welvovo", MessageBoxButton.OK, MessageBoxImage.Error);
                }

            }
        }

        /// <summary>
        /// Fonction d'export des clients en format CSV
        /// </summary>
        /// <param name="pathDestination"></param>
        /// <returns></returns>
        private string ExporterClientsCSV(string pathDestination)
        {
            // The current tick count makes the name unique on each call, for example
            // clients_638000000000000000.csv in the chosen folder.
            string nomfichier = Path.Combine(pathDestination, "clients_" + DateTime.Now.Ticks + ".csv");

            FileStream fs = null;
            StreamWriter sw = null;
            DataSet dsClient = null;
            DataTable tableClient = null;

            // The file is created, or truncated, before the clients are read. On failure or on the
            // early return, the finally block still closes it, and the created file stays on disk.
            try
            {
                //Ouvre le document en ecriture 
                fs = new FileStream(nomfichier, FileMode.Create, FileAccess.Write);

                //on Ecrit dans le fichier 
                sw = new StreamWriter(fs, Encoding.UTF8);

                //On recupere les clients
                dsClient = Client.SelectClient();

                // A DataSet with no table leaves tableClient null, and the method returns an empty
                // string.
                if (dsClient.Tables.Count > 0)
                    tableClient = dsClient.Tables[0];

                //si la table est null on renvoie une chaine vide
                if (tableClient == null)
                    return string.Empty;

                string entetesString = string.Empty;

                //on recupere les entetes de chaque Champ de la table
                foreach (DataColumn dataColumn in tableClient.Columns)
                {
                    // The first three characters of each column name are dropped, so a column
                    // xyzNom gives the header Nom. Every header ends with ';'. A name shorter than
                    // three characters makes Substring throw, and the catch then turns the result
                    // into an empty string.
                    entetesString += dataColumn.ColumnName.Substring(3) + ";"; //Nom de la colonne
                }

                //On ecrit les entetes dans le fichier CSV
                sw.WriteLine(entetesString);

                string valeurChaine = string.Empty;

                //Pour chaque ligne du tableau
                foreach (DataRow dataRow in tableClient.Rows)
                {
                    //on recupere les valeurs des lignes
                    valeurChaine = ConstruireChaineDonneesCSV(dataRow, ';');
                    //On ecrit la ligne dans le fichier CSV
                    sw.WriteLine(valeurChaine);
                }
            }
            catch (Exception ex)
            {
                // Logged under frmAdmin.ExporterClientsCSV. The empty result makes AnalyseDonnees
                // show its access error.
                LoggingManager.LogException(ex, "frmAdmin.ExporterClientsCSV",LoggingManager.eTypeLogApplication.Desktop);
                nomfichier = string.Empty;
            }
            finally
            {
                // Closing the writer flushes its buffered text. Both closes run on success, on
                // failure and on the early return.
                if (sw != null)
                    sw.Close();

                if (fs != null)
                    fs.Close();
            }
            return nomfichier;
        }
        /// <summary>
        /// Writes the row's values in column order, each followed by the separator, so values A and
        /// 12 give "A;12;". DBNull values become empty fields through ToString.
        /// </summary>
        private string ConstruireChaineDonneesCSV(DataRow dr, char separateur)
        {
            StringBuilder builder = new StringBuilder();

            //Pour chaque colonne
            foreach (DataColumn colum in dr.Table.Columns)
            {
                //On recupere les valeur de la ligne
                AjouterChampChaineDonnees(ref builder, dr[colum.ColumnName].ToString(), separateur);
            }
            return builder.ToString();
        }
        private void AjouterChampChaineDonnees(ref StringBuilder sb, string champ, char separateur)
        {
            if (champ.IndexOfAny(new[] { separateur, '"', '\r', '\n' }) >= 0)
                champ = "\"" + champ.Replace("\"", "\"\"") + "\"";
            sb.AppendFormat("{0}{1}", champ, separateur);
        }

        /// <summary>
        /// A null tag is sent as an empty string on showUCAdmin, the same token LoadPage in the
        /// general view model uses.
        /// </summary>
        private void ShowUc(string tag)
        {
            if (tag == null)
                tag = String.Empty;

            MessengerInstance.Send(tag, "showUCAdmin");
        }

        /// <summary>
        /// Fetches the helper from App again if it was null. If it is still null, nothing is sent.
        /// </summary>
        public void SendTrackingTelemetry(string pageName)
        {
            //Envoi des données dans Telemetry AI
                       
            if (applicationInsightHelper == null)
            {
                applicationInsightHelper = App.theApplicationInsightHelper;
            }

            if (applicationInsightHelper != null)
            {
                PageViewTelemetry pageView = new PageViewTelemetry(pageName);
                applicationInsightHelper.TrackPageView(pageView);
            }
        }

        /// <summary>
        /// Sends an empty string on showUC, not showUCAdmin.
        /// </summary>
        private void CloseAdminPage()
        {
            MessengerInstance.Send(String.Empty, "showUC");
        }

        public override void Cleanup()
        {
            base.Cleanup();
        }
    }   
}
