/*
 * Configures and runs data backups, and restores data from a zip archive followed by a restart.
 * Init picks the mode. Backup mode loads the stored folder, start and exit options and password;
 * restore mode starts with empty fields, and DossierSauvegarde then holds a zip file path instead
 * of a folder. Before a backup, the inputs are validated and the parameters stored, with problems
 * listed in RemarquesList. Only if that succeeds does Sauvegarder reload the client settings and
 * run the backup on a background task, while the admin page's close button and menu are disabled.
 * The password passes between the view and this class through messenger tokens.
 */
using GalaSoft.MvvmLight;
using GalaSoft.MvvmLight.CommandWpf;
using GalaSoft.MvvmLight.Messaging;
using ZendaTro;
using System;
using System.Collections.Generic;
using System.IO;
using System.Threading.Tasks;
using System.Windows;
using System.Windows.Controls;

namespace TelviVel.ViewModels
{
    /// <summary>
    /// Classe du ViewModel de l'interface qui concerne la sauvegarde des données.
    /// </summary>
    public class SauvegardeDonneesViewModel : ViewModelBase
    {
        /// <summary>
        /// Holds the target folder in backup mode or the zip file to restore in restore mode;
        /// Parcourir fills it according to isSauvegarde.
        /// </summary>
        private string dossierSauvegarde = string.Empty;

        /// <summary>
        /// Init resets it to empty, and it is passed as it is to the parameter store and to
        /// Restaurer.
        /// </summary>
        private string password = string.Empty;

        private List<string> _remarquesList = new List<string>();

        /// <summary>
        /// True while idle; Sauvegarder sets it to false for the length of a backup and back to
        /// true at the end.
        /// </summary>
        private bool pasSauvegardeEnCours = true;

        ApplicationInsightHelper applicationInsightHelper;

        /// <summary>
        /// Result of the last EnregistrerParametres call; Sauvegarder reads it right after that
        /// call to decide whether to go on.
        /// </summary>
        private bool bokEnregistrerParametres = false;

        /// <summary>
        /// Set by Init. True selects backup mode (folder picker, stored parameters loaded); false
        /// selects restore mode (zip picker, empty fields).
        /// </summary>
        private bool isSauvegarde = false;

        private bool isRemarquesLstVisible = false;

        private bool isOuvertureChecked = false;

        private bool isFermetureChecked = false;

        /// <summary>
        /// Command permettant de sauvegarder les données
        /// </summary>
        public RelayCommand<ProgressBar> SauvegarderCommand { get; set; }

        /// <summary>
        /// Command permettant le parcourt des dossiers/fichiers
        /// </summary>
        public RelayCommand ParcourirCommand { get; set; }

        /// <summary>
        /// Command permettant d'enregistrer les paramètres de sauvegarde
        /// </summary>
        public RelayCommand EnregistrerCommand { get; set; }

        /// <summary>
        /// Command permettant de restaurer des données sauvegardées.
        /// </summary>
        public RelayCommand<ProgressBar> RestaurationCommand { get; set; }

        /// <summary>
        /// Chemin de sauvegarde
        /// </summary>
        public string DossierSauvegarde
        {
            get { return dossierSauvegarde; }
            set
            {
                dossierSauvegarde = value;
                RaisePropertyChanged(() => DossierSauvegarde);
            }
        }

        /// <summary>
        /// Le password pour cryptage du fichier .zip de sauvegarde
        /// </summary>
        public string Password
        {
            get { return password; }
            set
            {
                password = value;

                RaisePropertyChanged(() => Password);
            }
        }

        /// <summary>
        /// Indique si la liste des rémarques est visible
        /// </summary>
        public bool IsRemarquesLstVisible
        {
            get { return isRemarquesLstVisible; }
            set
            {
                isRemarquesLstVisible = value;
                RaisePropertyChanged(() => IsRemarquesLstVisible);
            }
        }

        /// <summary>
        /// Indique si les données sont sauvegardées au démarrage
        /// </summary>
        public bool IsOuvertureChecked
        {
            get { return isOuvertureChecked; }
            set
            {
                isOuvertureChecked = value;
                RaisePropertyChanged(() => IsOuvertureChecked);
            }
        }

