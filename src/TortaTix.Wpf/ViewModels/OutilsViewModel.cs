/*
 * Backs a tools page that exports clients to a semicolon CSV file, imports clients and their
 * addresses from two CSV files, copies the SQLite database file out or back in, restores one
 * client from a zip holding a JSON file, opens a client-transfer popup and toggles a stored CTA
 * flag. The long commands dim the main window and raise a busy flag, and each of their exit paths
 * sets them back. Restoring a client copies a whole object graph: the client and its addresses
 * first, then each study (Etude), then its hypotheses. The order matters because each level takes
 * its foreign keys from the Ids the level above holds after uw.Complete. Progress text reaches the
 * view through InfosImport and InfosRecupClient. Other code can also set InfosImport through the
 * messenger token registered in the constructor.
 */
namespace TortaTix.Wpf.ViewModels
{
    #region Using Directives

    using log4net;
    using System;
    using System.Collections.Generic;
    using System.Diagnostics;
    using System.IO;
    using System.Linq;
    using System.Linq.Expressions;
    using System.Threading.Tasks;
    using System.Windows;
    using System.Windows.Threading;

    using GalaSoft.MvvmLight.Command;

    using Welvovo.Model.Entity;

    using Microsoft.ApplicationInsights.DataContracts;
    using Microsoft.EntityFrameworkCore;
    using MvvmDialogs;
    using Newtonsoft.Json;
    using CsvHelper;
    using CsvHelper.Configuration;
    using CsvHelper.TypeConversion;
    using Welvovo.Controls.Base;
    using Microsoft.Win32;

    using TortaTix.Wpf.Datas.Core;
    using TortaTix.Wpf.Navigation;
    using TortaTix.Wpf.Services.Interfaces;
    using System.Text;
    using System.Globalization;
using TortaTix.Wpf.Views.Windows;
using TortaTix.Wpf.Properties;
    using TortaTix.Wpf.Datas.Interfaces;
    using TortaTix.Wpf.Helpers;
    using System.Web.Services.Description;
    using Syncfusion.Compression.Zip;

    #endregion Using Directives

    /// <summary>
    /// Every command property creates its RelayCommand on the first get and returns that same
    /// instance afterwards, so all bindings share one command object per action.
    /// </summary>
    public class OutilsViewModel : NavigationFrameViewModel<User>
    {
        /// <summary>
        /// Supplies parameters, clients, towns and the CTA status, and receives imported clients;
        /// assigned once in the constructor.
        /// </summary>
        private readonly IDataService _dataService;
        protected readonly IDialogService _dialogService;
        private readonly IImportDataService _importDataService;        

        #region Variables d'affichage

        /// <summary>
        /// ExtractionDone is Visible only while the first parameter row reports no imported data;
        /// NavigateLoaded sets it on each load.
        /// </summary>
        public const string ExtractionDonePropertyName = "ExtractionDone";
        private Visibility visibility;

        public Visibility ExtractionDone
        {
            get
            {
                return visibility;
            }

            set
            {
                // Each setter in this region returns early when the value is unchanged, so
                // PropertyChanged fires only on a real change.
                if (visibility == value)
                {
                    return;
                }

                visibility = value;
                RaisePropertyChanged(ExtractionDonePropertyName);
            }
        }

        public const string IsCheckedUtilisateursPropertyName = "IsCheckedUtilisateurs";
        private bool _isCheckedUtilisateurs = false;

        public bool IsCheckedUtilisateurs
        {
            get { return _isCheckedUtilisateurs; }
            set
            {
                if (_isCheckedUtilisateurs == value)
                    return;

                _isCheckedUtilisateurs = value;
                RaisePropertyChanged(IsCheckedUtilisateursPropertyName);
            }
        }

        public const string IsCheckedEtudesPropertyName = "IsCheckedEtudes";
        private bool _isCheckedEtudes = false;

        public bool IsCheckedEtudes
        {
            get { return _isCheckedEtudes; }
            set
            {

                if (_isCheckedEtudes == value)
                    return;

                _isCheckedEtudes = value;
                RaisePropertyChanged(IsCheckedEtudesPropertyName);

                // Checking studies also checks clients by writing the field directly, so the
                // IsCheckedClients setter and its own rule do not run. The clients notification is
                // raised on every change of studies, including false, which then leaves clients as
                // it was.
                if (value == true)
                    _isCheckedClients = value;
                RaisePropertyChanged(IsCheckedClientsPropertyName);
            }
        }

        public const string IsCheckedClientsPropertyName = "IsCheckedClients";
        private bool _isCheckedClients = false;

        public bool IsCheckedClients
        {
            get { return _isCheckedClients; }
            set
            {
                if (_isCheckedClients == value)
                    return;
                _isCheckedClients = value;
                RaisePropertyChanged(IsCheckedClientsPropertyName);

                // Unchecking clients while studies is checked also unchecks studies, again through
                // the field, so the two setters never call each other. Example: studies true and
                // clients true, then clients set false, gives both false.
                if (value == false && _isCheckedEtudes == true)
                    _isCheckedEtudes = value;
                RaisePropertyChanged(IsCheckedEtudesPropertyName);
            }
        }

        public const string VisibilityStateImportPropertyName = "VisibilityStateImport";
        private Visibility _visibilityStateImport = Visibility.Collapsed;

        public Visibility VisibilityStateImport
        {
            get
            {
                return _visibilityStateImport;
            }

            set
            {
                if (_visibilityStateImport == value)
                {
                    return;
                }

                _visibilityStateImport = value;
                RaisePropertyChanged(VisibilityStateImportPropertyName);
            }
        }

        /// <summary>
        /// The three import visibilities below start Collapsed; their constants and backing fields
        /// are declared further down.
        /// </summary>
        public Visibility VisibilityImportUsers
        {
            get
            {
                return _visibilityImportUsers;
            }

            set
            {
                if (_visibilityImportUsers == value)
                {
                    return;
                }

                _visibilityImportUsers = value;
                RaisePropertyChanged(VisibilityImportUsersPropertyName);
            }
        }

        public Visibility VisibilityImportClients
        {
            get
            {
                return _visibilityImportClients;
            }

            set
            {
                if (_visibilityImportClients == value)
                {
                    return;
                }

                _visibilityImportClients = value;
                RaisePropertyChanged(VisibilityImportClientsPropertyName);
            }
        }

        public Visibility VisibilityImportEtudes
        {
            get
            {
                return _visibilityImportEtudes;
            }

            set
            {
                if (_visibilityImportEtudes == value)
                {
                    return;
                }

                _visibilityImportEtudes = value;
                RaisePropertyChanged(VisibilityImportEtudesPropertyName);
            }
        }

