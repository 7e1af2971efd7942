/*
 * Builds the career table for the aligned private-sector schemes from the client record held in
 * Item, keeping in Carriere only the years that belong to those schemes and moving the other years
 * to AnneesCarriereAutres. Each year is checked for an income exactly equal to that year's
 * social-security ceiling (PASS) and for income or points that appear without the other. Point
 * totals come either from summing the yearly rows or from totals typed directly into Item,
 * depending on whether any yearly points exist. Two dialogs can start a background Agirc-Arrco
 * points calculation, which reports progress and recomputes the totals when it ends. The table can
 * be exported to an Excel workbook with extra income and Agirc columns.
 */
using Welvovo.Model.Entity;
using GalaSoft.MvvmLight;
using GalaSoft.MvvmLight.Command;
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Diagnostics;
using System.Linq;
using System.Threading.Tasks;
using System.Windows;
using System.Windows.Input;
using System.Windows.Threading;
using Welvovo.Model;
using Syncfusion.UI.Xaml.Grid;
using Syncfusion.XlsIO;
using Microsoft.ApplicationInsights.DataContracts;
using TortaTix.Wpf.Services.Interfaces;
using MvvmDialogs;
using TortaTix.Wpf.Helpers;

namespace TortaTix.Wpf.ViewModels
{
    /// <summary>
    /// ViewModel associé à une fenêtre permettant d'afficher un tableau de carrière pour un régime alignés.
    /// </summary>
    public class TableauCarriereRegimesAlignesViewModel : TableauCarriereViewModel
    {

        #region Constructeurs

        /// <summary>
        /// Constructeur de la classe TableauCarriereRegimesAlignesViewModel
        /// </summary>
        /// <param name="dataService">Service d'accès aux données en local.</param>
        /// <param name="webDataService">Service d'accès aux données en remote.</param>
        public TableauCarriereRegimesAlignesViewModel(
            IDataService dataService, 
            Services.IWebDataService webDataService,
            IDataWebApiService dataWebApiService,
            IDialogService dialogService,
            INotificationService notificationService,
            IDocumentService documentService,
            IPassService passService)
            : base(dataService, webDataService, dataWebApiService, dialogService, notificationService, EGroupeRegimes.Reg_Aligné, documentService)
        {
            // _gpesRegimes is set by the base constructor from the group value passed to it, so
            // the list holds the regimes of the aligned-scheme groups.
            Regimes = _dataService.GetRegimeList(_gpesRegimes);
            // LesPASS must be loaded before ValidationPass runs, because ValiderRevenuPass looks
            // up each year's ceiling in this list; without it, no year would get an error.
            LesPASS = passService.LesPASS;

            // Appel de la méthode qui va vérifier si le revenu égale le PASS de l'année alors on affiche un message d'erreur. 
            this.ValidationPass();

            // ContientDonnees is false when Carriere is null or empty, so the view can tell an
            // empty career apart from a filled one.
            ContientDonnees = (this.Carriere != null && this.Carriere.Any());

        }

        /// <summary>
        /// Méthode de validation revenu égale PASS pour l'ensemble des AnneeCarriere.
        /// </summary>
        private void ValidationPass()
        {
            // The check covers every year in Item.AnneeCarrieres, not only the filtered rows in
            // Carriere. Years outside the aligned schemes are flagged too.
            if (this.Item != null)
            {
                // The outer null test already guarantees Item is set here, so the ?. only guards
                // the same reference again.
                foreach (var anneeCarriere in this.Item?.AnneeCarrieres)
                {
                    // Each year has its own error set, so one year's result never affects another.
                    ValiderRevenuPass(anneeCarriere);
                }
            }
        }

        #endregion

        #region Constantes

        /// <summary>
        /// Constante LesPASSPropertyName
        /// </summary>
        public const string LesPASSPropertyName = "LesPASS";

        /// <summary>
        /// Constante InfosCalculPointsPropertyName
        /// </summary>
        public const string InfosCalculPointsPropertyName = "InfosCalculPoints";

        /// <summary>
        /// Constante EstCalculPointsEnCoursPropertyName
        /// </summary>
        public const string EstCalculPointsEnCoursPropertyName = "EstCalculPointsEnCours";

        /// <summary>
        /// Constante TotalPointsArrcoPropertyName
        /// </summary>
        public const string TotalPointsArrcoPropertyName = "TotalPointsArrco";

        /// <summary>
        /// Constante TotalPointsAgircTBPropertyName
        /// </summary>
        public const string TotalPointsAgircTBPropertyName = "TotalPointsAgircTB";

        /// <summary>
        /// Constante TotalPointsAgircTCPropertyName
        /// </summary>
        public const string TotalPointsAgircTCPropertyName = "TotalPointsAgircTC";

        /// <summary>
        /// Constante TotalPointsRcoPropertyName
        /// </summary>
        public const string TotalPointsRcoPropertyName = "TotalPointsRco";

        /// <summary>
        /// Constante TotalPointsAgircArrcoPropertyName
        /// </summary>
        public const string TotalPointsAgircArrcoPropertyName = "TotalPointsAgircArrco";

        /// <summary>
        /// Constante TotalPointsIrcantecPropertyName
        /// </summary>
        public const string TotalPointsIrcantecPropertyName = "TotalPointsIrcantec";

        #endregion

        #region Proprietes

        /// <summary>
        /// Propriété privé des PASS.
        /// </summary>
        private List<Pass> _lesPASS;

