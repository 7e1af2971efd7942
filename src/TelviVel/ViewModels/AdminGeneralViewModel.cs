/*
 * Backs the general administration screen. The constructor copies the current user, the client
 * parameters, the configuration file, the licence number and the four folder paths from
 * DorvoTor into bindable properties, and the commands then work on those properties.
 * Choosing a folder moves the old folder's content, except for the update folder, and only then
 * writes the new path to both DorvoTor and the bound property. Init has to run before
 * CancelProxyModif, because CancelProxyModif restores the clone that Init stores. Page switching,
 * proxy password filling and logo clearing are signalled to the views through messenger tokens.
 */
using System;
using System.IO;
using System.Windows.Controls;
using System.Windows.Forms;
using TelviVel.Model;
using TelviVel.Services;
using TelviVel.Views;
using GalaSoft.MvvmLight;
using GalaSoft.MvvmLight.CommandWpf;
using GalaSoft.MvvmLight.Messaging;
using MessageBox = System.Windows.MessageBox;
using ZendaTro;
using ZendaTro.Welvovo.Core;
using Welvovo.Windows8AppUtils;
using Microsoft.VisualBasic;
using Application = System.Windows.Application;
using FileMode = System.IO.FileMode;
using Color = System.Windows.Media.Color;
using Clipboard = System.Windows.Clipboard;
using MessageBoxImage = System.Windows.MessageBoxImage;
using MessageBoxButton = System.Windows.MessageBoxButton;
using MessageBoxResult = System.Windows.MessageBoxResult;

namespace TelviVel.ViewModels
{
    public class AdminGeneralViewModel:ViewModelBase
    {

        #region prop

        /// <summary>
        /// Licence number as shown on screen. Apply compares its trimmed value with the trimmed
        /// value from DorvoTor.RenvoiLicencesClient(true) to detect a change.
        /// </summary>
        private string _numLicences = string.Empty;

        /// <summary>
        /// Folder paths shown on screen. After every successful change, ChangerChemin gives each of
        /// them the same value as its DorvoTor counterpart.
        /// </summary>
        private string _exePath = string.Empty;

        private string _dataPath = string.Empty;

        /// <summary>
        /// Update folder path. Unlike the other three paths, changing it moves no files, and
        /// ClearMajPath can empty it.
        /// </summary>
        private string _majPath = string.Empty;

        private string _userDataPath = string.Empty;

        /// <summary>
        /// Sert à afficher une page d'administration
        /// </summary>
        public RelayCommand<string> LoadPageCommand { get; set; }
        /// <summary>
        /// Sert à choisir l'emplacement des dossiers de l'application
        /// </summary>
        public RelayCommand<string> BrowseFolderCommand { get; set; }
        /// <summary>
        /// Runs TextChangedTB, which only sends an empty string on the getPasswordBoxProxy token.
        /// </summary>
        public RelayCommand TextChangedTBCommand { get; set; }
        public RelayCommand ClearMajPathCommand { get; set; }

        /// <summary>
        /// Both commands can execute only while the current user's Admin flag is set, through
        /// canApply and canCancel.
        /// </summary>
        public RelayCommand ApplyCommand { get; set; }
        public RelayCommand CancelCommand { get; set; }
        public RelayCommand CancelProxyCommand { get; set; }
        /// <summary>
        /// Both image commands receive the image type as parameter. LoadImage uses it in the dialog
        /// title, and ClearImage forwards it on the clearImageRapport token.
        /// </summary>
        public RelayCommand<string> LoadImageCommand { get; set; }
        public RelayCommand<string> ClearImageCommand { get; set; }
        public RelayCommand LoadPersonnalisationRapportsCommand { get; set; }

        #region auto props
        private IDataService _dataService;

        /// <summary>
        /// Clone of DorvoTor.ObjFichierConfig taken by Init. It stays null until Init runs,
        /// and CancelProxyModif puts it back into FichierConfig.
        /// </summary>
        private FichierConfigWelvovo saveFichierConfig; 