        public const string VisibilityImportUsersPropertyName = "VisibilityImportUsers";
        private Visibility _visibilityImportUsers = Visibility.Collapsed;

        public const string VisibilityImportClientsPropertyName = "VisibilityImportClients";
        private Visibility _visibilityImportClients = Visibility.Collapsed;

        public const string VisibilityImportEtudesPropertyName = "VisibilityImportEtudes";
        private Visibility _visibilityImportEtudes = Visibility.Collapsed;

        public const string InfosImportPropertyName = "InfosImport";
        private string _infosImpot = "";

        public string InfosImport
        {
            get
            {
                return _infosImpot;
            }

            set
            {
                if (_infosImpot == value)
                {
                    return;
                }

                _infosImpot = value;
                RaisePropertyChanged(InfosImportPropertyName);
            }
        }

        public const string InfosRecupClientPropertyName = "InfosRecupClient";
        private string _infosRecupClient = "";

        public string InfosRecupClient
        {
            get
            {
                return _infosRecupClient;
            }

            set
            {
                if (_infosRecupClient == value)
                {
                    return;
                }

                _infosRecupClient = value;
                RaisePropertyChanged(InfosRecupClientPropertyName);
            }
        }

        /// <summary>
        /// Messenger callback registered in the constructor. The sender may be on any thread, so
        /// the text is posted to the UI dispatcher at Render priority and this method returns
        /// without waiting. With no current WPF Application the message is dropped.
        /// </summary>
        private void UpdateImportInfos(string message)
        {
            if (Application.Current != null)
            {
                Application.Current.Dispatcher.BeginInvoke(DispatcherPriority.Render, new Action(() =>
                    InfosImport = message
                ));
            }
        }

        public const string RecuperationClientEnCoursPropertyName = "RecuperationClientEnCours";
        private bool _recuperationClientEnCours = false;
        public bool RecuperationClientEnCours
        {
            get { return _recuperationClientEnCours; }
            set
            {
                if (_recuperationClientEnCours == value)
                    return;

                _recuperationClientEnCours = value;
                RaisePropertyChanged(RecuperationClientEnCoursPropertyName);
            }
        }
        #endregion

        #region Constructor
        public OutilsViewModel(IDataService dataService, IDialogService dialogService, IImportDataService importDataService)
        {
            _dataService = dataService;
            _dialogService = dialogService;
            this._importDataService = importDataService;
            // Registers this instance for string messages sent with the "UpdateInfosImport" token;
            // each one ends in UpdateImportInfos.
            GalaSoft.MvvmLight.Messaging.Messenger.Default.Register<string>(this, "UpdateInfosImport", UpdateImportInfos);
        }

        /// <summary>
        /// Runs on each arrival on the page. It reads the parameters with First, so at least one
        /// parameter row must exist. It then refreshes the CTA toggle from storage after the base
        /// class has handled the load.
        /// </summary>
        public override void NavigateLoaded()
        {
            App.InsightHelper.TrackPageView(new PageViewTelemetry { Name = "Outils" });

            if (_dataService.GetParametres().First().ImportedDatas)
            {
                ExtractionDone = Visibility.Collapsed;
            }
            else
            {
                ExtractionDone = Visibility.Visible;
            }

            base.NavigateLoaded();
            LoadCTAStatus();
        }

        #endregion

        #region RelayCommand ExporterClientsVersCSVCommand

        private RelayCommand _exporterClientsVersCSVCommand;
        public RelayCommand ExporterClientsVersCSVCommand
        {
            get
            {
                // If building the command throws, the error is logged and a new command built from
                // null is returned; nothing is cached, so the next get tries again.
                try
                {
                    return _exporterClientsVersCSVCommand
                        ?? (_exporterClientsVersCSVCommand = new RelayCommand(ExecuteExporterClients));
                }
                catch (Exception ex)
                {
                    LogHelper.MessageError(ex);
                    return new RelayCommand(null);
                }
            }
        }

        /// <summary>
        /// Writes every client returned by GetClientsWithEtudeAndAdresse to a UTF-8 file, after
        /// AddNomVille has filled in the town names of their addresses. Telemetry is sent only when
        /// the user accepts the save dialog. Errors are logged and tracked, but no message is
        /// shown.
        /// </summary>
        private void ExecuteExporterClients()
        {
            try
            {
                Stopwatch stopwatch = Stopwatch.StartNew();
                Microsoft.Win32.SaveFileDialog sfd = new Microsoft.Win32.SaveFileDialog();
                sfd.FilterIndex = 1;
                sfd.Filter = "FichierCSV(*.csv)|*.csv";
                sfd.FileName = "Liste clients exportés";
                sfd.InitialDirectory = "c:\\";
                sfd.RestoreDirectory = true;
                if (sfd.ShowDialog() == true)
                {
                    using (StreamWriter writer = new StreamWriter(sfd.FileName, false, Encoding.UTF8))
                    {
                        using (CsvWriter csv = new CsvWriter(writer, new CsvConfiguration(CultureInfo.InvariantCulture)))
                        {
                            // Uses the same ';' delimiter and day/month/four-digit-year format for
                            // nullable dates as the import reader in ExecuteImporterClients.
                            csv.Configuration.Delimiter = ";";
                            csv.Configuration.IncludePrivateMembers = true;
                            TypeConverterOptions typeConverterOptions = new TypeConverterOptions { Formats = new[] { "dd/MM/yyyy" } };
                            csv.Configuration.TypeConverterOptionsCache.AddOptions<DateTime?>(typeConverterOptions);
                            var listeClientPourExport = new List<Client>(_dataService.GetClientsWithEtudeAndAdresse());
                            AddNomVille(listeClientPourExport);
                            // With no clients nothing is written, but the StreamWriter has already
                            // created or truncated the file, so an empty file remains and the user
                            // is still offered to open it.
                            if (listeClientPourExport.Any())
                            {
                                csv.WriteRecords(listeClientPourExport);
                                writer.Flush();

                            }
                        }
                    }

                    if (MessageBox.Show("Voulez-vous ouvrir le fichier ?", "Le fichier a été créé", MessageBoxButton.YesNo, MessageBoxImage.Information) == MessageBoxResult.Yes)
                    {
                        // Hands the file path to Process.Start, which opens it with the
                        // application associated with .csv.
                        Process.Start(sfd.FileName);
                    }

                    stopwatch.Stop();
                    App.InsightHelper.TrackEvent(new EventTelemetry("OutilsViewModel/ExecuteExporterClients"), (stopwatch.Elapsed.TotalSeconds));
                }
            }
            catch (Exception ex)
            {
                LogHelper.MessageError(ex);
                App.InsightHelper.TrackNonFatalExceptions(ex);
            }
        }
        #endregion
        #region RelayCommand ImporterClientsCommand