        /// <summary>
        /// Propriété LesPASS pour accéder aux PASS.
        /// </summary>
        public List<Pass> LesPASS
        {
            get
            {                
                // The list comes from the pass service in the constructor and is only read
                // afterwards, by the ceiling check and the Excel export.
                return _lesPASS;
            }
            private set
            {
                // The comparison is by reference. Assigning the same list instance again raises no
                // change notification.
                if (_lesPASS == value)
                {
                    return;
                }
                _lesPASS = value;
                this.RaisePropertyChanged(LesPASSPropertyName);
            }
        }

        /// <summary>
        /// Code des points Agirc-Arrco
        /// </summary>
        private string _InfosCalculPoints = String.Empty;

        /// <summary>
        /// Informations sur le calcul des points Agirc-Arrco
        /// </summary>
        public string InfosCalculPoints
        {
            // Holds the progress text written from the background calculation, for example "Calcul
            // des points Agirc/Arrco : 50 %".
            get => _InfosCalculPoints;
            set
            {
                if (_InfosCalculPoints == value)
                {
                    return;
                }
                _InfosCalculPoints = value;
                this.RaisePropertyChanged(InfosCalculPointsPropertyName);
            }
        }

        /// <summary>
        /// Code de l'état d'avancement du calcul des points
        /// </summary>
        private bool _EstCalculPointsEnCours = false;

        /// <summary>
        /// Indique si le calcul des points Agirc-Arrco est en cours
        /// </summary>
        public bool EstCalculPointsEnCours
        {
            // Stays true from the start of CalculerPointsArrcoAgirc until StopBusy. The setter is
            // private, so only this class changes it.
            get => _EstCalculPointsEnCours;
            private set
            {
                if (_EstCalculPointsEnCours == value)
                    return;
                _EstCalculPointsEnCours = value;
                this.RaisePropertyChanged(EstCalculPointsEnCoursPropertyName);
            }
        }

        /// <summary>
        /// Code de la propriété TotalPointsArrco
        /// </summary>
        private double _totalPointsArrco = 0;

        /// <summary>
        /// Propriété de la liaison du total des points Arrco
        /// </summary>
        public double TotalPointsArrco
        {
            get => _totalPointsArrco;
            set
            {
                if (_totalPointsArrco == value)
                {
                    return;
                }
                _totalPointsArrco = value;
                // Changing any one of Arrco, Agirc TB or Agirc TC recomputes the combined
                // Agirc-Arrco total from the three fields. For example, Arrco 100, TB 20 and TC 5
                // give 125. That total is raised before this property's own notification.
                this.TotalPointsAgircArrco = (_totalPointsArrco + _totalPointsAgircTB + _totalPointsAgircTC);
                this.RaisePropertyChanged(TotalPointsArrcoPropertyName);
            }
        }

        /// <summary>
        /// Code de la propriété TotalPointsAgircTB
        /// </summary>
        private double _totalPointsAgircTB = 0;

        /// <summary>
        /// Propriété de la liaison du total des points Agirc TB
        /// </summary>
        public double TotalPointsAgircTB
        {
            get => _totalPointsAgircTB;
            set
            {
                if (_totalPointsAgircTB == value)
                {
                    return;
                }
                _totalPointsAgircTB = value;
                // Uses the same sum as the Arrco setter, so the combined total stays equal to
                // Arrco + TB + TC whichever of the three changes last.
                this.TotalPointsAgircArrco = (_totalPointsArrco + _totalPointsAgircTB + _totalPointsAgircTC);
                this.RaisePropertyChanged(TotalPointsAgircTBPropertyName);
            }
        }

        /// <summary>
        /// Code de la propriété TotalPointsAgircTC
        /// </summary>
        private double _totalPointsAgircTC = 0;

        /// <summary>
        /// Propriété de la liaison du total des points Agirc TC
        /// </summary>
        public double TotalPointsAgircTC
        {
            get => _totalPointsAgircTC;
            set
            {
                if (_totalPointsAgircTC == value)
                {
                    return;
                }
                _totalPointsAgircTC = value;
                // Third place where the combined total is derived. A direct assignment to
                // TotalPointsAgircArrco afterwards overwrites this sum until one of the three
                // changes again.
                this.TotalPointsAgircArrco = (_totalPointsArrco + _totalPointsAgircTB + _totalPointsAgircTC);
                this.RaisePropertyChanged(TotalPointsAgircTCPropertyName);
            }
        }

        /// <summary>
        /// Code de la propriété TotalPointsRco
        /// </summary>
        private double _totalPointsRco = 0;

        /// <summary>
        /// Propriété de la liaison du total des points Rco
        /// </summary>
        public double TotalPointsRco
        {
            get => _totalPointsRco;
            set
            {
                if (_totalPointsRco == value)
                {
                    return;
                }
                _totalPointsRco = value;
                // The Rco total is not part of the combined Agirc-Arrco sum.
                this.RaisePropertyChanged(TotalPointsRcoPropertyName);
            }
        }

        /// <summary>
        /// Code de la propriété TotalPointsAgircArrco
        /// </summary>
        private double _totalPointsAgircArrco = 0;

        /// <summary>
        /// Propriété de la liaison du total des points Agirc-Arrco
        /// </summary>
        public double TotalPointsAgircArrco
        {
            get => _totalPointsAgircArrco;
            set
            {
                if (_totalPointsAgircArrco == value)
                {
                    return;
                }
                _totalPointsAgircArrco = value;
                // Besides the three derived setters, GetTotauxPointsParAnnee and IsValid also
                // assign this value directly.
                this.RaisePropertyChanged(TotalPointsAgircArrcoPropertyName);
            }
        }

        /// <summary>
        /// Code de la propriété TotalPointsIrcantec
        /// </summary>
        private double _totalPointsIrcantec = 0;

