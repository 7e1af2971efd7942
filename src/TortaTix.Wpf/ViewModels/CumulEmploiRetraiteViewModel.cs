/*
 * Runs the combined work-and-retirement screen for one study. OnNavigateTo builds question
 * controls from stored screen definitions and splits them into three groups: a preliminary
 * sequence, a per-regime table and read-only info fields. It then replays the saved answers
 * through RemplirEcran. Every later answer change reaches CurrentQuestionBase_ResultChangedEvent
 * through the static QuestionBase.ResultChangedEvent, which shows the next question, resets later
 * ones or starts a calculation; the handler is detached around programmatic resets so they do not
 * re-enter it. CalculerPreconisation requests chosen rubrics from the calculation service, shows
 * the recommendation and limit texts and stores the rubrics through SaveCER, which saves the
 * study. Leaving the screen writes a PNG of the captured visual, requests further rubrics and
 * empties every list.
 */
using TortaTix.Wpf.ViewModels.AbstractViewModels;
using Welvovo.Controls.Base.ControlesUtilisateur.Questions;
using QuestionChoice = Welvovo.Controls.Base.ControlesUtilisateur.Questions.QuestionChoice;
using Welvovo.Model.Entity;
using GalaSoft.MvvmLight.Command;
using GalaSoft.MvvmLight.Messaging;
using Microsoft.ApplicationInsights.DataContracts;
using System;
using System.Diagnostics;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.IO;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using System.Windows.Media;
using TortaTix.Wpf.Navigation;
using TortaTix.Wpf.Services;
using TortaTix.Wpf.Services.Interfaces;
using TortaTix.Wpf.Helpers;
using TortaTix.Wpf.Asserts.JsonFormatter;
using System.Runtime.CompilerServices;
using System.Threading.Tasks;

namespace TortaTix.Wpf.ViewModels
{
    /// <summary>
    /// Per-visit state lives in instance fields: OnNavigateTo rebuilds it from the study passed as
    /// the navigation parameter and ReInit empties it on exit, so the same instance can serve
    /// successive visits.
    /// </summary>
    public class CumulEmploiRetraiteViewModel : EcranQuestionsViewModel<Etude>
    {
        private readonly IDataService _dataService;
        /// <summary>
        /// Used for the ValidateRubriques requests: the rubric 527232 refresh and the three rubrics
        /// kept in CaCERCalculees.
        /// </summary>
        private readonly IWebDataService WebDataService;
        private readonly INotificationService _notificationService;
        /// <summary>
        /// Supplies ValeurValidationTrimestreCotiseFutur to every CalculRetraiteJsonFormatter built
        /// in this class.
        /// </summary>
        private readonly IDataWebApiService _dataWebApiService;

        // Constantes pour récupérer les écrans de questions voulus dans la base de donnée.
        private readonly string CODE_ECRAN = "BRCE_CER";

        /// <summary>
        /// Screen code of the per-regime table; the change handler uses it to keep table questions
        /// out of the preliminary branch.
        /// </summary>
        private readonly string CODE_ECRAN_TAB_CER = "TAB_CER";

        /// <summary>
        /// Collects every screen definition loaded in OnNavigateTo; it is appended to on each visit
        /// and emptied only in ReInit.
        /// </summary>
        private readonly List<EcranQuestions> AllEcransQuestion = new List<EcranQuestions>();
        /// <summary>
        /// Controls of the non-nested questionnaire screens whose category code is 16;
        /// GetNextQuestion and CollpseAndReinitQuestionAbbowOrdre find questions here by
        /// QuestionId.
        /// </summary>
        private List<QuestionBase> ListQuestionBasesCER = new List<QuestionBase>();
        /// <summary>
        /// One yes/no control per table question. The handler forces every other entry to "Non"
        /// when one is answered, so at most one holds "oui". Each Tag carries the TypeReponseListes
        /// that classifies the chosen regime.
        /// </summary>
        private List<QuestionBase> ListQuestionsNouveauTableauCER = new List<QuestionBase>();
        /// <summary>
        /// Entries of response list 43, looked up by IdDansLaListe to tag table questions and the
        /// other-regime question.
        /// </summary>
        private List<TypeReponseListes> TypeReponseListesRegimeRepris = new List<TypeReponseListes>();

        /// <summary>
        /// Copied from the first hypothesis result. The handler opens the rupture question only
        /// when it is at least 50, and TraiterQuestionSauf1540 acts only when it is below 50 or
        /// departure precedes the legal date.
        /// </summary>
        private double TauxDeLiquidation;
        /// <summary>
        /// Hypothesis start date seen on the previous visit; OnNavigateTo compares it before
        /// overwriting it to detect a changed hypothesis.
        /// </summary>
        private DateTime DateDepartEnCours;
        /// <summary>
        /// True when either inaptitude answer is "oui" in any casing; it makes the handler
        /// recompute the legal departure date with the applicant answer temporarily set to "Non".
        /// </summary>
        private bool EstInapte;
        /// <summary>
        /// Study of the previous visit, compared by Id when deciding whether the saved answers are
        /// stale.
        /// </summary>
        private Etude EtudeEnCours;
        /// <summary>
        /// Set for one visit when the same study comes back with a different departure date. Every
        /// loaded answer is then reset to the "null" marker or to an empty string, and the result
        /// area is hidden.
        /// </summary>
        private bool hypotheseModifie;
        /// <summary>
        /// Questionnaire entries of category BR sorted by Ordre. Ordre decides which questions are
        /// reset when an earlier one is answered yes, and the parent links decide what
        /// GetNextQuestion reveals.
        /// </summary>
        private IEnumerable<QuestionQuestionnaire> QuestionsQuestionnaireCER;

        /// <summary>
        /// Liste des RUb de CA CER calculées pour l'aide CER
        /// </summary>
        public List<Rubrique> CaCERCalculees { get; set; }

        /// <summary>
        /// You can bind to this property
        /// </summary>
        public const string AutreHypotheseDUneMemeEtudePropertyName = "AutreHypotheseDUneMemeEtude";

        /// <summary>
        /// When true, the stale-answer reset in OnNavigateTo is skipped even if the departure date
        /// differs.
        /// </summary>
        private bool _AutrehypotheseDUneMemeEtude = false;

        /// <summary>
        /// Sets and gets AutreHypotheseDUneMemeEtude property.
        /// </summary>
        public bool AutreHypotheseDUneMemeEtude
        {
            get
            {
                return _AutrehypotheseDUneMemeEtude;
            }
            set
            {
                if (_AutrehypotheseDUneMemeEtude == value)
                {
                    return;
                }
                _AutrehypotheseDUneMemeEtude = value;
                RaisePropertyChanged(AutreHypotheseDUneMemeEtudePropertyName);
            }
        }

        /// <summary>
        /// You can bind to this property
        /// </summary>
        public const string ScreenCERPropertyName = "ScreenCER";

        /// <summary>
        /// Visual that OnNavigateFrom renders to a PNG; it stays null until GetScreenCERCommand has
        /// run with the grid.
        /// </summary>
        private Visual _screenCER;

        /// <summary>
        /// Sets and gets ScreenCER property.
        /// </summary>
        public Visual ScreenCER
        {
            get
            {
                return _screenCER;
            }
            set
            {
                if (_screenCER == value)
                {
                    return;
                }
                _screenCER = value;
                RaisePropertyChanged(ScreenCERPropertyName);
            }
        }

        /// <summary>
        /// Created on first access; executing it with a Grid stores that grid as ScreenCER, the
        /// element captured when leaving the screen.
        /// </summary>
        private RelayCommand<Grid> _GetScreenCERCommand;

        /// <summary>
        /// Gets GetScreenCERCommand value.
        /// </summary>
        public RelayCommand<Grid> GetScreenCERCommand => _GetScreenCERCommand ?? (_GetScreenCERCommand = new RelayCommand<Grid>((grid) => { ScreenCER = grid; }));

        /// <summary>
        /// You can bind to this property
        /// </summary>
        public const string CarrierePropertyName = "Carriere";

        /// <summary>
        /// One career entry per distinct regime, with civil-servant regimes excluded; each entry's
        /// Regime can produce one table row.
        /// </summary>
        private List<AnneeCarriere> _Carriere = new List<AnneeCarriere>();

        /// <summary>
        /// Sets and gets Carriere property.
        /// </summary>
        public List<AnneeCarriere> Carriere
        {
            get
            {
                return _Carriere;
            }
            private set
            {
                if (_Carriere == value)
                {
                    return;
                }
                _Carriere = value;

                RaisePropertyChanged(CarrierePropertyName);
            }
        }

        /// <summary>
        /// You can bind to this property
        /// </summary>
        public const string AllQuestionsRegimesPropertyName = "AllQuestionsRegimes";

        /// <summary>
        /// Flattened first-column questions of every table row; TraiterQuestion1540 sets them all
        /// to "non" when the other-regime answer is no.
        /// </summary>
        private List<QuestionBase> _allQuestionsRegimes = new List<QuestionBase>();

        /// <summary>
        /// Sets and gets AllQuestionsRegimes property.
        /// </summary>
        public List<QuestionBase> AllQuestionsRegimes
        {
            get
            {
                return _allQuestionsRegimes;
            }

            set
            {
                if (_allQuestionsRegimes == value)
                {
                    return;
                }
                _allQuestionsRegimes = value;
                RaisePropertyChanged(AllQuestionsRegimesPropertyName);
            }
        }


        /// <summary>
        /// You can bind to this property
        /// </summary>
        public const string QuestionSalaireMoyen1541PropertyName = "QuestionSalaireMoyen1541";

        /// <summary>
        /// Average-salary text question, the first control of screen 168. It is null before the
        /// first visit and after ReInit, which VerifierQuestionsSalairesMoyen and
        /// TraiterQuestionSauf1540 check for.
        /// </summary>
        private QuestionBase _QuestionSalaireMoyen1541;

        /// <summary>
        /// Sets and gets QuestionSalaireMoyen property.
        /// </summary>
        public QuestionBase QuestionSalaireMoyen1541
        {
            get
            {
                return _QuestionSalaireMoyen1541;
            }

            private set
            {
                if (_QuestionSalaireMoyen1541 == value)
                {
                    return;
                }
                _QuestionSalaireMoyen1541 = value;
                RaisePropertyChanged(QuestionSalaireMoyen1541PropertyName);
            }
        }

        /// <summary>
        /// You can bind to this property
        /// </summary>
        public const string QuestionSalaireMoyenVisibilityPropertyName = "QuestionSalaireMoyenVisibility";

        private bool _QuestionSalaireMoyenVisibility = false;

        /// <summary>
        /// Sets and gets QuestionSalaireMoyenVisibility property.
        /// </summary>
        public bool QuestionSalaireMoyenVisibility
        {
            get
            {
                return _QuestionSalaireMoyenVisibility;
            }
            set
            {
                if (_QuestionSalaireMoyenVisibility == value)
                {
                    return;
                }
                _QuestionSalaireMoyenVisibility = value;
                RaisePropertyChanged(QuestionSalaireMoyenVisibilityPropertyName);

                // Only during the table stage does turning the flag on also make the text box
                // visible and focus it, so the adviser can type the salary at once; turning the
                // flag off does not collapse the control here.
                if (_QuestionSalaireMoyenVisibility && NewTableauCERVisibility)
                {
                    if (QuestionSalaireMoyen1541 is QuestionTextBox question)
                    {
                        question.Visibility = Visibility.Visible;
                        question.TxtResultFocused = true;
                    }
                }
            }
        }

        /// <summary>
        /// You can bind to this property
        /// </summary>
        public const string SelectedRegimePoursuiviPropertyName = "SelectedRegimePoursuivi";

