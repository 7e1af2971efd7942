/*
 * Drives a pop-up in which one career year is picked, its income is edited, and supplementary
 * pension points are recomputed for that year and copied back into a career table. Init must run
 * first. It stores the window, client and study, keeps only the years that can be calculated, and
 * fires the type-button command, which narrows the choosable years to one scheme family. Choosing
 * a year resets the previous result and prefills the income. The calculate command fills a clone
 * of the year with the helper results, and the report command copies those points into the
 * matching row of another view model and closes the window. Each command records its duration as
 * telemetry.
 */
using System;
using System.Collections.ObjectModel;
using System.Diagnostics;
using System.Linq;
using System.Threading.Tasks;
using System.Windows.Input;
using TortaTix.Wpf.Helpers;
using TortaTix.Wpf.Services;
using TortaTix.Wpf.Services.Interfaces;
using Welvovo.Model;
using Welvovo.Model.Entity;
using GalaSoft.MvvmLight.CommandWpf;
using Microsoft.ApplicationInsights.DataContracts;
using TortaTix.Wpf.Views.Windows;
using Welvovo.Model.CalculPointsArccoAgirc;

namespace TortaTix.Wpf.ViewModels
{
    public class PopUpVerificationPointsAgircArccoViewModel : NavigationViewModel
    {
        /// <summary>
        /// Service handed unchanged to both RetraiteHelper calculations.
        /// </summary>
        private readonly IWebDataService FakeWebDataService;
        private readonly IDataWebApiService _dataWebApiService;
        /// <summary>
        /// Set only by Init; ExecuteCloseCommand calls Close on it, so Init must have run before
        /// any command that closes the window.
        /// </summary>
        private VerificationPointsAgircArrco VerificationPointsAgircArrcoWindow;
        #region Properties
        /// <summary>
        /// Client and study are assigned at the end of Init and are read only by the calculation
        /// helpers.
        /// </summary>
        private Client ClientEnCours;
        private Etude EtudeEnCours;
        /// <summary>l'année de la carrière calculée</summary>
        public const string AnneeCarriereCalculeePropertyName = "AnneeCarriereCalculee";
        /// <summary>
        /// Holds the last calculated year: the object returned by Clone, filled with points.
        /// ReporterPoints copies from it, so it must be set by a calculation before that command
        /// runs.
        /// </summary>
        private AnneeCarriere _anneeCarriereCalculee = null;
        /// <summary>
        /// Scheme family of the year: RG for AGIRC/ARRCO regimes, SSI for RCI/RSI, PL for the SSPL
        /// regime group, as the year setter maps them.
        /// </summary>
        public enum KindOfAnnee
        {
            RG,
            SSI,
            PL
        }
        /// <summary>
        /// Career years kept by Init, newest first; ButtonTypePointsCommand filters this list again
        /// per points type.
        /// </summary>
        ObservableCollection<AnneeCarriere> CarriereSelectionnee { get; set; }
        public AnneeCarriere AnneeCarriereCalculee
        {

            get
            {
                return _anneeCarriereCalculee;
            }

            private set
            {
                if (_anneeCarriereCalculee == value)
                {
                    return;
                }
                _anneeCarriereCalculee = value;
                RaisePropertyChanged(AnneeCarriereCalculeePropertyName);
            }
        }
        public const string AnneeCarriereEnCoursPropertyName = "AnneeCarriereEnCours";
        private AnneeCarriere _anneeCarriereEnCours = null;
        /// <summary>
        /// Selecting a year clears every result flag and re-derives the family, the
        /// executive-checkbox visibility and the income.
        /// </summary>
        public AnneeCarriere AnneeCarriereEnCours
        {

            get
            {
                return _anneeCarriereEnCours;
            }

            set
            {
                if (_anneeCarriereEnCours == value)
                {
                    return;
                }
                _anneeCarriereEnCours = value;
            
                // Reset first so flags from an earlier calculation never stay attached to a newly
                // chosen year.
                EstAvant2019 = null;
                IsReporterPointsEnabled = false;
                CadreVisibility = false;
                if (_anneeCarriereEnCours != null)
                {
                    if (_anneeCarriereEnCours.Regime.Id == (int)EIdRegime.AGIRC || _anneeCarriereEnCours.Regime.Id == (int)EIdRegime.ARRCO)
                    {
                        KindRegimeAnnee = KindOfAnnee.RG;
                        // Visibility is true only for AGIRC/ARRCO years before 2019 whose regime
                        // acronym is RG or SA_MSA. For example, 2015 with RG shows it, while 2015
                        // with another acronym or 2019 with RG hides it.
                        if (_anneeCarriereEnCours.Annee < 2019)
                        {
                            if (_anneeCarriereEnCours.Regime.Acronyme == "RG" || _anneeCarriereEnCours.Regime.Acronyme == "SA_MSA")
                                CadreVisibility = true;
                            else
                                CadreVisibility = false;
                        }
                        else
                            CadreVisibility = false;
                    }
                    else if (_anneeCarriereEnCours.Regime.Id == (int)EIdRegime.RCI || _anneeCarriereEnCours.Regime.Id == (int)EIdRegime.RSI)
                        KindRegimeAnnee = KindOfAnnee.SSI;
                    else if (_anneeCarriereEnCours.Regime.IdGroupeRegimes == EGroupeRegimes.SSPL)
                        KindRegimeAnnee = KindOfAnnee.PL;
                }

                // Prefills the editable income from the year. When the selection is cleared to
                // null, RevenuEnCours keeps its earlier value.
                if (AnneeCarriereEnCours != null)
                    RevenuEnCours = AnneeCarriereEnCours.RevenusAnnuel.Value;
                RaisePropertyChanged(AnneeCarriereEnCoursPropertyName);
            }
        }