        /// <summary>
        /// Propriété de la liaison du total des points Ircantec
        /// </summary>
        public double TotalPointsIrcantec
        {
            get => _totalPointsIrcantec;
            set
            {
                if (_totalPointsIrcantec == value)
                {
                    return;
                }
                _totalPointsIrcantec = value;
                // Like Rco, the Ircantec total stays outside the combined Agirc-Arrco sum.
                this.RaisePropertyChanged(TotalPointsIrcantecPropertyName);
            }
        }

        #endregion

        #region Velidation RelayCommand

        #region Documents

        /// <summary>
        /// Código de OpenDoc_RISCommand
        /// </summary>
        private RelayCommand _OpenDoc_RISCommand;

        /// <summary>
        /// Obtient la commande OpenDoc_RISCommand
        /// </summary>
        public RelayCommand OpenDoc_RISCommand
        {
            get
            {
                // The command is created on first read and then reused, so bindings always get the
                // same instance.
                return this._OpenDoc_RISCommand ?? (this._OpenDoc_RISCommand = new RelayCommand(() =>
                {
                    // The path is the application base directory plus a Documents folder.
                    // Process.Start on a file path hands it to the shell, which opens it with the
                    // viewer registered for PDF files.
                    Process.Start(AppDomain.CurrentDomain.BaseDirectory + "\\Documents\\Doc_RIS.pdf");
                }));
            }
        }

        /// <summary>
        /// Código de OpenDoc_CARSATCommand
        /// </summary>
        private RelayCommand _OpenDoc_CARSATCommand;

        /// <summary>
        /// Obtient la commande OpenDoc_CARSATCommand
        /// </summary>
        public RelayCommand OpenDoc_CARSATCommand
        {
            get
            {
                // Same lazy pattern as the RIS document command, pointing to the CARSAT PDF in the
                // same folder.
                return this._OpenDoc_CARSATCommand ?? (this._OpenDoc_CARSATCommand = new RelayCommand(() =>
                {
                    Process.Start(AppDomain.CurrentDomain.BaseDirectory + "\\Documents\\Doc_CARSAT.pdf");
                }));
            }
        }
        #endregion

        /// <summary>
        /// Code de la propriété CheckPointsCommand
        /// </summary>
        private RelayCommand _CheckPointsCommand;

        /// <summary>
        /// Obtient la commande CheckPointsCommand
        /// </summary>
        public RelayCommand CheckPointsCommand
        {
            get
            {
                // The command has no CanExecute predicate, so it is always enabled.
                return this._CheckPointsCommand ?? (this._CheckPointsCommand = new RelayCommand(
                    this.ExecuteCheckPointsCommand));
            }
        }

        /// <summary>
        /// Méthode CheckPointsCommand appelée quand CheckPointsCommand est appelée
        /// </summary>
        private void ExecuteCheckPointsCommand()
        {
            // App insights
            Stopwatch stopwatch = Stopwatch.StartNew();

            // Changement de l'opacité de la fenêtre.
            ViewModelLocator.MainWindowVM.ChangeWindowOpacity();

            // Création de la boite de dialogue (qui est ouverte ensuite)
            var popupVerificationPointsAgircArrco = new Views.Windows.VerificationPointsAgircArrco();

            // Initialisation avec les données du client et de la carrière du client
            ViewModelLocator.PopUpVerificationPointsAgircArccoVM.Init(_dataService.GetClient(Item.IdClient), Item, new ObservableCollection<AnneeCarriere>(Carriere.Where(ac => ac.Regime.IdGroupeRegimes == EGroupeRegimes.RG)),
                PopUpVerificationPointsAgircArccoViewModel.KindOfAnnee.RG, popupVerificationPointsAgircArrco);
             
            // Affichage de la fenêtre
            popupVerificationPointsAgircArrco.ShowDialog();

            // App insights
            stopwatch.Stop();
            // The elapsed time includes the whole time the modal dialog stayed open, because
            // ShowDialog blocks until the dialog closes.
            App.InsightHelper.TrackEvent(new EventTelemetry("TableauCarriereViewModel/ExecuteCheckPointsCommand"), stopwatch.Elapsed.TotalSeconds);
            // Opacity is restored only after the modal dialog has closed, which undoes the
            // ChangeWindowOpacity call made before it opened.
            ViewModelLocator.MainWindowVM.ResetWindowOpacity();
        }

        /// <summary>
        /// Obtient la commande OpenSaisieExpressCommand
        /// </summary>
        public RelayCommand OpenSaisieExpressCommand
        {
            get
            {
                // Opens the quick-entry dialog with only the MICROSSI regime offered. The dialog
                // receives this view model, so it can act on this table.
                return this._openSaisieExpressCommand ?? (this._openSaisieExpressCommand = new RelayCommand(() =>
                {
                    // App Insights
                    Stopwatch stopwatch = Stopwatch.StartNew();

                    // Changement de l'opacité de la fenêtre.
                    ViewModelLocator.MainWindowVM.ChangeWindowOpacity();

                    // Création de la boite de dialogue (qui est ouverte ensuite)
                    var saisieExpressDialog = new Views.Windows.SaisieExpress();

                    // Initialisation avec les données du client et de la carrière du client
                    ViewModelLocator.SaisieExpressRdCVM.Init(Item, ETypeCarriere.Regime, EGroupeRegimes.Reg_Aligné, new List<Regime>
                    {
                        _dataService.GetRegime("MICROSSI")
                    }, this, saisieExpressDialog);

                    // Affichage de la fenêtre
                    saisieExpressDialog.ShowDialog();

                    // App insights
                    stopwatch.Stop();
                    App.InsightHelper.TrackEvent(new EventTelemetry("TableauCarriereRegimesAlignesViewModel/OpenSaisieExpressCommand"), stopwatch.Elapsed.TotalSeconds);

                    // A background calculation runs only when the dialog was not cancelled and
                    // points calculation was switched on. It uses the years of the entered start
                    // and end dates.
                    if (ViewModelLocator.SaisieExpressRdCVM.EstPasBoutonAnnulerClick
                    && ViewModelLocator.SaisieExpressRdCVM.ActivationCalculPointsAgircArrco)
                    {
                        // The opacity is not reset on this branch. StopBusy resets it when the
                        // calculation ends, and the catch block resets it if setup fails, so the
                        // window stays dimmed while points are computed.
                        CalculerPointsArrcoAgirc(ViewModelLocator.SaisieExpressRdCVM.DateDebut.Year, ViewModelLocator.SaisieExpressRdCVM.DateFin.Year);
                    }
                    else
                    {
                        // When nothing is computed, the dimmed window has to be restored here,
                        // because StopBusy will not run.
                        ViewModelLocator.MainWindowVM.ResetWindowOpacity();
                    }
                }));
            }
        }