        private QuestionBase _selectedRegime;

        /// <summary>
        /// Sets and gets SelectedRegime property.
        /// </summary>
        public QuestionBase SelectedRegimePoursuivi
        {
            get
            {
                return _selectedRegime;
            }
            set
            {
                // Switching from one chosen regime to a different one clears the second-part
                // answers, hides the element at index 1 (so that part must hold at least two
                // questions) and empties and hides the salary question. The handler is detached
                // meanwhile so these resets start no calculation, and then the capped display goes
                // back to its defaults.
                if (value != null && _selectedRegime != null && _selectedRegime.QuestionId != value.QuestionId)
                {
                    QuestionBase.ResultChangedEvent -= CurrentQuestionBase_ResultChangedEvent;
                    ClearQuestionsBase(ListQuestionBaseDeuxiemePartie);
                    ListQuestionBaseDeuxiemePartie[1].Visibility = Visibility.Collapsed;
                    QuestionSalaireMoyen1541.Result = string.Empty;
                    QuestionSalaireMoyen1541.Visibility = Visibility.Collapsed;
                    QuestionBase.ResultChangedEvent += CurrentQuestionBase_ResultChangedEvent;
                    AffichagePlafonneParDefaut();
                }
                _selectedRegime = value;

                if (_selectedRegime != null)
                {
                    // Marks the matching table question "oui". First throws if the question is not
                    // in the table list; assigning null leaves the table answers untouched.
                    ListQuestionsNouveauTableauCER.First(qb => qb.QuestionId == _selectedRegime.QuestionId).Result = "oui";
                }

                RaisePropertyChanged(SelectedRegimePoursuiviPropertyName);
            }
        }

        /// <summary>
        /// You can bind to this property
        /// </summary>
        public const string EntetesNouveauTableauCERPropertyName = "EntetesNouveauTableauCER";

        /// <summary>
        /// The two column headings of the table, filled in OnNavigateTo.
        /// </summary>
        private List<string> _EntetesNouveauTableauCER = new List<string>();

        /// <summary>
        /// Sets and gets EntetesNouveauTableauCER property.
        /// </summary>
        public List<string> EntetesNouveauTableauCER
        {
            get
            {
                return _EntetesNouveauTableauCER;
            }
            private set
            {
                if (_EntetesNouveauTableauCER == value)
                {
                    return;
                }
                _EntetesNouveauTableauCER = value;
                RaisePropertyChanged(EntetesNouveauTableauCERPropertyName);
            }
        }

        /// <summary>
        /// You can bind to this property
        /// </summary>
        public const string LignesTableauNouveauCERPropertyName = "LignesTableauNouveauCER";

        /// <summary>
        /// Each row is (regime name, column 1, column 2, column 3). GetQuestionsGroupForTableauCER
        /// fills only column 1, so the other two lists stay empty.
        /// </summary>
        private ObservableCollection<Tuple<string, List<QuestionBase>, List<QuestionBase>, List<QuestionBase>>> _LignesTableauNouveauCER = new ObservableCollection<Tuple<string, List<QuestionBase>, List<QuestionBase>, List<QuestionBase>>>();

        /// <summary>
        /// Sets and gets LignesTableauNouveauCER property.
        /// </summary>
        public ObservableCollection<Tuple<string, List<QuestionBase>, List<QuestionBase>, List<QuestionBase>>> LignesTableauNouveauCER
        {
            get
            {
                return _LignesTableauNouveauCER;
            }
            private set
            {
                if (_LignesTableauNouveauCER == value)
                {
                    return;
                }
                _LignesTableauNouveauCER = value;
                RaisePropertyChanged(LignesTableauNouveauCERPropertyName);
            }
        }

        /// <summary>
        /// You can bind to this property
        /// </summary>
        public const string DisplayResultPropertyName = "DisplayResult";

        /// <summary>
        /// Shows the recommendation area. It is cleared before each calculation and set once
        /// CalculerPreconisation completes; CalculerCERPlafonne also sets it after its awaited
        /// calls return.
        /// </summary>
        private bool _displayResult;

        /// <summary>
        /// Sets and gets DisplayResult property.
        /// </summary>
        public bool DisplayResult
        {
            get
            {
                return _displayResult;
            }

            private set
            {
                if (_displayResult == value)
                {
                    return;
                }
                _displayResult = value;
                RaisePropertyChanged(DisplayResultPropertyName);
            }
        }

        /// <summary>
        /// You can bind to this property
        /// </summary>
        public const string ListQuestionBasePremierePartiePropertyName = "ListQuestionBasePremierePartie";

        /// <summary>
        /// Holds only the rupture question; it is collapsed on load and shown again by Back, by
        /// GererPasDeReponse or by replaying answers.
        /// </summary>
        private List<QuestionBase> _ListQuestionBasePremierePartie = new List<QuestionBase>();

        /// <summary>
        /// Sets and gets ListQuestionBasePremierePartie property.
        /// </summary>
        public List<QuestionBase> ListQuestionBasePremierePartie
        {
            get
            {
                return _ListQuestionBasePremierePartie;
            }
            private set
            {
                if (_ListQuestionBasePremierePartie == value)
                {
                    return;
                }
                _ListQuestionBasePremierePartie = value;
                RaisePropertyChanged(ListQuestionBasePremierePartiePropertyName);
            }
        }

        /// <summary>
        /// You can bind to this property
        /// </summary>
        public const string ListQuestionBaseDeuxiemePartiePropertyName = "ListQuestionBaseDeuxiemePartie";

        /// <summary>
        /// The DOSSIER_CER and EST_TNS questions; a yes on either one requests the
        /// RRC_DATE_PREMIERE_LIQ_CER recommendation.
        /// </summary>
        private List<QuestionBase> _ListQuestionBaseDeuxiemePartie = new List<QuestionBase>();

        /// <summary>
        /// Sets and gets ListQuestionBaseDeuxiemePartie property.
        /// </summary>
        public List<QuestionBase> ListQuestionBaseDeuxiemePartie
        {
            get
            {
                return _ListQuestionBaseDeuxiemePartie;
            }
            private set
            {
                if (_ListQuestionBaseDeuxiemePartie == value)
                {
                    return;
                }
                _ListQuestionBaseDeuxiemePartie = value;
                RaisePropertyChanged(ListQuestionBaseDeuxiemePartiePropertyName);
            }
        }

        /// <summary>
        /// You can bind to this property
        /// </summary>
        public const string ListQuestionsBaseInfosCERPropertyName = "ListQuestionsBaseInfosCER";

        /// <summary>
        /// Read-only info fields prefilled from hypothesis rubrics; null until the first
        /// OnNavigateTo, and ReInit calls Clear on it.
        /// </summary>
        private List<QuestionBase> _ListQuestionsBaseInfosCER;

        /// <summary>
        /// Sets and gets ListQuestionsBaseInfosCER property.
        /// </summary>
        public List<QuestionBase> ListQuestionsBaseInfosCER
        {
            get
            {
                return _ListQuestionsBaseInfosCER;
            }
            private set
            {
                if (_ListQuestionsBaseInfosCER == value)
                {
                    return;
                }
                _ListQuestionsBaseInfosCER = value;
                RaisePropertyChanged(ListQuestionsBaseInfosCERPropertyName);
            }
        }

        /// <summary>
        /// You can bind to this property
        /// </summary>
        public const string ListQuestionsTableauCERPropertyName = "ListQuestionsTableauCER";

        private List<QuestionBase> _ListQuestionsTableauCER;

        /// <summary>
        /// Sets and gets ListQuestionsTableauCER property.
        /// </summary>
        public List<QuestionBase> ListQuestionsTableauCER
        {
            get
            {
                return _ListQuestionsTableauCER;
            }
            private set
            {
                if (_ListQuestionsTableauCER == value)
                {
                    return;
                }
                _ListQuestionsTableauCER = value;
                RaisePropertyChanged(ListQuestionsTableauCERPropertyName);
            }
        }

        /// <summary>
        /// You can bind to this property
        /// </summary>
        public const string QuestionAutreRegime1540PropertyName = "QuestionAutreRegime1540";

        /// <summary>
        /// The other-regime question of the table, exposed on its own so it can be shown outside
        /// the rows; its Tag is the NE_SAIS_PAS entry.
        /// </summary>
        private QuestionBase _QuestionAutreRegime1540;

        /// <summary>
        /// Sets and gets QuestionAutreRegime1540 property.
        /// </summary>
        public QuestionBase QuestionAutreRegime1540
        {
            get
            {
                return _QuestionAutreRegime1540;
            }
            private set
            {
                if (_QuestionAutreRegime1540 == value)
                {
                    return;
                }
                _QuestionAutreRegime1540 = value;
                RaisePropertyChanged(QuestionAutreRegime1540PropertyName);
            }
        }

        /// <summary>
        /// You can bind to this property
        /// </summary>
        public const string NewTableauCERVisibilityPropertyName = "NewTableauCERVisibility";

        /// <summary>
        /// Marks the regime-table stage as active; Back, the calculate command, the salary check
        /// and GetNextQuestion all branch on it.
        /// </summary>
        private bool _NewTableauCERVisibility;

        /// <summary>
        /// Sets and gets NewTableauCERVisibility property.
        /// </summary>
        public bool NewTableauCERVisibility
        {
            get
            {
                return _NewTableauCERVisibility;
            }
            private set
            {
                // Unlike the other setters there is no equality check, so every assignment raises
                // a notification and so re-syncs QuestionsPrealablesVisibility through the
                // override.
                _NewTableauCERVisibility = value;
                RaisePropertyChanged(NewTableauCERVisibilityPropertyName);
            }
        }

        /// <summary>
        /// You can bind to this property
        /// </summary>
        public const string QuestionsPrealablesVisibilityPropertyName = "QuestionsPrealablesVisibility";

        /// <summary>
        /// Kept as the inverse of NewTableauCERVisibility each time any notification is raised,
        /// through the RaisePropertyChanged override.
        /// </summary>
        private bool _QuestionsPrealablesVisibility;

        /// <summary>
        /// Sets and gets QuestionsPrealablesVisibility property.
        /// </summary>
        public bool QuestionsPrealablesVisibility
        {
            get
            {
                return _QuestionsPrealablesVisibility;
            }

            private set
            {
                if (_QuestionsPrealablesVisibility == value)
                {
                    return;
                }
                _QuestionsPrealablesVisibility = value;
                RaisePropertyChanged(QuestionsPrealablesVisibilityPropertyName);
            }
        }

        /// <summary>
        /// You can bind to this property
        /// </summary>
        public const string Question1401VisibilityPropertyName = "Question1401Visibility";

        /// <summary>
        /// Shows the EST_TNS block; it is set when EST_TNS becomes the next question or already
        /// holds an answer when the screen is replayed.
        /// </summary>
        private bool _Question1401Visibility;

        /// <summary>
        /// Sets and gets Question1401Visibility property.
        /// </summary>
        public bool Question1401Visibility
        {
            get
            {
                return _Question1401Visibility;
            }
            private set
            {
                if (_Question1401Visibility == value)
                {
                    return;
                }
                _Question1401Visibility = value;

                RaisePropertyChanged(Question1401VisibilityPropertyName);
            }
        }

        /// <summary>
        /// You can bind to this property
        /// </summary>
        public const string BtCalculerVisibilityPropertyName = "BtCalculerVisibility";

        /// <summary>
        /// Calculate button; only AffichagePourPlafonne turns it on and only
        /// AffichagePlafonneParDefaut turns it off.
        /// </summary>
        private bool _BtCalculerVisibility;