        private RelayCommand _importerClientsCommand;
        private RelayCommand _OuvrirModeleFichierImportCommand;
        private RelayCommand _ouvrirModeleImportAdressCommand;

        public RelayCommand ImporterClientsCommand
        {
            get
            {
                return _importerClientsCommand
                    ?? (_importerClientsCommand = new RelayCommand(ExecuteImporterClients));
            }
        }

        public RelayCommand OuvrirModeleFichierImportCommand
        {
            get
            {
                return _OuvrirModeleFichierImportCommand
                    ?? (_OuvrirModeleFichierImportCommand = new RelayCommand(ExecuteOuvrirModeleFichierImport));
            }
        }

        public RelayCommand OuvrirModeleImportAdressCommand
        {
            get
            {
                return _ouvrirModeleImportAdressCommand
                    ?? (_ouvrirModeleImportAdressCommand = new RelayCommand(ExecuteOuvrirModeleAdressesImport));
            }
        }

        /// <summary>
        /// Expects two selected files, a clients file and an addresses file, both read as
        /// ';'-separated CSV. The sort below puts names without "adresse" first, because false
        /// orders before true. Example: picking "adresses clients.csv" then "clients.csv" still
        /// gives clients.csv at index 0.
        /// </summary>
        private void ExecuteImporterClients()
        {
            try
            {
                Stopwatch stopwatch = Stopwatch.StartNew();
                Microsoft.Win32.OpenFileDialog sfd = new Microsoft.Win32.OpenFileDialog();
                sfd.FilterIndex = 1;
                sfd.Filter = "Fichier CSV(*.csv)|*.csv| Fichier Excel 2007 à 2010(*.xlsx)|*.xlsx|Fichier Excel 2013(*.xlsx)|*.xlsx";
                sfd.InitialDirectory = "c:\\";
                sfd.RestoreDirectory = true;
                sfd.Multiselect = true;
                sfd.Title = "Sélectionnez les fichiers";

                if (sfd.ShowDialog() == true)
                {
                    List<string> fileNames = new List<string>();
                    foreach(string file in sfd.FileNames) {
                        fileNames.Add(file);
                    }
                    // The dialog's order is not the user's: the addresses file, named like its
                    // template "... adresses clients", is read second, after the clients file.
                    fileNames = fileNames.OrderBy(f => Path.GetFileName(f).ToLower().Contains("adresse")).ToList();

                    // With only one file selected, fileNames[1] throws, and the catch below shows
                    // the generic import failure message.
                    using (StreamReader streamReaderClient = new StreamReader(fileNames[0]))
                    using (StreamReader streamReaderAdress = new StreamReader(fileNames[1]))
                    using (CsvReader csvAdress = new CsvReader(streamReaderAdress, CultureInfo.InvariantCulture))
                    using (CsvReader csvClient = new CsvReader(streamReaderClient, CultureInfo.InvariantCulture))
                    {
                        csvClient.Configuration.Delimiter = ";";
                        csvAdress.Configuration.Delimiter = ";";
                        TypeConverterOptions typeConverterOptions = new TypeConverterOptions { Formats = new[] { "dd/MM/yyyy" } };
                        csvClient.Configuration.TypeConverterOptionsCache.AddOptions<DateTime?>(typeConverterOptions);


                        // Address columns are mapped through AdressMap. Client rows use
                        // CsvHelper's default mapping of Client, with the dd/MM/yyyy format for
                        // nullable dates.
                        csvAdress.Configuration.RegisterClassMap<AdressMap>();

                        // Both files are read in full with ToList before any saving, so a parse
                        // error in either one aborts the import before any client is stored.
                        var clientDejaSauvegarde = csvClient.GetRecords<Client>().ToList();
                        var adressClientDejaSauvegarde = csvAdress.GetRecords<AdresseClient>().ToList();


                        AjouterClientsRecuperes(clientDejaSauvegarde, adressClientDejaSauvegarde);
                    }
                }

                // The stopwatch is stopped outside the dialog test, so a cancelled dialog is
                // tracked too.
                stopwatch.Stop();
                App.InsightHelper.TrackEvent(new EventTelemetry("OutilsViewModel/ExecuteImporterClients"), (stopwatch.Elapsed.TotalSeconds));
            }
            catch (Exception ex)
            {
                // Reached for read or parse failures and for a missing second file. Save failures
                // are caught and reported inside AjouterClientsRecuperes and do not arrive here.
                _dialogService.ShowMessageBox(this, "L'import a rencontré un problème et n'a pas pu être effectué. Vérifiez que votre fichier d'import n'est pas ouvert et/ou qu'il est conforme au modèle", "Import des clients", MessageBoxButton.OK);
                LogHelper.MessageError(ex);
                App.InsightHelper.TrackNonFatalExceptions(ex);
            }
        }

        /// <summary>
        /// Does nothing, and shows no message, when the clients list is empty. Each client is
        /// stamped with the current user as modifier. Addresses are attached by matching their
        /// ClientId to the client's Id from the file, so that Id serves only to pair the two files.
        /// Clients are saved one by one, and those already passed to SauvegarderClientAvecAdresse
        /// are not undone here if a later one fails.
        /// </summary>
        private void AjouterClientsRecuperes(List<Client> listeClientsImportes, List<AdresseClient> listeAdressClientsImportes)
        {
            if (listeClientsImportes.Any())
            {
                try
                {
                    foreach (var client in listeClientsImportes)
                    {
                        var user = NavigationService.Instance.GetUser();
                        client.IdUtilisateurModification = user.Id;
                        client.IdUtilisateurModificationNavigation = null;


                        foreach (var adresse in listeAdressClientsImportes.Where(cli => cli.ClientId == client.Id))
                        {
                            // Matches the town on postal code exactly and on commune name ignoring
                            // letter case. Example: "LYON" in the file matches "Lyon" in
                            // ListeVilles when the postal codes are equal.
                            var ville = _dataService.ListeVilles.FirstOrDefault(vi => vi.ViCodepostal == adresse.Ville.ViCodepostal &&
                            vi.ViCommune.ToLower() == adresse.Ville.ViCommune.ToLower());

                            // When no town matches, the address is saved with an INSEE code of 0.
                            long codeinsee = 0;
                            if (ville != null)
                            {
                                codeinsee = ville.ViCodeinsee;
                            }

                            // Builds a fresh address holding only Champ1, TypeAdresse, ClientId
                            // and the resolved INSEE code. Ville is left null so the parsed town
                            // object is not carried along, and any other parsed columns are
                            // dropped.
                            client.AdresseClient.Add(new AdresseClient()
                            {
                                Champ1 = adresse.Champ1,
                                TypeAdresse = adresse.TypeAdresse,
                                ClientId = client.Id,
                                CodeInseeVille = codeinsee,
                                Ville = null
                            });
                        }

                        // The Id from the file is cleared only after the addresses have been
                        // paired with it.
                        client.Id = 0;
                        // Ajout du client
                        _dataService.SauvegarderClientAvecAdresse(client);
                    }

                    _dialogService.ShowMessageBox(this, "L'import a bien été effectué", "Import des clients", MessageBoxButton.OK);

                }
                catch (Exception ex)
                {
                    _dialogService.ShowMessageBox(this, "L'import a rencontré un problème et n'a pas pu être effectué", "Import des clients", MessageBoxButton.OK);
                    LogHelper.MessageError(ex);
                    App.InsightHelper.TrackNonFatalExceptions(ex);
                }

            }
        }

