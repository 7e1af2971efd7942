/*
 * Drives the maintenance screen: notification settings, the JSON-save option and two database
 * purges. The constructor loads the stored notification values, falling back to defaults of 5 and
 * 1, and proposes the oldest study's modification date as the purge limit. The two purge commands
 * each open their own context and run raw SQL inside one transaction, deleting child rows before
 * their parents. The old-data purge first copies the database file to a numbered backup. Settings
 * are written back only when the user navigates away.
 */
using GalaSoft.MvvmLight;
using GalaSoft.MvvmLight.Command;
using Welvovo.Model.Entity;
using Welvovo.Model.Helpers;
using TortaTix.Wpf.Helpers;
using TortaTix.Wpf.Services.Interfaces;
using Microsoft.EntityFrameworkCore;
using Microsoft.EntityFrameworkCore.Storage;
using MvvmDialogs;
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Text;
using System.Windows;
using TortaTix.Wpf.Navigation;
using Microsoft.ApplicationInsights.DataContracts;

namespace TortaTix.Wpf.ViewModels
{
    public class MaintenanceViewModel : NavigationFrameViewModel<User>
    {
        private readonly IDataService _dataService;
        private readonly IDialogService _dialogService;
        private readonly INotificationService _notificationService;
        
        // this observable property will be a bound property of the element
        public const string EnableSaveEtudeJSONPropertyName = "EnableSaveEtudeJSON";
        /// <summary>
        /// Mirrors Properties.Settings.Default.EnableSaveEtudeJSON. It is loaded in the constructor
        /// and saved in OnNavigateFrom.
        /// </summary>
        private bool _EnableSaveEtudeJSON;

        // this observable property will be a bound property of the element
        public const string NbreNotificationsMaxPropertyName = "NbreNotificationsMax";
        private int _nbreNotificationsMax;

        // this observable property will be a bound property of the element
        public const string TempsAffichageNotificationPropertyName = "TempsAffichageNotification";
        private int _tempsAffichageNotification;

        // this observable property will be a bound property of the element
        public const string DateRequeteSuppressionDonneesPropertyName = "DateRequeteSuppressionDonnees";
        /// <summary>
        /// The purge limit: studies whose DateModification is strictly earlier than this date are
        /// deleted with all their child rows.
        /// </summary>
        private DateTime _dateRequeteSuppressionDonnees;
        private RelayCommand _testNotificationCommand;
        private RelayCommand _nettoyageOrphelinsCommand;
        private RelayCommand _NettoyageAnciennesDonneesCommand;

        #region Properties

        /// <summary>
        /// Gets or sets pour activer l'enregistrement de l'étude en format JSON à la sauvegarde de l'étude
        /// </summary>
        public bool EnableSaveEtudeJSON
        {
            get => _EnableSaveEtudeJSON;
            set
            {
                if (_EnableSaveEtudeJSON == value) return;

                _EnableSaveEtudeJSON = value;
                RaisePropertyChanged(EnableSaveEtudeJSONPropertyName);
            }
        }

        /// <summary>
        /// Sets and gets the nbreNotificationsMax property.
        /// </summary>
        public int NbreNotificationsMax
        {
            get => _nbreNotificationsMax;
            set
            {
                if (_nbreNotificationsMax == value)
                    return;
                
                _nbreNotificationsMax = value;
                RaisePropertyChanged(NbreNotificationsMaxPropertyName);
            }
        }

        /// <summary>
        /// Sets and gets the tempsAffichageNotification property.
        /// </summary>
        public int TempsAffichageNotification
        {
            get => _tempsAffichageNotification;
            set
            {
                if (_tempsAffichageNotification == value) return;
                
                _tempsAffichageNotification = value;
                RaisePropertyChanged(TempsAffichageNotificationPropertyName);
            }
        }

        /// <summary>
        /// Sets and gets the DateRequeteSuppressionDonnees property.
        /// </summary>
        public DateTime DateRequeteSuppressionDonnees
        {
            get => _dateRequeteSuppressionDonnees;
            set
            {
                if (_dateRequeteSuppressionDonnees == value) return;
                
                _dateRequeteSuppressionDonnees = value;
                RaisePropertyChanged(DateRequeteSuppressionDonneesPropertyName);
            }
        }

        public RelayCommand TestNotificationCommand
        {
            get
            {
                return _testNotificationCommand ?? (_testNotificationCommand = new RelayCommand(ExecuteTestNotificationCommand));
            }
        }

        public RelayCommand NettoyageOrphelinsCommand
        {
            get
            {
                return _nettoyageOrphelinsCommand ?? (_nettoyageOrphelinsCommand = new RelayCommand(ExecuteNettoyageOrphelinsCommand));
            }
        }

        public RelayCommand NettoyageAnciennesDonneesCommand
        {
            get
            {
                return _NettoyageAnciennesDonneesCommand ?? (_NettoyageAnciennesDonneesCommand = new RelayCommand(ExecuteNettoyageAnciennesDonneesCommand));
            }
        }

        #endregion