        public const string KindRegimeAnneePropertyName = "KindRegimeAnnee";
        /// <summary>
        /// Defaults to RG until Init or a year selection sets it.
        /// </summary>
        private KindOfAnnee _KindRegimeAnnee = KindOfAnnee.RG;
        public KindOfAnnee KindRegimeAnnee
        {
            get
            {
                return _KindRegimeAnnee;
            }

            set
            {
                if (_KindRegimeAnnee == value)
                {
                    return;
                }

                _KindRegimeAnnee = value;
                RaisePropertyChanged(KindRegimeAnneePropertyName);
            }
        }
        public const string CadreVisibilityPropertyName = "CadreVisibility";
        private bool _cadreVisibility = false;
        public bool CadreVisibility
        {
            get
            {
                return _cadreVisibility;
            }

            private set
            {
                if (_cadreVisibility == value)
                {
                    return;
                }
                _cadreVisibility = value;
                RaisePropertyChanged(CadreVisibilityPropertyName);
            }
        }
        public const string RevenuEnCoursPropertyName = "RevenuEnCours";
        private double _RevenuEnCours = 0;
        /// <summary>
        /// Income passed to the calculation; it may differ from the year's recorded income.
        /// ReporterPoints writes it back into the row for RG and SSI.
        /// </summary>
        public double RevenuEnCours
        {
            get
            {
                return _RevenuEnCours;
            }

            set
            {
                if (_RevenuEnCours == value)
                {
                    return;
                }

                _RevenuEnCours = value;
                RaisePropertyChanged(RevenuEnCoursPropertyName);
            }
        }
        public const string EstAvant2019PropertyName = "EstAvant2019";
        /// <summary>
        /// Null means nothing has been calculated for the current year. Only the Agirc-Arrco branch
        /// sets it, to true for years before 2019 and false otherwise.
        /// </summary>
        private bool? _EstAvant2019 = null;
        public bool? EstAvant2019
        {
            get
            {
                return _EstAvant2019;
            }

            set
            {
                if (_EstAvant2019 == value)
                {
                    return;
                }

                _EstAvant2019 = value;               
                RaisePropertyChanged(EstAvant2019PropertyName);
            }
        }
        /// <summary>liste des années de carrières</summary>
        public const string ListAnneesCarrieresPropertyName = "ListAnneesCarrieres";
        private ObservableCollection<AnneeCarriere> _listAnneesCarrieres = new ObservableCollection<AnneeCarriere>();
        public ObservableCollection<AnneeCarriere> ListAnneesCarrieres
        {

            get
            {
                return _listAnneesCarrieres;
            }

            private set
            {
                if (_listAnneesCarrieres == value)
                {
                    return;
                }
                _listAnneesCarrieres = value;
                RaisePropertyChanged(ListAnneesCarrieresPropertyName);
            }
        }
        /// <summary>prop. interne indiquant que des points ont été calculés</summary>
        public const string EstCalculePropertyName = "EstCalcule";
        private bool _estCalcule;
        /// <summary>
        /// True only after a calculation branch completes. It is cleared at the start of each
        /// calculation, by a type change and by Init.
        /// </summary>
        public bool EstCalcule
        {
            get
            {
                return _estCalcule;
            }

            set
            {
                if (_estCalcule == value)
                {
                    return;
                }
                _estCalcule = value;
                RaisePropertyChanged(EstCalculePropertyName);
            }
        }