        /// <summary>
        /// Sets NomVille on each address that has an INSEE code to that town's commune name from
        /// GetVille. Addresses without a code keep whatever NomVille they had. The export writes
        /// the clients after this runs.
        /// </summary>
        private void AddNomVille(List<Client> listeClientPourExport)
        {
            foreach (var client in listeClientPourExport)
            {
                if (client.AdresseClient.Count > 0)
                {
                    foreach (var adresse in client.AdresseClient)
                    {
                        if (adresse.CodeInseeVille.HasValue == true)
                        {
                            adresse.NomVille = _dataService.GetVille(adresse.CodeInseeVille.Value).ViCommune; ;
                        }

                    }
                }

            }
        }
        #endregion

        #region RelayCommand OuvrirModeleFichierImportCommand

        /// <summary>
        /// Opens the client import template workbook, shipped under Documents in the application
        /// base directory, with its associated program.
        /// </summary>
        private void ExecuteOuvrirModeleFichierImport()
        {
            Process.Start(AppDomain.CurrentDomain.BaseDirectory + @"\Documents\Modèle pour l'importation des clients.xlsx");
        }
        #endregion

        #region RelayCommand ouvrirModeleImportAdressCommand
        /// <summary>
        /// Same as the client template, for the address import workbook.
        /// </summary>
        private void ExecuteOuvrirModeleAdressesImport()
        {
            Process.Start(AppDomain.CurrentDomain.BaseDirectory + @"\Documents\Modèle pour l'importation des adresses clients.xlsx");
        }
        #endregion

        #region RelayCommand SauvegarderClientCommand
        /// <summary>
        /// Reflects the stored CTA flag. It is set only from LoadCTAStatus and, after a successful
        /// save, from ExecuteToggleCTA.
        /// </summary>
        public const string IsCTAEnablePropertyName = "IsCTAEnable";
        private bool _isCTAEnable = false;

        public bool IsCTAEnable
        {
            get
            {
                return _isCTAEnable;
            }

            set
            {
                if (_isCTAEnable != value)
                {
                    _isCTAEnable = value;
                    RaisePropertyChanged("IsCTAEnable");

                }
            }
        }

        private RelayCommand _sauvegarderBaseCommand;
        public RelayCommand SauvegarderBaseCommand
        {
            get
            {
                return _sauvegarderBaseCommand
                    ?? (_sauvegarderBaseCommand = new RelayCommand(ExecuteSauvegarderBaseCommand));
            }
        }

        /// <summary>
        /// Copies the file at App.DbPath to the chosen path, overwriting any existing file there.
        /// The default name matters, because ExecuteRestaurerBaseCommand accepts only a file named
        /// exactly "baseWelvovo.sqlite".
        /// </summary>
        private void ExecuteSauvegarderBaseCommand()
        {
            try
            {
                Stopwatch stopwatch = Stopwatch.StartNew();
                Microsoft.Win32.SaveFileDialog sfd = new Microsoft.Win32.SaveFileDialog();
                // Valeurs par défaut, proposées à l'utilisateur
                sfd.FileName = "baseWelvovo";
                sfd.DefaultExt = ".sqlite";
                sfd.Filter = "Sqlite (.sqlite)|*.sqlite";
                if (sfd.ShowDialog() == true)
                {
                    string folderSource = App.DbPath;
                    string folderDestination = sfd.FileName;

                    // Sauvegarde de la base de données
                    File.Copy(folderSource, folderDestination, true);

                    _dialogService.ShowMessageBox(this, "La base de données a été copiée à l'emplacement sélectionné", "Sauvegarde de la base", MessageBoxButton.OK);
                }
                stopwatch.Stop();
                App.InsightHelper.TrackEvent(new EventTelemetry("OutilsViewModel/ExecuteSauvegarderBaseCommand"), (stopwatch.Elapsed.TotalSeconds));
            }
            catch (Exception ex)
            {
                _dialogService.ShowMessageBox(this, "La sauvegarde a rencontré un problème", "Sauvegarde de la base", MessageBoxButton.OK);
                LogHelper.MessageError(ex);
                App.InsightHelper.TrackNonFatalExceptions(ex);
            }
        }
        #endregion

        #region RelayCommand RestaurerBaseCommand

        private RelayCommand _restaurerBaseCommand;
        public RelayCommand RestaurerBaseCommand
        {
            get
            {
                return _restaurerBaseCommand
                    ?? (_restaurerBaseCommand = new RelayCommand(ExecuteRestaurerBaseCommand));
            }
        }