        #region Constructors
        public MaintenanceViewModel(IDataService dataService,
            INotificationService notificationService, IDialogService dialogService)
        {
            _dataService = dataService;
            _notificationService = notificationService;
            _dialogService = dialogService;

            var parametres = _dataService.GetParametres()[0];

            // Both notification values are copied only when the display time has a value.
            // Otherwise they stay at 0 and take the defaults below.
            if (parametres != null && parametres.TempsAffichageNotifications != null)
            {
                TempsAffichageNotification = (int) parametres.TempsAffichageNotifications.Value;
                NbreNotificationsMax = (int) (parametres.NbreNotificationsMax ?? 0);
            }

            // A stored 0 is treated like a missing value. For example, a stored time of 0 becomes
            // 5, and a stored maximum of 0 becomes 1.
            if(TempsAffichageNotification == 0)
                TempsAffichageNotification = 5;
            if (NbreNotificationsMax == 0)
                NbreNotificationsMax = 1;

            EnableSaveEtudeJSON = Properties.Settings.Default.EnableSaveEtudeJSON;

            // Sorted by ascending DateModification, so the first element is the oldest study.
            var etudeList = _dataService.GetEtudes(true)
                .OrderBy(et => et.DateModification)
                .ToList();

            // With no studies this gives DateTime.MinValue, which the old-data purge rejects as an
            // invalid date.
            DateRequeteSuppressionDonnees =
                etudeList?.FirstOrDefault()?.DateModification ?? DateTime.MinValue;
        }
        #endregion

        #region Commands methods
        private void ExecuteTestNotificationCommand()
        {
            // Shows a fixed sample notification so the current display settings can be checked.
            _notificationService.Show("Titre", "Ce-ci est un message à lire", @"/TortaTix;component/images/warning.png");
        }

        private void ExecuteNettoyageOrphelinsCommand()
        {
            // The opacity swap and IsBusy are set here and undone in both the success and the
            // failure branch, so the screen is restored either way.
            SwapFenetreOpacite();
            IsBusy = true;

            var stopWatch = Stopwatch.StartNew();

            try
            {
            using (BaseWelvovoContext dbContext = new BaseWelvovoContext(App.DbPath, App.PWord))
            {
                // Create Transactions
                IDbContextTransaction _Transaction = dbContext.Database.BeginTransaction();

                StringBuilder query = new StringBuilder();

                // Rubrique rows are removed first, because they are found through
                // ResultatHypothese rows that the second statement deletes.
                query.AppendLine("DELETE from rubrique where IdResultatHypothese IN (select Id from ResultatHypothese where IdHypothese is NULL);");
                query.AppendLine("DELETE from ResultatHypothese where IdHypothese is NULL;");

                try
                {
                    // Both statements are sent in a single call.
                    dbContext.Database.ExecuteSqlCommand(query.ToString());
                    _Transaction.Commit();

                    stopWatch.Stop();

                    _dialogService.ShowMessageBox(this, "La requête a bien été exécutée.", "Requête");

                    IsBusy = false;
                    SwapFenetreOpacite();
                }
                catch (Exception ex)
                {
                    // A rollback leaves the database as it was before the command, which is what
                    // the failure message tells the user.
                    _Transaction.Rollback();

                    LogHelper.MessageError(ex);
                    App.InsightHelper.TrackNonFatalExceptions(ex);

                    _dialogService.ShowMessageBox(this, "L'exécution de la requête a rencontré un problème, la base n'a pas été modifiée.", "Requête");

                    IsBusy = false;
                    SwapFenetreOpacite();
                }
            }
            }
            catch (Exception ex)
            {
                LogHelper.MessageError(ex);
                App.InsightHelper.TrackNonFatalExceptions(ex);

                IsBusy = false;
                SwapFenetreOpacite();
            }
        }

        /// <summary>
        /// Copies the database file into its own folder without overwriting an earlier backup. Any
        /// error is only logged, and the caller continues with the purge.
        /// </summary>
        private static void SauvegarderBase()
        {
            //Sauvegarder base de données
            try
            {
                string AncienPath = Path.GetDirectoryName(App.DbPath);
                string BackupPath = $"{AncienPath}\\baseWelvovo.bak";

                var filesBackup = new List<string>(Directory.GetFiles(AncienPath, "baseWelvovo.bak", SearchOption.TopDirectoryOnly));
                int numeroFichier = 0;
                // Example: if baseWelvovo.bak and baseWelvovo.bak1 already exist, the
                // loop stops at baseWelvovo.bak2.
                if (filesBackup.Any())
                    while (File.Exists(BackupPath))
                    {
                        numeroFichier++;
                        BackupPath = $"{AncienPath}\\baseWelvovo.bak{numeroFichier}";
                    }
                else
                    BackupPath = $"{AncienPath}\\baseWelvovo.bak";

                // The loop picked a name that does not exist yet, so the copy does not collide
                // with an earlier backup.
                File.Copy(App.DbPath, BackupPath);
            }
            catch (Exception ex)
            {
                LogHelper.MessageError(ex);
            }
        }