        #endregion
        RelayCommand _CloseCommand;
        public RelayCommand CloseCommand
        {
            get
            {
                // Created lazily on first access. The false argument is MVVM Light's
                // keepTargetAlive flag.
                return _CloseCommand
                    ?? (_CloseCommand = new RelayCommand(ExecuteCloseCommand, false));
            }
        }
        public const string IsReporterPointsEnabledPropertyName = "IsReporterPointsEnabled";
        private bool _IsReporterPointsEnabled = false;
        /// <summary>
        /// Set to true only at the end of the calculation's try block; any early return or
        /// exception leaves it unset. Clearing or changing the selected year sets it back to false.
        /// </summary>
        public bool IsReporterPointsEnabled
        {
            get
            {
                return _IsReporterPointsEnabled;
            }

            private set
            {
                if (_IsReporterPointsEnabled == value)
                {
                    return;
                }

                _IsReporterPointsEnabled = value;
                RaisePropertyChanged(IsReporterPointsEnabledPropertyName);
            }
        }

        public const string MessageErreurPropertyName = "MessageErreur";
        private string _MessageErreur = string.Empty;
        public string MessageErreur
        {
            get
            {
                return _MessageErreur;
            }

            set
            {
                if (_MessageErreur == value)
                {
                    return;
                }
                _MessageErreur = value;
                RaisePropertyChanged(MessageErreurPropertyName);
            }
        }
        public void ExecuteCloseCommand()
        {
            var stopWatch = Stopwatch.StartNew();
            // The duration recorded is the time taken by Close itself, in seconds.
            VerificationPointsAgircArrcoWindow.Close();
            stopWatch.Stop();
            App.InsightHelper.TrackEvent(new EventTelemetry($"PopUpVerificationPointsAgircArccoViewModel/CloseCommand"), stopWatch.Elapsed.TotalSeconds);
        }
        RelayCommand _ReporterPointsCommand;
        public RelayCommand ReporterPointsCommand
        {
            get
            {
                return _ReporterPointsCommand
                    ?? (_ReporterPointsCommand = new RelayCommand(ExecuteReporterPointsCommand, false));
            }
        }