        /// <summary>
        /// Sets and gets BtCalculerVisibility property.
        /// </summary>
        public bool BtCalculerVisibility
        {
            get
            {
                return _BtCalculerVisibility;
            }
            private set
            {
                if (_BtCalculerVisibility == value)
                {
                    return;
                }
                _BtCalculerVisibility = value;
                RaisePropertyChanged(BtCalculerVisibilityPropertyName);
            }
        }

        /// <summary>
        /// You can bind to this property
        /// </summary>
        public const string AucunCalculMsgVisibilityPropertyName = "AucunCalculMsgVisibility";

        /// <summary>
        /// No-calculation message. It is shown when all regimes and the other-regime question are
        /// answered no, or when the other-regime answer becomes no, and it is cleared at the start
        /// of every answer change.
        /// </summary>
        private bool _AucunCalculMsgVisibility;

        /// <summary>
        /// Sets and gets AucunCalculMsgVisibility property.
        /// </summary>
        public bool AucunCalculMsgVisibility
        {
            get
            {
                return _AucunCalculMsgVisibility;
            }
            set
            {
                if (_AucunCalculMsgVisibility == value)
                {
                    return;
                }
                _AucunCalculMsgVisibility = value;

                RaisePropertyChanged(AucunCalculMsgVisibilityPropertyName);
            }
        }

        /// <summary>
        /// You can bind to this property
        /// </summary>
        public const string PreconisationTxtPropertyName = "PreconisationTxt";

        /// <summary>
        /// Comment text of the recommendation rubric returned by the service; null when that rubric
        /// is missing from the response.
        /// </summary>
        private string _preconisationTxt = string.Empty;

        /// <summary>
        /// Sets and gets PreconisationTxt property.
        /// </summary>
        public string PreconisationTxt
        {
            get
            {
                return _preconisationTxt;
            }
            private set
            {
                if (_preconisationTxt == value)
                {
                    return;
                }
                _preconisationTxt = value;
                RaisePropertyChanged(PreconisationTxtPropertyName);
            }
        }

        /// <summary>
        /// You can bind to this property
        /// </summary>
        public const string LimitesTxtPropertyName = "LimitesTxt";

        /// <summary>
        /// Yearly limit sentence; it stays empty when no limit rubric was requested or returned.
        /// </summary>
        private string _limitesTxt = string.Empty;

        /// <summary>
        /// Sets and gets LimitesTxt property.
        /// </summary>
        public string LimitesTxt
        {
            get
            {
                return _limitesTxt;
            }
            private set
            {
                if (_limitesTxt == value)
                {
                    return;
                }
                _limitesTxt = value;
                RaisePropertyChanged(LimitesTxtPropertyName);
            }
        }

        #region >>> Commandes

        /// <summary>
        /// Navigation is refused while a calculation holds IsBusy.
        /// </summary>
        public override bool CanNavigate()
        {
            if (IsBusy) return false;

            return true;
        }

        private RelayCommand _CloseCommand;

        /// <summary>
        /// Gets CloseCommand value.
        /// </summary>
        public RelayCommand CloseCommand
            => _CloseCommand ?? (_CloseCommand = new RelayCommand(ExecuteCloseCommand, CanExecuteCloseCommand));

        private bool CanExecuteCloseCommand()
        {
            if (IsBusy) return false;
            return true;
        }

        /// <summary>
        /// Leaves the screen directly, even during the table stage, unlike Back.
        /// </summary>
        private void ExecuteCloseCommand()
        {
            NavigationService.Instance.GoBack();
        }

        private RelayCommand _backCommand;

        /// <summary>
        /// Gets BackCommand value.
        /// </summary>
        public RelayCommand BackCommand
            => _backCommand ?? (_backCommand = new RelayCommand(ExecuteBackCommand, CanExecuteBackCommand));

        private bool CanExecuteBackCommand()
        {
            if (IsBusy) return false;

            return true;
        }

        /// <summary>
        /// Back first leaves the table stage. It hides the results and the EST_TNS block, clears
        /// the table, second-part and salary answers and shows the preliminary questions again.
        /// Only when the table is already hidden does it navigate away.
        /// </summary>
        private void ExecuteBackCommand()
        {
            if (NewTableauCERVisibility)
            {
                DisplayResult = false;
                Question1401Visibility = false;
                NewTableauCERVisibility = false;
                AffichagePlafonneParDefaut();

                ClearQuestionsBase(ListQuestionBaseDeuxiemePartie);
                ClearQuestionsBase(ListQuestionsNouveauTableauCER);

                QuestionSalaireMoyen1541.Result = string.Empty;
                // The other-regime answer gets the literal "null" marker that this class treats as
                // unanswered for choice questions.
                QuestionAutreRegime1540.Result = "null";

                ListQuestionBasePremierePartie.ForEach(qb => qb.Visibility = Visibility.Visible);
            }
            else
            {
                NavigationService.Instance.GoBack();
            }
        }

        private RelayCommand _CalculerCommand;

        /// <summary>
        /// Gets CalculerCommand value.
        /// </summary>
        public RelayCommand CalculerCommand
            => _CalculerCommand ?? (_CalculerCommand = new RelayCommand(ExecuteCalculerCommand, CanCalculer));

        /// <summary>
        /// Always returns true, but runs the salary check each time the command is queried, so the
        /// error text and focus can be set as a side effect of that query.
        /// </summary>
        private bool CanCalculer()
        {
            VerifierQuestionsSalairesMoyen();
            return true;
        }

        /// <summary>
        /// Vérif si les questions de salaires moyen sont visibles on verif si elles sont remplies sinon erreur pour l'utilisateur
        /// </summary>
        private bool VerifierQuestionsSalairesMoyen()
        {
            // The check fails only when the table is shown and the salary question exists, is
            // visible, is empty and is a QuestionTextBox; it then sets the error and focus. A
            // filled or hidden question has its error cleared. Outside the table stage it returns
            // true without touching the question.
            var isSalairesMoyenOk = true;
            if (NewTableauCERVisibility && QuestionSalaireMoyen1541 != null)
            {
                if (string.IsNullOrEmpty(QuestionSalaireMoyen1541.Result) && QuestionSalaireMoyen1541.IsVisible)
                {
                    if (QuestionSalaireMoyen1541 is QuestionTextBox question)
                    {
                        question.Error = "Veuillez saisir la moyenne des 3 derniers salaires";
                        question.TxtResultFocused = true;
                        isSalairesMoyenOk = false;
                    }
                }
                else
                {
                    QuestionSalaireMoyen1541.Error = string.Empty;
                }
            }

            return isSalairesMoyenOk;
        }

        /// <summary>
        /// Always hides the results first; the capped calculation runs only in the table stage and
        /// only with a valid salary.
        /// </summary>
        private void ExecuteCalculerCommand()
        {
            DisplayResult = false;

            if (NewTableauCERVisibility && VerifierQuestionsSalairesMoyen())
            {
                CalculerCERPlafonne();
            }
        } 

        #endregion

        /// <summary>
        /// Calculer les preconisations de CER
        /// </summary>
        private async Task CalculerPreconisation(int rubPreco, int? rubLimites)
        {
            // The busy flag, dimmed window and wait cursor are set before the request and undone
            // in finally whatever happens, and Back and Close are re-evaluated at both points so
            // their buttons follow IsBusy.
            var stopwatch = Stopwatch.StartNew();
            try
            {
                ViewModelLocator.MainWindowVM.ChangeWindowOpacity();
                IsBusy = true;
                ChangerActivationDesBoutons();
                Mouse.OverrideCursor = Cursors.Wait;

                PreconisationTxt = string.Empty;
                LimitesTxt = string.Empty;
                // The future salary estimate rubric is copied into the study answers, updated or
                // added, so that the request carries it; ReInit later resets this answer to "0".
                // First throws if the hypothesis has no result.
                var valeurFutureEstimationS = Item.HypotheseEnCours.ResultatHypothese.First().Rubrique.FirstOrDefault(rub => rub.Id == (int)ERubriquesRetraite.RRC_FUTURE_ESTIMATION_SALAIRE);

                if (valeurFutureEstimationS != null)
                {
                    if (Item.Reponses.Any(rep => rep.CodeQuestion == (int)ECodeQuestion.FUTURE_ESTIMATION_SALAIRE))
                    {
                        Item.Reponses.First(rep => rep.CodeQuestion == (int)ECodeQuestion.FUTURE_ESTIMATION_SALAIRE).Valeur = valeurFutureEstimationS.Valeur;
                    }
                    else
                    {
                        Reponse reponseEstimationSalaire = new Reponse((int)ECodeQuestion.FUTURE_ESTIMATION_SALAIRE, valeurFutureEstimationS.Valeur);
                        Item.Reponses.Add(reponseEstimationSalaire);
                    }
                }

                // Uses the study's navigation client when loaded, otherwise the client cached by
                // IdClient in the data service.
                var client = Item.IdClientNavigation ?? _dataService.ListeClientsWithEtudes[Item.IdClient];

                // The request is built from the study answers, a copy of the study careers (null
                // if there are none), the current hypothesis, the client and the study itself.
                var calculRetraiteJsonFormatter = new CalculRetraiteJsonFormatter(Item.Reponses,
                    Item.AnneeCarrieres?.ToList(), Item.HypotheseEnCours, client, false,
                        _dataWebApiService.ValeurValidationTrimestreCotiseFutur, Item);

                // The requested rubrics are the recommendation plus its counterpart: RSA brings in
                // plain CER and the reverse, so SaveCER finds both in the response. For example
                // rubPreco = RRC_DATE_PREMIERE_LIQ_CER_RSA with the 5-year limit gives [CER_RSA,
                // CER, CER_5_ANS].
                List<int> listRubriques = new List<int>();

                listRubriques.Add(rubPreco);

                if (rubPreco == (int)ERubriquesRetraite.RRC_DATE_PREMIERE_LIQ_CER_RSA)
                {
                    listRubriques.Add((int)ERubriquesRetraite.RRC_DATE_PREMIERE_LIQ_CER);
                }

                if (rubPreco == (int)ERubriquesRetraite.RRC_DATE_PREMIERE_LIQ_CER)
                {
                    listRubriques.Add((int)ERubriquesRetraite.RRC_DATE_PREMIERE_LIQ_CER_RSA);
                }

                if (rubLimites.HasValue)
                {
                    listRubriques.Add(rubLimites.Value);
                }

                calculRetraiteJsonFormatter.SetRubriques(listRubriques);

                // The client birth date must have a value. A null result skips the texts and the
                // saving but still shows the result area.
                var resultat = await aps.SendHypothesisCalculationDataAsync(calculRetraiteJsonFormatter, client.DateDeNaissance.Value,
                                                Item.HypotheseEnCours.DateDebutHypothese, null, default);

                // si pas d'erreur , on regarde le resultat et on récupère la preco et la ou les limites
                if (resultat != null)
                {
                    PreconisationTxt = resultat.First().Rubrique.FirstOrDefault(rub => rub.Id == rubPreco)?.Commentaire;
                    // When rubLimites is null, comparing an int with a null int? is false, so no
                    // rubric matches and LimitesTxt stays empty.
                    var plafondRubrique = resultat.First().Rubrique.FirstOrDefault(rub => rub.Id == rubLimites);

                    // The limit text prefers Valeur, falls back to Commentaire and defaults to
                    // "0". The value is converted to double and formatted as currency with no
                    // decimals in the current culture; for example 12500 under a French culture
                    // prints 12 500 €.
                    var value = "0";

                    if (plafondRubrique != null)
                    {
                        if (!string.IsNullOrEmpty(plafondRubrique.Valeur))
                        {
                            value = plafondRubrique.Valeur;
                        }
                        else if (!string.IsNullOrEmpty(plafondRubrique.Commentaire))
                        {
                            value = plafondRubrique.Commentaire;
                        }

                        LimitesTxt = "Vous pouvez prendre jusqu’à : " + ConversionHelper.ConvertStringToDouble(value).ToString("C0") + " annuels";
                    }


                    // Receives the whole rubric list of the response so that counterparts and the
                    // limit rubric can be stored too.
                    SaveCER(rubPreco, rubLimites, resultat.First().Rubrique);
                }

                DisplayResult = true;
            }
            catch (Exception ex)
            {
                // The message is built as message, newline, source, newline, stack trace,
                // following the {1}{0}{3}{0}{2} placeholders.
                LogHelper.MessageWarning(string.Format("{1}{0}{3}{0}{2}", Environment.NewLine, ex.Message, ex.StackTrace, ex.Source));
                // The exception is not rethrown, so awaiting callers go on as if the calculation
                // had completed.
                App.InsightHelper.TrackNonFatalExceptions(ex);
            }
            finally
            {
                IsBusy = false;
                ChangerActivationDesBoutons();
                ViewModelLocator.MainWindowVM.ResetWindowOpacity();
                Mouse.OverrideCursor = null;

                stopwatch.Stop();
                // The duration in seconds is reported under "<class name>/CalculerPreconisation"
                // on success and on failure alike.
                App.InsightHelper.TrackEvent(new EventTelemetry(this.GetType().Name + "/" + nameof(CalculerPreconisation)), stopwatch.Elapsed.TotalSeconds);
            }
        }