        /// <summary>
        /// Méthode permettant de calculer les points Arrco/Agirc
        /// </summary>
        internal async void CalculerPointsArrcoAgirc(int anneeDebut, int anneeFin)
        {
            try
            {
                // Start years before 2000 are raised to 2000. For example, a 1995–2003 request
                // processes only years 2000 to 2003. The end year is left unchanged.
                if (anneeDebut < 2000)
                {
                    anneeDebut = 2000;
                }
                // The wait cursor is reset in finally, after the awaited chain, including
                // StopBusy, has finished.
                Mouse.OverrideCursor = Cursors.Wait;

                // Set before the background work starts, so the view shows the busy state for the
                // whole run. StopBusy clears it.
                EstCalculPointsEnCours = true;
                // The awaited task is the ContinueWith continuation. Any exception thrown in the
                // loop reaches StopBusy as a faulted task and is not rethrown into the catch
                // below. The catch only sees failures from setup or from StopBusy itself.
                await Task.Run(async () =>
                {
                    // The year range is applied to a snapshot list, so the count used for progress
                    // stays fixed while the loop runs.
                    var carriere = Carriere.Where(ac => ac.Annee >= anneeDebut && ac.Annee <= anneeFin).ToList();
                    int i = 0;
                    foreach (var anneeCarriere in carriere)
                    {
                        // Years are computed one after another. Each awaits its own points
                        // calculation before the counter moves on.
                        await CalculerPointsArccoAgircAsync(anneeCarriere);
                        i++;
                        // The fraction is done / total, in decimal. With 4 years, the first pass
                        // gives 0.25, which P0 formats as a whole percentage such as "25 %".
                        decimal pourcentageFait = (decimal)i / carriere.Count();
                        // The progress text is bound to the view, so it is set on the UI
                        // dispatcher instead of the background thread. Render priority lets each
                        // update show while the loop continues.
                        await Application.Current.Dispatcher.BeginInvoke(
 DispatcherPriority.Render, new Action(() =>
 {
     InfosCalculPoints = "Calcul des points Agirc/Arrco : " + pourcentageFait.ToString("P0");
 }));
                    }
                }).ContinueWith(StopBusy);
            }
            catch (Exception ex)
            {
                // The error is logged and reported as non-fatal, and the dimmed window is
                // restored, because StopBusy may never run on this path.
                LogHelper.MessageError(ex);
                App.InsightHelper.TrackNonFatalExceptions(ex);
                ViewModelLocator.MainWindowVM.ResetWindowOpacity();
            }
            finally
            {
                // The cursor goes back to the arrow on both the success and failure paths.
                Mouse.OverrideCursor = Cursors.Arrow;
            }
        }

        /// <summary>
        /// Runs as the continuation whatever the outcome of the background task. A faulted task
        /// has its error logged.
        /// </summary>
        private void StopBusy(Task param)
        {
            if (param.IsFaulted)
            {
                LogHelper.MessageError(param.Exception.InnerException);
                App.InsightHelper.TrackNonFatalExceptions(param.Exception);
            }
            // Clearing the busy flag first lets the view leave its busy state before the totals
            // are recalculated.
            EstCalculPointsEnCours = false;
            ViewModelLocator.MainWindowVM.ResetWindowOpacity();
            // Passing null recomputes the totals from the whole of Carriere, so the freshly
            // calculated points appear.
            this.GetTotauxPoints(null);
        }

        #endregion

        #region Méthodes Protégées

        /// <summary>
        /// Méthode permettant de valider si le revenu est égal et si IdRegimealigné est MSSI alors on affiche un message d'erreur. 
        /// </summary>
        /// <param name="anneeCarriere">Contient le revenu à valider si il est égal au PASS ou plus avec le regime MICROSSI.</param>
        protected override void ValiderRevenuPass(AnneeCarriere anneeCarriere)
        {
            // Old ceiling errors are cleared first, so a corrected income loses its message on the
            // next check.
            anneeCarriere.ClearExternalErrors(nameof(AnneeCarriere.RevenusAnnuel));
            // No error is possible when LesPASS is null or holds no entry for this year.
            var pass = this.LesPASS?.FirstOrDefault(obj => obj.Annee == anneeCarriere.Annee);
            // Only an exact match raises an error. For example, with a ceiling of 40000, an income
            // of 40000 is flagged but 39999 or 40001 are not.
            if (pass != null && anneeCarriere.RevenusAnnuel == pass.Valeur)
            {
                // Years before 2002 show the ceiling with an F suffix. From 2002 on, the same
                // message uses €.
                if (anneeCarriere.Annee < 2002)
                {
                    anneeCarriere.AddExternalError(nameof(AnneeCarriere.RevenusAnnuel), string.Format("Le revenu est égal au PASS : {0} F", pass.Valeur));
                }
                else
                {
                    anneeCarriere.AddExternalError(nameof(AnneeCarriere.RevenusAnnuel), string.Format("Le revenu est égal au PASS : {0} €", pass.Valeur));
                }
            }
        }