        /// <summary>
        /// Copies the calculated points into the career row with the same IdRegime and Annee, asks
        /// that table to validate, then closes the pop-up.
        /// </summary>
        void ExecuteReporterPointsCommand()
        {
            var stopWatch = Stopwatch.StartNew();
            // RG and SSI years both live in the aligned-regimes career table; PL years live in the
            // liberal-regimes table.
            if (KindRegimeAnnee == KindOfAnnee.RG || KindRegimeAnnee == KindOfAnnee.SSI)
            {
                // First throws InvalidOperationException when no row has the same IdRegime and
                // Annee, so the calculated year must come from that table's career.
                var anneeCarriereEnCours = ViewModelLocator.TableauCarriereRegimesAlignesVM.Carriere.First(ac => ac.IdRegime == AnneeCarriereCalculee.IdRegime && ac.Annee == AnneeCarriereCalculee.Annee);
                // The row receives the edited income from the pop-up, not the income carried on
                // the clone.
                anneeCarriereEnCours.RevenusAnnuel = RevenuEnCours;
                anneeCarriereEnCours.EstCadre = AnneeCarriereCalculee.EstCadre;
                anneeCarriereEnCours.PointsAgircArrco = AnneeCarriereCalculee.PointsAgircArrco;
                anneeCarriereEnCours.PointsAgircTB = AnneeCarriereCalculee.PointsAgircTB;
                anneeCarriereEnCours.PointsAgircTC = AnneeCarriereCalculee.PointsAgircTC;
                // For years from 2019 on, the row keeps its existing PointsArrco and only the
                // combined fields are overwritten.
                if(AnneeCarriereCalculee.Annee < 2019)
                    anneeCarriereEnCours.PointsArrco = AnneeCarriereCalculee.PointsArrco;
                anneeCarriereEnCours.TotalPointsAgirc = AnneeCarriereCalculee.TotalPointsAgirc;
                anneeCarriereEnCours.PointsAutres = AnneeCarriereCalculee.PointsAutres;

                // The pop-up's selected year is passed to the table's validation, not the row
                // found above; the boolean flags are passed exactly as given.
                ViewModelLocator.TableauCarriereRegimesAlignesVM.ValidateCommand.Execute(new object[] { AnneeCarriereEnCours, true, false, false});
            }
            else if(KindRegimeAnnee == KindOfAnnee.PL)
            {
                // The PL calculation stores its rounded result in PointsArrco, so that is the only
                // field copied.
                var anneeCarriereEnCours = ViewModelLocator.PointsRegimesLiberauxVM.Carriere.First(ac => ac.IdRegime == AnneeCarriereCalculee.IdRegime && ac.Annee == AnneeCarriereCalculee.Annee);
                anneeCarriereEnCours.PointsArrco = AnneeCarriereCalculee.PointsArrco;
                ViewModelLocator.PointsRegimesLiberauxVM.ValidateCommand.Execute(new object[] { AnneeCarriereEnCours, true, false, false});
            }

            stopWatch.Stop();
            App.InsightHelper.TrackEvent(new EventTelemetry($"PopUpVerificationPointsAgircArccoViewModel/ReporterPointsCommand"), stopWatch.Elapsed.TotalSeconds);
            // Telemetry is stopped before closing, so the report time does not include the window
            // close.
            CloseCommand.Execute(null);
        }