        /// <summary>
        /// Méthode permettant de changer l'activation des boutons suivant lors du calcul de la préconisation
        /// </summary>
        private void ChangerActivationDesBoutons()
        {
            // The CanExecute result is thrown away; RaiseCanExecuteChanged is what makes bound
            // buttons query IsBusy again.
            BackCommand.CanExecute(null);
            BackCommand.RaiseCanExecuteChanged();

            CloseCommand.CanExecute(null);
            CloseCommand.RaiseCanExecuteChanged();
        }

        /// <summary>
        /// Keeps its own references to the services that are also passed to the base class.
        /// </summary>
        public CumulEmploiRetraiteViewModel(IDataService dataService, IWebDataService _webDataService, INotificationService notificationService, IDataWebApiService dataWebApiService) : base(dataService, _webDataService, notificationService, dataWebApiService)
        {
            WebDataService = _webDataService;
            _dataService = dataService;
            _notificationService = notificationService;
            _dataWebApiService = dataWebApiService;
        }


        /// <summary>
        /// Declared async but contains no await, so the whole body runs synchronously on the
        /// calling thread.
        /// </summary>
        public async override void OnNavigateTo(NavigationEventArgs argument)
        {
            App.InsightHelper.TrackPageView(new PageViewTelemetry("CER"));

            ViewModelLocator.MainWindowVM.ChangeWindowOpacity();
            NavigationService.Instance.ToolBarActions = null;
            this.Title = "Stratégie Retraite : Cumul Emploi-Retraite";
            IsReadOnly = false;
            hypotheseModifie = false;
            // This runs before Item is replaced, so it compares the date saved last visit with the
            // hypothesis date of the study passed as the navigation parameter. On the first visit
            // DateDepartEnCours is default and the test stops before reading that study. For example,
            // same study Id with a saved date D1 and a current date D2 ≠ D1 gives hypotheseModifie
            // = true.
            if (DateDepartEnCours != default(DateTime) && EtudeEnCours != null
                    && DateDepartEnCours != ((Etude)argument.Parameter).HypotheseEnCours.DateDebutHypothese && (!AutreHypotheseDUneMemeEtude && ((Etude)argument.Parameter).Id == EtudeEnCours.Id))
            {
                hypotheseModifie = true;
                DisplayResult = false;
            }
            Item = (Etude)argument.Parameter;
            EtudeEnCours = Item;
            EstInapte = false;
            // Either inaptitude answer may be missing, for example for a single client. EstInapte
            // becomes true if either value is "oui" in any casing.
            if (Item.Reponses.Any(rep => rep.CodeQuestion == (int)ECodeQuestion.ETUDE_REQUERANT_INAPTITUDE || rep.CodeQuestion == (int)ECodeQuestion.ETUDE_CONJOINT_INAPTITUDE))
            {
                if (!string.IsNullOrEmpty(Item.Reponses.FirstOrDefault(rep => rep.CodeQuestion == (int)ECodeQuestion.ETUDE_REQUERANT_INAPTITUDE)?.Valeur)
                    || !string.IsNullOrEmpty(Item.Reponses.FirstOrDefault(rep => rep.CodeQuestion == (int)ECodeQuestion.ETUDE_CONJOINT_INAPTITUDE)?.Valeur))
                {
                    var inaptitudeeRequerant = Item.Reponses.FirstOrDefault(rep => rep.CodeQuestion == (int)ECodeQuestion.ETUDE_REQUERANT_INAPTITUDE)?.Valeur;
                    var inaptitudeConjoint = Item.Reponses.FirstOrDefault(rep => rep.CodeQuestion == (int)ECodeQuestion.ETUDE_CONJOINT_INAPTITUDE)?.Valeur;
                    if (((inaptitudeeRequerant != null && inaptitudeeRequerant.ToLower() == "oui") ||
                        (inaptitudeConjoint != null && inaptitudeConjoint.ToLower() == "oui"))
                    )
                    {
                        EstInapte = true;
                    }
                }
            }


            AucunCalculMsgVisibility = false;
            // Sorted once by Ordre here; the sequence is enumerated many times by the handler and
            // GetNextQuestion.
            QuestionsQuestionnaireCER = _dataService.GetQuestionForQuestionnaire((int)ECategoriesEcranQuestion.BR).OrderBy(qq => qq.Ordre);

            base.OnNavigateTo(argument);

            // Attached while the preliminary controls are created and reset, detached before the
            // table and info controls are built, and attached again only after RemplirEcran has
            // replayed the saved answers.
            QuestionBase.ResultChangedEvent += CurrentQuestionBase_ResultChangedEvent;

            // Study careers and hypothesis careers are merged, civil-servant regimes are dropped
            // and the first entry per IdRegime is kept. For example, three years in one private
            // regime plus one in another give two entries, so at most two table rows. Every entry
            // needs a non-null Regime.
            List<AnneeCarriere> anneeCarrieresHypothese = new List<AnneeCarriere>(Item.AnneeCarrieres);
            anneeCarrieresHypothese.AddRange(Item.HypotheseEnCours.AnneeCarrieres);

            var anneeCarrieresFiltrees = anneeCarrieresHypothese.Where(ac => ac.Regime.IdGroupeRegimes != EGroupeRegimes.Fonctionnaires).ToList();
            List<AnneeCarriere> anneeCarrieresToDisplay = new List<AnneeCarriere>();
            foreach (var item in anneeCarrieresFiltrees)
            {
                long? regime = item.IdRegime;
                if (!anneeCarrieresToDisplay.Any(ac => ac.IdRegime == regime))
                {
                    anneeCarrieresToDisplay.Add(item);
                }
            }

            Carriere = anneeCarrieresToDisplay;

            TypeReponseListesRegimeRepris = _dataService.GetTypeReponseListeByIdListe(43);



            /**
             * RECUPERATION DES RUBRIQUES DONT ON A BESOIN POUR LE CER
             */
            var listEcranQuestions = QuestionsQuestionnaireCER
                .Where(qq => qq.IsNested == false && qq.IdEcranQuestionsNavigation.CodeCategorie == 16)
                .Select(qq => qq.IdEcranQuestionsNavigation)
                .ToList();
            // Controls of the non-nested questionnaire screens whose category code is 16.
            ListQuestionBasesCER = CreateControlsQuestions(_dataService, listEcranQuestions, CODE_ECRAN);
            ListQuestionBasesCER.ForEach(qb =>
            {
                // Every control becomes optional. Empty answers, or all answers when the
                // hypothesis changed, become the "null" marker, which later checks read as
                // unanswered and which keeps ToLower calls on Result from failing.
                qb.Obligatoire = false;
                if (string.IsNullOrEmpty(qb.Result) || hypotheseModifie)
                    qb.Result = "null";
            });

            ListQuestionBasesCER.Where(qb => qb is QuestionToggleSwitch).Cast<QuestionToggleSwitch>().ToList().ForEach(qts =>
            {
                // Resource keys are read with the indexer, so each key must exist in the
                // application resources.
                qts.OnColor = (Color)Application.Current.Resources["ColorTorverenBleuVert"];
                qts.QuestionHelpForeground = (SolidColorBrush)Application.Current.Resources["ColorBrushTorverenGrisTresFonce"];
            });

            // Only the first preliminary question starts visible; the list must not be empty.
            ListQuestionBasesCER.First().Visibility = Visibility.Visible;

            // The first part holds only the rupture question and starts collapsed.
            ListQuestionBasePremierePartie = ListQuestionBasesCER.Where(qb => qb.QuestionId == (int)ERubriquesRetraite.QUESTION_RUPTURE_CONVENTIONNELLE).ToList();
            ListQuestionBasePremierePartie.ForEach(qb => qb.Visibility = Visibility.Collapsed);

            // The second part holds the DOSSIER_CER and EST_TNS questions, which are reset on a
            // changed hypothesis.
            ListQuestionBaseDeuxiemePartie = ListQuestionBasesCER.Where(qb => qb.QuestionId == (int)ERubriquesRetraite.DOSSIER_CER || qb.QuestionId == (int)ERubriquesRetraite.EST_TNS).ToList();
            ListQuestionBaseDeuxiemePartie.ForEach(qb =>
            {
                qb.QuestionForeground = (SolidColorBrush)Application.Current.Resources["ColorBrushTorverenGrisTresFonce"];
                if (hypotheseModifie)
                    qb.Result = "null";
            });

            AllEcransQuestion.AddRange(listEcranQuestions);

            // Detached so that building and prefilling the table, info and salary controls
            // triggers no handling.
            QuestionBase.ResultChangedEvent -= CurrentQuestionBase_ResultChangedEvent;

            // The table screen definitions come from the base class list, filtered by the table
            // screen code.
            listEcranQuestions = ListEcranDeQuestions.Where(obj => obj.CodeEcran == CODE_ECRAN_TAB_CER).ToList();
            EntetesNouveauTableauCER = new List<string>()
            {
                "Contexte du cumul emploi-retraite",
                "Souhaitez-vous reprendre ou poursuivre dans ce régime ?"
            };
            ListQuestionsNouveauTableauCER = CreateControlsQuestions(_dataService, listEcranQuestions, CODE_ECRAN_TAB_CER);
            ListQuestionsNouveauTableauCER.ForEach(qb =>
            {
                qb.QuestionForeground = (SolidColorBrush)Application.Current.Resources["ColorBrushTorverenGrisTresFonce"];
                if (hypotheseModifie)
                    qb.Result = "null";
            });
            // Rows are built from the table controls and the deduplicated career, one row per
            // regime that owns at least one of those questions.
            var maVarTest = GetQuestionsGroupForTableauCER(ListQuestionsNouveauTableauCER, Carriere.ToList());
            var myDLL = new ObservableCollection<Tuple<string, List<QuestionBase>, List<QuestionBase>, List<QuestionBase>>>(maVarTest);
            LignesTableauNouveauCER = myDLL;

            // First throws if the table screens have no QUESTION_AUTRE_REGIME question. Its Tag is
            // the NE_SAIS_PAS entry, which RemplirQuestions1538ChoixRegime returns when this is
            // the question answered yes.
            var QuestionBase1540 = ListQuestionsNouveauTableauCER.First(qb => qb.QuestionId == (int)ERubriquesRetraite.QUESTION_AUTRE_REGIME);
            QuestionBase1540.Tag = TypeReponseListesRegimeRepris.FirstOrDefault(tl => tl.IdDansLaListe == (int)ETypeReponse.NE_SAIS_PAS);
            QuestionBase1540.QuestionTextSize = 300;
            QuestionBase1540.QuestionForeground = (SolidColorBrush)Application.Current.Resources["ColorBrushTorverenGrisTresFonce"];

            QuestionAutreRegime1540 = QuestionBase1540;
            if (hypotheseModifie)
                QuestionAutreRegime1540.Result = "null";

            // Only column 1 is flattened, since the other columns are always empty.
            AllQuestionsRegimes = LignesTableauNouveauCER.SelectMany(qb => qb.Item2).ToList();

            /**
             * RECUPERATION DES RUBRIQUES DONT ON A BESOIN POUR LE FAUTEUIL CER
             */
            listEcranQuestions = _dataService.GetEcranQuestionsByCategorieAndCodeEcran((int)ECategoriesEcranQuestion.INFOSTNS, CODE_ECRAN);
            // Maps each info question code to the rubric id holding its default value;
            // ToDictionary throws on a duplicate question code.
            Dictionary<long?, int?> dicoQuestionDefaultValue = listEcranQuestions.ToDictionary(eq => eq.CodeQuestion, eq => eq.DefaultValue);
            var listQuestionBases = CreateControlsQuestions(_dataService, listEcranQuestions, CODE_ECRAN);
            // Info fields are display-only and never block anything as required.
            listQuestionBases.ForEach(qb =>
            {
                qb.Obligatoire = false;
                qb.ReadOnly = true;
            });

            // Remplir les questions des infos sur le CER avec le valeurs des rubriques par défaut
            RemplirQuestionsParDefaut(listQuestionBases, dicoQuestionDefaultValue);

            // Kept for the next visit's stale check and for the handler's rate and date tests;
            // TauxLiquidation must have a value.
            DateDepartEnCours = Item.HypotheseEnCours.DateDebutHypothese;
            TauxDeLiquidation = Item.HypotheseEnCours.ResultatHypothese.First().TauxLiquidation.Value;

            ListQuestionsBaseInfosCER = listQuestionBases;
            AllEcransQuestion.AddRange(listEcranQuestions);

            listEcranQuestions = new List<EcranQuestions>
            {
                _dataService.GetEcranById(168)
            };
            // Controls for screen 168; they stay editable, and on a changed hypothesis they get an
            // empty string rather than the "null" marker because they are text input.
            listQuestionBases = CreateControlsQuestions(_dataService, listEcranQuestions, CODE_ECRAN);
            listQuestionBases.ToList().ForEach(qb =>
            {
                qb.Obligatoire = false;
                qb.ReadOnly = false;
                if (hypotheseModifie)
                    qb.Result = string.Empty;
            });

            // The salary question is the first control or null when screen 168 yields none.
            QuestionSalaireMoyen1541 = listQuestionBases.FirstOrDefault();

            AllEcransQuestion.AddRange(listEcranQuestions);

            QuestionsPrealablesVisibility = true;

            // Replays the loaded answers into visibility and calculations while the handler is
            // still detached.
            RemplirEcran();

            QuestionBase.ResultChangedEvent += CurrentQuestionBase_ResultChangedEvent;

            // On a changed hypothesis the stage flags are forced off after the replay, so the
            // screen starts again at the preliminary questions.
            if (hypotheseModifie)
            {
                Question1401Visibility = false;
                NewTableauCERVisibility = false;
                QuestionSalaireMoyenVisibility = false;
                AffichagePlafonneParDefaut();
            }
            ViewModelLocator.MainWindowVM.ResetWindowOpacity();
        }