        /// <summary>
        /// Dims the window and sets IsBusy before the dialog opens. Both are reset on the normal
        /// path and in the catch. The success message appears only when a file was really copied
        /// in.
        /// </summary>
        private void ExecuteRestaurerBaseCommand()
        {
            try
            {
                ViewModelLocator.MainWindowVM.ChangeWindowOpacity();
                IsBusy = true;
                InfosImport = "Restauration de la base, chargement des données";
                Stopwatch stopwatch = Stopwatch.StartNew();
                Microsoft.Win32.OpenFileDialog ofd = new Microsoft.Win32.OpenFileDialog();
                // Valeurs par défaut, proposées à l'utilisateur
                ofd.InitialDirectory = "c:\\";
                ofd.Filter = "Sqlite (baseWelvovo.sqlite)|baseWelvovo.sqlite";
                ofd.RestoreDirectory = true;
                ofd.FileName = "baseWelvovo.sqlite";
                ofd.DefaultExt = "sqlite";
                bool baseRestauree = false;
                if (ofd.ShowDialog() == true)
                {
                    using (var baseContext = new BaseWelvovoContext(App.DbPath, App.PWord))
                    using (var baseConnection = baseContext.Database.GetDbConnection())
                    {
                        string folderSource = ofd.FileName;
                        string fileName = Path.GetFileName(ofd.FileName);
                        // The name test is an exact, case-sensitive comparison, so a renamed
                        // backup is refused silently. The data is still reloaded and no message is
                        // shown.
                        if (File.Exists(folderSource) && fileName == "baseWelvovo.sqlite")
                        {
                            // The connection is closed before the copies so it does not hold the
                            // file open. The current base is saved as DbPath + ".back" before the
                            // chosen file overwrites it, so the previous base is still there if
                            // the second copy fails.
                            baseConnection.Close();
                            File.Copy(App.DbPath, App.DbPath + ".back", true);
                            File.Copy(folderSource, App.DbPath, true);
                            baseRestauree = true;
                        }

                        // Switches the database file to SQLite's DELETE journal mode, opening the
                        // connection only for this statement. It runs whether or not a file was
                        // copied.
                        var command = baseConnection.CreateCommand();
                        command.CommandText = "PRAGMA journal_mode = 'DELETE';";
                        command.Connection.Open();
                        command.ExecuteScalar();
                        command.Connection.Close();
                    }

                    // Runs whenever the dialog was accepted, even if the chosen file was refused
                    // by the name test.
                    _dataService.ReloadDatas();
                }

                IsBusy = false;
                ViewModelLocator.MainWindowVM.ResetWindowOpacity();
                if (baseRestauree)
                {
                    _dialogService.ShowMessageBox(this, "La base de données a été restaurée", "Restauration de la base", MessageBoxButton.OK);
                }

                stopwatch.Stop();
                App.InsightHelper.TrackEvent(new EventTelemetry("OutilsViewModel/ExecuteRestaurerBaseCommand"), (stopwatch.Elapsed.TotalSeconds));
            }
            catch (Exception ex)
            {
                _dialogService.ShowMessageBox(this, "La restauration de la base de données a rencontré un problème", "Restauration de la base", MessageBoxButton.OK);
                IsBusy = false;
                ViewModelLocator.MainWindowVM.ResetWindowOpacity();
                LogHelper.MessageError(ex);
                App.InsightHelper.TrackNonFatalExceptions(ex);
            }
        }
        #endregion

        #region RecupererClientTransfereCommand
        private RelayCommand _recupererClientTransfereCommand;
        private RelayCommand _transfererClientCommand;
        private bool _clientEnregistre;

        public RelayCommand RecupererClientTransfereCommand
        {
            get
            {
                return _recupererClientTransfereCommand
                    ?? (_recupererClientTransfereCommand = new RelayCommand(async () => await ExecuteRecupererClientTransfereCommand()));
            }
        }

        /// <summary>
        /// The busy flag and window opacity are reset on each exit path: cancel, zip failure, no
        /// JSON found and a declined duplicate here, and a finished or failed save through StopBusy
        /// or the catch in EnregistrerClientComplet. Telemetry is sent only after a save that
        /// completes, or when no JSON is found.
        /// </summary>
        public async Task ExecuteRecupererClientTransfereCommand()
        {
            Stopwatch stopwatch = Stopwatch.StartNew();
            ViewModelLocator.MainWindowVM.ChangeWindowOpacity();
            RecuperationClientEnCours = true;
            InfosRecupClient = "Récupération fichier zip";

            var ofd = RecupererFichierZip();

            if (ofd.ShowDialog() == true)
            {
                try
                {
                    DecompresserClientZip(ofd);
                }
                catch (Exception)
                {
                    _dialogService.ShowMessageBox(this, "La décompression du fichier zip a rencontré un problème", "Récupération client", MessageBoxButton.OK);
                    RecuperationClientEnCours = false;
                    ViewModelLocator.MainWindowVM.ResetWindowOpacity();
                    return;
                }
            }
            else
            {
                _dialogService.ShowMessageBox(this, "Opération annulée", "Récupération client", MessageBoxButton.OK);
                RecuperationClientEnCours = false;
                ViewModelLocator.MainWindowVM.ResetWindowOpacity();
                return;
            }

            var pathTraitement = Path.Combine(App.PathRapports, "Temp\\FichiersClientsDecompresses\\");
            // Keeps only files whose extension is .json in any letter case. Only the first one is
            // used; any others in the folder are ignored.
            var listType = Directory.GetFiles(pathTraitement, "*.JSON").Where(x => Path.GetExtension(x).ToUpper() == ".JSON").ToList();
            var filesClient = listType.FirstOrDefault();
            // FirstOrDefault yields null when the folder holds no JSON file, and File.Exists(null)
            // is false, so that case takes the "no client found" branch.
            if (File.Exists(filesClient))
            {
                // With TypeNameHandling.Auto, Json.NET uses the $type names written in the file to
                // pick concrete types wherever they differ from the declared member type.
                var serializer = new JsonSerializerSettings { TypeNameHandling = TypeNameHandling.Auto };
                string contenu = File.ReadAllText(filesClient);
                var newClient = JsonConvert.DeserializeObject<Client>(contenu, serializer);
                var question = true;
                // The user is asked only when a client with the same name, first name and birth
                // date already exists. Cancel stops here, and OK saves a second copy.
                if (VerifIsClientExist(newClient))
                {
                    question = _dialogService.ShowMessageBox(this, "Le client existe déjà, Voulez-vous créer un doublon (cliquez sur OK) ou annuler l'opération (cliquez sur Cancel).", "Récupération client", MessageBoxButton.OKCancel) == MessageBoxResult.OK ? true : false;
                }

                if (question == false)
                {
                    RecuperationClientEnCours = false;
                    ViewModelLocator.MainWindowVM.ResetWindowOpacity();
                    return;
                }

                await EnregistrerClientComplet(newClient); ;
                // A failed save has already reset the busy state and shown its message in
                // EnregistrerClientComplet.
                if (!_clientEnregistre)
                {
                    return;
                }
                // The client is added to the in-memory list under the Id it holds after being
                // saved, then the shared client list is refreshed.
                _dataService.ListeClientsWithEtudes.Add(newClient.Id, newClient);
                TortaTix.Wpf.Helpers.ClientHelper.ListeClientRefresh();
            }
            else
            {
                _dialogService.ShowMessageBox(this, "Aucun client n'a été trouvé dans le fichier zip", "Récupération client", MessageBoxButton.OK);
                RecuperationClientEnCours = false;
                ViewModelLocator.MainWindowVM.ResetWindowOpacity();
            }

            stopwatch.Stop();
            App.InsightHelper.TrackEvent(new EventTelemetry("OutilsViewModel/ExecuteRecupererClientTransfereCommand"), (stopwatch.Elapsed.TotalSeconds));
        }