        /// <summary>
        /// Méthode permettant de valider que l'utilisateur a rentré que les points soit Arrco soit Agirc.
        /// </summary>
        /// <param name="anneeCarriere">Contient le revenu à valider avec les points Arrco et Agirc.</param>
        /// <param name="carriere">La carrière actuellement traitée</param>
        protected override void ValiderPointsRevenu(AnneeCarriere anneeCarriere, List<AnneeCarriere> carriere)
        {
            // On an empty career the method returns before clearing anything, so errors already on
            // the year stay in place.
            if (!carriere.Any())
                return;
            
            // All four point fields are cleared, even though each regime branch below only adds
            // errors to some of them. This removes a stale error when a year's regime changes.
            anneeCarriere.ClearExternalErrors(nameof(AnneeCarriere.PointsAgircArrco));
            anneeCarriere.ClearExternalErrors("PointsRCI");
            anneeCarriere.ClearExternalErrors(nameof(AnneeCarriere.PointsIrcantec));
            anneeCarriere.ClearExternalErrors(nameof(AnneeCarriere.PointsAutres));

            // Rows are grouped by year, so several rows for the same year, for example two jobs,
            // are judged together as one year.
            var anneesCarriereAnneeDonnee = carriere.Where(ac => ac.Annee == anneeCarriere.Annee).ToList();
            double? ptsCarriere = 0;
            double? revAnnuelCarriere = 0;

            // With a single row, the year's points are the sum of its Agirc-Arrco, Ircantec and
            // other points. If the year is not in the list at all, the count is 0 and points stay
            // at 0.
            if (anneesCarriereAnneeDonnee.Count == 1)
            {
                ptsCarriere = anneeCarriere.PointsAgircArrco + anneeCarriere.PointsIrcantec + anneeCarriere.PointsAutres;
            }

            // The row's own income is the default. It is replaced below when the year has several
            // rows.
            revAnnuelCarriere = anneeCarriere.RevenusAnnuel;

            // For example, two rows for 2010 with incomes 10000 and 5000 and no points give a
            // combined income of 15000 and 0 points, so both rows get the income-without-points
            // error.
            if (anneesCarriereAnneeDonnee.Count > 1)
            {
                // Points and incomes of every row for the year are summed, so one row with points
                // is enough to clear the other rows of that year.
                ptsCarriere = anneesCarriereAnneeDonnee.Sum(obj => obj.PointsAgircArrco) + anneesCarriereAnneeDonnee.Sum(obj => obj.PointsIrcantec) + anneesCarriereAnneeDonnee.Sum(obj => obj.PointsAutres);
                revAnnuelCarriere = anneesCarriereAnneeDonnee.Sum(obj => obj.RevenusAnnuel);
            }

            // traitement specifique régimes alignés
            switch (anneeCarriere.Regime?.Acronyme)
            {
                // For the RG regime, both mismatches are reported on the Agirc-Arrco and the
                // Ircantec columns, so either column shows the message.
                case "RG":
                    {
                        if (revAnnuelCarriere > 0 && ptsCarriere == 0)
                        {
                            anneeCarriere.AddExternalError(nameof(AnneeCarriere.PointsAgircArrco), "Cette année affiche un revenu sans points Agirc Arrco ou Ircantec");
                            anneeCarriere.AddExternalError(nameof(AnneeCarriere.PointsIrcantec), "Cette année affiche un revenu sans points Agirc Arrco ou Ircantec");
                        }
                        else if (revAnnuelCarriere == 0 && ptsCarriere > 0)
                        {
                            anneeCarriere.AddExternalError(nameof(AnneeCarriere.PointsAgircArrco), "Cette année affiche des points Agirc Arrco ou Ircantec sans revenu");
                            anneeCarriere.AddExternalError(nameof(AnneeCarriere.PointsIrcantec), "Cette année affiche des points Agirc Arrco ou Ircantec sans revenu");
                        }
                        break;
                    }

                // SSICO and SSIART share one rule set. The income-without-points error is placed
                // on the other-points column, and the points-without-income error on the RCI
                // column.
                case "SSICO":
                case "SSIART":
                    {
                        // The point sum tested here still includes Agirc-Arrco and Ircantec
                        // points, not only the other points.
                        if (revAnnuelCarriere > 0 && ptsCarriere == 0)
                        {
                            anneeCarriere.AddExternalError(nameof(AnneeCarriere.PointsAutres), "Cette année affiche un revenu sans points RCI");
                        }
                        else if (revAnnuelCarriere == 0 && ptsCarriere > 0)
                        {
                            // Any regime not listed, or a year with no regime, gets no point error
                            // after the clear above.
                            anneeCarriere.AddExternalError("PointsRCI", "Cette année affiche des points RCI sans revenu");
                        }
                        break;
                    }
            }
        }

        /// <summary>
        /// Méthode permettant de valider que l'utilisateur a rentré que les points soit Arrco soit Agirc.
        /// </summary>
        /// <remarks>Méthode surchargé pour être plus simple</remarks>
        /// <param name="anneeCarriere">MVM de l'annéeCarrière en cours de vérification</param>
        protected override void ValiderPointsRevenu(AnneeCarriere anneeCarriere) => ValiderPointsRevenu(anneeCarriere, Carriere.ToList());