        public void GetMessageForScreen()
        {
            // Sends an empty string with the "GetScreen" token through the default MVVM Light
            // messenger; only recipients registered for that token get it.
            Messenger.Default.Send<string>(string.Empty, "GetScreen");
        }

        /// <summary>
        /// En fonction de ce qui a été saisie la preco changera ici après avoir quitté le comparédepart
        /// </summary>
        private void RemplirEcran()
        {
            // Finds the first yes or true answer in each part; ToLower needs a non-null Result,
            // which the "null" marker provides after loading.
            var questionLiberalisePremierePartie = ListQuestionBasePremierePartie.FirstOrDefault(qb => qb.Result.ToLower() == "oui" || qb.Result.ToString().ToLower() == "true");
            var questionLiberaliseDeuxiemePartie = ListQuestionBaseDeuxiemePartie.FirstOrDefault(qb => qb.Result.ToLower() == "oui" || qb.Result.ToString().ToLower() == "true");

            // Three cases. Nothing yes in either part resumes the table only if a regime was
            // chosen. Yes in the first part only replays the rupture path. Otherwise the chosen
            // regime is restored and the second-part path is replayed.
            if (questionLiberalisePremierePartie == null && questionLiberaliseDeuxiemePartie == null)
            {
                if (ListQuestionsNouveauTableauCER.Any(qb => qb.Result.ToLower() == "oui" || qb.Result.ToString().ToLower() == "true"))
                {
                    AucunCalculMsgVisibility = false;

                    // The salary box is shown again only if a salary was already typed.
                    if (!string.IsNullOrEmpty(QuestionSalaireMoyen1541.Result))
                        QuestionSalaireMoyenVisibility = true;

                    if (ListQuestionBaseDeuxiemePartie.Any(qb => !string.IsNullOrEmpty(qb.Result) && qb.Result.ToLower() != "null"))
                        Question1401Visibility = true;
                    SelectedRegimePoursuivi = ListQuestionsNouveauTableauCER.First(qb => qb.Result.ToLower() == "oui");
                    // Calculates only if the table stage is already active, since
                    // ExecuteCalculerCommand checks NewTableauCERVisibility.
                    ExecuteCalculerCommand();
                }
            }
            else if (questionLiberalisePremierePartie != null && questionLiberaliseDeuxiemePartie == null)
            {

                QuestionLiberaliseEcran1(questionLiberalisePremierePartie);
            }
            else
            {
                SelectedRegimePoursuivi = ListQuestionsNouveauTableauCER.FirstOrDefault(qb => qb.Result.ToLower() == "oui");
                QuestionLiberaliseEcran2(questionLiberaliseDeuxiemePartie);
            }
            // Always runs afterwards to handle the all-no cases and to show answered first-part
            // questions.
            GererPasDeReponse();
        }

        private void QuestionLiberaliseEcran1(QuestionBase questionLiberalisePremierePartie)
        {
            // Init visibilité des questions
            ListQuestionBasePremierePartie.ForEach(qb =>
            {
                // && binds tighter than ||, so a question is shown if it is (answered and not
                // "null") or if it is the rupture question.
                if (!string.IsNullOrEmpty(qb.Result) && qb.Result.ToLower() != "null" || qb.QuestionId == (long)ERubriquesRetraite.QUESTION_RUPTURE_CONVENTIONNELLE)
                {
                    qb.Visibility = Visibility.Visible;
                }
            });

            // Requests the recommendation that matches the answered question.
            TraiterQuestionLiberalise(questionLiberalisePremierePartie.QuestionId);
        }

        private void QuestionLiberaliseEcran2(QuestionBase questionLiberaliseDeuxiemePartie)
        {
            ListQuestionBaseDeuxiemePartie.ForEach(qb =>
            {
                if (!string.IsNullOrEmpty(qb.Result) && qb.Result.ToLower() != "null")
                {
                    if (qb.QuestionId == (long)ERubriquesRetraite.EST_TNS)
                    {
                        // An answered EST_TNS also shows its surrounding block.
                        Question1401Visibility = true;
                    }

                    qb.Visibility = Visibility.Visible;
                }
            });

            TraiterQuestionLiberalise(questionLiberaliseDeuxiemePartie.QuestionId);
        }

        /// <summary>
        /// Méthode qui gère le fait que tous les régimes soient décochés ou non
        /// </summary>
        private void GererPasDeReponse()
        {
            // All() is true on an empty list, so with no regime questions the other-regime answer
            // alone decides. If every regime is no and the other regime is no, only the message is
            // shown; if the other regime is yes, the capped calculation runs.
            // QuestionAutreRegime1540 must not be null.
            if (ListQuestionsNouveauTableauCER.All(qb => qb.Result.ToLower() == "non" || qb.Result.ToString().ToLower() == "false"))
            {
                if (QuestionAutreRegime1540.Result.ToLower() == "non" || QuestionAutreRegime1540.Result.ToString().ToLower() == "false")
                {
                    AucunCalculMsgVisibility = true;
                    return;
                }
            }

            if (ListQuestionsNouveauTableauCER.All(qb => qb.Result.ToLower() == "non" || qb.Result.ToString().ToLower() == "false"))
            {
                if (QuestionAutreRegime1540.Result.ToLower() == "oui" || QuestionAutreRegime1540.Result.ToString().ToLower() == "true")
                {
                    CalculerCERPlafonne();
                    return;
                }
            }

            // Reached when neither all-no case applies; answered first-part questions and the
            // rupture question are shown.
            ListQuestionBasePremierePartie.ForEach(qb =>
            {
                if (!string.IsNullOrEmpty(qb.Result) && qb.Result.ToLower() != "null" || qb.QuestionId == (long)ERubriquesRetraite.QUESTION_RUPTURE_CONVENTIONNELLE)
                {
                    qb.Visibility = Visibility.Visible;
                }
            });
        }

        /// <summary>
        /// Méthode permettant de remplir les questions du fauteuil CER avec le valeurs par défaut de certains regime
        /// </summary>
        private void RemplirQuestionsParDefaut(List<QuestionBase> listQuestionsBase, Dictionary<long?, int?> dicoQuestionDefaultValue)
        {
            foreach (var questionBase in listQuestionsBase)
            {
                // The indexer throws if a control's QuestionId has no entry. An entry without a
                // rubric id leaves the control as created, and First throws if the hypothesis
                // result lacks the named rubric.
                var idRubriqueValeur = dicoQuestionDefaultValue[questionBase.QuestionId];

                if (idRubriqueValeur.HasValue)
                {
                    var valeur = Item.HypotheseEnCours.ResultatHypothese.First().Rubrique.First(rub => rub.Id == idRubriqueValeur).Valeur;
                    questionBase.Result = valeur;
                }

            }
        }