        /// <summary>
        /// Indique si les données sont sauvegardées à la fermeture
        /// </summary>
        public bool IsFermetureChecked
        {
            get { return isFermetureChecked; }
            set
            {
                isFermetureChecked = value;
                RaisePropertyChanged(() => IsFermetureChecked);
            }
        }

        /// <summary>
        /// Remarques listées sur l'interface
        /// </summary>
        public List<string> RemarquesList
        {
            get { return _remarquesList; }
            set
            {
                _remarquesList = value;
                this.RaisePropertyChanged(() => RemarquesList);
            }
        }

        /// <summary>
        /// Indique si aucune sauvegarde n'est actuellement en cours
        /// </summary>
        public bool PasDeSauvegardeEnCours
        {
            get { return pasSauvegardeEnCours; }
            set
            {
                pasSauvegardeEnCours = value;
                this.RaisePropertyChanged(() => PasDeSauvegardeEnCours);
            }
        }

        /// <summary>
        /// Constructeur de la classe
        /// </summary>
        public SauvegardeDonneesViewModel()
        {
            SauvegarderCommand = new RelayCommand<ProgressBar>(Sauvegarder);
            ParcourirCommand = new RelayCommand(Parcourir);
            EnregistrerCommand = new RelayCommand(EnregistrerParametres);
            RestaurationCommand = new RelayCommand<ProgressBar>(LancerRestauration);

            applicationInsightHelper = App.theApplicationInsightHelper;
        }

        private void Parcourir()
        {
            if (isSauvegarde)
            {
                var dialog = new System.Windows.Forms.FolderBrowserDialog();
                dialog.RootFolder = Environment.SpecialFolder.MyComputer;
                dialog.Description = "Sélectionnez un emplacement pour la sauvegarde de vos données";

                if (dialog.ShowDialog() == System.Windows.Forms.DialogResult.OK)
                {
                    DossierSauvegarde = dialog.SelectedPath;
                }
            }
            else
            {
                // With CheckFileExists and CheckPathExists set, the dialog itself refuses a path
                // that does not exist.
                var dialog = new System.Windows.Forms.OpenFileDialog();
                dialog.InitialDirectory = Environment.GetFolderPath(Environment.SpecialFolder.Desktop);
                dialog.Title = "Sélectionnez un fichier zip pour la restauration de vos données";
                dialog.DefaultExt = "zip";
                dialog.Filter = "zip files (*.zip)|*.zip";
                dialog.FilterIndex = 1;
                dialog.CheckFileExists = true;
                dialog.CheckPathExists = true;
                dialog.Multiselect = false;

                if (dialog.ShowDialog() == System.Windows.Forms.DialogResult.OK)
                {
                    DossierSauvegarde = dialog.FileName;
                }
            }
        }

        /// <summary>
        /// The order matters. The UI is disabled first, then the parameters are validated and
        /// saved. Only if that succeeds are the global settings reloaded through
        /// ParametresClient.ListeParametresClient and SauvegardeDonnees.Sauvegarder run off the UI
        /// thread. An empty returned message means success, and any other text is shown as a
        /// warning. The controls are enabled again whether or not the save step succeeded.
        /// </summary>
        private async void Sauvegarder(ProgressBar progressBar)
        {
            PasDeSauvegardeEnCours = false;
            ViewModelLocator.AdminPageVM.IsCloseEnabled = false;
            ViewModelLocator.AdminPageVM.IsMenuEnabled = false;
            progressBar.IsIndeterminate = true;

            EnregistrerParametres();

            if (bokEnregistrerParametres)
            {
                DorvoTor.ObjParametresClient = ParametresClient.ListeParametresClient();

                string messageRetour = string.Empty;

                // The work runs on a thread-pool thread, and the await resumes on the UI thread,
                // where the message boxes and the progress bar are used.
                await Task.Factory.StartNew(() =>
                {
                    messageRetour = SauvegardeDonnees.Sauvegarder();
                });

                if (string.IsNullOrEmpty(messageRetour))
                {
                    System.Windows.MessageBox.Show("Sauvegarde effectuée avec succès.", "TortaTix", MessageBoxButton.OK, MessageBoxImage.Information);
                }
                else
                {
                    System.Windows.MessageBox.Show(messageRetour, "TortaTix", MessageBoxButton.OK, MessageBoxImage.Warning);
                }

            }

            progressBar.IsIndeterminate = false;

            ViewModelLocator.AdminPageVM.IsCloseEnabled = true;
            ViewModelLocator.AdminPageVM.IsMenuEnabled = true;
            PasDeSauvegardeEnCours = true;
        }