        /// <summary>
        /// Méthode appelée quand la vue est affichée (ici, quand on arrive dans la page Tableau de carrière)
        /// </summary>
        public override void NavigateLoaded()
        {
            // App Insights
            App.InsightHelper.TrackPageView(new PageViewTelemetry("TableauCarriereRegimesAlignes"));

            // The base page logic runs first, and the filtering and totals below run after it.
            base.NavigateLoaded();

            try
            {
                // Filtering must come first, because the totals, the quarter count and the career
                // validation all read Carriere.
                this.FiltrerCarriere(this.Item?.AnneeCarrieres);
                this.GetTotauxPoints(null);
                CalculerTotalTrimestres(null);
                ValiderCarriere();
            }
            catch (Exception ex)
            {
                LogHelper.MessageInfo("pb dans le NavigateLoaded de TableauCarriereRegimesAlignesViewModel");
                LogHelper.MessageError(ex);
            }
        }

        /// <summary>
        /// Méthode permettant d'affiler la carrière pour avoir qui correspond à l'affichage dans la vue
        /// </summary>
        protected override void FiltrerCarriere(ObservableCollection<AnneeCarriere> carriereComplete)
        {
            // A year is kept only when it has a regime, falls at or before MaxYearsValue, and
            // belongs to a group contained in the aligned-groups flag combination. Its attachment
            // id must also be null or one of the listed ids. HasFlag is true when every bit of the
            // year's group is present in that combination.
            this.Carriere = new ObservableCollection<AnneeCarriere>(carriereComplete.Where(ac => ac.Regime != null && 
            ac.Annee <= this.MaxYearsValue && EGroupeRegimes.Reg_Aligné.HasFlag(ac.Regime.IdGroupeRegimes)
            &&
            (ac.IdRegimeRattachementAutreSituation == null || ac.IdRegimeRattachementAutreSituation == 18 || ac.IdRegimeRattachementAutreSituation == 19 || ac.IdRegimeRattachementAutreSituation == 1 || ac.IdRegimeRattachementAutreSituation == 2 || ac.IdRegimeRattachementAutreSituation == 15 || ac.IdRegimeRattachementAutreSituation == 14)));

            // The remaining rows are kept apart for the export. Except also drops rows that the
            // comparer treats as equal, so duplicates of one another appear only once.
            this.AnneesCarriereAutres = new ObservableCollection<AnneeCarriere>(carriereComplete.Except(Carriere, new AnneeCarriereToExceptComparer()));
            this.ContientDonnees = this.Carriere.Any();
            // The base version runs after Carriere and AnneesCarriereAutres are set, so it sees
            // the filtered collections.
            base.FiltrerCarriere(carriereComplete);
        }

        /// <summary>
        /// Méthode permettant d'exporter la datagrid
        /// </summary>
        protected override void ExecuteExportRdcCommand(SfDataGrid dataGridRdC)
        {
            // Création du fichier Excel
            IWorkbook workbook = CreateFichierExport(dataGridRdC);

            // Initialisation des variables Excel
            IWorksheet worksheet = workbook.Worksheets[0];

            // Inserting one column at position 4 shifts the grid columns right, making D free for
            // the revalued income filled in below.
            worksheet.InsertColumn(4, 1);
            worksheet.Range["D1"].Text = "Revenu revalorisé";

            // Two more columns at J and K hold the Agirc TB and TC points, which the loop below
            // writes beside each year.
            worksheet.InsertColumn(10, 2, default(ExcelInsertOptions));
            worksheet.Range["J1"].Text = "Points Agirc TB";
            worksheet.Range["k1"].Text = "Points Agirc TC";
            // Only the revalued-income cells from row 2 to row 200 are unlocked. Years past row
            // 200 keep the default lock.
            worksheet.Range["D2:D200"].CellStyle.Locked = false;

            worksheet.Columns[2].NumberFormat = "# ##0";
            worksheet.Columns[3].NumberFormat = "# ##0 €";

            // The style is added to the workbook's style collection under a fixed name, then
            // applied to the header cells A1 to M1.
            IStyle headingStyle = workbook.Styles.Add("HeadingStyle");
            headingStyle.HorizontalAlignment = ExcelHAlign.HAlignCenter;
            headingStyle.VerticalAlignment = ExcelVAlign.VAlignCenter;
            worksheet.Range["A1:M1"].CellStyle = headingStyle;

            // Item.AnneeCarrieres is replaced by the union of the other years and the shown years,
            // so the item keeps this combined collection after the export. Union also drops
            // duplicates.
            Item.AnneeCarrieres = new ObservableCollection<AnneeCarriere>(this.AnneesCarriereAutres.Union(this.Carriere));
            if (Item.AnneeCarrieres != null)
            {
                string colonne = string.Empty;
                string colonneAgircTB = string.Empty;
                string colonneAgircTC = string.Empty;
                var i = 2;
                // Only years whose regime group is RG or RFP are written, in year order, starting
                // at row 2 under the headers.
                foreach (var annee in Item.AnneeCarrieres.OrderBy(t => t.Annee).Where(ac => ac.Regime?.IdGroupeRegimes == EGroupeRegimes.RG || ac.Regime?.IdGroupeRegimes == EGroupeRegimes.RFP))
                {
                    // The ceiling lookup is only used for the cap below. With no ceiling for the
                    // year, the ?. comparison is false and no cap applies.
                    var pass = this.LesPASS?.FirstOrDefault(obj => obj.Annee == annee.Annee);
                    colonne = "D";
                    colonneAgircTB = "J";
                    colonneAgircTC = "K";
                    // The post-increment writes to the current row and moves i on. The J and K
                    // cells use i - 1 to stay on that same row.
                    worksheet.Range[colonne + (i++).ToString()].Number = ConversionHelper.ConvertDoubleNullableToDouble(annee.RevenuRevalorise);

                    // Modif passage des limites au pass du moment si la limite dépasse le PASS (au lieu de mettre à 0 ce qu'il y avait dedans jusqu'à présent)
                    if (annee.Annee >= (DateTime.Now.Year) && annee.RevenuRevalorise > pass?.Valeur)
                    {
                        // For the current or a later year, a revalued income above the ceiling is
                        // replaced by the ceiling. For example, 50000 with a ceiling of 40000
                        // writes 40000.
                        worksheet.Range[colonne + (i - 1).ToString()].Number = (double)pass.Valeur;
                    }

                    // TB and TC points are written on every exported row, even when they are zero.
                    worksheet.Range[colonneAgircTB + (i - 1).ToString()].Number = annee.PointsAgircTB;
                    
                    worksheet.Range[colonneAgircTC + (i - 1).ToString()].Number = annee.PointsAgircTC;
                }
            }

            // Sauvegarde du fichier
            this.SaveFichierExport(workbook);
        }