        /// <summary>
        /// Méthode qui fait appel à chaque changement de question du fauteuil
        /// </summary>
        /// <param name="questionBase"></param>
        private void CurrentQuestionBase_ResultChangedEvent(QuestionBase questionBase)
        {
            // The event is static, so this runs for changes on any QuestionBase. The message is
            // cleared before anything else is decided.
            AucunCalculMsgVisibility = false;

            var client = Item.IdClientNavigation ?? _dataService.ListeClientsWithEtudes[Item.IdClient];
            // The legal departure date is computed on a thread-pool task and the handler waits for
            // it; this happens on every answer change, even before the empty-answer exit.
            var dateDepartLegale = Task.Run<DateTime>(() => RetraiteHelper.CalculDateDepartLegale(client, Item, aps, _dataWebApiService)).Result;

            // En cas d'accidentee du travail on recalcule en mettant le requerant inapte pour ne plus avoir de decote
            if (EstInapte)
            {
                if (Item.Reponses.Any(r => r.CodeQuestion == (int)ECodeQuestion.ETUDE_REQUERANT_INAPTITUDE))
                {
                    // When the computed age at that date equals 62, the applicant inaptitude
                    // answer is set to "Non" for a second computation and then written back as
                    // "Oui".
                    if (62 == DatetimeHelper.CalculerAge(client.DateDeNaissance.Value, dateDepartLegale))
                    {
                        Item.Reponses.First(r => r.CodeQuestion == (int)ECodeQuestion.ETUDE_REQUERANT_INAPTITUDE).Valeur = "Non";
                        dateDepartLegale = Task.Run<DateTime>(() => RetraiteHelper.CalculDateDepartLegale(client, Item, aps, _dataWebApiService)).Result;
                        Item.Reponses.First(r => r.CodeQuestion == (int)ECodeQuestion.ETUDE_REQUERANT_INAPTITUDE).Valeur = "Oui";
                    }
                }
            }

            int questionId = questionBase.QuestionId;

            // Test si question vide dans le cas de la première question
            if (string.IsNullOrEmpty(questionBase.Result))
                return;

            // Gestion des preco des questions du fauteuil
            if (QuestionsQuestionnaireCER.Any(qq => qq.IdEcranQuestionsNavigation.CodeQuestion == questionId) && ListEcranDeQuestions.Any(obj => obj.CodeQuestion == questionId && obj.CodeEcran != CODE_ECRAN_TAB_CER))
            {
                DisplayResult = false;
                PreconisationTxt = string.Empty;
                LimitesTxt = string.Empty;

                // No on a preliminary question goes to QuestionANon.
                if (questionBase.Result.ToLower() == "non" || questionBase.Result.ToString().ToLower() == "false")
                {
                    QuestionANon(questionId);
                    return;
                }
                else if (questionBase.Result.ToLower() == "oui" || questionBase.Result.ToString().ToLower() == "true")
                {

                    // Yes resets and collapses every questionnaire question with a higher Ordre,
                    // then requests the recommendation for the answered question. For example,
                    // answering the question of Ordre 2 clears those of Ordre 3 and 4.
                    var questionCurrentQuestion = QuestionsQuestionnaireCER.FirstOrDefault(qq => qq.IdEcranQuestionsNavigation.CodeQuestion == questionId);
                    var ordreCurrentQuestion = questionCurrentQuestion.Ordre;

                    // On récupère toutes les questions de la séquence avec une valeure d'ordre supérieur a la question courante
                    IEnumerable<QuestionQuestionnaire> questionCERAbbowOrdre = QuestionsQuestionnaireCER.Where(qq => qq.Ordre > ordreCurrentQuestion);
                    CollpseAndReinitQuestionAbbowOrdre(questionCERAbbowOrdre);

                    TraiterQuestionLiberalise(questionId);

                    return;
                }
            }
            else if (NewTableauCERVisibility && questionId != 1541)
            {
                // Gestion des preco du tableau
                if (ListQuestionsNouveauTableauCER.Any(qb => qb.Result != null && qb.Result.ToLower() == "oui") || questionBase.Result.ToLower() == "oui")
                {
                    // on reinit tous les choix des regimes a non
                    QuestionBase.ResultChangedEvent -= CurrentQuestionBase_ResultChangedEvent;
                    ListQuestionsNouveauTableauCER.Where(qb => qb.QuestionId != questionId).ToList().ForEach(qb => qb.Result = "Non");
                    QuestionBase.ResultChangedEvent += CurrentQuestionBase_ResultChangedEvent;
                    RaisePropertyChanged("ListQuestionsNouveauTableauCER");
                    if (TauxDeLiquidation >= 50 && DateDepartEnCours >= dateDepartLegale)
                    {
                        GetNextQuestion((int)ERubriquesRetraite.QUESTION_RUPTURE_CONVENTIONNELLE);
                    }
                }
                else if (ListQuestionsNouveauTableauCER.All(qb => qb.Result != null && qb.Result.ToLower() == "non") && questionId != (int)ERubriquesRetraite.QUESTION_AUTRE_REGIME)
                {
                    return;
                }

                // Career entries whose regime defines both employer questions; they decide whether
                // the salary box is needed.
                var acRegimeAvecAutreMemeEmployeurEnCours = Carriere.Where(ac => ac.Regime.QuestionAutreEmployeur.HasValue && ac.Regime.QuestionMemeEmployeur.HasValue);
                // On bloc car les questions du fauteuil ne sont pas obligatoires
                if (questionId != (int)ERubriquesRetraite.QUESTION_AUTRE_REGIME)
                {
                    TraiterQuestionSauf1540(dateDepartLegale, questionId, acRegimeAvecAutreMemeEmployeurEnCours);
                }
                // Si on répond aux deux question à oui dans le tableau la question 1540 disparait du coup on fait un traitement particullier pour la gérer
                else
                {
                    // The other-regime question hides the results, resets the capped display and
                    // is handled on its own.
                    DisplayResult = false;
                    AffichagePlafonneParDefaut();
                    TraiterQuestion1540(questionBase);
                }
            }
        }

        /// <summary>
        /// Gestion des preco pour les questions à non du fauteuil o affiche "Pas d'aide aux choix
        /// </summary>
        private void QuestionANon(int questionId)
        {
            // No on any preliminary question other than DOSSIER_CER reveals its follow-up. No on
            // DOSSIER_CER switches to the capped display, with the salary box only when the
            // selected table question is an employer question of a career regime; in that case the
            // calculation waits for the calculate button.
            if (questionId != (int)ERubriquesRetraite.DOSSIER_CER)
            {
                GetNextQuestion(questionId);
            }
            else
            {
                var questionTabOui = ListQuestionsNouveauTableauCER.FirstOrDefault(qb => qb.Result.ToLower() == "oui" || qb.Result.ToString().ToLower() == "true");
                var isRegimErpAndCSPNRAC = false;

                if (questionTabOui != null)
                {
                    var carriereErpRac = Carriere.Where(ac => ac.Regime.QuestionAutreEmployeur.HasValue && ac.Regime.QuestionMemeEmployeur.HasValue).FirstOrDefault(ac => ac.Regime.QuestionAutreEmployeur == questionTabOui.QuestionId || ac.Regime.QuestionMemeEmployeur == questionTabOui.QuestionId);

                    if (carriereErpRac != null)
                    {
                        isRegimErpAndCSPNRAC = true;
                    }
                }

                AffichagePourPlafonne(isRegimErpAndCSPNRAC);

                if (!isRegimErpAndCSPNRAC)
                {
                    CalculerCERPlafonne();
                }
            }
        }

        /// <summary>
        /// Méthode qui traite toutes les questions du fauteuil sauf la question 1540
        /// </summary>
        /// <param name="dateDepartLegale"></param>
        /// <param name="questionId"></param>
        /// <param name="acRegimeAvecAutreMemeEmployeurEnCours"></param>
        private void TraiterQuestionSauf1540(DateTime dateDepartLegale, int questionId, IEnumerable<AnneeCarriere> acRegimeAvecAutreMemeEmployeurEnCours)
        {
            DisplayResult = false;
            // Acts only when the rate is below 50 or departure precedes the legal date; otherwise
            // the results simply stay hidden.
            if (TauxDeLiquidation < 50 || DateDepartEnCours < dateDepartLegale)
            {
                if (QuestionSalaireMoyen1541 != null)
                {
                    // This check also sets the salary error on a visible empty box. With a usable
                    // visible salary the capped calculation starts at once, and the box stays
                    // shown when the answered question is an employer question of a career regime.
                    if (VerifierQuestionsSalairesMoyen() && QuestionSalaireMoyen1541.IsVisible)
                    {
                        CalculerCERPlafonne();
                        if (acRegimeAvecAutreMemeEmployeurEnCours.Any(ac =>
                                ac.Regime.QuestionMemeEmployeur == questionId ||
                                ac.Regime.QuestionAutreEmployeur == questionId))
                        {
                            AffichagePourPlafonne(true);
                        }
                        else
                        {
                            AffichagePourPlafonne(false);
                        }

                        return;
                    }
                    else
                    {
                        // Without a usable salary, an employer question shows the salary box and
                        // waits for the button; any other question hides the box and calculates
                        // immediately.
                        if (acRegimeAvecAutreMemeEmployeurEnCours.Any(ac =>
                            ac.Regime.QuestionMemeEmployeur == questionId ||
                            ac.Regime.QuestionAutreEmployeur == questionId))
                        {
                            AffichagePourPlafonne(true);
                        }
                        else
                        {
                            AffichagePourPlafonne(false);
                            CalculerCERPlafonne();
                        }
                    }

                }
            }
        }

        private void TraiterQuestion1540(QuestionBase questionBase)
        {
            // Yes clears the second-part answers, hides the EST_TNS block and runs the capped
            // calculation.
            if (questionBase.Result.ToLower() == "oui" || questionBase.Result.ToString().ToLower() == "true")
            {
                ListQuestionBaseDeuxiemePartie.ForEach(qb => qb.Result = null);
                Question1401Visibility = false;
                CalculerCERPlafonne();
                return;
            }
            else if (questionBase.Result.ToLower() == "non" || questionBase.Result.ToString().ToLower() == "false")
            {
                // No shows the message. For the other-regime question it also clears the selection
                // and sets every regime question to "non" with the handler detached.
                AucunCalculMsgVisibility = true;

                if (questionBase.QuestionId == (long)ERubriquesRetraite.QUESTION_AUTRE_REGIME)
                {
                    // Désactiver les évênements pour éviter de rentrer dans toutes les logiques ci dessous
                    QuestionBase.ResultChangedEvent -= CurrentQuestionBase_ResultChangedEvent;
                    SelectedRegimePoursuivi = null;

                    foreach (var qb in AllQuestionsRegimes)
                    {
                        qb.Result = "non";
                    }
                    QuestionBase.ResultChangedEvent += CurrentQuestionBase_ResultChangedEvent;
                }

                QuestionBase.ResultChangedEvent -= CurrentQuestionBase_ResultChangedEvent;
                ListQuestionBaseDeuxiemePartie.ForEach(qb => qb.Result = null);
                QuestionBase.ResultChangedEvent += CurrentQuestionBase_ResultChangedEvent;

                // With all arguments null, SaveCER leaves the recommendation rubrics alone,
                // removes the stored limit rubric, refreshes rubric 527232 and saves the study.
                SaveCER(null, null, null);
                return;
            }
        }

        /// <summary>
        /// Méthode permettant de remettre les question à valeur par défatu de l'affichage plafonné
        /// </summary>
        private void AffichagePlafonneParDefaut()
        {
            BtCalculerVisibility = false;
            QuestionSalaireMoyenVisibility = false;
        }

        /// <summary>
        /// Méthode permettant d'afficher le bouton de calcul plafonné et, si demandé, la question du salaire moyen
        /// </summary>
        private void AffichagePourPlafonne(bool questionSalaireMoyenVisibility)
        {
            BtCalculerVisibility = true;
            QuestionSalaireMoyenVisibility = questionSalaireMoyenVisibility;
        }