        /// <summary>
        /// Validates the inputs, gets the password from the view, stores the folder, the start and
        /// exit flags and the password, and records the outcome in bokEnregistrerParametres. Every
        /// path shows a message box, so a backup also shows this message before it starts.
        /// </summary>
        private void EnregistrerParametres()
        {
            if (this.VerifierParametresSaisis())
            {
                // MVVM Light's Send is synchronous, so recipients registered for this token run
                // before Password is read on the next line.
                Messenger.Default.Send<string>(string.Empty, "getPasswordBoxSauvegarde");
                bool bResultat = ParametresClient.EnregistrerParametresSauvegarde(DossierSauvegarde, IsOuvertureChecked, IsFermetureChecked, Password);

                if (bResultat)
                {
                    bokEnregistrerParametres = true;
                    System.Windows.MessageBox.Show("L'enregistrement de vos paramètres a réussi.", "TortaTix", MessageBoxButton.OK, MessageBoxImage.Information);
                }
                else
                {
                    System.Windows.MessageBox.Show("L'enregistrement de vos paramètres a échoué.", "TortaTix", MessageBoxButton.OK, MessageBoxImage.Warning);
                    bokEnregistrerParametres = false;
                }
            }
            else
            {
                System.Windows.MessageBox.Show("Au moins un paramètre n'est pas valide. Pour plus de détails, consultez les informations ci-dessous.", "TortaTix", MessageBoxButton.OK, MessageBoxImage.Error);
                bokEnregistrerParametres = false;
            }
        }

        /// <summary>
        /// Here bResultat marks a problem, so the method returns false when it is true. An empty
        /// path, a folder that could not be created, or a folder whose attributes equal ReadOnly
        /// each add a remark. Only Init clears RemarquesList, so repeated checks keep adding to it.
        /// </summary>
        private bool VerifierParametresSaisis()
        {
            bool bResultat = false;

            if (string.IsNullOrEmpty(DossierSauvegarde))
            {
                bResultat = true;
                RemarquesList.Add("Le dossier de destination n'est pas défini.");
            }
            //Vérification que le dossier sauvegarde existe
            else if (!Directory.Exists(DossierSauvegarde))
            {
                // A missing folder is created on the spot; it counts as an error if creation
                // fails or the returned DirectoryInfo still reports that it does not exist.
                DirectoryInfo directoryInfo = null;
                try
                {
                    directoryInfo = Directory.CreateDirectory(DossierSauvegarde);
                }
                catch (Exception)
                {
                    directoryInfo = null;
                }

                if (directoryInfo == null || !directoryInfo.Exists)
                {
                    bResultat = true;
                    string librelle = "Le dossier de destination n'existe pas :" + DossierSauvegarde + ". Veuillez le créer.";
                    RemarquesList.Add(librelle);
                }
            }
            else if (new DirectoryInfo(DossierSauvegarde).Attributes == FileAttributes.ReadOnly)
            {
                SauvegardeDonnees.TesterDroitsAdmin();
                bResultat = true;
                RemarquesList.Add("Vous n'avez pas les droits en écriture sur le dossier de destination.");
            }
            if (bResultat)
            {
                RemarquesList = new List<string>(RemarquesList);
                IsRemarquesLstVisible = true;
                return false;
            }

            IsRemarquesLstVisible = false;

            return true;
        }