        /// <summary>
        /// A null client saves nothing and leaves _clientEnregistre false. The unit-of-work steps
        /// run in Task.Run, off the calling thread. ContinueWith runs StopBusy whether the task
        /// succeeds or faults and passes the original task through. Unwrap hands that task back, so
        /// awaiting it rethrows any fault into the catch below. The flag and the success message
        /// are then skipped.
        /// </summary>
        protected async Task EnregistrerClientComplet(Client newClient)
        {
            try
            {
                _clientEnregistre = false;
                if (newClient != null)
                {
                    await Task.Run(async () =>
                    {
                        using (UnitOfWork uw = new UnitOfWork())
                        {
                            var user = NavigationService.Instance.GetUser();
                            await EnregistrerClientAvecAdresse(newClient, uw, user);

                            await EnregistrerDonneesEtudes(newClient, uw, user);

                            // Documents tied to neither a study nor a hypothesis (null or 0 for
                            // both) are saved here at client level. Study documents are handled in
                            // EnregistrerDonneesEtudes and hypothesis documents in
                            // EnregistrementDonneesHypotheses.
                            foreach (Document d in newClient.Document.Where(d => (d.IdEtude == null || d.IdEtude == 0) && (d.IdHypothese == null || d.IdHypothese == 0)))
                            {
                                uw.Document.DetachAndReset(d);

                                d.IdClientNavigation = null;
                                d.IdEtudeNavigation = null;
                                d.IdHypotheseNavigation = null;
                                uw.Document.AddEntity(d);
                            }

                            // This final Complete also covers rows added after the last Complete
                            // inside the study and hypothesis loops.
                            uw.Complete();
                        }
                    }).ContinueWith((param) => { StopBusy(param); return param; }).Unwrap();

                    _clientEnregistre = true;
                    _dialogService.ShowMessageBox(this, "Le client a bien été enregistré", "Récupération d'un client", MessageBoxButton.OK);
                }
            }
            catch (Exception ex)
            {
                RecuperationClientEnCours = false;
                ViewModelLocator.MainWindowVM.ResetWindowOpacity();
                _dialogService.ShowMessageBox(this, "Un problème est survenu lors de la sauvegarde du client", "Récupération d'un client", MessageBoxButton.OK);
                LogHelper.MessageError(ex);
                App.InsightHelper.TrackNonFatalExceptions(ex);
            }
        }

        /// <summary>
        /// For each study, Complete is called right after the study is added, because the Libelle
        /// and every child row below take e.Id. Example: MissionId 2, client 15, study 40 gives the
        /// Libelle "2_15_40". Children added later are committed by a following Complete, either in
        /// the hypotheses, the next study, or EnregistrerClientComplet.
        /// </summary>
        protected async Task EnregistrerDonneesEtudes(Client newClient, UnitOfWork uw, User user)
        {
            // Awaiting the dispatcher operation waits until the UI thread has applied the text,
            // since this runs inside Task.Run.
            await Application.Current.Dispatcher.BeginInvoke(DispatcherPriority.Render, new Action(() =>
                InfosRecupClient = "Enregistrement des données des études ..."
            ));

            foreach (Etude e in newClient.Etude)
            {
                uw.Etude.DetachAndReset(e);
                e.IdClient = newClient.Id;
                e.IdClientNavigation = null;
                e.HypotheseEnCours = null;
                e.IdUtilisateur = user.Id;
                e.IdUtilisateurNavigation = null;
                e.IdUtilisateurModification = user.Id;
                e.IdUtilisateurModificationNavigation = null;

                uw.Etude.AddEntity(e);
                uw.Complete();
                e.Libelle = e.MissionId.ToString() + "_" + e.IdClient.ToString() + "_" + e.Id.ToString();

                // Années de carrière
                foreach (AnneeCarriere annee in e.AnneeCarrieres)
                {
                    uw.AnneeCarriere.DetachAndReset(annee, ac2 => ac2.IdRegime, ac2 => ac2.IdRegimeRattachementAutreSituation);
                    annee.IdClient = newClient.Id;
                    annee.IdClientNavigation = null;
                    annee.IdEtude = e.Id;
                    annee.IdEtudeNavigation = null;
                    annee.IdHypotheseNavigation = null;
                    uw.AnneeCarriere.AddEntity(annee);
                }

                // Collects every question code answered by any hypothesis of the study. A study
                // response with one of those codes is skipped, and of the rest only the
                // Client-typed ones are saved. Example: hypothesis codes {12, 30} with study
                // answers 12, 30 and 45 leaves only 45 to be considered.
                HashSet<long> codesQuesionsDesHypotheses = new HashSet<long>();
                codesQuesionsDesHypotheses = CodesQuesionsDesHypotheses(e, codesQuesionsDesHypotheses);

                foreach (Reponse r in e.Reponses.Where(r => !codesQuesionsDesHypotheses.Contains(r.CodeQuestion)))
                {
                    if (r.TypeReponse == ETypeReponse.Client)
                    {
                        uw.Reponse.DetachAndReset(r, rep => rep.CodeQuestion);
                        r.IdClient = newClient.Id;
                        r.IdClientNavigation = null;
                        r.IdEtude = e.Id;
                        r.IdEtudeNavigation = null;
                        uw.Reponse.AddEntity(r);
                    }
                }

                foreach (Document d in e.Document.Where(d => d.IdHypothese == null || d.IdHypothese == 0))
                {
                    uw.Document.DetachAndReset(d);

                    d.IdClient = newClient.Id;
                    d.IdClientNavigation = null;
                    d.IdEtude = e.Id;
                    d.IdEtudeNavigation = null;
                    d.IdHypotheseNavigation = null;
                    uw.Document.AddEntity(d);
                }

                await EnregistrementDonneesHypotheses(newClient, uw, user, e);
            }
        }