        /// <summary>
        /// Méthode qui gère le passage à la question suivante du fauteuil
        /// </summary>
        private void GetNextQuestion(int questionId)
        {
            // Past the rupture question the sequence continues only once the table is showing;
            // before that, reaching the rupture question opens the table stage instead and resets
            // the capped display.
            if (questionId != (int)ERubriquesRetraite.QUESTION_RUPTURE_CONVENTIONNELLE || (questionId == (int)ERubriquesRetraite.QUESTION_RUPTURE_CONVENTIONNELLE && NewTableauCERVisibility))
            {
                // The follow-up is the non-nested entry whose parent screen has this question code
                // and which is not its own parent.
                QuestionQuestionnaire nextQuestionQuestionnaireCER = QuestionsQuestionnaireCER.FirstOrDefault
                    (qq => qq.IsNested == false && qq.IdEcranQuestion != qq.IdEcranQuestionParent && qq.IdEcranQuestionsParentNavigation.CodeQuestion == questionId);

                // Si on a un pour prochaine question dans l'algo
                if (nextQuestionQuestionnaireCER != null)
                {
                    var nextQuestion = ListQuestionBasesCER.FirstOrDefault(qb => qb.QuestionId == nextQuestionQuestionnaireCER.IdEcranQuestionsNavigation.CodeQuestion);
                    if (nextQuestion != null)
                    {
                        nextQuestion.Visibility = Visibility.Visible;
                        // Reaching EST_TNS also shows its block.
                        AffichageParticulier(nextQuestion);
                    }
                }
            }
            else
            {
                AffichagePlafonneParDefaut();
                NewTableauCERVisibility = true;
            }
        }

        /// <summary>
        /// Méthode qui gère l'affichage des questions à des endroit particuliers
        /// </summary>
        private void AffichageParticulier(QuestionBase nextQuestion)
        {
            if (nextQuestion.QuestionId == (int)ERubriquesRetraite.EST_TNS)
            {
                Question1401Visibility = true;
            }
        }

        public override void RaisePropertyChanged([CallerMemberName] string propertyName = null)
        {
            // Each notification first syncs QuestionsPrealablesVisibility. When that value
            // changes, its setter re-enters this override, which finds the same value and stops at
            // the setter's equality check.
            if (NewTableauCERVisibility)
                QuestionsPrealablesVisibility = false;
            else
                QuestionsPrealablesVisibility = true;
            base.RaisePropertyChanged(propertyName);
        }

        /// <summary>
        /// Méthode qui gère les traitements à effectuer suivant la question du tableuu selectionnée
        /// </summary>
        private async void TraiterQuestionLiberalise(int questionId)
        {
            // The chosen regime type is written into the hypothesis first, so the request carries
            // it.
            RemplirQuestions1538ChoixRegime();

            // DOSSIER_CER or EST_TNS gives the plain recommendation, the rupture question gives
            // the CET recommendation and other ids do nothing. Being async void, callers continue
            // before the request ends.
            switch (questionId)
            {
                case (int)ERubriquesRetraite.DOSSIER_CER:
                case (int)ERubriquesRetraite.EST_TNS:
                    AffichagePlafonneParDefaut();
                    await CalculerPreconisation((int)ERubriquesRetraite.RRC_DATE_PREMIERE_LIQ_CER, null);
                    return;
                case (int)ERubriquesRetraite.QUESTION_RUPTURE_CONVENTIONNELLE:
                    await CalculerPreconisation((int)ERubriquesRetraite.RRC_DATE_PREMIERE_LIQ_CER_CET, null);
                    return;

            }
        }

        /// <summary>
        /// Méthode permettant de calculer les resultat final au CER après avoir sélectionné un regime
        /// </summary>
        private async void CalculerCERPlafonne()
        {
            // ERP_NO and RAC_NO regimes also request the 5-year limit and then refresh rubric
            // 527232; other regimes get only the RSA recommendation.
            TypeReponseListes reponseSelectionnee = RemplirQuestions1538ChoixRegime();
            if (reponseSelectionnee.IdDansLaListe == (int)ETypeReponse.ERP_NO || reponseSelectionnee.IdDansLaListe == (int)ETypeReponse.RAC_NO)
            {
                await CalculerPreconisation((int)ERubriquesRetraite.RRC_DATE_PREMIERE_LIQ_CER_RSA, (int)ERubriquesRetraite.RRC_DATE_PREMIERE_LIQ_CER_5_ANS);
                CalculerConditionAffichageLImites();
            }
            else
            {
                await CalculerPreconisation((int)ERubriquesRetraite.RRC_DATE_PREMIERE_LIQ_CER_RSA, null);
            }
            DisplayResult = true;
        }

        private void CalculerConditionAffichageLImites()
        {
            var client = Item.IdClientNavigation ?? _dataService.ListeClientsWithEtudes[Item.IdClient];
            // Only careers without a hypothesis id are sent, and the service call for rubric
            // 527232 is waited on synchronously.
            var calcul = new CalculRetraiteJsonFormatter(Item.Reponses, Item.AnneeCarrieres.Where(ac => !ac.IdHypothese.HasValue).ToList(),
                                Item.HypotheseEnCours, client, false, _dataWebApiService.ValeurValidationTrimestreCotiseFutur, Item);

            List<int> listIdRub = new List<int>();
            int idRubCALimite = 527232;
            listIdRub.Add(idRubCALimite);
            calcul.SetRubriques(listIdRub);

            List<Rubrique> listRub = WebDataService.ValidateRubriques(calcul).Result;

            // The stored rubric 527232 is replaced by the new one, or the new one is added; First
            // throws if the response lacks it. The study is saved afterwards.
            Rubrique rubriques = Item.HypotheseEnCours.ResultatHypothese.First().Rubrique.FirstOrDefault(rub => rub.Id == idRubCALimite);

            if (rubriques == null)
            {
                Item.HypotheseEnCours.ResultatHypothese.First().Rubrique.Add(listRub.First(rub => rub.Id == idRubCALimite));
            }
            else
            {
                Item.HypotheseEnCours.ResultatHypothese.First().Rubrique.Remove(rubriques);
                Item.HypotheseEnCours.ResultatHypothese.First().Rubrique.Add(listRub.First(rub => rub.Id == idRubCALimite));
            }

            _dataService.SauvegarderEtude(Item, false, true);
        }

        /// <summary>
        /// Les Questions Liberalise entre parenthèse sont visible suivant la position des autres regroupement de
        /// questions
        /// </summary>
        private TypeReponseListes RemplirQuestions1538ChoixRegime()
        {
            // Writes the selected question's list index into the hypothesis
            // TYPE_REGIME_RETRAITE_CER answer, adding the answer if missing. For example, a
            // question tagged with the ERP_NO entry stores that entry's IdDansLaListe as text. The
            // Tag must be a TypeReponseListes.
            var reponseSelectionnee = ListQuestionsNouveauTableauCER.FirstOrDefault(qb => qb.Result.ToLower() == "oui" || qb.Result.ToString().ToLower() == "true");
            if (reponseSelectionnee != null)
            {
                TypeReponseListes typeReponseListes = reponseSelectionnee.Tag as TypeReponseListes;

                ReponseHypothese reponseHypothese = Item.HypotheseEnCours.Reponses.FirstOrDefault(rep => rep.CodeQuestion == ((int)ECodeQuestion.TYPE_REGIME_RETRAITE_CER));
                if (reponseHypothese != null)
                {
                    reponseHypothese.Valeur = typeReponseListes.IdDansLaListe.ToString();
                }
                else
                {
                    Item.HypotheseEnCours.Reponses.Add(new ReponseHypothese((int)ECodeQuestion.TYPE_REGIME_RETRAITE_CER, typeReponseListes.IdDansLaListe.ToString()));
                }

                return typeReponseListes;
            }

            // With no yes answer an empty TypeReponseListes is returned and the hypothesis is left
            // unchanged.
            return new TypeReponseListes();
        }

        /// <summary>
        /// reset les question qui ne sont plus après l'ordre de la question passer en paramètre
        /// </summary>
        /// <param name="questionCERAbbowOrdre"></param>
        private void CollpseAndReinitQuestionAbbowOrdre(IEnumerable<QuestionQuestionnaire> questionCERAbbowOrdre)
        {
            //Désactiver les évênements pour éviter de rentrer dans toutes les logiques ci dessous
            QuestionBase.ResultChangedEvent -= CurrentQuestionBase_ResultChangedEvent;
            //Réinit des valeurs et collapse des questions
            foreach (var qb in ListQuestionBasesCER)
            {
                // Questions whose code appears among the later-ordered entries get a null Result
                // and are collapsed while the handler is detached.
                if (questionCERAbbowOrdre.Any(qcer => qcer.IdEcranQuestionsNavigation.CodeQuestion == qb.QuestionId))
                {
                    qb.Result = null;
                    qb.Visibility = Visibility.Collapsed;
                }
            }
            //Activer les évênements
            QuestionBase.ResultChangedEvent += CurrentQuestionBase_ResultChangedEvent;
        }

        /// <summary>
        /// Méthode de flush de l'application quand on quitte le CER
        /// </summary>
        public override void OnNavigateFrom()
        {
            try
            {
                // The screenshot goes to Temp/CER under the reports folder as CER.<client
                // id>.<study id>.<hypothesis id>.png, for example CER.12.34.56.png;
                // SupprimerScreenShotCER relies on this dotted layout.
                var pathSave = Path.Combine(App.PathRapports, "Temp", "CER");
                if (!Directory.Exists(pathSave))
                {
                    Directory.CreateDirectory(pathSave);
                }
                var pathfilepng = string.Format(pathSave + @"\CER.{0}.{1}.{2}.png", Item.IdClient, Item.Id, Item.HypotheseEnCours.Id);
                ScreenshotHelper.CreateBitmapFromVisual(ScreenCER, pathfilepng);
                // Not awaited, since it is async void, so ReInit runs before CaCERCalculees is
                // filled.
                EnregistrerCACER();
                // Detached before ReInit so that clearing the controls triggers no handling.
                QuestionBase.ResultChangedEvent -= CurrentQuestionBase_ResultChangedEvent;
                ReInit();
                base.OnNavigateFrom();
            }
            catch (Exception ex)
            {
                // Any failure is logged, and the remaining cleanup, including base.OnNavigateFrom,
                // is skipped.
                LogHelper.MessageError(ex);
            }

        }
        /// <summary>
        /// Les fonctions de validations sont des singleton
        /// Si on quite le calcul sans valider, le validateur n'est pas reinitialisé
        /// </summary>
        public void ReInit()
        {
            // Stage flags are reset and every list is emptied in place, so views bound to these
            // same instances see them empty. The future salary answer goes back to "0".
            NewTableauCERVisibility = false;
            PreconisationTxt = string.Empty;
            LimitesTxt = string.Empty;
            DisplayResult = false;
            Question1401Visibility = false;
            AucunCalculMsgVisibility = false;
            QuestionAutreRegime1540 = null;
            QuestionSalaireMoyen1541 = null;

            ListQuestionBasesCER.Clear();
            ListQuestionsBaseInfosCER.Clear();
            ListQuestionsNouveauTableauCER.Clear();
            ListQuestionBasePremierePartie.Clear();
            ListQuestionBaseDeuxiemePartie.Clear();
            EntetesNouveauTableauCER.Clear();
            LignesTableauNouveauCER.Clear();
            AllEcransQuestion.Clear();

            if (Item.Reponses.Any(rep => rep.CodeQuestion == (int)ECodeQuestion.FUTURE_ESTIMATION_SALAIRE))
                Item.Reponses.First(rep => rep.CodeQuestion == (int)ECodeQuestion.FUTURE_ESTIMATION_SALAIRE).Valeur = "0";

            // Calls Cleanup on the instance registered in the locator.
            ViewModelLocator.CumulEmploiRetraiteVM.Cleanup();
        }