        private ApplicationInsightHelper applicationInsightHelper = null;


        #region Propriétés Auto
        public UtilisateurModel _utilisateurCourant;
                

        public UtilisateurModel UtilisateurCourant
        {
            get =>_utilisateurCourant;
            set
            {
                _utilisateurCourant=value;
                RaisePropertyChanged(() => UtilisateurCourant);
            }
        }

        private ParametresClient _parametreClient;

        /// <summary>
        /// Set from DorvoTor.ObjParametresClient in the constructor, after the report
        /// customisation dialog closes and on page tag 9. The setter is private, so only this class
        /// replaces it, and each replacement raises a change notice.
        /// </summary>
        public ParametresClient theParametresClient
        {
            get => _parametreClient;
            private set
            {
                _parametreClient = value;
                RaisePropertyChanged(() => theParametresClient);
            }
        }


        private FichierConfigWelvovo _fichierConfig;

        /// <summary>
        /// Set from DorvoTor.ObjFichierConfig at construction and replaced by the Init clone
        /// on proxy cancel. LoadPage reads and updates its proxy fields and folder paths.
        /// </summary>
        public FichierConfigWelvovo FichierConfig
        {
            get { return _fichierConfig; }
            private set
            {
                _fichierConfig = value;
                RaisePropertyChanged(() => FichierConfig);
            }
        }


        #endregion //Propriétés Auto
        public string NumLicences
        {
            get { return _numLicences; }
            set
            {
                _numLicences = value;
                this.RaisePropertyChanged(() => NumLicences);
            }
        }

        public string ExePath
        {
            get { return _exePath; }
            set
            {
                _exePath = value;
                this.RaisePropertyChanged(() => ExePath);
            }
        }
        public string DataPath
        {
            get { return _dataPath; }
            set
            {
                _dataPath = value;
                this.RaisePropertyChanged(() => DataPath);
            }
        }
        public string MajPath
        {
            get { return _majPath; }
            set
            {
                _majPath = value;
                this.RaisePropertyChanged(() => MajPath);
            }
        }

        public string UserDataPath
        {
            get
            {
                return _userDataPath;
            }
            set
            {
                _userDataPath = value;
                RaisePropertyChanged(() => UserDataPath);
            }
        }
        #endregion//auto props


        /// <summary>
        /// Constructeur
        /// </summary>
        public AdminGeneralViewModel(IDataService aDateService)
        {
            // UtilisateurCourant is read here because canApply and canCancel read its Admin flag
            // whenever command state is evaluated.
            _dataService = aDateService;

            applicationInsightHelper = App.theApplicationInsightHelper;

            UtilisateurCourant = _dataService.GetUtilisateur();

            //Actions bouttons
            LoadPageCommand = new RelayCommand<string>(LoadPage);
            ClearMajPathCommand = new RelayCommand(ClearMajPath);
            BrowseFolderCommand = new RelayCommand<string>(ChangerChemin);
            CancelCommand = new RelayCommand(Cancel, canCancel);
            ApplyCommand = new RelayCommand(Apply, canApply);
            TextChangedTBCommand = new RelayCommand(TextChangedTB);
            CancelProxyCommand = new RelayCommand(CancelProxyModif);
            LoadImageCommand = new RelayCommand<string>(LoadImage);
            ClearImageCommand = new RelayCommand<string>(ClearImage);
            LoadPersonnalisationRapportsCommand = new RelayCommand(LoadPersonnalisationRapports);

            //Initialisation des propriétés
            theParametresClient = DorvoTor.ObjParametresClient;
            FichierConfig = DorvoTor.ObjFichierConfig;
            // RenvoiLicencesClient is called with true here, in Apply and in LoadPage. The value
            // read now is the baseline that Apply compares against.
            NumLicences = DorvoTor.RenvoiLicencesClient(true);
            ExePath = DorvoTor.PathApplicationExe;
            DataPath = DorvoTor.PathApplicationData;
            MajPath = DorvoTor.PathApplicationMaj;
            UserDataPath = DorvoTor.PathUserData;
        }