        /// <summary>
        /// Méthode permettant de récupérer les points totaux Arrco et Carrieres ou d'initialiser les champs texts.
        /// </summary>
        /// <param name="anneeCarriereTraitee">Année carrière traitée.</param>
        protected override void GetTotauxPoints(AnneeCarriere anneeCarriereTraitee)
        {
            // With no career loaded, only the base version runs.
            if (this.Carriere != null)
            {
                // Works on a copy, so adding the edited year never changes the bound Carriere
                // collection.
                List<AnneeCarriere> carriereComplete = this.Carriere.ToList();
                // The edited year is added only if it is missing, so a row already in the table is
                // never counted twice.
                if (anneeCarriereTraitee != null && !carriereComplete.Contains(anneeCarriereTraitee))
                {
                    carriereComplete.Add(anneeCarriereTraitee);
                }

                // Decides the mode before summing. It may also reset Item's stored totals to 0.
                this.EnabledPointsTxt();

                // When yearly points exist, totals are summed from the rows. When every row has
                // zero points, the totals come from the values stored on Item.
                if (this.IsTotauxPointsTxtEnabled == false)
                    this.GetTotauxPointsParAnnee(carriereComplete);
                else if (this.IsTotauxPointsTxtEnabled == true)
                {
                    this.GetTotauxPointsParTotaux();
                }
            }
            // The base version always runs, with the same argument, whichever branch ran.
            base.GetTotauxPoints(anneeCarriereTraitee);
        }

        /// <summary>
        /// Méthode appellé pour activé le remplissage directe des totaux de point.
        /// </summary>
        protected override void EnabledPointsTxt()
        {
            // Direct entry of totals requires a non-empty career with at least one row that has a
            // regime.
            if (this.Carriere != null && this.Carriere.Any() && this.Carriere.Any(obj => obj.Regime != null))
            {
                // For example, a single row with 12 Arrco points makes this false, so totals come
                // from the rows and the stored totals are reset below.
                if (this.Carriere.All(obj => obj.PointsArrco == 0 && obj.TotalPointsAgirc == 0 && obj.PointsAutres == 0 && obj.PointsAgircArrco == 0 && obj.PointsIrcantec == 0) && !this.IsReadOnly)
                {
                    this.IsTotauxPointsTxtEnabled = true;
                    return;
                }
            }
            // A read-only screen turns direct entry off but keeps the stored totals as they are.
            if (this.IsReadOnly == true)
            {
                this.IsTotauxPointsTxtEnabled = false;
                return;
            }

            // Any stored totals are dropped here, because they would conflict with totals summed
            // from yearly points.
            this.Item.TotalPointsArrco = 0;
            this.Item.TotalPointsAgircTB = 0;
            this.Item.TotalPointsAgircTC = 0;
            this.Item.TotalPointsAutres = 0;
            this.Item.TotalPointsAgircArrco = 0;
            this.Item.TotalPointsIrcantec = 0;
            this.IsTotauxPointsTxtEnabled = false;
        }

        /// <summary>
        /// Méthode appellée pour afficher les totals des points par année.
        /// </summary>
        /// <param name="carriere">Liste d'année carrière.</param>
        private void GetTotauxPointsParAnnee(List<AnneeCarriere> carriere)
        {
            // The setters for Arrco, TB and TC each recompute the combined total as their sum.
            this.TotalPointsArrco = carriere.Sum(obj => obj.PointsArrco);
            this.TotalPointsAgircTB = carriere.Sum(obj => obj.PointsAgircTB);
            this.TotalPointsAgircTC = carriere.Sum(obj => obj.PointsAgircTC);
            this.TotalPointsRco = carriere.Sum(obj => obj.PointsAutres);
            // This direct assignment comes last, so the displayed combined total is the sum of the
            // rows' own Agirc-Arrco points, not Arrco + TB + TC.
            this.TotalPointsAgircArrco = carriere.Sum(obj => obj.PointsAgircArrco);
            this.TotalPointsIrcantec = carriere.Sum(obj => obj.PointsIrcantec);
        }

