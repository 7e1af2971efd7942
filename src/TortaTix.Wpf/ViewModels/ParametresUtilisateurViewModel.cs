/*
 * Manages the user settings screen: where the SQLite database lives, the logo used in reports, the
 * client code and the read-only application and report folders. The constructor fills the fields
 * from the first parameters record and from values held by `App`. While `IsLoaded` is false, these
 * assignments update `DbPath` silently. `NavigateLoaded` then sets `IsLoaded` and loads the
 * current user's logo. After that, every new `DbPath` asks the user whether to move the database
 * file. If the user declines or the copy fails, the previous path comes back. Choosing a logo
 * copies the file into a per-user folder and saves that copy's path on the user record.
 */
using System;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using TortaTix.Wpf.Navigation;
using TortaTix.Wpf.Helpers;
using System.Windows.Forms;
using TortaTix.Wpf.Services.Interfaces;
using Welvovo.Model.Entity;
using GalaSoft.MvvmLight;
using GalaSoft.MvvmLight.Command;
using MvvmDialogs;
using Microsoft.ApplicationInsights.DataContracts;

namespace TortaTix.Wpf.ViewModels
{
    /// <summary>
    /// View model for the user settings page. The page's user entity is given to
    /// `NavigationFrameViewModel` as its type argument.
    /// </summary>
    public class ParametresUtilisateurViewModel : NavigationFrameViewModel<User>
    {
        private readonly IDataService _dataService;
        protected readonly IDialogService _dialogService;
        protected readonly INotificationService _notificationService;
        protected readonly ICrmService _raldaviaWS;

        /// <summary>
        /// Stays false through the constructor, so its assignments to `DbPath` never show the move
        /// prompt. `NavigateLoaded` sets it to true once the page has loaded.
        /// </summary>
        private bool IsLoaded { get; set; }

        /// <summary>
        /// The <see cref="ImageSourceLogo" /> property's name.
        /// </summary>
        public const string ImageSourceLogoPropertyName = "ImageSourceLogo";

        /// <summary>
        /// Full path of the image shown as the logo preview. It comes either from the file just
        /// picked or from the user's stored logo, with the bundled default as a fallback.
        /// </summary>
        private string _imageSourceLogo = string.Empty;

        public string ImageSourceLogo
        {
            get => _imageSourceLogo;

            set
            {
                if (_imageSourceLogo == value)
                {
                    return;
                }

                _imageSourceLogo = value;
                RaisePropertyChanged(ImageSourceLogoPropertyName);
            }
        }

        /// <summary>
        /// The <see cref="CodeClient" /> property's name.
        /// </summary>
        public const string CodeClientPropertyName = "CodeClient";

        /// <summary>
        /// Filled in the constructor from the first parameters record.
        /// </summary>
        private string _codeClient = "";

        public string CodeClient
        {
            get => _codeClient;

            set
            {
                if (_codeClient == value)
                {
                    return;
                }
                _codeClient = value;
                RaisePropertyChanged(CodeClientPropertyName);
            }
        }

        /// <summary>
        /// The <see cref="NumeroLicenceCompte" /> property's name.
        /// </summary>
        public const string NumeroLicenceComptePropertyName = "NumeroLicenceCompte";

        private string _numeroLicenceCompte = "";

        public string NumeroLicenceCompte
        {
            get => _numeroLicenceCompte;

            set
            {
                if (_numeroLicenceCompte == value)
                {
                    return;
                }

                _numeroLicenceCompte = value;
                RaisePropertyChanged(NumeroLicenceComptePropertyName);
            }
        }

        /// <summary>
        /// The <see cref="DossierApplication" /> property's name.
        /// </summary>
        public const string DossierApplicationPropertyName = "DossierApplication";

        private string _dossierApplication = "";

        public string DossierApplication
        {
            get => _dossierApplication;

            set
            {
                if (_dossierApplication == value)
                {
                    return;
                }

                _dossierApplication = value;
                RaisePropertyChanged(DossierApplicationPropertyName);
            }
        }

        /// <summary>
        /// The <see cref="DossierEnregistrementRapports" /> property's name.
        /// </summary>
        public const string DossierEnregistrementRapportsPropertyName = "DossierEnregistrementRapports";

        private string _dossierEnregistrementRapports = "";

        public string DossierEnregistrementRapports
        {
            get => _dossierEnregistrementRapports;

            set
            {
                if (_dossierEnregistrementRapports == value)
                {
                    return;
                }

                _dossierEnregistrementRapports = value;
                RaisePropertyChanged(DossierEnregistrementRapportsPropertyName);
            }
        }


        /// <summary>
        /// Created lazily on first access. The command sends an empty string through the Messenger
        /// with the token "getPasswordBoxProxy", so only recipients registered with that exact
        /// token receive it.
        /// </summary>
        private RelayCommand _EditedPasswordCommand;