        /// <summary>
        /// Passes the current parameters to the customisation view model and shows its window
        /// modally. Once the window closes, it reloads theParametresClient from DorvoTor,
        /// which raises a change notice for the bound controls.
        /// </summary>
        private void LoadPersonnalisationRapports()
        {
            var lWin = new PersonnalisationRapportView();
            ViewModelLocator.PersonnalisationRapportVM.SetParametresClient(theParametresClient);
            lWin.ShowDialog();
            theParametresClient = DorvoTor.ObjParametresClient;
        }

        /// <summary>
        /// Only ImageLogoRapport is emptied, whatever typeImage says. The type is only forwarded on
        /// clearImageRapport, and the notice is raised by property name as a string.
        /// </summary>
        private void ClearImage(string typeImage)
        {
            theParametresClient.ImageLogoRapport = string.Empty;
            this.RaisePropertyChanged("theParametresClient");
            MessengerInstance.Send(typeImage, "clearImageRapport");            
        }

        /// <summary>
        /// Opens a file dialog in the user's Pictures folder. On OK, the chosen full path replaces
        /// ImageLogoRapport and a change notice is raised by name. On cancel, the logo stays
        /// unchanged.
        /// </summary>
        private void LoadImage(string typeImage)
        {
            OpenFileDialog filesDialog = new OpenFileDialog();            
            filesDialog.InitialDirectory = Environment.GetFolderPath(Environment.SpecialFolder.MyPictures);
            filesDialog.Title = "Choisir : " + typeImage;
            filesDialog.DefaultExt = "jpg";
            // Five filter pairs are given. FilterIndex is one-based, so 1 makes jpg the filter
            // selected first.
            filesDialog.Filter = "jpg files (*.jpg)|*.jpg|gif files (*.gif)|*.gif|bmp files (*.bmp)|*.bmp|png files (*.png)|*.png|jpeg files (*.jpeg)|*.jpeg";
            filesDialog.FilterIndex = 1;
            // With both existence checks off, the dialog also returns a typed path that does not
            // exist, and that name is stored as typed.
            filesDialog.CheckFileExists = false;
            filesDialog.CheckPathExists = false;
            filesDialog.Multiselect = false;
            if (filesDialog.ShowDialog() == DialogResult.OK)
            {               
                this.theParametresClient.ImageLogoRapport = filesDialog.FileName;
                this.RaisePropertyChanged("theParametresClient");                
            }
        }

        /// <summary>
        ///Sauvegarde la configuration quand on sélectionne le composant Admin
        /// </summary>
        public void Init()
        {
            //Clonage pour revenir sur les options si on annule
            saveFichierConfig = (FichierConfigWelvovo)DorvoTor.ObjFichierConfig.Clone();
        }