        /// <summary>
        /// Adds every hypothesis response code of the study to the given set and returns that same
        /// set; the caller passes a new empty set.
        /// </summary>
        private HashSet<long> CodesQuesionsDesHypotheses(Etude etude, HashSet<long> codesQuesionsDesHypotheses)
        {
            foreach (var hypothese in etude.Hypothese)
            {
                foreach (var reponse in hypothese.Reponses)
                {
                    if (!codesQuesionsDesHypotheses.Contains(reponse.CodeQuestion))
                        codesQuesionsDesHypotheses.Add(reponse.CodeQuestion);

                }
            }

            return codesQuesionsDesHypotheses;
        }

        /// <summary>
        /// Each hypothesis is committed at once so its children can take its Id. Its results,
        /// career years, Hypothese-typed responses and documents then follow, pointed at that
        /// study, client and hypothesis.
        /// </summary>
        protected async Task EnregistrementDonneesHypotheses(Client newClient, UnitOfWork uw, User user, Etude etude)
        {
            decimal pourcentageRealise = 0;
            int count = -1;
            // Documents are grouped by the hypothesis Id written in the file. The lookup below is
            // read before DetachAndReset and Complete touch the hypothesis, so it still uses that
            // file Id. A hypothesis without documents gets an empty group.
            var documentsParHypothese = etude.Document.Where(d => d.IdHypothese != null && d.IdHypothese != 0).ToLookup(d => d.IdHypothese);
            // Hypothèses de l'étude
            foreach (Hypothese hypothese in etude.Hypothese)
            {
                await Application.Current.Dispatcher.BeginInvoke(DispatcherPriority.Render, new Action(() =>
                {
                    InfosRecupClient = $"Enregistrement des hypothèses...";
                }));

                var documentsHypothese = documentsParHypothese[hypothese.Id].ToList();
                uw.Hypothese.DetachAndReset(hypothese);
                hypothese.IdEtude = etude.Id;
                hypothese.IdEtudeNavigation = null;
                hypothese.IdClient = newClient.Id;
                hypothese.IdClientNavigation = null;
                hypothese.IdUtilisateurModification = user.Id;
                hypothese.IdUtilisateurModificationNavigation = null;
                uw.Hypothese.AddEntity(hypothese);
                uw.Complete();

                // Résultats simulation de l'hypothèse
                count = -1;
                // The counter starts at -1 and is incremented first, so the shown share is the
                // results done before the current one. Example: 4 results show 0%, 25%, 50% and
                // 75%. With no results the loop does not run, so nothing is divided by zero.
                int nombreResultats = hypothese.ResultatHypothese.Count();
                foreach (ResultatHypothese rh in hypothese.ResultatHypothese)
                {
                    count++;
                    pourcentageRealise = (decimal)count / nombreResultats;
                    // The await waits for the UI update, so each message shows the percentage of
                    // its own pass.
                    await Application.Current.Dispatcher.BeginInvoke(DispatcherPriority.Render, new Action(() =>
                    {
                        InfosRecupClient = $"Enregistrement des données des hypothèses : {pourcentageRealise:P0}";
                    }));

                    uw.ResultatHypothese.DetachAndReset(rh);
                    // The result's Id is cleared explicitly. Its Rubrique rows are handed to
                    // AddRange without any key change in this method.
                    rh.Id = null;
                    rh.IdHypothese = hypothese.Id;
                    rh.IdHypotheseNavigation = null;
                    rh.IdUtilisateurModification = user.Id;
                    rh.IdUtilisateurModificationNavigation = null;
                    uw.ResultatHypothese.AddEntity(rh);
                    uw.Rubrique.AddRange(rh.Rubrique);
                }

                // Années de carrière de l'hypothèse
                foreach (AnneeCarriere annee in hypothese.AnneeCarrieres)
                {
                    uw.AnneeCarriere.DetachAndReset(annee, ac2 => ac2.IdRegime, ac2 => ac2.IdRegimeRattachementAutreSituation);
                    annee.IdClient = newClient.Id;
                    annee.IdClientNavigation = null;
                    annee.IdEtude = etude.Id;
                    annee.IdEtudeNavigation = null;
                    annee.IdHypothese = hypothese.Id;
                    annee.IdHypotheseNavigation = null;
                    annee.IdRegimeNavigation = null;
                    uw.AnneeCarriere.AddEntity(annee);
                }

                foreach (ReponseHypothese reponse in hypothese.Reponses)
                {
                    // Only responses typed Hypothese are saved; they go through the same Reponse
                    // repository as study responses.
                    if (reponse.TypeReponse == ETypeReponse.Hypothese)
                    {
                        uw.Reponse.DetachAndReset(reponse, rep => rep.CodeQuestion);
                        reponse.IdClient = newClient.Id;
                        reponse.IdClientNavigation = null;
                        reponse.IdEtude = etude.Id;
                        reponse.IdEtudeNavigation = null;
                        reponse.IdHypothese = hypothese.Id;
                        reponse.IdHypotheseNavigation = null;
                        uw.Reponse.AddEntity(reponse);
                    }
                }

                foreach (Document d in documentsHypothese)
                {
                    uw.Document.DetachAndReset(d);

                    d.IdClient = newClient.Id;
                    d.IdClientNavigation = null;
                    d.IdEtude = etude.Id;
                    d.IdEtudeNavigation = null;
                    d.IdHypothese = hypothese.Id;
                    d.IdHypotheseNavigation = null;
                    uw.Document.AddEntity(d);
                }
            }
        }

        /// <summary>
        /// Each address has its Client navigation cleared and is added before the client itself.
        /// Callers rely on newClient.Id after this returns: the studies, the hypotheses and the
        /// client list key all use it. The progress text is posted only after Complete.
        /// </summary>
        protected async Task EnregistrerClientAvecAdresse(Client newClient, UnitOfWork uw, User user)
        {
            uw.Client.DetachAndReset(newClient);
            newClient.IdUtilisateurModification = user.Id;
           
            foreach (AdresseClient a in newClient.AdresseClient)
            {
                uw.Adresse.DetachAndReset(a);
                a.Client = null;
                uw.Adresse.AddEntity(a);
            }
            uw.Client.AddEntity(newClient);
            uw.Complete(); // Récupération du nouvel Id créé
            await Application.Current.Dispatcher.BeginInvoke(DispatcherPriority.Render, new Action(() =>
                InfosRecupClient = "Enregistrement du client avec adresse(s)..."
            ));
        }