        private async void EnregistrerCACER()
        {
            // Passes Item.IdClientNavigation without the ListeClientsWithEtudes fallback used
            // elsewhere, and requests three rubrics whose results go into CaCERCalculees instead
            // of the hypothesis.
            CalculRetraiteJsonFormatter calcul = new CalculRetraiteJsonFormatter(Item.Reponses, Item.AnneeCarrieres.ToList(),
                                 Item.HypotheseEnCours, Item.IdClientNavigation, false, _dataWebApiService.ValeurValidationTrimestreCotiseFutur, Item);

            List<int> listIdRub = new List<int>
            {
                (int)ERubriquesRetraite.RRC_DATE_PREMIERE_LIQ_RGBASE_CA_CER_CALCULEE_SANS_CER,
                (int)ERubriquesRetraite.RRC_CA_CER,
                (int)ERubriquesRetraite.RRC_DATE_PREMIERE_LIQUIDATION_SANS_CER
            };
            calcul.SetRubriques(listIdRub);
            CaCERCalculees = await WebDataService.ValidateRubriques(calcul);

        }


        public void SupprimerScreenShotCER(Hypothese hypotheseEnCours)
        {
            var pathSave = Path.Combine(App.PathRapports, "Temp", "CER");
            var dirSave = new DirectoryInfo(pathSave);
            if (dirSave.Exists)
            {
                var fileCER = dirSave.GetFiles();
                if (fileCER != null && fileCER.Any())
                {
                    foreach (var fileinfo in fileCER)
                    {
                        // Deletes only the first file whose fourth dotted segment equals the
                        // hypothesis id. For example, CER.12.34.56.png splits into CER, 12, 34, 56
                        // and png, so index 3 is 56. A name with fewer than four segments makes
                        // the index throw.
                        if (fileinfo.Name.Split('.')[3] == hypotheseEnCours.Id.ToString())
                        {
                            File.Delete(fileinfo.FullName);
                            return;
                        }
                    }
                }
            }
        }


        /// <summary>
        /// Méthode permettant de clear les question quand on utilise le back (Dordabexn temporaire)
        /// </summary>
        private void ClearQuestionsBase(List<QuestionBase> listQuestionsBases)
        {
            foreach (var qb in listQuestionsBases)
            {
                // Choice questions get the "null" marker and other controls an empty string,
                // matching how each kind is read as unanswered.
                if (qb is QuestionChoice)
                {
                    (qb as QuestionChoice).Result = "null";
                }
                else
                {
                    qb.Result = string.Empty;
                }
            }
        }

        /// <summary>
        /// Méthode utile pour créer le tableau du CER
        /// </summary>
        private List<Tuple<string, List<QuestionBase>, List<QuestionBase>, List<QuestionBase>>> GetQuestionsGroupForTableauCER(List<QuestionBase> lesQuestions, List<AnneeCarriere> carrieres)
        {
            // A null career gives an empty table.
            if (carrieres == null)
            {
                return new List<Tuple<string, List<QuestionBase>, List<QuestionBase>, List<QuestionBase>>>();
            }

            var questionBaseGroupTableauCER = new List<Tuple<string, List<QuestionBase>, List<QuestionBase>, List<QuestionBase>>>();

            var carrieresRegimes = (carrieres.Select(obj => obj.Regime)).ToList();
            List<QuestionBase> questionBaseGroupTableauCERColumn1 = new List<QuestionBase>();
            List<QuestionBase> questionBaseGroupTableauCERColumn2 = new List<QuestionBase>();
            List<QuestionBase> questionBaseGroupTableauCERColumn3 = new List<QuestionBase>();


            if (lesQuestions != null)
            {
                // The three column lists are reused for every regime and copied with ToList when a
                // row is added, so each row owns its own lists.
                foreach (var regime in carrieresRegimes)
                {
                    questionBaseGroupTableauCERColumn1.Clear();
                    questionBaseGroupTableauCERColumn2.Clear();
                    questionBaseGroupTableauCERColumn3.Clear();

                    foreach (var question in lesQuestions)
                    {
                        // Only column 1 is passed; questions matching this regime's same- or
                        // other-employer question go into it.
                        GetQuestionForNouveauTableauCer(questionBaseGroupTableauCERColumn1, regime, question);
                    }



                    // A regime with no matching question adds no row. For example, a career with
                    // one private regime and one regime without employer questions yields a single
                    // row.
                    if (questionBaseGroupTableauCERColumn1.Any() || questionBaseGroupTableauCERColumn2.Any() || questionBaseGroupTableauCERColumn3.Any())
                    {
                        questionBaseGroupTableauCER.Add(new Tuple<string, List<QuestionBase>, List<QuestionBase>, List<QuestionBase>>(regime.Nom, questionBaseGroupTableauCERColumn1.ToList(), questionBaseGroupTableauCERColumn2.ToList(), questionBaseGroupTableauCERColumn3.ToList()));
                    }
                }
            }
            return questionBaseGroupTableauCER;
        }

        /// <summary>
        /// Méthode qui fait les traitements des questions par régime pour mettre les type de réponses (erp,...)
        /// </summary>
        /// <param name="questionBaseGroupTableauCERColumn"></param>
        /// <param name="regime"></param>
        /// <param name="question"></param>
        private void GetQuestionForNouveauTableauCer(List<QuestionBase> questionBaseGroupTableauCERColumn, Regime regime, QuestionBase question)
        {
            // Tags by regime group. Private base regimes (normal or forced) get REGIME_BASE_PRIVE;
            // other private regimes get ERP_NO for the other-employer question and RAC_NO for the
            // same-employer one; non-contractual regimes get CSPNRAC_NON. Other groups keep the
            // existing Tag. IdGroupeRegimes must have a value, and a control shared by two regimes
            // keeps the last Tag.
            if (question.QuestionId == regime.QuestionMemeEmployeur || question.QuestionId == regime.QuestionAutreEmployeur)
            {
                switch (regime.IdGroupeRegimes.Value)
                {
                    case EGroupeRegimes.Salaries_du_prive:
                        if (regime.Id == (int)ERegimeRetraiteBase.Base_du_privé || regime.Id == (int)ERegimeRetraiteBase.Base_du_privé_forcé)
                        {
                            question.Tag = TypeReponseListesRegimeRepris.FirstOrDefault(tp => tp.IdDansLaListe == (int)ETypeReponse.REGIME_BASE_PRIVE);
                        }
                        else if (question.QuestionId == regime.QuestionAutreEmployeur)
                        {
                            question.Tag = TypeReponseListesRegimeRepris.FirstOrDefault(tp => tp.IdDansLaListe == (int)ETypeReponse.ERP_NO);

                        }
                        else if (question.QuestionId == regime.QuestionMemeEmployeur)
                        {
                            question.Tag = TypeReponseListesRegimeRepris.FirstOrDefault(tp => tp.IdDansLaListe == (int)ETypeReponse.RAC_NO);

                        }
                        break;
                    case EGroupeRegimes.Salaries_non_contractuels:
                        question.Tag = TypeReponseListesRegimeRepris.FirstOrDefault(tp => tp.IdDansLaListe == (int)ETypeReponse.CSPNRAC_NON);
                        break;
                }
                questionBaseGroupTableauCERColumn.Add(question);
            }
        }

        private void SaveCER(int? rubPreco, int? rubLimites, List<Rubrique> resultCalculRubriques)
        {
            if (rubPreco != null)
            {
                // The stored CET, CER and RSA recommendations are removed so that only the newly
                // requested one remains; First throws if the response lacks rubPreco.
                var precoCET = Item.HypotheseEnCours.ResultatHypothese.First().Rubrique.FirstOrDefault(rub => rub.Id == (int)ERubriquesRetraite.RRC_DATE_PREMIERE_LIQ_CER_CET);
                var precoCER = Item.HypotheseEnCours.ResultatHypothese.First().Rubrique.FirstOrDefault(rub => rub.Id == (int)ERubriquesRetraite.RRC_DATE_PREMIERE_LIQ_CER);
                var caCERPlafonne = Item.HypotheseEnCours.ResultatHypothese.First().Rubrique.FirstOrDefault(rub => rub.Id == (int)ERubriquesRetraite.RRC_DATE_PREMIERE_LIQ_CER_RSA);

                if (precoCET != null)
                {
                    Item.HypotheseEnCours.ResultatHypothese.First().Rubrique.Remove(precoCET);
                }
                if (precoCER != null)
                {
                    Item.HypotheseEnCours.ResultatHypothese.First().Rubrique.Remove(precoCER);
                }
                if (caCERPlafonne != null)
                {
                    Item.HypotheseEnCours.ResultatHypothese.First().Rubrique.Remove(caCERPlafonne);
                }
                Item.HypotheseEnCours.ResultatHypothese.First().Rubrique.Add(resultCalculRubriques.First(rub => rub.Id == rubPreco));

                // Si on calcul le plafonné on rajoute les valeurs renvoyées par le webservice qui ne sont pas impactées
                if (rubPreco == (int)ERubriquesRetraite.RRC_DATE_PREMIERE_LIQ_CER_RSA)
                {
                    // For the RSA recommendation, the CER rubric from the same response is added
                    // back when present.
                    if (resultCalculRubriques.FirstOrDefault(rub => rub.Id == (int)ERubriquesRetraite.RRC_DATE_PREMIERE_LIQ_CER) != null)
                    {
                        Item.HypotheseEnCours.ResultatHypothese.First().Rubrique.Add(resultCalculRubriques.First(rub => rub.Id == (int)ERubriquesRetraite.RRC_DATE_PREMIERE_LIQ_CER));
                    }
                }
            }

            // The limit rubric is added from the response if absent. Otherwise it is replaced, and
            // when no limit was requested its value in the response is first set to "0".
            var plafondRubrique = Item.HypotheseEnCours.ResultatHypothese.First().Rubrique.FirstOrDefault(rub => rub.Id == (int)ERubriquesRetraite.RRC_DATE_PREMIERE_LIQ_CER_5_ANS);
            if (plafondRubrique == null)
            {
                var plafondCalcule = resultCalculRubriques?.FirstOrDefault(rub => rub.Id == (int)ERubriquesRetraite.RRC_DATE_PREMIERE_LIQ_CER_5_ANS);
                if (plafondCalcule != null)
                {
                    Item.HypotheseEnCours.ResultatHypothese.First().Rubrique.Add(plafondCalcule);
                }
            }
            else
            {
                Item.HypotheseEnCours.ResultatHypothese.First().Rubrique.Remove(plafondRubrique);

                if (resultCalculRubriques != null)
                {
                    if (rubLimites == null)
                    {
                        resultCalculRubriques.First(rub => rub.Id == (int)ERubriquesRetraite.RRC_DATE_PREMIERE_LIQ_CER_5_ANS).Valeur = "0";
                    }
                    Item.HypotheseEnCours.ResultatHypothese.First().Rubrique.Add(resultCalculRubriques.First(rub => rub.Id == (int)ERubriquesRetraite.RRC_DATE_PREMIERE_LIQ_CER_5_ANS));
                }
            }


            var caCERPlafonneLimit = Item.HypotheseEnCours.ResultatHypothese.First().Rubrique.FirstOrDefault(rub => rub.Id == (int)ERubriquesRetraite.RRC_DATE_PREMIERE_LIQ_CER_5_ANS);
            // With no limit requested and a limit rubric remaining, rubric 527232 is set to "0"
            // (Single throws unless exactly one exists); otherwise it is recomputed from the
            // service.
            if (rubLimites == null && caCERPlafonneLimit != null)
            {
                Item.HypotheseEnCours.ResultatHypothese.First().Rubrique.Single(rub => rub.Id == 527232).Valeur = "0";
            }
            else
            {
                CalculerConditionAffichageLImites();
            }

            // The study is saved and a confirmation notification is shown after every call.
            _dataService.SauvegarderEtude(Item, false, true);
            _notificationService.Show(string.Empty, "La sauvegarde de l'étude a été effectuée.", "/TortaTix;component/images/information.png");
        }
    }
}