        /// <summary>
        /// Annule la modification des paramètres du proxy
        /// </summary>
        private void CancelProxyModif()
        {
            // Restores the configuration cloned by Init and sends an empty string on
            // fillPasswordProxy. LoadPage uses the same token to send the stored proxy password.
            FichierConfig = (FichierConfigWelvovo)saveFichierConfig.Clone();
            DorvoTor.ObjFichierConfig = FichierConfig;

            Messenger.Default.Send(String.Empty, "fillPasswordProxy");
        }
        /// <summary>
        /// Both can-execute checks read only the current user's Admin flag.
        /// </summary>
        private bool canCancel()
        {
            return UtilisateurCourant.unUtilisateur.Admin;
        }
        private bool canApply()
        {
            return UtilisateurCourant.unUtilisateur.Admin;
        }
        /// <summary>
        /// Saves the client parameters. If local updates are enabled and the licence number differs
        /// from the stored one, it asks the user whether to update and then re-reads the licence.
        /// Any exception, including one from Substring on a number shorter than four characters, is
        /// logged under AdminGeneralViewModel.Appliquer and shows no message.
        /// </summary>
        private void Apply()
        {
            string lErr = string.Empty;
            try
            {
                // Passes for a user with the Admin flag, or for one whose default role profile has
                // DroitAdmin.
                if(UtilisateurCourant.unUtilisateur.Admin || Profil.renvoiProfil(UtilisateurCourant.unUtilisateur.RoleParDefaut).DroitAdmin)
                {
                    //Mise à jour des paramètres client
                    int lResultat = theParametresClient.UpdateParametresClient(false);
                    // Only a result other than -1 from UpdateParametresClient goes on to the
                    // licence check.
                    if (lResultat != -1)
                    {
                        // The licence is re-read only when MajLocales is set on
                        // DorvoTor.ObjParametresClient and the user answers Yes to the
                        // prompt.
                        if (DorvoTor.ObjParametresClient.MajLocales)
                        {
                            //Changement de numéro de licence
                            if (NumLicences.Trim() != DorvoTor.RenvoiLicencesClient(true).Trim() &&
                                MessageBox.Show("Le numéro de licence a changé. Voulez-vous mettre à jour vos applications ?",
                                                "Espace Welvovo", 
                                                MessageBoxButton.YesNo,
                                                MessageBoxImage.Question) == MessageBoxResult.Yes)
                            {
                                // The last four characters of the number choose the branch,
                                // compared in upper case. For example, "ABCD-1234-onyx" (length
                                // 14) gives Substring(10, 4) = "onyx", so the branch is ONYX. Any
                                // other ending is treated as control keys.
                                if (NumLicences.Substring(NumLicences.Trim().Length - 4, 4).ToUpper() == "ONYX")
                                {
                                    // Interprets the fixed licence string with error messages
                                    // turned off.
                                    if (DorvoTor.InterpreteNumLicenceClient("9FFFFFFFLZzzzzzzzzzzzzzzzzzzzzzzzzzzzzONYX",
                                                                                       false))
                                    {
                                    }
                                }
                                else
                                {
                                    // The last four characters are checked against the trimmed
                                    // client code and the stored password. Only when
                                    // VerifClesControle accepts them is the typed number
                                    // interpreted.
                                    if (DorvoTor.VerifClesControle(NumLicences.Substring(NumLicences.Trim().Length - 4, 4),
                                                                              theParametresClient.CodeClient.Trim(),
                                                                              DorvoTor.ObjParametresClient.Mdp))
                                    {
                                        // Dashes are removed before interpretation, so
                                        // "AB12-CD34-WXYZ" becomes "AB12CD34WXYZ".
                                        DorvoTor.InterpreteNumLicenceClient(NumLicences.Replace("-", String.Empty).Trim(), false);
                                    }                                    
                                }
                            }
                        }
                    }
                }

            }
            catch (Exception ex)
            {
                // The exception is logged and swallowed, so the command returns normally.
                LoggingManager.LogException(ex, "AdminGeneralViewModel.Appliquer",LoggingManager.eTypeLogApplication.Desktop);
            }
        }
        private void Cancel()
        {
        }

        private void TextChangedTB()
        {
            MessengerInstance.Send(String.Empty, "getPasswordBoxProxy");
        }
        /// <summary>
        /// Clears both the displayed update path and DorvoTor.PathApplicationMaj. No folder
        /// is moved or deleted.
        /// </summary>
        private void ClearMajPath()
        {
            MajPath = String.Empty;
            DorvoTor.PathApplicationMaj = String.Empty;
        }