        /// <summary>
        /// The task argument is ignored; this runs as the continuation of the save whether it
        /// succeeded or faulted.
        /// </summary>
        private void StopBusy(Task param)
        {
            RecuperationClientEnCours = false;
            ViewModelLocator.MainWindowVM.ResetWindowOpacity();
        }

        /// <summary>
        /// Compares Nom, Prenom and DateDeNaissance with plain equality, so names that differ only
        /// in letter case are not treated as duplicates. An empty client list gives false.
        /// </summary>
        private bool VerifIsClientExist(Client newClient)
        {
            var listeClient = _dataService.ListeClientsWithEtudes;

            if (listeClient.Any())
            {
                if (listeClient.Any(cl => cl.Value.Nom == newClient.Nom
                && cl.Value.Prenom == newClient.Prenom
                && cl.Value.DateDeNaissance == newClient.DateDeNaissance))
                {
                    return true;
                }
                else
                {
                    return false;
                }
            }
            else
            {
                return false;
            }
        }

        /// <summary>
        /// Returns the dialog preset to the user's Documents folder with a zip filter; the caller
        /// shows it.
        /// </summary>
        private static Microsoft.Win32.OpenFileDialog RecupererFichierZip()
        {
            return new Microsoft.Win32.OpenFileDialog()
            {
                InitialDirectory = Environment.GetFolderPath(Environment.SpecialFolder.Personal),
                Filter = "Zip (*.zip)|*.zip",
                RestoreDirectory = true,
                FileName = "nomClient.zip",
                DefaultExt = "zip"
            };
        }

        /// <summary>
        /// The extraction folder is deleted and recreated on each call, so the JSON lookup sees
        /// only files from this zip. On failure, the window opacity is reset and the error is
        /// logged, then the exception is rethrown for the caller's message. The finally block
        /// closes the archive and the file stream in every case.
        /// </summary>
        private static void DecompresserClientZip(Microsoft.Win32.OpenFileDialog ofd)
        {
            ZipArchive zipArchiveRead = new ZipArchive();
            FileStream readerStream = null;
            try
            {
                string foldername = Path.Combine(App.PathRapports, "Temp\\FichiersClientsDecompresses\\");
                readerStream = new FileStream(ofd.FileName, FileMode.Open);
                zipArchiveRead.Open(readerStream, true);

                if (Directory.Exists(foldername))
                {
                    Directory.Delete(foldername, true);
                }
                Directory.CreateDirectory(foldername);

                for (int i = 0; i < zipArchiveRead.Count; i++)
                {
                    ZipArchiveItem currentItem = zipArchiveRead[i];
                    string filename = foldername + currentItem.ItemName;
                    if (filename.Contains("/"))
                    {
                        // Entry names may use '/', which is turned into '\' so the path splitting
                        // below works.
                        filename = filename.Replace("/", "\\");
                    }
                    // Path.GetFullPath resolves ".." segments, so an entry name that resolves
                    // outside the extraction folder is skipped and not written.
                    if (!Path.GetFullPath(filename).StartsWith(Path.GetFullPath(foldername), StringComparison.OrdinalIgnoreCase))
                    {
                        continue;
                    }
                    // The folder path itself contains backslashes, so this test holds for every
                    // entry. The part before the last backslash is always created, and
                    // CreateDirectory does nothing when it already exists. Example:
                    // folder\sub\client.json creates folder\sub.
                    if (!Directory.Exists(filename) || filename.Contains("\\"))
                    {
                        int index;
                        index = filename.LastIndexOf("\\");
                        Directory.CreateDirectory(filename.Remove(index, filename.Length - index));
                    }
                    // OpenOrCreate does not truncate, but the folder was just emptied, so each
                    // entry is written to a new file.
                    using (FileStream outputStream = new FileStream(filename, FileMode.OpenOrCreate, FileAccess.ReadWrite))
                    {
                        (currentItem.DataStream as MemoryStream).WriteTo(outputStream);
                        outputStream.Flush();
                        outputStream.Close();
                    }
                }
            }
            catch (Exception ex)
            {
                ViewModelLocator.MainWindowVM.ResetWindowOpacity();
                LogHelper.MessageError(ex);
                App.InsightHelper.TrackNonFatalExceptions(ex);
                throw;
            }
            finally
            {
                zipArchiveRead.Close();
                readerStream?.Dispose();
            }
        }

        #endregion
        public RelayCommand TransfererClientCommand
        {
            get
            {
                return _transfererClientCommand
                    ?? (_transfererClientCommand = new RelayCommand(ExecuteTransfererClientCommand));
            }
        }
        /// <summary>
        /// Prepares the transfer popup view model and shows it inside the shared modal. ShowDialog
        /// blocks until the modal closes, after which the opacity is reset and the duration
        /// tracked.
        /// </summary>
        private void ExecuteTransfererClientCommand()
        {
            Stopwatch stopwatch = Stopwatch.StartNew();
            PopUpListClientPourTransfertViewModel popUpTransfererClient = ViewModelLocator.PopUpListClientPourTransfertVM;
            popUpTransfererClient.InitPopupClientViewModel();
            ModalViewModel popUpModal = ViewModelLocator.ModalVM;
            popUpModal.ViewModelControl = popUpTransfererClient;
            popUpModal.Title = "Quel client voulez-vous transférer / exporter ?";

            ViewModelLocator.MainWindowVM.ChangeWindowOpacity();

            _dialogService.ShowDialog<ModalWindow>(this, popUpModal);
            ViewModelLocator.MainWindowVM.ResetWindowOpacity();
            stopwatch.Stop();
            App.InsightHelper.TrackEvent(new EventTelemetry("OutilsViewModel/ExecuteTransfererClientCommand"), stopwatch.Elapsed.TotalSeconds);
        }

        private RelayCommand<bool> _toggleCTACommand;
        public RelayCommand<bool> ToggleCTACommand
        {
            get
            {
                return _toggleCTACommand
                    ?? (_toggleCTACommand = new RelayCommand<bool>(ExecuteToggleCTA));
            }
        }
        /// <summary>
        /// The displayed flag changes only when SaveCTAStatus reports success; otherwise
        /// IsCTAEnable keeps its previous value.
        /// </summary>
        private void ExecuteToggleCTA(bool newCtaValue)
        {
            if (_dataService.SaveCTAStatus(newCtaValue))
            {
                IsCTAEnable = newCtaValue;
            }
        }
        /// <summary>
        /// Called from NavigateLoaded, so the toggle is re-read from storage on each visit to the
        /// page.
        /// </summary>
        public void LoadCTAStatus()
        {
            IsCTAEnable = _dataService.GetCTAStatus();
        }
    }
}