        /// <summary>
        /// Méthode appellée pour afficher les totals des points.
        /// </summary>
        private void GetTotauxPointsParTotaux()
        {
            // A missing stored total shows as 0. The combined Agirc-Arrco total is not read from
            // Item; it follows from the Arrco, TB and TC setters.
            if (this.Item.TotalPointsArrco.HasValue)
            {
                this.TotalPointsArrco = this.Item.TotalPointsArrco.Value;
            }
            else
            {
                this.TotalPointsArrco = 0;
            }

            if (this.Item.TotalPointsAgircTB.HasValue)
            {
                this.TotalPointsAgircTB = this.Item.TotalPointsAgircTB.Value;
            }
            else
            {
                this.TotalPointsAgircTB = 0;
            }

            if (this.Item.TotalPointsAgircTC.HasValue)
            {
                this.TotalPointsAgircTC = this.Item.TotalPointsAgircTC.Value;
            }
            else
            {
                this.TotalPointsAgircTC = 0;
            }

            if (this.Item.TotalPointsAutres.HasValue)
            {
                this.TotalPointsRco = this.Item.TotalPointsAutres.Value;
            }
            else
            {
                this.TotalPointsRco = 0;
            }

            if (this.Item.TotalPointsIrcantec.HasValue)
            {
                this.TotalPointsIrcantec = this.Item.TotalPointsIrcantec.Value;
            }
            else
            {
                this.TotalPointsIrcantec = 0;
            }
        }

        /// <summary>
        /// Méthode permettant de filtrer les années carrières du critère du rattachement à un régime 
        /// </summary>
        /// <param name="ac">RegimealignesVM</param>
        private bool ConditionLURA(AnneeCarriere ac) => ac.Regime != null && (ac.Regime.Acronyme == "RG" || ac.Regime.Acronyme == "SSIART" || ac.Regime.Acronyme == "SSICO" || ac.Regime.Acronyme == "SA_MSA") || ac.IdRegimeRattachementAutreSituation == 18 || ac.IdRegimeRattachementAutreSituation == 19 || ac.IdRegimeRattachementAutreSituation == 1 || ac.IdRegimeRattachementAutreSituation == 2;

        /// <summary>
        /// Méthode permettant de Rattacher les années carrières autres situations à un régime 
        /// </summary>
        protected override void RattacherAnneeCarrieresAutresSituationsAUnRegime(ObservableCollection<AnneeCarriere> carriere, Func<AnneeCarriere, bool> condition)
        {
            // The condition argument is not used. The base method always receives ConditionLURA,
            // which accepts a row whose regime acronym is RG, SSIART, SSICO or SA_MSA, or any row
            // whose attachment id is 18, 19, 1 or 2, even one with no regime.
            base.RattacherAnneeCarrieresAutresSituationsAUnRegime(carriere, ConditionLURA);
        }

        /// <summary>
        /// Méthode permettant d'afficher l'information de duplication de ligne
        /// </summary>
        /// <param name="objetsReceptionnes"></param>
        protected override void AfficherToastDupliquerLigne(Tuple<AnneeCarriere, Type> objetsReceptionnes)
        {
            // The tuple carries the year from before the edit and the type of the view model that
            // sent it.
            AnneeCarriere anneeCarriereAncienneSituation = objetsReceptionnes.Item1;
            Type sender = objetsReceptionnes.Item2;

            // The tip appears only from the second message onward, because _lastAnneeCarriere is
            // still null on the first one. It also needs the sender to be this same view-model
            // type and CompareAc to accept the year.
            if (this._lastAnneeCarriere != null && sender == this.GetType() && CompareAc(anneeCarriereAncienneSituation))
            {
                this._notificationService.Show(String.Empty, "Vous avez la possibilité de dupliquer une ligne facilement. Positionnez vous à la fin de la ligne que vous voulez dupliquer, et cliquez sur l'icône correspondante (la deuxième).", @"/TortaTix;component/images/information.png");
            }
            // The latest year is always remembered, whether or not the tip was shown.
            _lastAnneeCarriere = anneeCarriereAncienneSituation;
        }

        /// <summary>
        /// Méthode IsValid.
        /// </summary>
        /// <returns>Une instance de la class Task.</returns>
        public override Task<bool> IsValid()
        {
            // Vérification de la validité si totaux de points activés
            if (IsTotauxPointsTxtEnabled)
            {
                // When totals are entered directly, the values shown in the locator's view model
                // are copied into Item, with Rco stored as other points.
                Item.TotalPointsArrco = ViewModelLocator.TableauCarriereRegimesAlignesVM.TotalPointsArrco;
                Item.TotalPointsAgircTB = ViewModelLocator.TableauCarriereRegimesAlignesVM.TotalPointsAgircTB;
                Item.TotalPointsAgircTC = ViewModelLocator.TableauCarriereRegimesAlignesVM.TotalPointsAgircTC;
                Item.TotalPointsAutres = ViewModelLocator.TableauCarriereRegimesAlignesVM.TotalPointsRco;
                Item.TotalPointsIrcantec = ViewModelLocator.TableauCarriereRegimesAlignesVM.TotalPointsIrcantec;
                // The combined total is recomputed as Arrco + TB + TC before it is stored, so Item
                // holds a sum that matches the three parts.
                ViewModelLocator.TableauCarriereRegimesAlignesVM.TotalPointsAgircArrco = ViewModelLocator.TableauCarriereRegimesAlignesVM.TotalPointsArrco + ViewModelLocator.TableauCarriereRegimesAlignesVM.TotalPointsAgircTB + ViewModelLocator.TableauCarriereRegimesAlignesVM.TotalPointsAgircTC;
                Item.TotalPointsAgircArrco = ViewModelLocator.TableauCarriereRegimesAlignesVM.TotalPointsAgircArrco;
            }
            // The result of the validation comes from the base version, called after the totals
            // have been copied.
            return base.IsValid();
        }
        #endregion
    }
}