        public const string ListTypesPointsPropertyName = "ListTypesPoints";
        ObservableCollection<string> _ListTypesPoints = new ObservableCollection<string>();
        public ObservableCollection<string> ListTypesPoints
        {

            get
            {
                return _ListTypesPoints;
            }

            private set
            {
                if (_ListTypesPoints == value)
                {
                    return;
                }
                _ListTypesPoints = value;
                RaisePropertyChanged(ListTypesPointsPropertyName);
            }
        }
        public const string InfoTypePointsPropertyName = "InfoTypePoints";
        private string _InfoTypePoints = null;
        public string InfoTypePoints
        {
            get
            {
                return _InfoTypePoints;
            }

            private set
            {
                if (_InfoTypePoints == value)
                {
                    return;
                }

                _InfoTypePoints = value;
                RaisePropertyChanged(InfoTypePointsPropertyName);
            }
        }
        /// <summary>
        /// Switches the points type. It sets the family and an info text, then rebuilds the year
        /// list from CarriereSelectionnee for that family's regimes and starting year, newest
        /// first. For example, "RCI" with RSI years 2010 to 2020 lists 2020 down to 2013. An
        /// unknown label leaves the list unchanged but still resets the state below.
        /// </summary>
        RelayCommand<string> _ButtonTypePointsCommand;
        public RelayCommand<string> ButtonTypePointsCommand
        {
            get
            {
                return _ButtonTypePointsCommand
                    ?? (_ButtonTypePointsCommand = new RelayCommand<string>(
                    (selectedLabel) =>
                    {
                        SelectedTypePoints = selectedLabel;
                        switch (selectedLabel)
                        {
                            case "RCI":
                                KindRegimeAnnee = KindOfAnnee.SSI;
                                InfoTypePoints = "Les points RCI ne sont calculables qu'à partir de 2013.";
                                ListAnneesCarrieres = new ObservableCollection<AnneeCarriere>(CarriereSelectionnee.Where(ac => ac.Annee >= 2013 &&
                                (ac.Regime.Id == (int)EIdRegime.RCI || ac.Regime.Id == (int)EIdRegime.RSI)).OrderByDescending(ac => ac.Annee).ToList());
                                break;
                            case "PL":
                                KindRegimeAnnee = KindOfAnnee.PL;
                                InfoTypePoints = "Les points PL ne sont calculables qu'à partir de 2004.";
                                ListAnneesCarrieres = new ObservableCollection<AnneeCarriere>(CarriereSelectionnee.Where(ac => ac.Annee >= 2004 &&
                                ac.Regime.IdGroupeRegimes== EGroupeRegimes.SSPL).OrderByDescending(ac => ac.Annee).ToList());
                                break;
                            case "Agirc-Arrco":
                                KindRegimeAnnee = KindOfAnnee.RG;
                                InfoTypePoints = "Les points Agirc-Arrco ne sont calculables qu'à partir de l'an 2000.";
                                ListAnneesCarrieres = new ObservableCollection<AnneeCarriere>(CarriereSelectionnee.Where(ac => ac.Annee >= 2000 &&
                                (ac.Regime.Id == (int)EIdRegime.AGIRC || ac.Regime.Id == (int)EIdRegime.ARRCO)).OrderByDescending(ac => ac.Annee).ToList());
                                break;
                        }
                        // Clearing the selection runs the year setter with null, which resets the
                        // result flags but leaves the KindRegimeAnnee set above untouched.
                        EstCalcule = false;
                        RevenuEnCours = 0;
                        AnneeCarriereEnCours = null;
                    }, false));
            }
        }
        public const string SelectedTypePointsPropertyName = "SelectedTypePoints";
        private string _SelectedTypePoints;
        public string SelectedTypePoints
        {
            get
            {
                return _SelectedTypePoints;
            }

            set
            {
                if (_SelectedTypePoints == value)
                {
                    return;
                }
                _SelectedTypePoints = value;
                RaisePropertyChanged(SelectedTypePointsPropertyName);
            }
        }
        RelayCommand _CalculerPointsAgircArrco;
        public RelayCommand CalculerPointsAgircArrco
        {
            get
            {
                return _CalculerPointsAgircArrco
                    ?? (_CalculerPointsAgircArrco = new RelayCommand(ExecuteCalculerPointsAgircArrco, false));
            }
        }
        /// <summary>
        /// Calculates points for the selected year and income, choosing a branch by regime. Every
        /// branch rejects years before its starting year with a message instead of computing.
        /// </summary>
        void ExecuteCalculerPointsAgircArrco()
        {
            var stopWatch = Stopwatch.StartNew();
            string eventName = string.Empty;
            try
            {
                // The wait cursor is always restored in finally, including after an early return.
                Mouse.OverrideCursor = Cursors.Wait;
                MessageErreur = string.Empty;
                EstCalcule = false;
                // Requires a selected year; with none, the NullReferenceException is logged by the
                // catch below. Results go to the clone, and the table rows change only through
                // ReporterPoints.
                AnneeCarriereCalculee = (AnneeCarriere)AnneeCarriereEnCours.Clone();
                if (AnneeCarriereEnCours.Regime.Id == (int)EIdRegime.AGIRC || AnneeCarriereEnCours.Regime.Id == (int)EIdRegime.ARRCO)
                {
                    eventName = "AGIRC-ARRCO";
                    if (AnneeCarriereEnCours.Annee < 2000)
                    {
                        MessageErreur = "Impossible de calculer avant 2000.";
                        return;
                    }
                    // The helper runs on the thread pool, but Result blocks the UI thread until it
                    // finishes. A failure surfaces as an AggregateException, which the catch below
                    // handles.
                    Task<ResultatCalculPointsAgircArcco> task = Task.Run<ResultatCalculPointsAgircArcco>(() => RetraiteHelper.CalculerPointsArccoAgirc(
                        ClientEnCours,
                        EtudeEnCours,
                        RevenuEnCours,
                        AnneeCarriereCalculee.Annee,
                        AnneeCarriereCalculee.EstCadre,
                        FakeWebDataService,
                        _dataWebApiService));

                    ResultatCalculPointsAgircArcco resultat = task.Result;
                    // With TA 100, T2 20, TB 50 and TC 10: PointsArrco is 120, TotalPointsAgirc is
                    // 60, and PointsAgircArrco is 180. TC is stored and counted in both totals.
                    AnneeCarriereCalculee.PointsArrco = resultat.PointsArccoTA + resultat.PointsArccoT2;
                    AnneeCarriereCalculee.PointsAgircTB = resultat.PointsAgircTB;
                    AnneeCarriereCalculee.PointsAgircTC = resultat.PointsAgircTC;
                    AnneeCarriereCalculee.TotalPointsAgirc = AnneeCarriereCalculee.PointsAgircTB + AnneeCarriereCalculee.PointsAgircTC;
                    AnneeCarriereCalculee.PointsAgircArrco = AnneeCarriereCalculee.PointsArrco + AnneeCarriereCalculee.TotalPointsAgirc;
                    if (AnneeCarriereCalculee.Annee < 2019)
                        EstAvant2019 = true;
                    else
                        EstAvant2019 = false;
                    EstCalcule = true;
                }
                else if (AnneeCarriereEnCours.Regime.IdGroupeRegimes == EGroupeRegimes.SSPL)
                {
                    eventName = "CNAVPL";
                    if (AnneeCarriereEnCours.Annee < 2004)
                    {
                        MessageErreur = "Impossible de calculer avant 2004.";
                        return;
                    }
                    // Uses the same helper as the RCI branch, but with false where the RCI branch
                    // passes true.
                    Task<double> task = Task.Run<double>(() => RetraiteHelper.CalculerPointsSSIPL(
                        ClientEnCours,
                        EtudeEnCours,
                        RevenuEnCours,
                        AnneeCarriereCalculee.Annee,
                        false,
                        FakeWebDataService,
                        _dataWebApiService));
                    double resultat = task.Result;

                    // Math.Round defaults to round-half-to-even, so 12.5 gives 12 and 13.5 gives
                    // 14.
                    AnneeCarriereCalculee.PointsArrco = Math.Round(resultat);
                    EstCalcule = true;
                }
                else if (AnneeCarriereEnCours.Regime.Id == (int)EIdRegime.RCI || AnneeCarriereEnCours.Regime.Id == (int)EIdRegime.RSI)
                {
                    eventName = "RCI";
                    if (AnneeCarriereEnCours.Annee < 2013)
                    {
                        MessageErreur = "Impossible de calculer avant 2013.";
                        return;
                    }
                    Task<double> task = Task.Run<double>(() => RetraiteHelper.CalculerPointsSSIPL(
                        ClientEnCours,
                        EtudeEnCours,
                        RevenuEnCours,
                        AnneeCarriereCalculee.Annee,
                        true,
                        FakeWebDataService,
                        _dataWebApiService));
                    double resultat = task.Result;

                    // The RCI result goes to PointsAutres, which ReporterPoints copies for RG and
                    // SSI years.
                    AnneeCarriereCalculee.PointsAutres = Math.Round(resultat);
                    EstCalcule = true;
                }
                IsReporterPointsEnabled = true;
            }
            catch (Exception ex)
            {
                // Failures are logged and tracked, but no MessageErreur is set and EstCalcule
                // stays false.
                LogHelper.MessageError(ex);
                App.InsightHelper.TrackNonFatalExceptions(ex);
            }
            finally
            {
                stopWatch.Stop();
                // The event name ends with the branch label. The suffix is empty when no branch
                // was entered, for example when the selection was null.
                App.InsightHelper.TrackEvent(new EventTelemetry($"PopUpVerificationPointsAgircArccoViewModel/CalculerPointsAgircArrco/{eventName}"), stopWatch.Elapsed.TotalSeconds);
                Mouse.OverrideCursor = Cursors.Arrow;
            }
        }

