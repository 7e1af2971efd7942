/*
 * Drives the departure-scenario screen. The view binds to commands that add, duplicate, delete or
 * bulk-enter future career years, move the departure date by year or by typed age, and pick the
 * full-rate date. Every career edit goes through RecalculsApresModifRdc. It reruns
 * CalculerDatesFrise to rebuild the early, legal and full-rate dates, resets the departure date
 * and refreshes the quarter total. ValiderCarriere checks scheme combinations, year gaps and
 * per-year quarters, and LastDateDebutHypothese carries the previous departure year between
 * updates. NavigateLoaded must run first to set Client, the year bounds and the current
 * hypothesis; IsValid then writes the answers read by the pension calculation.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Data.SqlTypes;
using System.Diagnostics;
using System.Linq;
using System.Text.RegularExpressions;
using System.Threading.Tasks;
using System.Windows;
using System.Windows.Input;
using TortaTix.Wpf.Asserts.JsonFormatter;
using TortaTix.Wpf.Datas.Core;
using TortaTix.Wpf.Helpers;
using TortaTix.Wpf.Services;
using TortaTix.Wpf.Services.Interfaces;
using TortaTix.Wpf.ViewModels.AbstractViewModels;
using TortaTix.Wpf.Views.UserControls;
using TortaTix.Wpf.Views.Windows;
using Welvovo.Controls.Base.Extensions;
using Welvovo.Model;
using Welvovo.Model.Entity;
using GalaSoft.MvvmLight.Command;
using Microsoft.ApplicationInsights.DataContracts;
using MvvmDialogs;

namespace TortaTix.Wpf.ViewModels
{
    public class HypothesesViewModel : EcranQuestionsViewModel<Etude>
    {
        /// <summary>
        /// Screen code given to the base class when the question set is loaded in NavigateLoaded
        /// and again when the screen answers are gathered in IsValid; both calls use this same
        /// constant.
        /// </summary>
        private const string CODE_ECRAN = "BRCE_Hypothese";
        private readonly IDataService _dataService;
        private readonly IDialogService _dialogService;
        private readonly IWebDataService _webDataService;
        private readonly IDataWebApiService _dataWebApiService;
        private readonly INotificationService _notificationService;

        /// <summary>
        /// Year of the departure date before the latest change. ExecuteAmplitudeAgeSelectorMoved
        /// resets the entries of this year to four quarters before recomputing the new year.
        /// CalculerDatesFrise and the selector handler both overwrite it.
        /// </summary>
        private int LastDateDebutHypothese;

        /// <summary>
        /// The services are kept in fields as well as passed to the base class, because the
        /// commands and the date helpers below call them directly.
        /// </summary>
        public HypothesesViewModel(IDataService dataService, IWebDataService webDataService, IDataWebApiService dataWebApiService, IDialogService dialogService, INotificationService notificationService)
            : base(dataService, webDataService, notificationService, dataWebApiService)
        {
            Title = "Hypotheses";
            _dataService = dataService;
            _dialogService = dialogService;
            _webDataService = webDataService;
            _dataWebApiService = dataWebApiService;
            _notificationService = notificationService;
        }

        #region Properties

        public const string IsDarkModePropertyName = "IsDarkMode";
        /// <summary>
        /// Theme flag for the view, set from the main window on load and through
        /// DarkModeChangedEvent; the setter is private and skips the notification when nothing
        /// changes.
        /// </summary>
        private bool _IsDarkMode = false;
        /// <summary>
        /// Age span in years used for the upper bounds. MaxYearsValue becomes birth year plus 80,
        /// and MaximumDate the month after the 80th birthday month; for someone born in 1962 the
        /// selector stops at 2042.
        /// </summary>
        const int _anneeMaximum = 80;

        public bool IsDarkMode
        {
            get => _IsDarkMode;
            private set
            {
                if (_IsDarkMode == value)
                {
                    return;
                }

                _IsDarkMode = value;
                RaisePropertyChanged(IsDarkModePropertyName);
            }
        }

        /// <summary>
        /// Formats MinimumDate as an age relative to the birth date. Client and its DateDeNaissance
        /// must be set, since reading Value on an empty nullable throws InvalidOperationException.
        /// </summary>
        public string AgeMinimum
        {
            get
            {
                return MinimumDate.ToAgeShortString(Client.DateDeNaissance.Value);
            }
        }

        /// <summary>
        /// Same formatting for MaximumDate, with the same requirement that the birth date be
        /// present.
        /// </summary>
        public string AgeMaximum
        {
            get
            {
                return MaximumDate.ToAgeShortString(Client.DateDeNaissance.Value);
            }
        }

        #region MoveNext

        private RelayCommand _moveNext;

        public RelayCommand MoveNext
        {
            get
            {
                return _moveNext ?? (_moveNext = new RelayCommand(ExecuteMoveNext));
            }
        }


        /// <summary>
        /// Navigation is delegated to the parent report view model's command; this screen keeps no
        /// step state of its own.
        /// </summary>
        private async void ExecuteMoveNext()
        {
            ViewModelLocator.BilanRetraiteVM.MoveNextCommand.Execute(null);
        }

        #endregion

        #region MovePrevious

        private RelayCommand _movePrevious;

        public RelayCommand MovePrevious
        {
            get
            {
                return _movePrevious ?? (_movePrevious = new RelayCommand(ExecuteMovePrevious));
            }
        }

        /// <summary>
        /// Mirrors ExecuteMoveNext for the backward step, using the parent's previous command.
        /// </summary>
        private void ExecuteMovePrevious()
        {
            ViewModelLocator.BilanRetraiteVM.MovePreviousCommand.Execute(null);
        }

        #endregion

        #endregion

        #region IsStartDateChanged

        public const string IsStartDateChangedPropertyName = "IsStartDateChanged";
        private bool _IsStartDateChanged = false;

        /// <summary>
        /// Gets the IsStartDateChanged property.
        /// </summary>
        public bool IsStartDateChanged
        {
            get
            {
                return _IsStartDateChanged;
            }
            // The setter reruns the departure-year update before storing the flag. It does so on
            // every assignment, even when the value is unchanged, and raises no change
            // notification. IsValid reads the flag only to decide whether to send the date-changed
            // telemetry event.
            set
            {
                ExecuteAmplitudeAgeSelectorMoved();
                _IsStartDateChanged = value;
            }
        }
        #endregion

        #region DateDepartPossible

        public const string DateDepartPossiblePropertyName = "DateDepartPossible";
        /// <summary>
        /// Label shown beside the date, set by CalculerDatesFrise to "Départ anticipé" or "Âge de
        /// départ possible"; it stays empty until the first rebuild.
        /// </summary>
        private string _DateDepartPossible = string.Empty;

        public string DateDepartPossible
        {
            get => _DateDepartPossible;
            private set
            {
                if (_DateDepartPossible == value)
                {
                    return;
                }

                _DateDepartPossible = value;
                RaisePropertyChanged(DateDepartPossiblePropertyName);
            }
        }
        #endregion

        #region EffacerRdcFuturCommand

        private RelayCommand _EffacerRdcFuturCommand;
        public RelayCommand EffacerRdcFuturCommand
        {
            get
            {
                return _EffacerRdcFuturCommand ?? (_EffacerRdcFuturCommand = new RelayCommand(
                                                               () =>
                                                               {
                                                                    // Confirmation comes first; answering No leaves both
                                                                    // the stored years and the list untouched.
                                                                    if (_dialogService.ShowMessageBox(this, "Êtes-vous sûr de vouloir supprimer toutes les années carrières futures saisies ?", "TortaTix", MessageBoxButton.YesNo, MessageBoxImage.Question, MessageBoxResult.None) == MessageBoxResult.Yes)
                                                                    {
                                                                        // A separate list is built from the collection, so
                                                                        // the data service receives the entries as they
                                                                        // were, independent of the Clear that follows.
                                                                        _dataService.NettoyerAnneeCarrieres(new List<AnneeCarriere>(Item.HypotheseEnCours.AnneeCarrieres));
                                                                        Item.HypotheseEnCours.AnneeCarrieres.Clear();
                                                                        // With the list now empty, the recomputation sets
                                                                        // the quarter total to 0 and reruns the timeline
                                                                        // dates and the display-condition command.
                                                                        RecalculsApresModifRdc(true);
                                                                    }
                                                               }));
            }
        }
        #endregion

        #region DepartChoisiTauxPlein

        private RelayCommand _DepartChoisiTauxPleinCommand;

        public RelayCommand DepartChoisiTauxPleinCommand
        {
            get
            {
                return _DepartChoisiTauxPleinCommand ?? (_DepartChoisiTauxPleinCommand = new RelayCommand(ChoisirDepartTauxPlein));
            }
        }
        /// <summary>
        /// Moves the departure date onto the full-rate date computed in CalculerDatesFrise. The
        /// selector's year bookkeeping is not rerun here, so LastDateDebutHypothese still holds the
        /// previous year.
        /// </summary>
        private void ChoisirDepartTauxPlein()
        {
            Item.HypotheseEnCours.DateDebutHypothese = Item.HypotheseEnCours.TauxPlein;
        }
        #endregion

        #region ReCalculTxPleinEtDepartAnticipeCommand

        private RelayCommand<bool> _reCalculTxPleinEtDepartAnticipeCommand;

        public RelayCommand<bool> ReCalculTxPleinEtDepartAnticipeCommand
        {
            get
            {
                // The bool argument from the view becomes the recalcul flag. True also runs the
                // base display-condition command; false only rebuilds the dates and the total.
                return _reCalculTxPleinEtDepartAnticipeCommand ?? (_reCalculTxPleinEtDepartAnticipeCommand = new RelayCommand<bool>(RecalculsApresModifRdc));
            }
        }
        #endregion

        #region ChangeAgeDepartCommand

        private RelayCommand<string> _ChangeAgeDepartCommand;

        public RelayCommand<string> ChangeAgeDepartCommand
        {
            get
            {
                // The typed text is parsed by ExecuteChangeAgeDepartCommand. Unreadable or
                // out-of-range ages raise BokSaisieDateDepartError instead of moving the date.
                return _ChangeAgeDepartCommand ?? (_ChangeAgeDepartCommand = new RelayCommand<string>(ExecuteChangeAgeDepartCommand));
            }
        }

        #endregion

        #region VisibilityBoutonDelegation

        public const string VisibilityBoutonDelegationPropertyName = "VisibilityBoutonDelegation";
        /// <summary>
        /// Starts hidden; NavigateLoaded replaces it with the value from the data service each time
        /// the screen loads.
        /// </summary>
        private Visibility _visibilityBoutonDelegation = Visibility.Collapsed;

        public Visibility VisibilityBoutonDelegation
        {
            get => _visibilityBoutonDelegation;
            set
            {
                if (_visibilityBoutonDelegation == value)
                {
                    return;
                }

                _visibilityBoutonDelegation = value;
                RaisePropertyChanged(VisibilityBoutonDelegationPropertyName);
            }
        }

        #endregion

        #region DeleguerLiquidationCommand

        private RelayCommand _deleguerLiquidationCommand;

        public RelayCommand DeleguerLiquidationCommand
        {
            get
            {
                return _deleguerLiquidationCommand ?? (_deleguerLiquidationCommand = new RelayCommand(
                                   () =>
                                   {
                                        // The stopwatch measures only the shell launch, and its
                                        // duration in seconds is sent with the telemetry event.
                                        var sw = Stopwatch.StartNew();
                                        var url = "https://forms.example/externaliser-missions-retraite";

                                        // UseShellExecute hands the address to the shell so the
                                        // default browser opens it, rather than Process.Start
                                        // trying to run it as an executable.
                                        Process.Start(new ProcessStartInfo
                                        {
                                        FileName = url,
                                        UseShellExecute = true                                            
                                        });

                                        sw.Stop();
                                        App.InsightHelper.TrackEvent(new EventTelemetry($"{nameof(HypothesesViewModel)}/{nameof(DeleguerLiquidationCommand)}"), sw.Elapsed.TotalSeconds);
                                   }));
            }
        }

        #endregion
        
        #region Private Methodes

        private void ExecuteAmplitudeAgeSelectorMoved()
        {
            // Records whether any entry in the new departure year belongs to the complementary
            // group; the result drives MsgDateDepartPossiblePLVisibility.
            bool hasMSA = false;

            try
            {
                // There is nothing to update until NavigateLoaded has created or loaded a
                // hypothesis.
                if (Item.HypotheseEnCours != null)
                {
                    // The answers are rewritten first, so the start-date, full-rate and
                    // first-scheme answers match the date the selector just set.
                    ObtenirReponsesHypotheseEnCours();

                    // The year that was the departure year until now goes back to a full four
                    // quarters, then is revalidated with recalculation on and the manual flag off.
                    // If the previous and new years are the same, the second loop recomputes those
                    // same entries straight after.
                    foreach (var anneeCarriere in Item.HypotheseEnCours.AnneeCarrieres.Where(obj => obj.Annee == LastDateDebutHypothese))
                    {
                        anneeCarriere.Trimestres = 4;
                        ValiderCarriere(new object[] { anneeCarriere, true, false });
                    }

                    // Entries in the new departure year get their quarters recomputed from revenue
                    // and the rate cap, and the total is refreshed. They are then revalidated,
                    // which may clear an incompatible scheme or zero ACRO revenue.
                    foreach (var anneeCarriere in Item.HypotheseEnCours.AnneeCarrieres.Where(obj => obj.Annee == Item.HypotheseEnCours.DateDebutHypothese.Year))
                    {
                        CalculerTrimestresFuturs(anneeCarriere);
                        CalculerTotalTrimestresfuturs();

                        ValiderCarriere(new object[] { anneeCarriere, true, false });

                        // HasFlag is called on the group constant, so the test holds when the
                        // entry's group flags are all contained in RegimeComplementaire.
                        if (anneeCarriere.Regime != null && EGroupeRegimes.RegimeComplementaire.HasFlag(anneeCarriere.Regime.IdGroupeRegimes))
                        {
                            hasMSA = true;
                        }
                    }

                    // Stored after both loops, so the next move resets this year rather than the
                    // one before it.
                    LastDateDebutHypothese = Item.HypotheseEnCours.DateDebutHypothese.Year;

                    MsgDateDepartPossiblePLVisibility = hasMSA;
                }
            }
            catch (Exception ex)
            {
                // Exceptions are logged and reported as non-fatal. Entries already updated keep
                // their new values and the screen keeps running.
                LogHelper.MessageError(ex);
                App.InsightHelper.TrackNonFatalExceptions(ex);
            }
        }

        #endregion

        #region AddOneYearCommand

        private RelayCommand _AddOneYearCommand;

        public RelayCommand AddOneYearCommand
        {
            get
            {
                return _AddOneYearCommand ?? (_AddOneYearCommand = new RelayCommand(
                                   () =>
                                   {
                                       // One year later keeps the month and day: 01/06/2030
                                       // becomes 01/06/2031.
                                       DateTime addYear = Item.HypotheseEnCours.DateDebutHypothese.AddYears(1);

                                       // The comparison is on years only, so a later month in the
                                       // end year still passes. Beyond the end year, the date is
                                       // set exactly to DateFinHypothese.
                                       if (addYear.Year <= Item.HypotheseEnCours.DateFinHypothese.Year)
                                       {
                                           Item.HypotheseEnCours.DateDebutHypothese = addYear;
                                       }
                                       else
                                       {
                                           Item.HypotheseEnCours.DateDebutHypothese = Item.HypotheseEnCours.DateFinHypothese;
                                       }

                                       // A button step stays within the year bounds, so any error
                                       // left by a typed age is cleared.
                                       BokSaisieDateDepartError = false;
                                   }));
            }
        }
        #endregion

        #region RemoveOneYearCommand

        private RelayCommand _RemoveOneYearCommand;

        public RelayCommand RemoveOneYearCommand
        {
            get
            {
                return _RemoveOneYearCommand ?? (_RemoveOneYearCommand = new RelayCommand(
                                   () =>
                                   {
                                       // One year earlier, with the same month and day.
                                       DateTime addYear = Item.HypotheseEnCours.DateDebutHypothese.AddYears(-1);
                                       // The lower bound is the earlier of the legal date and the
                                       // early-departure date. With a legal date of 01/03/2029 and
                                       // an early date of 01/09/2027, the bound is 01/09/2027.
                                       DateTime minimumDate = Item.HypotheseEnCours.DateDepartRetraiteLegale > Item.HypotheseEnCours.DateDepartAnticipeMinimale
                                                               ? Item.HypotheseEnCours.DateDepartAnticipeMinimale : Item.HypotheseEnCours.DateDepartRetraiteLegale;

                                       // Again compared by year only. From 01/06/2028 the step
                                       // gives 01/06/2027, which passes against 2027. From
                                       // 01/06/2027 it gives 2026, so the date is pinned to
                                       // 01/09/2027.
                                       if (addYear.Year >= minimumDate.Year)
                                       {
                                           Item.HypotheseEnCours.DateDebutHypothese = addYear;
                                       }
                                       else
                                       {
                                           Item.HypotheseEnCours.DateDebutHypothese = minimumDate;
                                       }

                                       BokSaisieDateDepartError = false;
                                   }));
            }
        }
        #endregion

        #region BokSaisieDateDepartError

        public const string BokSaisieDateDepartErrorPropertyName = "BokSaisieDateDepartError";
        /// <summary>
        /// Bound to the age entry field. It is set by the typed-age handler and reset by the year
        /// buttons.
        /// </summary>
        private bool _BokSaisieDateDepartError = false;

        public bool BokSaisieDateDepartError
        {
            get => _BokSaisieDateDepartError;
            private set
            {
                if (_BokSaisieDateDepartError == value)
                {
                    return;
                }

                _BokSaisieDateDepartError = value;
                RaisePropertyChanged(BokSaisieDateDepartErrorPropertyName);
            }
        }
        #endregion

        /// <summary>
        /// Central recalculation after any career change. CalculerDatesFrise rebuilds the dates and
        /// resets DateDebutHypothese to the early or adjusted date, so a departure date chosen
        /// earlier is replaced. The total is computed last, so it counts years up to that new date.
        /// NavigateLoaded passes false to skip the base display command.
        /// </summary>
        private void RecalculsApresModifRdc(bool recalcul)
        {
            CalculerDatesFrise("RecalculerDateDepartAnticipe");
            if (recalcul && (ConditionAffichageCommand != null))
            {
                ConditionAffichageCommand.Execute(null);
            }
            CalculerTotalTrimestresfuturs();
        }

        #region MsgDateDepartPossiblePLVisibility

        public const string MsgDateDepartPossiblePLVisibilityPropertyName = "MsgDateDepartPossiblePLVisibility";
        /// <summary>
        /// Controls the notice about departure dates under the complementary group. NavigateLoaded,
        /// the selector handler and the quarter-start adjustment each recompute it.
        /// </summary>
        private bool _MsgDateDepartPossiblePLVisibility = false;

        public bool MsgDateDepartPossiblePLVisibility
        {
            get => _MsgDateDepartPossiblePLVisibility;
            private set
            {
                if (_MsgDateDepartPossiblePLVisibility == value)
                {
                    return;
                }

                _MsgDateDepartPossiblePLVisibility = value;
                RaisePropertyChanged(MsgDateDepartPossiblePLVisibilityPropertyName);
            }
        }
        #endregion

        #region TotalTrimestresFuturs

        public const string TotalTrimestresFutursPropertyName = "TotalTrimestresFuturs";
        /// <summary>
        /// Total of quarters as text, written by CalculerTotalTrimestresfuturs; empty until the
        /// first computation.
        /// </summary>
        private string _totalTrimestresFuturs = "";

        public string TotalTrimestresFuturs
        {
            get => _totalTrimestresFuturs;
            set
            {
                if (_totalTrimestresFuturs == value)
                {
                    return;
                }

                _totalTrimestresFuturs = value;
                RaisePropertyChanged(TotalTrimestresFutursPropertyName);
            }
        }
        #endregion

        #region IsValidOk

        public const string IsValidOkPropertyName = "IsValidOk";
        /// <summary>
        /// Starts true. IsValid sets it false when the hypothesis has no name, and true once past
        /// that check.
        /// </summary>
        private bool _isValidOk = true;

        public bool IsValidOk
        {
            get => _isValidOk;
            set
            {
                if (_isValidOk == value)
                {
                    return;
                }

                _isValidOk = value;
                RaisePropertyChanged(IsValidOkPropertyName);
            }
        }
        #endregion

        #region Client

        public const string ClientPropertyName = "Client";
        /// <summary>
        /// Set in NavigateLoaded from the study's navigation property or loaded by id. Most
        /// computations read its birth date and need it to be present.
        /// </summary>
        private Client _client;

        public Client Client
        {
            get => _client;
            set
            {
                if (_client == value)
                {
                    return;
                }

                _client = value;
                RaisePropertyChanged(ClientPropertyName);
            }
        }
        #endregion

        #region Regimes

        public const string RegimesPropertyName = "Regimes";
        /// <summary>
        /// Schemes offered for manual entry. NavigateLoaded fills it with all groups minus SA_MSA,
        /// RACHAT_TX and AF, removed through RegimeParAcronymeComparer.
        /// </summary>
        private List<Regime> _regimes = new List<Regime>();

        public List<Regime> Regimes
        {
            get => _regimes;
            set
            {
                if (_regimes == value)
                {
                    return;
                }

                _regimes = value;
                RaisePropertyChanged(RegimesPropertyName);
            }
        }

        #endregion

        #region DepartAnticipeDateMinimaleVisibility

        public const string DepartAnticipeDateMinimaleVisibilityPropertyName = "DepartAnticipeDateMinimaleVisibility";
        private bool _departAnticipeDateMinimaleVisibility;

        public bool DepartAnticipeDateMinimaleVisibility
        {
            get => _departAnticipeDateMinimaleVisibility;
            set
            {
                if (_departAnticipeDateMinimaleVisibility == value)
                {
                    return;
                }

                _departAnticipeDateMinimaleVisibility = value;
                RaisePropertyChanged(DepartAnticipeDateMinimaleVisibilityPropertyName);
            }
        }
        #endregion

        #region MinimumDate

        public const string MinimumDatePropertyName = "MinimumDate";
        /// <summary>
        /// Earliest selectable departure date, set in CalculerDatesFrise to 696 months after the
        /// birth date: born 15/05/1962 gives 15/05/2020. AgeMinimum formats it.
        /// </summary>
        private DateTime _minimumDate;

        public DateTime MinimumDate
        {
            get => _minimumDate;
            set
            {
                if (_minimumDate == value)
                {
                    return;
                }

                _minimumDate = value;
                RaisePropertyChanged(MinimumDatePropertyName);
            }
        }
        #endregion

        #region MaximumDate

        public const string MaximumDatePropertyName = "MaximumDate";
        /// <summary>
        /// Latest selectable date, the first day of the month after the 80th birthday month: born
        /// 15/05/1962 gives 01/05/2042 plus one month, which is 01/06/2042.
        /// </summary>
        private DateTime _maximumDate;

        public DateTime MaximumDate
        {
            get => _maximumDate;
            set
            {
                if (_maximumDate == value)
                {
                    return;
                }

                _maximumDate = value;
                RaisePropertyChanged(MaximumDatePropertyName);
            }
        }
        #endregion

        #region MinYearsValue

        public const string MinYearsValuePropertyName = "MinYearsValue";
        /// <summary>
        /// Initial lower bound for the year selector, the current year minus 80. NavigateLoaded
        /// replaces it with the current year, which RemoveAnneesCarriereDevenuPassees then uses as
        /// the cut-off for past years.
        /// </summary>
        private decimal _minYearsValue = DateTime.Now.Year - _anneeMaximum;

        public decimal MinYearsValue
        {
            get => _minYearsValue;
            set
            {
                if (_minYearsValue == value)
                {
                    return;
                }

                _minYearsValue = value;
                RaisePropertyChanged(MinYearsValuePropertyName);
            }
        }
        #endregion

        #region MaxYearsValue

        public const string MaxYearsValuePropertyName = "MaxYearsValue";
        /// <summary>
        /// Initial upper bound, last year; NavigateLoaded replaces it with birth year plus 80.
        /// </summary>
        private decimal _maxYearsValue = DateTime.Now.Year - 1;

        public decimal MaxYearsValue
        {
            get => _maxYearsValue;
            set
            {
                if (_maxYearsValue == value)
                {
                    return;
                }

                _maxYearsValue = value;
                RaisePropertyChanged(MaxYearsValuePropertyName);
            }
        }
        #endregion

        #region OpenSaisieExpressCommand

        private RelayCommand _openSaisieExpressCommand;
        public RelayCommand OpenSaisieExpressCommand
        {
            get
            {
                return _openSaisieExpressCommand ?? (_openSaisieExpressCommand = new RelayCommand(() =>
                                                                                                  {
                                                                                                      var sw = Stopwatch.StartNew();
                                                                                                      try
                                                                                                      {
                                                                                                          // The main window is dimmed while the modal entry
                                                                                                          // window is open, and restored after the finally
                                                                                                          // block.
                                                                                                          ViewModelLocator.MainWindowVM.ChangeWindowOpacity();

                                                                                                          // The express entry view model works on this
                                                                                                          // collection, so one is created if the hypothesis
                                                                                                          // has none yet.
                                                                                                          if (Item.HypotheseEnCours.AnneeCarrieres == null)
                                                                                                          {
                                                                                                              Item.HypotheseEnCours.AnneeCarrieres = new ObservableCollection<AnneeCarriere>();
                                                                                                          }

                                                                                                          SaisieExpress saisieExpress = new SaisieExpress();
                                                                                                          // Opens the bulk entry restricted to future career
                                                                                                          // years across all scheme groups. These four schemes
                                                                                                          // are passed as a separate list, and the window
                                                                                                          // reference is handed over as well.
                                                                                                          ViewModelLocator.SaisieExpressRdCVM.Init(Item, ETypeCarriere.Future, EGroupeRegimes.All, new List<Regime>{ _dataService.GetRegime("SA_MSA"), _dataService.GetRegime("RACHAT_TX"), _dataService.GetRegime("AF"), _dataService.GetRegime("MSA_CP") }, null, saisieExpress);

                                                                                                          saisieExpress.WindowStartupLocation = WindowStartupLocation.CenterScreen;
                                                                                                          // ShowDialog blocks until the entry window closes,
                                                                                                          // so the recalculation below sees every year entered
                                                                                                          // there.
                                                                                                          saisieExpress.ShowDialog();

                                                                                                          // The wait cursor covers the recomputation, which
                                                                                                          // calls the date helpers synchronously; the finally
                                                                                                          // block restores the arrow even when it fails.
                                                                                                          Mouse.OverrideCursor = Cursors.Wait;
                                                                                                          RecalculsApresModifRdc(true);
                                                                                                      }
                                                                                                      catch (Exception ex)
                                                                                                      {
                                                                                                          LogHelper.MessageError(ex);
                                                                                                          App.InsightHelper.TrackNonFatalExceptions(ex);
                                                                                                      }
                                                                                                      finally
                                                                                                      {
                                                                                                          Mouse.OverrideCursor = Cursors.Arrow;
                                                                                                          sw.Stop();
                                                                                                          App.InsightHelper.TrackEvent(new EventTelemetry($"{nameof(HypothesesViewModel)}/{nameof(OpenSaisieExpressCommand)}"), sw.Elapsed.TotalSeconds);
                                                                                                      }

                                                                                                      // Runs after the try block, whose catch takes every
                                                                                                      // exception, so the opacity is reset whether or not
                                                                                                      // the entry or the recalculation raised.
                                                                                                      ViewModelLocator.MainWindowVM.ResetWindowOpacity();
                                                                                                  }));
            }
        }
        #endregion

        #region DuplicateCommand

        private RelayCommand<AnneeCarriere> _duplicateCommand;

        public RelayCommand<AnneeCarriere> DuplicateCommand => _duplicateCommand ?? (_duplicateCommand = new RelayCommand<AnneeCarriere>(
                                                                                       anneeCarriereToDuplicate =>
                                                                                       {
                                                                                           var sw = Stopwatch.StartNew();
                                                                                           try
                                                                                           {
                                                                                               // A null parameter does nothing, though the finally
                                                                                               // block still resets the cursor and sends the
                                                                                               // timing.
                                                                                               if (anneeCarriereToDuplicate != null)
                                                                                               {
                                                                                                   Mouse.OverrideCursor = Cursors.Wait;
                                                                                                   // The copy returned by
                                                                                                   // DuplicateAnneeCarriereSuivante is appended as a
                                                                                                   // new entry, and the whole timeline is then
                                                                                                   // recomputed.
                                                                                                   Item.HypotheseEnCours.AnneeCarrieres.Add(anneeCarriereToDuplicate.DuplicateAnneeCarriereSuivante(null));
                                                                                                   RecalculsApresModifRdc(true);
                                                                                               }
                                                                                           }
                                                                                           catch (Exception ex)
                                                                                           {
                                                                                               LogHelper.MessageError(ex);
                                                                                               App.InsightHelper?.TrackNonFatalExceptions(ex);
                                                                                           }
                                                                                           finally
                                                                                           {
                                                                                               Mouse.OverrideCursor = Cursors.Arrow;
                                                                                               sw.Stop();
                                                                                               App.InsightHelper?.TrackEvent(new EventTelemetry($"{nameof(HypothesesViewModel)}/{nameof(DuplicateCommand)}"), sw.Elapsed.TotalSeconds);
                                                                                           }
                                                                                       })); 
        #endregion

        #region DeleteCommand

        private RelayCommand<AnneeCarriere> _deleteCommand;

        public RelayCommand<AnneeCarriere> DeleteCommand => _deleteCommand ?? (_deleteCommand = new RelayCommand<AnneeCarriere>(anneeCarriereToDelete =>
                                                                                                                                 {
                                                                                                                                     var sw = Stopwatch.StartNew();
                                                                                                                                     // The stopwatch starts before the confirmation, so
                                                                                                                                     // the timing includes the time the dialog stays
                                                                                                                                     // open. Nothing happens on No or a null row, not
                                                                                                                                     // even telemetry.
                                                                                                                                     if ((anneeCarriereToDelete != null) && (_dialogService.ShowMessageBox(this, "Etes vous sur de vouloir supprimer cette ligne ?", "Suppresion de ligne", MessageBoxButton.YesNo, MessageBoxImage.None, MessageBoxResult.None) == MessageBoxResult.Yes))
                                                                                                                                     {
                                                                                                                                         try
                                                                                                                                         {
                                                                                                                                             Mouse.OverrideCursor = Cursors.Wait;
                                                                                                                                             // The entry is removed from storage before it leaves
                                                                                                                                             // the list; the dates and total are then rebuilt
                                                                                                                                             // without it.
                                                                                                                                             _dataService.NettoyerAnneeCarrieres(new List<AnneeCarriere>() { anneeCarriereToDelete });
                                                                                                                                             Item.HypotheseEnCours.AnneeCarrieres.Remove(anneeCarriereToDelete);
                                                                                                                                             RecalculsApresModifRdc(true);
                                                                                                                                         }
                                                                                                                                         catch (Exception ex)
                                                                                                                                         {
                                                                                                                                             LogHelper.MessageError(ex);
                                                                                                                                             App.InsightHelper?.TrackNonFatalExceptions(ex);
                                                                                                                                         }
                                                                                                                                         finally
                                                                                                                                         {
                                                                                                                                             Mouse.OverrideCursor = Cursors.Arrow;
                                                                                                                                             sw.Stop();
                                                                                                                                             App.InsightHelper?.TrackEvent(new EventTelemetry($"{nameof(HypothesesViewModel)}/{nameof(DeleteCommand)}"), sw.Elapsed.TotalSeconds);
                                                                                                                                         }
                                                                                                                                     }
                                                                                                                                 })); 
        #endregion

        #region ValidateCarriereCommand

        private RelayCommand<object> _validateCarriereCommand;

        public RelayCommand<object> ValidateCarriereCommand
        {
            get
            {
                return _validateCarriereCommand ?? (_validateCarriereCommand = new RelayCommand<object>(obj =>
                   {
                       var sw = Stopwatch.StartNew();
                       // Expects the same three-item array as ValiderCarriere. Telemetry,
                       // including stopping the stopwatch, is skipped when no insight helper is
                       // set.
                       ValiderCarriere(obj);
                       if (App.InsightHelper != null)
                       {
                           sw.Stop();
                           App.InsightHelper.TrackEvent(new EventTelemetry($"{nameof(HypothesesViewModel)}/{nameof(ValidateCarriereCommand)}"), sw.Elapsed.TotalSeconds);
                       }
                   }));
            }
        }
        #endregion

        #region ClickTauxPleinCommand

        private RelayCommand _clickTauxPleinCommand;

        /// <summary>
        /// Gets the ClickTauxPleinCommand.
        /// </summary>
        public RelayCommand ClickTauxPleinCommand
        {
            get
            {
                return _clickTauxPleinCommand ?? (_clickTauxPleinCommand = new RelayCommand(ExecuteClickTauxPleinCommand));
            }
        }

        /// <summary>
        /// Same effect as ChoisirDepartTauxPlein: the departure date takes the full-rate date.
        /// </summary>
        private void ExecuteClickTauxPleinCommand()
        {
            Item.HypotheseEnCours.DateDebutHypothese = Item.HypotheseEnCours.TauxPlein;
        }

        #endregion

        /// <summary>
        /// Valider les années carrieres futur saisie par l'utilisateur
        /// </summary>
        /// <param name="parameter">contient l'année à Valider et la lise des années carrieres dont on peut avoir besoin pour le calcul lors du clic sur le bouton valider de Detail annee carriere</param>
        private void ValiderCarriere(object parameter)
        {
            // The parameter is an array of three items: the year entry, whether to recompute its
            // quarters, and whether the quarters were typed by hand. Any other parameter, or a
            // null entry, skips straight to the total.
            if (parameter is object[] objects)
            {
                if (objects[0] != null)
                {
                    //récupère l'année de carrieres à mettre à jour
                    AnneeCarriere anneeCarriereToUpdate = (AnneeCarriere)objects[0];
                    //récupere le booleen doit recalculer le trimestre
                    bool recalculTrim = System.Convert.ToBoolean(objects[1]);
                    //récupère le booleen trimestre saisie manuelle
                    bool trimSaisieManuel = System.Convert.ToBoolean(objects[2]);
                    //verifie que le regime et possible si pas on le supprime de la saisi
                    var verifRegimePossibleBool = VerifCumulRegimesRdcFutur(anneeCarriereToUpdate.Regime);
                    //vérifie la règle pour le regime ACRO
                    var verifRegimeAcroBool = IsRegAcroOK(anneeCarriereToUpdate);
                    //si regime n'est pas compatible anneecarriere en cours
                    if (Item.HypotheseEnCours.AnneeCarrieres.Count > 0 && anneeCarriereToUpdate.Regime != null && verifRegimePossibleBool == false)
                    {
                        // Only checked when other years exist and a scheme is set. The user is
                        // told, and the scheme is cleared, after which the quarter recalculation
                        // below treats the entry as having no scheme.
                        _dialogService.ShowMessageBox(this, "Le régime saisi n'est pas compatible avec les saisies antérieures.", "", MessageBoxButton.OK, MessageBoxImage.None, MessageBoxResult.None);
                        anneeCarriereToUpdate.Regime = null;
                    }
                    // The gap check over the whole list runs after any scheme change, marking each
                    // year that follows missing years.
                    ValiderAnneesCarriere();
                    //calcul du salaire pour le régime micro SSI si année future
                    if (anneeCarriereToUpdate.Annee >= DateTime.Now.Year && anneeCarriereToUpdate.Regime?.Acronyme == "MICROSSI")
                    {
                        var revenu = anneeCarriereToUpdate.RevenusAnnuel;
                        // For a current or future year under MICROSSI, the annual revenue replaces
                        // any earlier hypothesis answer with code 1984, as text.
                        foreach (var ancienneReponse in Item.HypotheseEnCours.Reponses.Where(r => r.CodeQuestion == 1984).ToList())
                        {
                            Item.HypotheseEnCours.Reponses.Remove(ancienneReponse);
                        }
                        Item.HypotheseEnCours.Reponses.Add(new ReponseHypothese(1984, revenu.ToString()));
                    }
                    //Calcul Revenu revalorise
                    TableauCarriereHelper.CalculerRevenuRevalorise(anneeCarriereToUpdate, Client.DateDeNaissance, _dataWebApiService, Item.HypotheseEnCours.AnneeCarrieres);
                    //Copie des valeurs ID de rattachement
                    anneeCarriereToUpdate.IdClient = Item.IdClient;
                    anneeCarriereToUpdate.IdEtude = Item.Id;
                    anneeCarriereToUpdate.IdHypothese = Item.HypotheseEnCours.Id;

                    //recalcul Trimestre si Coche manuelle a faux, ou si trim saisi avant deja coche à faux ou null/ pas dans groupe reg RG
                    if (((anneeCarriereToUpdate.Regime == null || anneeCarriereToUpdate.Regime.IdGroupeRegimes.HasValue && anneeCarriereToUpdate.Regime.IdGroupeRegimes.Value != EGroupeRegimes.ACRO) && recalculTrim) == true)
                    {
                        // Quarters are recomputed only when asked and the scheme is either absent
                        // or has a group other than ACRO. An entry whose scheme has no group keeps
                        // its quarters.
                        CalculerTrimestresFuturs(anneeCarriereToUpdate);
                    }

                    //si la coche étais cliché sur l'année caisse retraite slectionnée on ecrase la valeur manuelle 
                    //Il faut recalculer l'année suivante si la validation viens de la saisie express uniquement
                    if (trimSaisieManuel)
                    {
                        // Only the departure-year entry is checked. A duplicate with its year
                        // lowered by one goes through the normal computation; if the result
                        // differs from the entry's quarters, the entry is flagged as hand-entered,
                        // otherwise the flag is cleared. For example, 2 computed against 3 on the
                        // entry sets the flag.
                        if (anneeCarriereToUpdate.Annee == Item.HypotheseEnCours.DateDebutHypothese.Year)
                        {
                            AnneeCarriere copieAnneeCarriereForcript = anneeCarriereToUpdate.DuplicateAnneeCarriereSuivante(null);
                            copieAnneeCarriereForcript.Annee -= 1;
                            copieAnneeCarriereForcript.EstTrimestresSaisieManuelle = trimSaisieManuel;
                            CalculerTrimestresFuturs(copieAnneeCarriereForcript);

                            if (copieAnneeCarriereForcript.Trimestres != anneeCarriereToUpdate.Trimestres)
                            {
                                anneeCarriereToUpdate.EstTrimestresSaisieManuelle = true;
                            }
                            else
                            {
                                anneeCarriereToUpdate.EstTrimestresSaisieManuelle = false;
                            }
                        }
                    }
                    //verification ACRO calcul des points
                    if (verifRegimeAcroBool)
                    {
                        // Schemes passing IsRegAcroOK carry no revenue, so both revenue fields are
                        // zeroed after the revalorised value was computed above.
                        anneeCarriereToUpdate.RevenuRevalorise = 0d;
                        anneeCarriereToUpdate.RevenusAnnuel = 0d;
                    }
                    //répartis les trimestres si annee decimal 0.00
                    TableauCarriereHelper.DistribuerTrimestres(Item.HypotheseEnCours.AnneeCarrieres, anneeCarriereToUpdate, _dataWebApiService.ValeursValidationTrimestreCotise, Item);
                }
            }

            // Runs on every call, including a rejected parameter, so the displayed total follows
            // the list.
            CalculerTotalTrimestresfuturs();
        }

        /// <summary>
        /// Méthode qui vérifie les régles de saisie du regime DRP_AVPF
        /// </summary>
        /// <param name="anneeCarriere">le régime</param>
        /// <returns>vrai si le regime ACRO est ok</returns>
        public bool IsRegAcroOK(AnneeCarriere anneeCarriere)
        {
            //verrification pour règles ACRO
            return anneeCarriere.Regime != null && EGroupeRegimes.ACRO.HasFlag(anneeCarriere.Regime.IdGroupeRegimes) && anneeCarriere.Regime.Acronyme != "AVPF" && (anneeCarriere.Regime.Acronyme != "MATERNITE" || anneeCarriere.Annee < 2012) && (anneeCarriere.Regime.Acronyme != "CHOMAGE" || anneeCarriere.Annee < DateTime.Now.Year);
        }

        /// <summary>
        /// Méthode qui vérifie les regles CUMUL des regime du GROUPE_PL avec les autre regimes RdcFuturs
        /// </summary>
        /// <param name="anneesCarriereFuture">liste des annees carrideres future</param>
        /// <param name="regime">le regime supplémentaire à vérifisier pour le cumul</param>
        /// <returns>vrai si le cumul n'est pas possible</returns>
        private bool IsCumulAvecPL(List<AnneeCarriere> anneesCarriereFuture, Regime regime)
        {
            // Returns true, meaning not allowed, when any future year is under another
            // complementary-group scheme or an independent one. Failing that, it returns true when
            // any acronym contains SSI. The candidate's own acronym is excluded from the first
            // test, so repeating the same scheme does not conflict with itself. Every future entry
            // needs a scheme, since each lambda reads ac.Regime.
            if (!anneesCarriereFuture.Any(ac => (ac.Regime.IdGroupeRegimes == EGroupeRegimes.RegimeComplementaire
                                    && ac.Regime.Acronyme != regime.Acronyme)
                                  || ac.Regime.IdGroupeRegimes == EGroupeRegimes.Independent))
            {
                return anneesCarriereFuture.Any(ac => ac.Regime.Acronyme.Contains("SSI"));
            }

            return true;
        }

        /// <summary>
        /// Méthode qui vérifie les regles CUMUL des regime du GROUPE_SSI avec les regimes du reste des RdcFuturs
        /// </summary>
        /// <param name="anneesCarriereFuture">liste des annees carrideres future</param>
        /// <param name="regime">regime supplémentaire pour la vérification</param>
        /// <returns>vrai si le cumul n'est pas possible</returns>
        private bool IsCumulAvecSSI(List<AnneeCarriere> anneesCarriereFuture, Regime regime)
        {
            //check si le regime est un regime SSI
            if (regime.Acronyme.Contains("SSI"))
            {
                // For a candidate whose acronym contains SSI, any future year in the complementary
                // or independent group is a conflict; other candidates pass. Exact equality is
                // used here, so only those exact group values match.
                return anneesCarriereFuture.Any(ac => ac.Regime.IdGroupeRegimes == EGroupeRegimes.RegimeComplementaire
                                    || ac.Regime.IdGroupeRegimes == EGroupeRegimes.Independent);
            }

            return false;
        }

        /// <summary>
        /// Méthode qui vérifie les regles CUMUL des regimes SSI avec les regimes du micros SSI
        /// </summary>
        /// <param name="anneesCarriereFuture">liste des années carrieres futur</param>
        /// <param name="regime">regime supplémentaire pour la vérification</param>
        /// <returns>vrai si le cumul n'est pas possible</returns>
        private bool IsCumulSSIAvecMICROSSI(List<AnneeCarriere> anneesCarriereFuture, Regime regime)
        {
            // MICROSSI also contains SSI, so such a candidate is checked by IsCumulAvecSSI too.
            // Here it conflicts with base-group years under SSICO or SSIART.
            if (regime.Acronyme.Contains("MICROSSI"))
            {
                return anneesCarriereFuture.Any(ac => ac.Regime.IdGroupeRegimes == EGroupeRegimes.RegimeDeBase && (ac.Regime.Acronyme == "SSICO" || ac.Regime.Acronyme == "SSIART"));
            }

            return false;
        }

        /// <summary>
        /// Méthode qui vérifie les regles CUMUL des regimes SSI,PL,IND avec les regimes du groupe RG/AUTRES
        /// </summary>
        /// <param name="anneesCarriereFuture">anneecarriere regime future</param>
        /// <param name="regime">regime supplementaire pour la vérification</param>
        /// <returns>vrai si le cumul n'est pas possible</returns>
        private bool IsCumulAvecMSA(List<AnneeCarriere> anneesCarriereFuture, Regime regime)
        {
            // A different independent scheme is an immediate conflict. Otherwise, any SSI acronym
            // or complementary-group year is.
            if (!anneesCarriereFuture.Any(ac => ac.Regime.IdGroupeRegimes == EGroupeRegimes.Independent
                                  && ac.Regime.Acronyme != regime.Acronyme))
            {
                return anneesCarriereFuture.Any(ac => ac.Regime.Acronyme.Contains("SSI")
                                      || ac.Regime.IdGroupeRegimes == EGroupeRegimes.RegimeComplementaire);
            }

            return true;
        }

        /// <summary>
        /// Méthode qui vérifie les regles CUMUL GROUPE_MSA par rapport aux GROUPE_SSI, GROUPE_PL et IND
        /// </summary>
        /// <param name="anneesCarriereFuture">le regime avec la liste des annees carrières future </param>
        /// <returns>vrai si le cumul n'est pas possible</returns>
        private bool IsCumulAvecSSIOuPL(List<AnneeCarriere> anneesCarriereFuture)
        {
            // Takes no candidate, so there is no self exclusion: any future year with an SSI
            // acronym or in the complementary group blocks the candidate.
            return anneesCarriereFuture.Any(ac => ac.Regime.Acronyme.Contains("SSI")
                                   || ac.Regime.IdGroupeRegimes == EGroupeRegimes.RegimeComplementaire);
        }

        /// <summary>
        /// Méthode qui vérifie les regles CUMUL pour les regimes par rapports aus régimes des années carrieres future
        /// </summary>
        /// <param name="anneesCarriereFuture">anneecarriere regime future</param>
        /// <param name="regime">regime supplementaire pour la vérification</param>
        /// <returns>vrai si le cumul n'est pas possible</returns>
        private bool IsCumulAvecMSAOuSSI(List<AnneeCarriere> anneesCarriereFuture, Regime regime)
        {
            // A different independent scheme conflicts first; otherwise only SSI acronyms do.
            if (!anneesCarriereFuture.Any(ac => ac.Regime.IdGroupeRegimes == EGroupeRegimes.Independent
                                  && ac.Regime.Acronyme != regime.Acronyme))
            {
                return anneesCarriereFuture.Any(ac => ac.Regime.Acronyme.Contains("SSI"));
            }

            return true;
        }

        /// <summary>
        /// Méthode qui vérifie le cumul des regime avec les années carrieres future 
        /// </summary>
        /// <param name="regime">le regime supplémentaire pour la vérifiction</param>
        /// <returns>vrai si le cumul des regimes est possilble</returns>
        public bool VerifCumulRegimesRdcFutur(Regime regime)
        {
            // Only years with a scheme, from the current calendar year onward, are compared;
            // past years never block a combination.
            List<AnneeCarriere> anneesCarriereFuture = Item.HypotheseEnCours.AnneeCarrieres.Where(ac => ac.Annee >= DateTime.Now.Year && ac.Regime != null).ToList();

            // With no scheme, or no future years yet, there is nothing to conflict with, so the
            // combination is allowed.
            if (regime == null || anneesCarriereFuture == null || !anneesCarriereFuture.Any())
            {
                return true;
            }

            //switch principale régimes
            switch (regime.IdGroupeRegimes)
            {
                // A complementary candidate is refused next to another complementary scheme, an
                // independent scheme or any SSI acronym. Example: a future year under an SSI
                // scheme makes a new complementary year return false, and ValiderCarriere then
                // clears its scheme.
                case EGroupeRegimes.RegimeComplementaire:
                    if (IsCumulAvecPL(anneesCarriereFuture, regime) || IsCumulAvecMSAOuSSI(anneesCarriereFuture, regime))
                    {
                        return false;
                    }

                    break;

                // A base candidate is refused in two cases. One is when its own acronym contains
                // SSI and complementary or independent years exist; the other is when it is
                // MICROSSI and SSICO or SSIART base years exist.
                case EGroupeRegimes.RegimeDeBase:
                    if (IsCumulAvecSSI(anneesCarriereFuture, regime) || IsCumulSSIAvecMICROSSI(anneesCarriereFuture, regime))
                    {
                        return false;
                    }

                    break;

                // An independent candidate is refused next to a different independent scheme, any
                // SSI acronym or any complementary year. Any other group value falls through the
                // switch and passes.
                case EGroupeRegimes.Independent:
                    if (IsCumulAvecMSA(anneesCarriereFuture, regime) || IsCumulAvecSSIOuPL(anneesCarriereFuture))
                    {
                        return false;
                    }

                    break;
            }
            return true;
        }

        /// <summary>
        /// Valide les années carriere
        /// </summary>
        private void ValiderAnneesCarriere()
        {
            // With zero or one year there can be no gap, so only the single entry's year error is
            // cleared.
            if (Item.HypotheseEnCours.AnneeCarrieres.Count <= 1)
            {
                Item.HypotheseEnCours.AnneeCarrieres.FirstOrDefault()?.ClearExternalErrors("Annee");
                return;
            }

            // The ordered sequence is enumerated twice, once for the starting year and once in the
            // loop; annee starts at the earliest year.
            var anneeCarrieres = Item.HypotheseEnCours.AnneeCarrieres.OrderBy(ac => ac.Annee);
            var annee = anneeCarrieres.Select(ac => Convert.ToInt32(ac.Annee)).FirstOrDefault();
            List<string> errors = new List<string>();
            foreach (AnneeCarriere anneeCarriere in anneeCarrieres)
            {
                // Each entry is relinked to the client, study and current hypothesis while the
                // list is walked.
                anneeCarriere.IdClient = Client.Id;
                anneeCarriere.IdEtude = Item.Id;
                anneeCarriere.IdHypothese = Item.HypotheseEnCours?.Id;

                errors.Clear();
                anneeCarriere.ClearExternalErrors("Annee");

                // Every year skipped between the expected year and this entry produces one message
                // on this entry. With 2025, 2026 and 2029, the 2029 entry gets "Année 2027
                // manquante" and "Année 2028 manquante".
                while (annee < anneeCarriere.Annee)
                {
                    errors.Add($"Année {annee} manquante");
                    annee++;
                }

                if (errors.Any())
                {
                    anneeCarriere.AddRangeExternalError("Année", errors);
                }

                // The expected year moves one past each entry's year, so a repeated year does not
                // advance it: after 2025 and 2025, the next expected year is 2026.
                annee = Convert.ToInt32(anneeCarriere.Annee) + 1;
            }
        }

        #region CalculTrimestreFuture

        /// <summary>
        /// Sets the entry's Trimestres to the smaller of a revenue-based cap and the rate-based cap
        /// from RetraiteHelper. The revenue cap defaults to 4, which also applies when the entry
        /// has no scheme, no group, or a group matching none of the branches.
        /// </summary>
        private void CalculerTrimestresFuturs(AnneeCarriere anneeCarriere)
        {
            int nbTrimestres = 0;
            int nbMaxSelonRevenu = 4;

            try
            {
                // The rate-based cap is computed first and bounds every branch below.
                int nbTrimestresMaxEnFonctionDuTaux = RetraiteHelper.CalculerNombreTrimestresMax(anneeCarriere, Item);

                if (anneeCarriere.Regime != null)
                {
                    if (anneeCarriere.Regime.IdGroupeRegimes.HasValue)
                    {
                        // For the base or unemployment group with a positive threshold, the
                        // revenue is divided by the threshold and rounded down. 7000 against a
                        // threshold of 1800 gives 3, and a missing revenue gives 0. The result is
                        // bounded only by the rate cap, not by 4.
                        if (_dataWebApiService.ValeurValidationTrimestreCotiseFutur > 0d && (anneeCarriere.Regime != null) && EGroupeRegimes.RegimeDeBaseOuChomage.HasFlag(anneeCarriere.Regime.IdGroupeRegimes))
                        {
                            nbMaxSelonRevenu = (int)Math.Floor(anneeCarriere.RevenusAnnuel.GetValueOrDefault() / _dataWebApiService.ValeurValidationTrimestreCotiseFutur);
                        }

                        else if (EGroupeRegimes.Independent.HasFlag(anneeCarriere.Regime.IdGroupeRegimes))
                        {
                            // In the independent group, no revenue, zero revenue, or the MSA_CES
                            // and MSA_CC_S schemes give 0; any other revenue keeps the default 4.
                            if (!anneeCarriere.RevenusAnnuel.HasValue || (anneeCarriere.RevenusAnnuel.Value == 0 || anneeCarriere.Regime.Acronyme == "MSA_CES" || anneeCarriere.Regime.Acronyme == "MSA_CC_S"))
                            {
                                nbMaxSelonRevenu = 0;
                            }
                        }
                        else if (EGroupeRegimes.RegimeVieillesseNonContributif.HasFlag(anneeCarriere.Regime.IdGroupeRegimes))
                        {
                            // The non-contributory old-age group keeps the full 4 whatever the
                            // revenue.
                            nbMaxSelonRevenu = 4;
                        }
                       
                    }
                }

                //Mettre le plus petit nombre entre les 2 valeurs
                nbTrimestres = System.Math.Min(nbMaxSelonRevenu, nbTrimestresMaxEnFonctionDuTaux);
            }
            catch (NullReferenceException ex)
            {
                // On any failure, the finally block still stores 0 quarters on the entry before
                // the exception is rethrown to the caller.
                LogHelper.MessageWarning("Impossible de Calculer les trimestres");
                LogHelper.MessageError(ex);
                App.InsightHelper.TrackNonFatalExceptions(ex);
                nbTrimestres = 0;
                throw;
            }
            catch (Exception ex)
            {
                LogHelper.MessageError(ex);
                App.InsightHelper.TrackNonFatalExceptions(ex);
                nbTrimestres = 0;
                throw;
            }
            finally
            {
                // Runs on success and on failure, so the entry never keeps a count from an earlier
                // computation.
                anneeCarriere.Trimestres = nbTrimestres;
            }

            // The total is refreshed here only for a positive count; ValiderCarriere and the
            // selector handler refresh it themselves afterwards.
            if (nbTrimestres > 0)
            {
                CalculerTotalTrimestresfuturs();
            }
        }
        /// <summary>
        /// Permet de calculer le total des trimestres futurs pour l'hypotheses en cours
        /// </summary>
        protected virtual void CalculerTotalTrimestresfuturs()
        {
            // Sums the quarters of every entry up to and including the departure year, leaving
            // later entries out. A departure in 2030 with 4 quarters in each year from 2028 to
            // 2031 gives 12.
            var totalTrimestres = Item.HypotheseEnCours.AnneeCarrieres
                                                        .Where(ac => ac.Annee <= Item.HypotheseEnCours.DateDebutHypothese.Year)
                                                        .Sum(ac => ac.Trimestres);

            TotalTrimestresFuturs = totalTrimestres.ToString();
        }

        #endregion CalculTrimestreFuture

        /// <summary>
        /// Runs each time the screen is shown. It loads the schemes and the client, sets the
        /// selector bounds, and either creates the hypothesis or prunes past years. It then
        /// recomputes the dates without the base display command and loads the screen questions
        /// asynchronously. As an async void method, its caller does not wait for the question
        /// loading.
        /// </summary>
        public override async void NavigateLoaded()
        {
            VisibilityBoutonDelegation = _dataService.GetCTAVisibility();
            App.InsightHelper.TrackPageView(new PageViewTelemetry("Hypothèse"));
            ViewModelLocator.MainWindowVM.ChangeWindowOpacity();

            TextIsBusy = "Chargement de l'écran Hypothèse...";
            IsBusy = true;

            IsDarkMode = ViewModelLocator.MainWindowVM.DarkMode;
            // The handler keeps IsDarkMode in step with later theme changes from the main window.
            MainViewModel.DarkModeChangedEvent -= MainViewModel_DarkModeChangedEvent;
            MainViewModel.DarkModeChangedEvent += MainViewModel_DarkModeChangedEvent;

            if (Item.Hypothese == null)
            {
                Item.Hypothese = new ObservableCollection<Hypothese>();
            }
            //Récupère les régimes
            var allowedRegimes = _dataService.GetRegimeList(EGroupeRegimes.All);
            // Except with the given comparer removes the entries equal to SA_MSA, RACHAT_TX and
            // AF, and also drops duplicates from the result.
            Regimes = new List<Regime>(allowedRegimes.Except(new List<Regime>() { _dataService.GetRegime("SA_MSA")
                , _dataService.GetRegime("RACHAT_TX")
                , _dataService.GetRegime("AF") }, new RegimeParAcronymeComparer()));

            //Récupère le client
            if (Item.IdClientNavigation != null)
            {
                Client = Item.IdClientNavigation;
            }
            else
            {
                Client = _dataService.GetClient(Item.IdClient);
            }

            //Initialise les bornes du selector D'age
            MinYearsValue = DateTime.Now.Year;
            // Birth year plus 80: born 1962 gives 2042 as the last selectable year. MinYearsValue,
            // set just above, is read by RemoveAnneesCarriereDevenuPassees, so it must be assigned
            // before that call.
            MaxYearsValue = Client.DateDeNaissance.Value.Year + _anneeMaximum;

            //si pas d'hypothese existante alors on en crée une
            if (Item.HypotheseEnCours == null)
            {
                Hypothese newHypothese = _dataService.GetNewHypothese(Client, Item);

                // Question 1132 answered "Oui" sets the early date from
                // CalculDateDepartPenibilite. Question 766 answered "Oui" is checked after and
                // overwrites it, so when both apply, CalculDateDepartInvalidité wins.
                if (Item.Reponses?.FirstOrDefault(r => r.CodeQuestion == 1132)?.Valeur == "Oui")
                {
                    newHypothese.DateDepartAnticipeMinimale = RetraiteHelper.CalculDateDepartPenibilite(Client.DateDeNaissance.Value);
                }

                if (Item.Reponses?.FirstOrDefault(r => r.CodeQuestion == 766)?.Valeur == "Oui")
                {
                    newHypothese.DateDepartAnticipeMinimale = RetraiteHelper.CalculDateDepartInvalidité(Client.DateDeNaissance.Value);
                }

                // Task.Run executes the helper on a thread-pool thread, while Result blocks the UI
                // thread until it completes.
                newHypothese.DateDepartRetraiteLegale = Task.Run(() => RetraiteHelper.CalculDateDepartLegale(Client, Item, _webDataService, _dataWebApiService)).Result;
               
                //Attribution au VM
                Item.HypotheseEnCours = newHypothese;

                //Ajout de l'hypothese à la liste
                Item.Hypothese.Add(newHypothese);
            }
            else
            {
                // An existing hypothesis may hold years that have since become past; they are
                // pruned before the dates are rebuilt.
                RemoveAnneesCarriereDevenuPassees();
            }

            // Passes false so the base display command is not run while loading; the departure
            // date is still reset from the rebuilt early date.
            RecalculsApresModifRdc(false);

            //Calcul des dates
            MaximumDate = new DateTime(Client.DateDeNaissance.Value.Year, Client.DateDeNaissance.Value.Month, 1).AddYears(_anneeMaximum).AddMonths(1);

            base.NavigateLoaded();

            // Awaiting here frees the UI thread; everything after this line runs once the
            // questions are loaded.
            await FillEcranQuestionsDatas(_dataService, CODE_ECRAN);

            //Récupere les réponses d'hypoese en question
            ObtenirReponsesHypotheseEnCours();
            // The notice shows when the hypothesis, or failing that the study's own career, has a
            // complementary-group year. Entries without a scheme are skipped by this test.
            MsgDateDepartPossiblePLVisibility = Item.HypotheseEnCours.AnneeCarrieres.Any(ac => ac.Regime != null && EGroupeRegimes.RegimeComplementaire.HasFlag(ac.Regime.IdGroupeRegimes));

            if (!MsgDateDepartPossiblePLVisibility)
            {
                MsgDateDepartPossiblePLVisibility = Item.AnneeCarrieres.Any(ac => ac.Regime != null && EGroupeRegimes.RegimeComplementaire.HasFlag(ac.Regime.IdGroupeRegimes));
            }

            IsBusy = false;
            TextIsBusy = string.Empty;
            ViewModelLocator.MainWindowVM.ResetWindowOpacity();
            // Raised again at the end so the button reflects the value read at the start once the
            // busy state is over.
            RaisePropertyChanged(VisibilityBoutonDelegationPropertyName);
        }

        private void MainViewModel_DarkModeChangedEvent(bool isDarkMode)
        {
            // Only the theme flag changes; its setter skips the notification when the value is the
            // same.
            IsDarkMode = isDarkMode;
        }

        /// <summary>
        /// Supprimer les années carrieres des hypothèse futur si la liste des hypotheses ont des années passées
        /// </summary>
        private void RemoveAnneesCarriereDevenuPassees()
        {
            //Vérifie que la liste des hypothèses contient des années carrieres passées
            AnneeCarriere anneeCarriereToChange = Item.HypotheseEnCours.AnneeCarrieres.FirstOrDefault(ac => ac.Annee < MinYearsValue);

            // Only the first past entry found in the current hypothesis is handled on each load.
            if (anneeCarriereToChange != null)
            {
                //Si anneecarriereToRemove.IdHypothese != null in DB mettre null
                anneeCarriereToChange.IdHypothese = null;
                // The entry is detached from its hypothesis and saved that way before the lists
                // are cleaned.
                _dataService.SauvegarderAnneeCarriere(anneeCarriereToChange);
                //Si anneecarriereToRemove.IdHypothese = null, mettre HypotheseEnCours.Id
                foreach (Hypothese hypothese in Item.Hypothese)
                {
                    if (hypothese.AnneeCarrieres.Any())
                    {
                        // Walks backwards so that removing by index does not skip the entry that
                        // follows.
                        for (int i = hypothese.AnneeCarrieres.Count - 1; i >= 0; i--)
                        {
                            // Linked entries for the same year, in any hypothesis, are deleted
                            // from storage and from the list.
                            if (hypothese.AnneeCarrieres[i].Annee == anneeCarriereToChange.Annee
                                && hypothese.AnneeCarrieres[i].IdHypothese != null)
                            {
                                _dataService.SupprimerAnneeCarrieres(hypothese.AnneeCarrieres[i]);
                                hypothese.AnneeCarrieres.Remove(hypothese.AnneeCarrieres[i]);
                            }
                            else if (hypothese.AnneeCarrieres[i].IdHypothese == null)
                            {
                                // Unlinked entries, which now include the one just detached, are
                                // dropped from the hypothesis list. Each time, the first linked
                                // entry is removed from the study's career, and the study career
                                // is saved with a new unit of work.
                                Item.AnneeCarrieres.Remove(Item.AnneeCarrieres.FirstOrDefault(ac => ac.IdHypothese != null));
                                _dataService.SauvegarderEtudeCarriere(Item, Item.IdClient, unitOfWork: new UnitOfWork());
                                hypothese.AnneeCarrieres.Remove(hypothese.AnneeCarrieres[i]);
                            }
                        }
                    }
                }
            }
        }

        private void ObtenirDateDepartRetraiteSelonCarriere(DateTime dateDepartEnCours)
        {
            // Applies when the hypothesis has a complementary-group year whose scheme Id is
            // neither 3 nor 37; the departure date then moves to the start of a civil quarter.
            // Entries without a scheme are skipped here.
            if (Item.HypotheseEnCours.AnneeCarrieres.Any(ac => ac.Regime != null && ac.Regime.IdGroupeRegimes == EGroupeRegimes.RegimeComplementaire
                                                                   && ac.Regime.Id != 3
                                                                   && ac.Regime.Id != 37))
            {
                //calcule le premiers trimestre civile suivant
                int moisPremierTrimCivil = RetraiteHelper.ObtenirMoisDuPremierTrimestreCivilSuivantDateEnCours(dateDepartEnCours);

                // When the helper gives month 1 for a date outside January, the quarter starts in
                // the following year: a November 2030 date then becomes 1 January 2031. Otherwise
                // the year is kept and the day becomes the 1st, so a May 2030 date with month 7
                // becomes 1 July 2030.
                if (moisPremierTrimCivil == 1 && moisPremierTrimCivil != dateDepartEnCours.Month)
                {
                    Item.HypotheseEnCours.DateDebutHypothese = new DateTime(dateDepartEnCours.AddYears(1).Year, moisPremierTrimCivil, 1);
                }
                else
                {
                    Item.HypotheseEnCours.DateDebutHypothese = new DateTime(dateDepartEnCours.Year, moisPremierTrimCivil, 1);
                }
            }
            else
            {
                // Without such a year, the date is kept unchanged, day included.
                Item.HypotheseEnCours.DateDebutHypothese = dateDepartEnCours;
            }

            //Check la date saisie est un trimestre civil sinon
            MsgDateDepartPossiblePLVisibility = Item.HypotheseEnCours.AnneeCarrieres.Any(ac => ac.Regime != null && EGroupeRegimes.RegimeComplementaire.HasFlag(ac.Regime.IdGroupeRegimes));

            // Falls back to the study's own career years when the hypothesis has none in the
            // complementary group.
            if (!MsgDateDepartPossiblePLVisibility)
            {
                MsgDateDepartPossiblePLVisibility = Item.AnneeCarrieres.Any(ac => ac.Regime != null && EGroupeRegimes.RegimeComplementaire.HasFlag(ac.Regime.IdGroupeRegimes));
            }
        }


        /// <summary>
        /// Calcul des dates pour la frise
        /// </summary>
        public void CalculerDatesFrise(string message)
        {
            // There is nothing to rebuild before a hypothesis exists.
            if (Item.HypotheseEnCours == null)
            {
                return;
            }

            // Captured before the dates change, so the selector handler later resets the year that
            // was in effect before this rebuild.
            LastDateDebutHypothese = Item.HypotheseEnCours.DateDebutHypothese.Year;
            try
            {
                //MaximumDate : 80 ans max | Valeur x
                MaximumDate = new DateTime(Client.DateDeNaissance.Value.Year, Client.DateDeNaissance.Value.Month, 1).AddYears(_anneeMaximum).AddMonths(1);

                //DateDepartAnticipeMinimale : valeur a
                Item.HypotheseEnCours.DateDepartAnticipeMinimale = Task.Run(() => RetraiteHelper.ObtenirDateDepartAnticipe(Client, Item, _webDataService, _dataWebApiService)).Result;

                //MinimumDate : Age au début de la possibilité de départ anticipé
                MinimumDate = Client.DateDeNaissance.Value.AddMonths(696);

                //DateDebutHypothese : Initialement à valeur a
                Item.HypotheseEnCours.DateDebutHypothese = Item.HypotheseEnCours.DateDepartAnticipeMinimale;

                //Si fin date d’acquisition anticipé < aujourd’hui (jour + mois) alors date départ = mois en cours + 1 mois (sinon le mois en cours) | valeur minimum : aujourd'hui mois suivent
                if (Item.HypotheseEnCours.DateDebutHypothese < DateTime.Now && DateTime.Now.Day != 1)
                {
                    // When the early date is in the past and today is not the 1st, the start
                    // becomes the first of next month: on 15/03, the date becomes 01/04 of this
                    // year.
                    Item.HypotheseEnCours.DateDebutHypothese = new DateTime(DateTime.Now.Year, DateTime.Now.Month, 1).AddMonths(1);
                }
                else if (Item.HypotheseEnCours.DateDebutHypothese < DateTime.Now && DateTime.Now.Day == 1)
                {
                    // On the 1st of a month, when the early date lies in the past, the start
                    // becomes the current date and time.
                    Item.HypotheseEnCours.DateDebutHypothese = DateTime.Now;
                }

                //Calcul les trimestres au début de l'hypotheses
                ObtenirDateDepartRetraiteSelonCarriere(Item.HypotheseEnCours.DateDebutHypothese);

                //DateDepartRetraiteLegale : Date d’obtention de la retraite à taux plein | valeur y

                Item.HypotheseEnCours.DateDepartRetraiteLegale = Task.Run(() => RetraiteHelper.CalculDateDepartLegale(Client, Item, _webDataService, _dataWebApiService)).Result;

                // The answer to question 1132 decides the label and whether the long-career dialog
                // appears.
                var sol = Item.Reponses.FirstOrDefault(p => p.CodeQuestion == 1132);
                // Compared before DateDepartRetraiteLegale is overwritten below, so this
                // comparison must stay ahead of that assignment.
                if (Item.HypotheseEnCours.DateDebutHypothese < Item.HypotheseEnCours.DateDepartRetraiteLegale)
                {
                    if (sol == null || sol.Valeur != "Oui")
                    {
                        DateDepartPossible = "Départ anticipé";
                        // Shown on every rebuild that lands before the legal date, which includes
                        // the screen load and each career edit.
                        if (_dialogService.ShowMessageBox(this, "Nous avons détecté une possibilité de départ pour carrière longue." + Environment.NewLine + Environment.NewLine
                                                                + "Toutes les informations permettant de conforter la date de départ ne sont cependant pas déductibles du relevé de carrière sur lequel nous nous sommes basés. Par exemple, une année peut mentionner un bloc maladie, maternité, accident du travail alors que toutes ces périodes ne sont pas comptabilisées de la même manière pour le départ anticipé." + Environment.NewLine + Environment.NewLine
                                                                + "Nous vous conseillons de vérifier que les trimestres retenus par nos soins doivent être pris en compte en ouvrant le document récapitulatif." + Environment.NewLine + Environment.NewLine
                                                                + "Souhaitez-vous le consulter ?", "Informations concernant le calcul du départ anticipé", MessageBoxButton.YesNo, MessageBoxImage.Asterisk, MessageBoxResult.None) == MessageBoxResult.Yes)
                        {
                            // Yes opens the PDF under Documents in the application's base
                            // directory with its associated program.
                            Process.Start(AppDomain.CurrentDomain.BaseDirectory + "\\Documents\\DepartAnticipeCarriereLongue.pdf");
                        }
                    }
                    else
                    {
                        DateDepartPossible = "Âge de départ possible";
                    }
                }
                else
                {
                    DateDepartPossible = "Âge de départ possible";
                }

                // From here on, DateDepartRetraiteLegale holds the chosen start date instead of
                // the value computed above; RemoveOneYearCommand uses it as one of its lower
                // bounds.
                Item.HypotheseEnCours.DateDepartRetraiteLegale = Item.HypotheseEnCours.DateDebutHypothese;

                //TauxPlein : Date d’obtention du taux plein | valeur z
                Item.HypotheseEnCours.TauxPlein = Task.Run(() => RetraiteHelper.CalculDateDepartTauxPlein(Item, Client, _webDataService, _dataWebApiService)).Result;

                //Si z < DateDepartAnticipeMinimale alors z = date d’acquisition départ anticipé
                if (Item.HypotheseEnCours.TauxPlein < Item.HypotheseEnCours.DateDepartAnticipeMinimale)
                {
                    // A full-rate date before the early date is raised to the first of the early
                    // date's month: an early date of 15/09/2027 and a full-rate date of 01/01/2027
                    // give 01/09/2027.
                    Item.HypotheseEnCours.TauxPlein = new DateTime(Item.HypotheseEnCours.DateDepartAnticipeMinimale.Year, Item.HypotheseEnCours.DateDepartAnticipeMinimale.Month, 1);
                }
            }
            catch (Exception e)
            {
                // Errors are only logged. Fields set before the failure keep their new values, and
                // the later ones keep their old values.
                LogHelper.MessageError(e);
            }
        }

        #region RemplissageDesReponses

        //Rempli les Reponses Hypothese majeurs
        private void ObtenirReponsesHypotheseEnCours()
        {
            //Hypothese.DebutHypothese
            AjouterOuMettreAJourReponse(Item.HypotheseEnCours.Reponses, new Reponse(QuestionConstants.Hypothese_DebutHypothese, Item.HypotheseEnCours.DateDebutHypothese.ToString("yyyy-MM-dd")));
            //Hypothese.TauxPlein
            AjouterOuMettreAJourReponse(Item.HypotheseEnCours.Reponses, new Reponse(QuestionConstants.Hypothese_TauxPlein, Item.HypotheseEnCours.TauxPlein.ToString("yyyy-MM-dd")));
            //Hypothese.FinHypothese
            AjouterOuMettreAJourReponse(Item.HypotheseEnCours.Reponses, new Reponse(QuestionConstants.Hypothese_FinHypothese, Item.HypotheseEnCours.DateFinHypothese.ToString("yyyy-MM-dd")));
            //Hypothese.PremierRegime
            AjouterOuMettreAJourReponse(Item.HypotheseEnCours.Reponses, new Reponse(QuestionConstants.Hypothese_CarriereCivil, Item.HypotheseEnCours.AnneeCarrieres.OrderBy(ac => ac.Annee).FirstOrDefault()?.Regime?.Acronyme == RegimeAcronymeConstants.RegimeRetraiteGeneral? "2": "1"));
            // The first scheme in year order is read here and again through its entry. Like the
            // civil-career answer above, which is "2" only for the general scheme and "1"
            // otherwise, including with no years, these answers take a null Id and an empty name
            // when the list is empty.
            Regime premierRegime = Item.HypotheseEnCours.AnneeCarrieres.OrderBy(ac => ac.Annee).FirstOrDefault()?.Regime;
            AnneeCarriere carriereRegimeOrdonnee = Item.HypotheseEnCours.AnneeCarrieres.OrderBy(ac => ac.Annee).FirstOrDefault();

            //L'ulisateur est il concerné par la caisse de retraire RG etc
            AjouterOuMettreAJourReponse(Item.HypotheseEnCours.Reponses, new Reponse(QuestionConstants.Hypothese_CarriereCouranteConcerneCaisse, premierRegime?.Id.ToString()));
            // The name answer is "27" only when the first year's scheme matches
            // RegimeIndustrieCulturelleSF, and empty otherwise.
            AjouterOuMettreAJourReponse(Item.HypotheseEnCours.Reponses, new Reponse(QuestionConstants.Hypothese_NomRegimeCarriereCourante, carriereRegimeOrdonnee?.Regime?.Acronyme == RegimeAcronymeConstants.RegimeIndustrieCulturelleSF ? 27.ToString() : string.Empty));
        }

        private void AjouterOuMettreAJourReponse(ObservableCollection<ReponseHypothese> listeReponses, Reponse reponse)
        {
            // The lookup is in the list passed in, while the new answer always goes into the
            // current hypothesis's answers. Every caller passes that same list, so each code ends
            // with exactly one answer.
            ReponseHypothese reponseHypo = listeReponses.FirstOrDefault(r => r.CodeQuestion == reponse.CodeQuestion);

            if (reponseHypo != null)
            {
                // Removing first keeps a single answer per question code. The date answers are
                // written as yyyy-MM-dd, for example 2030-06-01.
                listeReponses.Remove(reponseHypo);
            }

            Item.HypotheseEnCours.Reponses.Add(new ReponseHypothese(reponse));
        }

        #endregion


        /// <summary>
        /// Runs when leaving the screen. It rejects past departure dates, warns about short careers
        /// and requires a name. It then runs the base checks and, when the screen is editable,
        /// rebuilds the answers sent to the pension calculation.
        /// </summary>
        public override async Task<bool> IsValid()
        {
            TextIsBusy = "Validation en cours";

            // Latest year entered, or null when the list is empty.
            var lastCarriere = Item.HypotheseEnCours.AnneeCarrieres.OrderBy(ac => ac.Annee).LastOrDefault();

            // Compares dates only, so today is accepted; an earlier date is reset to now and the
            // step is refused.
            if (Item.HypotheseEnCours.DateDebutHypothese.Date < DateTime.Now.Date)
            {
                _dialogService.ShowMessageBox(this, "Le calcul est impossible car la date de départ choisie est antérieure à la date du jour.", string.Empty, MessageBoxButton.OK, MessageBoxImage.None, MessageBoxResult.None);
                Item.HypotheseEnCours.DateDebutHypothese = DateTime.Now;
                return false;
            }

            // The later of departure plus five years and the full-rate date, as a year. A start of
            // 01/06/2030 and a full-rate date of 01/03/2033 give 2035; a full-rate date of
            // 01/01/2036 gives 2036.
            var anneeMini = Item.HypotheseEnCours.DateDebutHypothese.AddYears(5) >= Item.HypotheseEnCours.TauxPlein ? Item.HypotheseEnCours.DateDebutHypothese.AddYears(5).Year : Item.HypotheseEnCours.TauxPlein.Year;

            if (lastCarriere == null || lastCarriere.Annee < anneeMini)
            {
                // Yes sends the user back to complete the career; No continues with the entries as
                // they are. In the message, {0} is the line break and {1} the year.
                if (_dialogService.ShowMessageBox(this, string.Format("Afin que les projections des droits à retraite soient les plus précises possibles, veillez à renseigner la carrière de votre client jusqu’en {1} (date d’acquisition du taux plein ou date de départ choisie + 5 ans). {0}Cliquez sur oui pour corriger votre saisie ou sur non pour laisser votre saisie en l’état.", Environment.NewLine, anneeMini), "Contrôle de cohérence de saisie.", MessageBoxButton.YesNo, MessageBoxImage.None, MessageBoxResult.None) == MessageBoxResult.Yes)
                {
                    return false;
                }
            }

            // A missing name blocks validation through IsValidOk, with no message shown here.
            if (string.IsNullOrEmpty(Item.HypotheseEnCours.Nom))
            {
                IsValidOk = false;
                return false;
            }

            IsValidOk = true;

            // The base checks run only after all the screen-specific checks have passed.
            var r = await base.IsValid();

            if (r && (Item != null))
            {
                // Called with the screen code before the career answers are rebuilt.
                GetEcranReponsesDatas(_dataService, CODE_ECRAN);

                if (!IsReadOnly)
                {
                    CalculRetraiteJsonFormatter calculRetraiteJsonFormatter = new CalculRetraiteJsonFormatter();

                    //Rattachement des items de type autres situation à un regime
                    TableauCarriereHelper.RattacherAnneeCarrieresAutresSituationsAUnRegime(Item.HypotheseEnCours.AnneeCarrieres, (ac) => true);

                    //Formate la réponse des annee carriere future
                    Item.HypotheseEnCours.Reponses =
                    new ObservableCollection<ReponseHypothese>(calculRetraiteJsonFormatter.GetReponsesReleveDeCarriereFutur(Item.HypotheseEnCours, false, Item.AnneeCarrieres.ToList(), _dataWebApiService.ValeurValidationTrimestreCotiseFutur)
                    .Union(Item.HypotheseEnCours.Reponses, new SameQuestionReponseHypotheseComparer()));

                    //mettre à jour l'item de la carriere future 
                    Item.HypotheseEnCours.Reponses.ToList().ForEach(obj =>
                    {
                        // Union yields the formatter's answers first, then the existing answers
                        // that the comparer treats as new, dropping duplicates within either list.
                        // Each resulting answer is then linked to the hypothesis's client and id.
                        obj.IdClient = Item.HypotheseEnCours.IdClient;
                        obj.IdClientNavigation = Item.HypotheseEnCours.IdClientNavigation;
                        obj.IdHypothese = Item.HypotheseEnCours.Id;
                    });

                    if (Item.HypotheseEnCours.AnneeCarrieres != null)
                    {
                        // Telemetry on the entered years, sent only when the screen is editable.
                        App.InsightHelper.TrackAnneesCarrieres(Item.HypotheseEnCours.AnneeCarrieres.ToList(), false);
                    }

                    if (IsStartDateChanged)
                    {
                        // Sent only when the view has set the start-date flag.
                        App.InsightHelper.TrackEvent(new EventTelemetry("DateDepartRetraiteChanged"));
                    }
                }
            }
            else
            {
                // Also reached when the study is null, not only when the base checks fail.
                MessageBox.Show("Erreur lors de la validation de l'hypothèse.");
            }

            return r;
        }

        private void ExecuteChangeAgeDepartCommand(string valeurAge)
        {
            // Parses a typed age such as "62 ans" or "62".
            bool erreur = false;
            string p = @"(\d)";
            string decim = @"(\d)";
            string space = @"( )";
            string ans = @"(ans)";
            // Two consecutive digits, a space and "ans"; the shorter pattern needs only the two
            // digits.
            Regex regexAgeComplet = new Regex(p + decim + space+ ans);
            Match matchAgeComplet = regexAgeComplet.Match(valeurAge);
            Regex regexAge = new Regex(p + decim);
            Match matchAge = regexAge.Match(valeurAge);
            // Any text matching the full pattern also matches the two-digit one, so the check
            // amounts to two digits somewhere in the text; "6 ans" fails.
            if ((!matchAgeComplet.Success) && (!matchAge.Success))
            {
                erreur = true;
            }

            if (!erreur)
            {
                // The first two consecutive digits become the age, so "105" reads as 10.
                int changeAge = Convert.ToInt32(matchAge.Value);
                // Born 15/05/1962 with "63" gives 15/05/2025.
                DateTime nouvelleTime = Client.DateDeNaissance.Value.AddYears(changeAge);
                // Checked by year against the early-departure year and the end year, so any month
                // within those years is accepted.
                if (nouvelleTime.Year >= Item.HypotheseEnCours.DateDepartAnticipeMinimale.Year && nouvelleTime.Year <= Item.HypotheseEnCours.DateFinHypothese.Year)
                {
                    if (nouvelleTime.Day != 1)
                    {
                        // A date not on the 1st moves to the first of the next month: 15/05/2025
                        // becomes 01/06/2025.
                        nouvelleTime = new DateTime(nouvelleTime.Year, nouvelleTime.Month, 1).AddMonths(1);
                    }

                    Item.HypotheseEnCours.DateDebutHypothese = nouvelleTime;

                    // Called directly, so the quarters for the old and new departure years are
                    // recomputed just as when the selector moves.
                    ExecuteAmplitudeAgeSelectorMoved();
                }
                else
                {
                    erreur = true;
                }
            }
            // Cleared on success; set on a parse failure or an out-of-range year.
            BokSaisieDateDepartError = erreur;
        }
    }
}