        private void ExecuteNettoyageAnciennesDonneesCommand()
        {
            var stopWatch = Stopwatch.StartNew();

            SwapFenetreOpacite();
            IsBusy = true;

            // The date must be set (after MinValue) and earlier than the current UTC time.
            // Otherwise nothing is backed up or deleted.
            if (DateRequeteSuppressionDonnees > DateTime.MinValue && DateRequeteSuppressionDonnees < DateTime.UtcNow)
            {
                // The backup is made before the transaction opens, and a failed backup does not
                // stop the purge.
                SauvegarderBase();

                // The limit is converted with DateTimeHelper.ConvertDateTimeToTicks and passed as
                // the single {0} parameter that every statement shares.
                var dateLimite = DateTimeHelper.ConvertDateTimeToTicks(DateRequeteSuppressionDonnees);
                try
                {
                using (BaseWelvovoContext dbContext = new BaseWelvovoContext(App.DbPath, App.PWord))
                {
                    // Create Transactions
                    IDbContextTransaction _Transaction = dbContext.Database.BeginTransaction();

                    StringBuilder query = new StringBuilder();
                    // Deletions run from the deepest child to the parent. Rubrique is found
                    // through ResultatHypothese and Hypothese, and these are found through Etude,
                    // so deleting a parent first would leave its children unmatched.
                    query.AppendLine("DELETE from rubrique where IdResultatHypothese IN (select Id from ResultatHypothese where IdHypothese");
                    query.AppendLine("IN (select Id from Hypothese where IdEtude IN (select Id from Etude where");
                    query.AppendLine("DateModification < {0})));");

                    query.AppendLine("DELETE from ResultatHypothese where IdHypothese IN (select Id from Hypothese where IdEtude IN (select Id from Etude where");
                    query.AppendLine("DateModification < {0}));");

                    query.AppendLine("DELETE from Reponse where IdEtude IN (select Id from Etude where");
                    query.AppendLine("DateModification < {0});");

                    query.AppendLine("DELETE from AnneeCarriere where IdEtude IN(select Id from Etude where");
                    query.AppendLine("DateModification < {0});");

                    query.AppendLine("DELETE from Document where IdEtude IN(select Id from Etude where");
                    query.AppendLine("DateModification < {0});");

                    query.AppendLine("DELETE from Hypothese where IdEtude IN(select Id from Etude where");
                    query.AppendLine("DateModification < {0});");

                    // The comparison is strict, so a study modified exactly at the limit is kept.
                    query.AppendLine("DELETE from Etude where DateModification < {0};");

                    try
                    {
                        // The {0} placeholders are sent as a database parameter rather than as
                        // text, and all seven statements run in one call within the transaction.
                        dbContext.Database.ExecuteSqlCommand(query.ToString(), dateLimite);
                        _Transaction.Commit();

                        stopWatch.Stop();

                        _dialogService.ShowMessageBox(this, "La requête a bien été exécutée.", "Requête");

                        IsBusy = false;
                        SwapFenetreOpacite();
                    }
                    catch (Exception ex)
                    {
                        _Transaction.Rollback();

                        LogHelper.MessageError(ex);
                        App.InsightHelper.TrackNonFatalExceptions(ex);

                        _dialogService.ShowMessageBox(this, "L'exécution de la requête a rencontré un problème, la base n'a pas été modifiée.", "Requête");

                        IsBusy = false;
                        SwapFenetreOpacite();
                    }
                }
                }
                catch (Exception ex)
                {
                    LogHelper.MessageError(ex);
                    App.InsightHelper.TrackNonFatalExceptions(ex);

                    IsBusy = false;
                    SwapFenetreOpacite();
                }
            }
            else
            {
                // This branch also covers the MinValue default that the constructor sets when
                // there are no studies.
                _dialogService.ShowMessageBox(this, "Vous devez saisir une date cohérente au format JJ/MM/AAAA.", "");
                IsBusy = false;
                SwapFenetreOpacite();
            }
        }
        #endregion

        #region Controller methods
        public override void OnNavigateFrom()
        {
            base.OnNavigateFrom();

            // Save in DataBase
            Parametres param = new Parametres()
            {
                NbreNotificationsMax = NbreNotificationsMax,
                TempsAffichageNotifications = TempsAffichageNotification
            };
            _dataService.SauvegarderParametres(param);

            // The JSON option is kept in the user settings, not in the database, and becomes
            // permanent only through Save().
            Properties.Settings.Default.EnableSaveEtudeJSON = EnableSaveEtudeJSON;
            Properties.Settings.Default.Save();
        }

        public override void OnNavigateTo(NavigationEventArgs argument)
        {
            // The page view is recorded before the base navigation logic runs.
            var tlm = new PageViewTelemetry("Maintenance");
            App.InsightHelper.TrackPageView(tlm);

            base.OnNavigateTo(argument);
        }
        #endregion

        // Assombrit la fenêtre principale pendant l'opération, puis la rétablit au second appel.
        private void SwapFenetreOpacite()
        {
            var fenetre = ViewModelLocator.MainWindowVM;
            if (fenetre.WindowOpacity < 1.0)
                fenetre.ResetWindowOpacity();
            else
                fenetre.ChangeWindowOpacity();
        }
    }
}