        public PopUpVerificationPointsAgircArccoViewModel(IWebDataService _fakewebDataService, IDataWebApiService dataWebApiService)
        {
            FakeWebDataService = _fakewebDataService;
            _dataWebApiService = dataWebApiService;
        }
        /// <summary>
        /// Prepares the pop-up for one career and family. CarriereSelectionnee must be filled
        /// before the type command runs, because that command filters it.
        /// </summary>
        public void Init(
            Client client,
            Etude etude,
            ObservableCollection<AnneeCarriere> carriere,
            KindOfAnnee kindOfAnnee,
            VerificationPointsAgircArrco verificationPointsAgircArrcoWindow)
        {
            App.InsightHelper.TrackPageView(new PageViewTelemetry("PopUpVerificationPointsAgircArcco"));
            VerificationPointsAgircArrcoWindow = verificationPointsAgircArrcoWindow;
            // RG and SSI both offer the Agirc-Arrco and RCI buttons; PL offers only its own
            // button.
            if (kindOfAnnee == KindOfAnnee.RG || kindOfAnnee == KindOfAnnee.SSI)
                ListTypesPoints = new ObservableCollection<string>(new[] { "Agirc-Arrco", "RCI" });
            else if (kindOfAnnee == KindOfAnnee.PL)
                ListTypesPoints = new ObservableCollection<string>(new[] { "PL" });
            RevenuEnCours = 0;
            EstCalcule = false;
            KindRegimeAnnee = kindOfAnnee;
            ListAnneesCarrieres.Clear();
            // Because && binds tighter than ||, this keeps three groups: AGIRC/ARRCO from 2000,
            // RCI/RSI from 2013 and SSPL from 2004. For example, RSI 2010 and SSPL 2003 are
            // dropped, while ARRCO 2000 is kept.
            CarriereSelectionnee = new ObservableCollection<AnneeCarriere>(carriere.Where(ac =>
           ac.Annee >= 2000 && (ac.Regime.Id == (int)EIdRegime.AGIRC || ac.Regime.Id == (int)EIdRegime.ARRCO)
           ||
           ac.Annee >= 2013 && (ac.Regime.Id == (int)EIdRegime.RCI || ac.Regime.Id == (int)EIdRegime.RSI)
           ||
           ac.Annee >= 2004 && ac.Regime.IdGroupeRegimes== EGroupeRegimes.SSPL).OrderByDescending(ac => ac.Annee).ToList());
            foreach (AnneeCarriere ac in CarriereSelectionnee)
            {
                // Validation errors left on the year are cleared so the pop-up starts without
                // error markers.
                DomainObject DO = ac;
                DO.Errors.Clear();
                DO.HasErrors = false;
            }
            if (kindOfAnnee == KindOfAnnee.RG || kindOfAnnee == KindOfAnnee.SSI)
                SelectedTypePoints = "Agirc-Arrco";
            else if (kindOfAnnee == KindOfAnnee.PL)
                SelectedTypePoints = "PL";
            // Runs the type command to fill ListAnneesCarrieres and clear the selection, exactly
            // as a button press would.
            ButtonTypePointsCommand.Execute(SelectedTypePoints);
            IsReporterPointsEnabled = false;
            // Client and study are read only when a calculation runs, so setting them last still
            // precedes any use.
            ClientEnCours = client;
            EtudeEnCours = etude;
        }
    }
}