        /// <summary>
        /// Gets the EditedPasswordCommand.
        /// </summary>
        public RelayCommand EditedPasswordCommand => _EditedPasswordCommand ?? (_EditedPasswordCommand = new RelayCommand(
                                                    () => { this.MessengerInstance.Send<string>(string.Empty, "getPasswordBoxProxy"); }));


        private RelayCommand _changeDbPathCommand;

        /// <summary>
        /// Gets the ChangeDbPathCommand.
        /// </summary>
        public RelayCommand ChangeDbPathCommand => _changeDbPathCommand ?? (_changeDbPathCommand = new RelayCommand(ExecuteChangeDbPathCommand));

        /// <summary>
        /// Executes the ChangeDbPathCommand.
        /// </summary>
        private void ExecuteChangeDbPathCommand()
        {
            // The using block disposes the WinForms dialog. If the user cancels, `DbPath` is left
            // unchanged.
            using (var folderBrowserDialog = new FolderBrowserDialog())
            {
                if (folderBrowserDialog.ShowDialog() == DialogResult.OK)
                {
                    // The chosen folder becomes a full file path. For example, choosing C:\Data
                    // sets `DbPath` to C:\Data\baseWelvovo.sqlite, and the setter then runs
                    // the move prompt.
                    this.DbPath = folderBrowserDialog.SelectedPath + "\\baseWelvovo.sqlite";
                }
            }
        }

        private RelayCommand _ouvrirLogoCommand;

        /// <summary>
        /// Gets the OuvrirLogoCommand.
        /// </summary>
        public RelayCommand OuvrirLogoCommand => _ouvrirLogoCommand ?? (_ouvrirLogoCommand = new RelayCommand(ExecuteOuvrirLogoCommand));

        /// <summary>
        /// Executes the OuvrirLogoCommand.
        /// </summary>
        private void ExecuteOuvrirLogoCommand()
        {
            // This is the WPF file dialog, unlike the WinForms folder browser above. Its filter
            // limits the choice to the listed image extensions.
            Microsoft.Win32.OpenFileDialog openFileDialog = new Microsoft.Win32.OpenFileDialog();
            openFileDialog.Filter = "Image Files(*.BMP; *.JPG; *.GIF; *.PNG; *.SVG;)| *.BMP; *.JPG; *.GIF; *.PNG; *.SVG";
            // `ShowDialog` returns a nullable bool. False (cancel) skips everything below.
            if (openFileDialog.ShowDialog().Value)
            {
                try
                {
                    // The preview is updated before saving. `SavePathLogo` handles its own
                    // failures, so the preview shows the picked file even when the copy reports an
                    // error.
                    ImageSourceLogo = openFileDialog.FileName;
                    SavePathLogo(openFileDialog.FileName, openFileDialog.SafeFileName);              
                }
                catch (Exception ex)
                {
                    LogHelper.MessageInfo("Problème lors de l'enregistrement de l'utilisateur");
                    LogHelper.MessageError(ex);
                }
            }
        }

        /// <summary>
        /// The <see cref="DbPath" /> property's name.
        /// </summary>
        public const string DbPathPropertyName = "DbPath";

        /// <summary>
        /// Backing field for `DbPath`. `CopyBaseOrCancel` also writes it directly to restore the
        /// previous path.
        /// </summary>
        private string _dbPath;
        /// <summary>
        /// Holds the path read in the constructor. It is the source of the copy and the value
        /// restored when the move is declined or fails.
        /// </summary>
        private string DbPathOld;

        /// <summary>
        /// Gets the DbPath property.
        /// Changes to that property's value raise the PropertyChanged event. 
        /// </summary>
        public string DbPath
        {
            get => _dbPath;

            set
            {
                if (_dbPath == value)
                {
                    return;
                }
                // The field is assigned before prompting, so `CopyBaseOrCancel` reads the new
                // target through `DbPath`.
                _dbPath = value;

                if (IsLoaded)
                {
                    CopyBaseOrCancel();
                }
                // Raised after `CopyBaseOrCancel`, so bindings read either the accepted new path
                // or the old one it restored.
                RaisePropertyChanged(DbPathPropertyName);
            }
        }