        /// <summary>
        /// Change le chemin local ou réseau des composants de l'application
        /// </summary>
        /// <param name="variablePath"></param>
        private void ChangerChemin(string variablePath)
        {
            // variablePath names the property to change: MajPath, UserDataPath, DataPath or
            // ExePath. Every name except MajPath sets lMove, so the old folder's content is moved
            // before the path is changed.
            bool lMove = false;

            if (variablePath != "MajPath")            
                lMove = true;


            String lNouveauChemin= string.Empty;
            try
            {
                // If the dialog is cancelled, nothing is moved and no path is changed.
                FolderBrowserDialog folderdialog = new FolderBrowserDialog();
                DialogResult result = folderdialog.ShowDialog();

                if (result == DialogResult.OK)
                {
                    // The selection is trimmed and given a trailing separator, so C:\Data becomes
                    // C:\Data\ while C:\Data\ stays as it is.
                    lNouveauChemin = folderdialog.SelectedPath.Trim();

                    //Si le dernier caractère n'est pas un anti-slash, on en ajoute un
                    if (!lNouveauChemin.EndsWith(Path.DirectorySeparatorChar.ToString()))
                        lNouveauChemin = lNouveauChemin + Path.DirectorySeparatorChar.ToString();

                    if (lMove)
                    {
                        try
                        {
                            string lOldPath = string.Empty;

                            // The old location is read from the bound property that matches the
                            // name.
                            switch (variablePath)
                            {
                                case "MajPath"://Déplacement des composants de mise à jour
                                    lOldPath = MajPath;
                                    break;

                                case "UserDataPath"://Déplacement du dossier UserData
                                    lOldPath = UserDataPath;
                                    break;

                                case "DataPath"://Déplacement du dossier Data
                                    lOldPath = DataPath;
                                    break;
                                case "ExePath":
                                    lOldPath = ExePath;
                                    break;                                
                            }


                                // The old and new folders are passed to FileHelper.MoveDirectory
                                // with true. If it throws, a catch below returns before the path
                                // switch, so the stored paths keep pointing at the old folder.
                                FileHelper.MoveDirectory(new DirectoryInfo(lOldPath),
                                                         new DirectoryInfo(lNouveauChemin), 
                                                         true);
 
                        }   
                        catch (ArgumentNullException ex)
                        {                            
                            // Each handler shows a message for its exception type, logs under
                            // AdminGeneralViewModel.ChangerChemin and returns.
                            // ArgumentNullException has to stay before ArgumentException because
                            // it derives from it.
                            System.Windows.Forms.MessageBox.Show("Les paramètres de déplacements des données sont incorrects", "Erreur de déplacement des données", MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error);
                            LoggingManager.LogException(ex, "AdminGeneralViewModel.ChangerChemin",LoggingManager.eTypeLogApplication.Desktop);
                            return;
                        }
                        catch (ArgumentException ex)
                        {                            
                            System.Windows.Forms.MessageBox.Show("Les paramètres de déplacements des données sont incorrects. " +
                                                  "Vérifiez si les chemins ne contiennent pas un ou plusieurs " +
                                                  "caractères non valides.", "Erreur de déplacement des données", MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error);
                            LoggingManager.LogException(ex, "AdminGeneralViewModel.ChangerChemin",LoggingManager.eTypeLogApplication.Desktop);
                            return;
                        }
                        catch (PathTooLongException ex)
                        {                            
                            System.Windows.Forms.MessageBox.Show("Le chemin ou le nom de fichier spécifié ou les deux " +
                                "dépassent la longueur maximale définie par le système." +
                                "Par exemple, sur les plateformes Windows, les chemins et les noms de fichiers " +
                                "ne doivent pas dépasser, respectivement, 248 et 260 caractères.", "Erreur de déplacement des données", MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error);
                            LoggingManager.LogException(ex, "AdminGeneralViewModel.ChangerChemin",LoggingManager.eTypeLogApplication.Desktop);
                            return;
                        }
                        catch (UnauthorizedAccessException ex)
                        {                            
                            System.Windows.Forms.MessageBox.Show("L'appelant n'a pas l'autorisation requise. " +
                                                  "Vérifiez vos droits sur les répertoires sélectionnés.", "Erreur de déplacement des données", MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error);
                            LoggingManager.LogException(ex, "AdminGeneralViewModel.ChangerChemin",LoggingManager.eTypeLogApplication.Desktop);
                            return;

                        }
                        catch (DirectoryNotFoundException ex)
                        {                            
                            System.Windows.Forms.MessageBox.Show("La source spécifiée n'est pas valide (il se trouve, par exemple, sur un " +
                                "lecteur non mappé).", "Erreur de déplacement des données", MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error);
                            LoggingManager.LogException(ex, "AdminGeneralViewModel.ChangerChemin",LoggingManager.eTypeLogApplication.Desktop);
                            return;
                        }
                        catch (IOException ex)
                        {                            
                            // PathTooLongException and DirectoryNotFoundException derive from
                            // IOException, so their handlers have to stay above this one.
                            System.Windows.Forms.MessageBox.Show("Une tentative pour déplacer un répertoire vers un " + 
                                "autre volume a été effectuée. – ou – le répertoire cible existe " +
                                "déjà.", "Erreur de déplacement des données", MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error);
                            LoggingManager.LogException(ex, "AdminGeneralViewModel.ChangerChemin",LoggingManager.eTypeLogApplication.Desktop);
                            return;
                        }
                        catch (Exception ex)
                        {
                            // Any other failure is logged without a message, but it still returns
                            // without changing the path.
                            LoggingManager.LogException(ex, "AdminGeneralViewModel.ChangerChemin",LoggingManager.eTypeLogApplication.Desktop);
                            return;
                        }
                    }

                    //Modification du chemin
                    switch (variablePath)
                    {
                        // Each case writes the new path to DorvoTor and to the bound
                        // property together. A name matching no case changes nothing.
                        case "MajPath"://Déplacement des composants de mise à jour
                            DorvoTor.PathApplicationMaj = lNouveauChemin;
                            MajPath = lNouveauChemin;
                            break;

                        case "UserDataPath"://Déplacement du dossier UserData
                            DorvoTor.PathUserData = lNouveauChemin;
                            UserDataPath = lNouveauChemin;
                            break;

                        case "DataPath"://Déplacement du dossier Data
                            DorvoTor.PathApplicationData = lNouveauChemin;
                            DataPath = lNouveauChemin;
                            break;
                        case "ExePath":
                            DorvoTor.PathApplicationExe = lNouveauChemin;
                            ExePath = lNouveauChemin;
                            break;                        
                    }
                }
            }
            catch (Exception ex)
            {
                // Catches failures of the dialog or of the path assignments, which are logged
                // without a message.
                LoggingManager.LogException(ex, "AdminGeneralViewModel.ChangerChemin",LoggingManager.eTypeLogApplication.Desktop);
            }

        }