        /// <summary>
        /// Initialise l'UC des sauvegardes de données
        /// </summary>
        /// <param name="isSauvegardeDonneesUc">indique si l'ucSauvegarde est présent</param>
        public void Init(bool isSauvegardeDonneesUc)
        {
            // ChargerParametres runs once, then the path, options and password are cleared, and it
            // runs again only in backup mode. The result is stored values in backup mode and empty
            // fields in restore mode.
            isSauvegarde = isSauvegardeDonneesUc;
            IsRemarquesLstVisible = false;
            RemarquesList.Clear();
            bokEnregistrerParametres = false;
            ChargerParametres();

            this.DossierSauvegarde = string.Empty;
            // Sends an empty password under "fillPasswordSauvegarde", the same token
            // ChargerParametres uses to send the stored password.
            Messenger.Default.Send<string>(string.Empty, "fillPasswordSauvegarde");
            IsFermetureChecked = false;
            IsOuvertureChecked = false;
            this.Password = string.Empty;

            if (isSauvegarde)
            {
                ChargerParametres();
            }
        }


        /// <summary>
        /// Copies the stored path and the start and exit flags from
        /// DorvoTor.ObjParametresClient into the bound properties; the password is sent
        /// to the view under a token instead of being set on Password.
        /// </summary>
        private void ChargerParametres()
        {
            DossierSauvegarde = DorvoTor.ObjParametresClient.SauvegardeChemin;
            IsOuvertureChecked = DorvoTor.ObjParametresClient.SauvegardeDemarrage;
            IsFermetureChecked = DorvoTor.ObjParametresClient.SauvegardeFermeture;
            Messenger.Default.Send<string>(DorvoTor.ObjParametresClient.SauvegardeMotDePasse, "fillPasswordSauvegarde");
        }


        /// <summary>
        /// A restore needs a non-empty path to an existing file (checked after trimming) and an
        /// explicit Yes; without a valid path, a warning is shown and nothing is restored.
        /// </summary>
        private void LancerRestauration(ProgressBar progressBar)
        {
            progressBar.IsIndeterminate = true;

            if (!string.IsNullOrEmpty(DossierSauvegarde) && File.Exists(DossierSauvegarde.Trim()))
            {
                var resultatDial = System.Windows.MessageBox.Show("Voulez-vous vraiment remplacer vos données actuelles par celles contenues dans cette sauvegarde ? " + Environment.NewLine + "Il est fortement recommandé d'effectuer une sauvegarde des données actuelles avant cette opération.", "TortaTix", MessageBoxButton.YesNo, MessageBoxImage.Question);

                if (resultatDial == MessageBoxResult.Yes)
                {
                    RestaurerDonnees();
                }
            }
            else
            {
                System.Windows.MessageBox.Show("Veuillez indiquer un fichier zip à restaurer", "TortaTix", MessageBoxButton.OK, MessageBoxImage.Warning);
            }

            progressBar.IsIndeterminate = false;
        }

        private void RestaurerDonnees()
        {
            // The database is closed before Restaurer runs.
            DorvoTor.ObjGestionBDClient.FermeBDD();
            Messenger.Default.Send<string>(string.Empty, "getPasswordBoxRestauration");

            // An empty message means success and leads to the restart; any other text is shown as
            // a warning.
            string msgResultat = SauvegardeDonnees.Restaurer(DossierSauvegarde, null, null, null, Password);

            if (string.IsNullOrEmpty(msgResultat))
            {
                System.Windows.MessageBox.Show("Restauration effectuée avec succès." + Environment.NewLine + "L'TortaTix va être redémarré pour prendre en compte les nouvelles données.", "TortaTix", MessageBoxButton.OK, MessageBoxImage.Information);
                RedemarrageTortaTix();
            }
            else
            {
                System.Windows.MessageBox.Show(msgResultat, "TortaTix", MessageBoxButton.OK, MessageBoxImage.Warning);
            }
        }

        /// <summary>
        /// Application.Restart from Windows Forms starts a new instance of the executable, and the
        /// WPF Shutdown that follows ends the current one.
        /// </summary>
        private void RedemarrageTortaTix()
        {
            System.Windows.Forms.Application.Restart();
            System.Windows.Application.Current.Shutdown();
        }

        /// <summary>
        /// Méthode de nettoyage
        /// </summary>
        public override void Cleanup()
        {
            // Nothing is released beyond what ViewModelBase.Cleanup does.
            base.Cleanup();
        }
    }
}