        /// <summary>
        /// Asks whether to move the database to the path now in `DbPath`. On Yes it copies the file
        /// from `DbPathOld` and records the new location through the data service. On No or on a
        /// copy error it puts the old path back.
        /// </summary>
        private void CopyBaseOrCancel()
        {
            var boxResult = this._dialogService.ShowMessageBox(this, string.Format("Souhaitez-vous déplacer la base de données ?"), "Information",
                                MessageBoxButton.YesNo);
            if (boxResult == MessageBoxResult.Yes)
            {
                try
                {
                    // The copy runs only when no file exists at the target. If one already exists,
                    // nothing is copied or saved, but the new path stays in `_dbPath`.
                    if (!System.IO.File.Exists(DbPath))
                    {
                        System.IO.File.Copy(DbPathOld, DbPath);
                        // The new location is saved only after the copy succeeded. A failed copy
                        // therefore never records a path with no database behind it.
                        _dataService.SavePathInParametresXml(DbPath);
                    }
                }
                catch (Exception ex)
                {
                    this._dialogService.ShowMessageBox(this, "Une erreur innattendue est survenue, la base n'a pu être copiée : " + ex.Message, "Attention",
                                                             MessageBoxButton.OK);
                    // Writing the field rather than the property avoids running the setter again,
                    // which would show the prompt a second time.
                    _dbPath = DbPathOld;
                }
            }
            else
            {
                _dbPath = DbPathOld;
            }
        }

        public ParametresUtilisateurViewModel(IDataService dataService, IDialogService dialogService, INotificationService notificationService, ICrmService raldaviaWS)
        {
            _dataService = dataService;
            _dialogService = dialogService;
            _notificationService = notificationService;
            _raldaviaWS = raldaviaWS;
            // `First()` throws if `GetParametres` returns no record. A null stored path falls back
            // to `App.DbPath`.
            DbPath = _dataService.GetParametres().First().DbPath ?? App.DbPath;
            // Captured while `IsLoaded` is still false, so this value becomes the source of any
            // later move.
            DbPathOld = DbPath;
            CodeClient = _dataService.GetParametres().First().CodeClientWelvovo;
            DossierApplication = AppDomain.CurrentDomain.BaseDirectory;
            DossierEnregistrementRapports = App.PathRapports;
            // `DbPath` is assigned again from `App.DbPath`. `IsLoaded` is still false here, so no
            // prompt appears and `DbPathOld` keeps the value from the earlier line.
            DbPath = App.DbPath;
        }

        public override void NavigateLoaded()
        {
            App.InsightHelper.TrackPageView(new PageViewTelemetry("ParametresUtilisateur"));
            base.NavigateLoaded();
            // Set only after `base.NavigateLoaded` has run. From here on, any change to `DbPath`
            // goes through the move prompt.
            IsLoaded = true;
            // A user with no stored logo gets the default image under rapports in the application
            // folder.
            if (NavigationService.Instance.GetUser().Logo == null)
            {
                ImageSourceLogo = System.IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, @"rapports\logo_welvovo.png");
            }
            else
            {
                ImageSourceLogo = NavigationService.Instance.GetUser().Logo;
            }
        }

        /// <summary>
        /// Copies the chosen logo into the per-user Welvovo\Logo folder and stores the copy's
        /// path on the user. It updates both the in-memory user held by `NavigationService` and the
        /// record loaded through the data service, then saves that record. Errors are shown to the
        /// user and logged instead of being thrown.
        /// </summary>
        private void SavePathLogo(string path, string nameFile)
        {
            try
            {
                // Built from the user's Personal folder. For a picked file D:\img\logo.png, the
                // copy goes to <Personal>\Welvovo\Logo/logo.png.
                string pathLogo = Environment.GetFolderPath(Environment.SpecialFolder.Personal) + @"\Welvovo\Logo";
                if (!System.IO.Directory.Exists(pathLogo))
                {
                    System.IO.Directory.CreateDirectory(pathLogo);
                }

                string pathChange = pathLogo + "/" + nameFile;
                // The third argument allows overwriting, so choosing a logo with the same file
                // name replaces the earlier copy.
                System.IO.File.Copy(path, pathChange, true);

                // On rafraichie le VM.
                NavigationService.Instance.GetUser().Logo = pathChange;
                User user = this._dataService.GetUser(NavigationService.Instance.GetUser());
                user.Logo = pathChange;
                _dataService.SauvegarderUser(user, false, false);
            }
            catch (System.IO.IOException ex)
            {
                this._dialogService.ShowMessageBox(this, string.Format("Le logo que vous sélectionnez est déjà installé, veuillez changer le nom ou le chemin de votre logo"), "",
                                           MessageBoxButton.OK);
                LogHelper.MessageError(ex);
            }
            catch (System.Exception ex)
            {
                this._dialogService.ShowMessageBox(this, string.Format("Un problème est survenu lors de la sauvegarde de votre Logo. Veuillez contacter Welvovo si le problème persiste"), "",
                                             MessageBoxButton.OK);
                LogHelper.MessageError(ex);
            }
        }

        private RelayCommand<string> _copyCommand;

        /// <summary>
        /// Gets the CopyCommand which copies the string path parameter into the Clipboard.
        /// </summary>
        public RelayCommand<string> CopyCommand
        {
            // Puts the command parameter, for example one of the folder paths shown on the page,
            // on the Windows clipboard.
            get => _copyCommand ?? (_copyCommand = new RelayCommand<string>(parameter => { System.Windows.Clipboard.SetText(parameter); }));
        }
    }
}