        public override void Cleanup()
        {
            base.Cleanup();
        }
        #region Message Recus

        /// <summary>
        /// Does the preparation for the tag, then always sends the tag on showUCAdmin. A null tag
        /// is turned into an empty string first.
        /// </summary>
        private void LoadPage(string tag)
        {
            switch (tag)
            {
                case null:
                    tag = String.Empty;
                    break;
                // Calls RenvoiLicencesClient(true) and reloads theParametresClient from
                // DorvoTor.
                case "9":
                    DorvoTor.RenvoiLicencesClient(true);
                    theParametresClient = DorvoTor.ObjParametresClient;
                    break;
                // Sends the stored proxy password on fillPasswordProxy.
                case "10":
                    Messenger.Default.Send(FichierConfig.MdpProxy, "fillPasswordProxy");
                    break;
                // Rewrites the proxy settings, keeping the address, port, login and domain but
                // passing an empty password.
                case "20":
                    FichierConfig.MajParametresProxy(FichierConfig.AdresseProxy, FichierConfig.PortProxy, FichierConfig.LoginProxy,
                                                     "", FichierConfig.DomaineProxy);
                    break;
                // Calls MajCheminsAppli on the configuration.
                case "18":
                    FichierConfig.MajCheminsAppli();
                    break;
            }
            // Runs for every tag, including tags that match no case.
            MessengerInstance.Send(tag, "showUCAdmin");
        }

        #endregion //Message Recus

        #endregion //prop
    }

}
