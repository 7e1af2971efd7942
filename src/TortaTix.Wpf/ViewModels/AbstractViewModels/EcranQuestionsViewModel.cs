/*
 * Drives a questionnaire screen for a study. It picks the screen's question definitions from a
 * cached list, groups them by category, builds one control per question and binds each control to
 * the stored answer of either the study or one of its hypotheses. Display conditions and default
 * values are not computed locally. The rubrique codes attached to the screen's questions are sent
 * with the study data to the remote calculation service, and the rubriques it returns decide which
 * questions collapse and which empty answers get filled. Validation checks required answers
 * locally first, then asks the same service which validation rubriques fail. A fill call must run
 * before the commands and validation, because it sets the screen code, the code lists and the
 * groups they all read.
 */
#region

using TortaTix.Wpf.Asserts.JsonFormatter;
using TortaTix.Wpf.Converters;
using TortaTix.Wpf.Factory;
using TortaTix.Wpf.Helpers;
using TortaTix.Wpf.Services;
using TortaTix.Wpf.Services.Interfaces;
using Welvovo.Controls.Base.ControlesUtilisateur.Questions;
using Welvovo.Model.Entity;
using Welvovo.Model.STATUTREM;
using GalaSoft.MvvmLight;
using GalaSoft.MvvmLight.Command;
using CommunityToolkit.Mvvm.DependencyInjection;
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using System.Threading.Tasks;
using System.Windows;
using System.Windows.Data;
using System.Windows.Input;
using Client = Welvovo.Model.Entity.Client;
using EMission = Welvovo.Model.Entity.EMission;

#endregion

namespace TortaTix.Wpf.ViewModels.AbstractViewModels
{
    /// <summary>
    /// Base for screen view models whose Item is an Etude. Several members cast Item further to
    /// EtudeSrem, so the concrete item must be one on the paths that use them.
    /// </summary>
    public abstract class EcranQuestionsViewModel<T> : NavigationFrameViewModel<T> where T : Etude
    {
        /// <summary>
        /// Set to true by CanVerif as soon as a required question, or one with validation
        /// conditions, is checked. Nothing in this class sets it back to false, so from then on
        /// CanVerif returns true for any argument.
        /// </summary>
        protected bool CanValidateEcran;
        private readonly TortaTix.Wpf.Services.Interfaces.IDataWebApiService _dataWebApiService;
        /// <summary>
        /// Code of the screen last loaded by a fill call or by GetEcranReponsesDatas.
        /// TraiterEcranDonneesComplementaires and GetCurrentCodeEcran read it, and it stays empty
        /// until the first load.
        /// </summary>
        private string currentCodeEcran = string.Empty;
        protected TortaTix.Wpf.Services.IWebDataService aps;
        /// <summary>
        /// First control of the first group on the BRCE_DonCompl screen, captured once by
        /// TraiterEcranDonneesComplementaires and then kept for the life of the instance.
        /// </summary>
        protected global::Welvovo.Controls.Base.ControlesUtilisateur.Questions.QuestionTextBox FirstQuestionTxtBox;
        /// <summary>
        /// Holder of the answers for the screen being built: the study itself or one of its
        /// hypotheses. GetEtudeOrHypotheseByCodeEcran chooses it from the screen code, and an
        /// unknown code leaves the previous holder in place.
        /// </summary>
        private CollectionsReponsesEtAnneeCarrieres EtudeOrHypothese;
        /// <summary>
        /// All screen-question definitions, loaded once in the constructor. Every fill call filters
        /// this list by screen code instead of asking the data service again.
        /// </summary>
        protected readonly List<EcranQuestions> ListEcranDeQuestions;

        /// <summary>
        /// Stores the services used later. The notification service is accepted but not kept by
        /// this constructor.
        /// </summary>
        protected EcranQuestionsViewModel(IDataService dataService,
            IWebDataService webDataService,
            INotificationService notificationService,
            IDataWebApiService dataWebApiService)
        
        {
            aps = webDataService;
            _dataService = dataService;
            _dataWebApiService = dataWebApiService;
            ListEcranDeQuestions = _dataService.GetEcranQuestions();
        }

        public IDataService _dataService { get; protected set; }

        /// <summary>
        /// True while a fill call runs. Both the success path and the catch block reset it, and the
        /// property raises no change notification.
        /// </summary>
        public bool IsLoading { get; set; }

        /// <summary>
        /// Reassigned once per category during a fill, so afterwards it holds only the controls of
        /// the last category processed; the STATUTREM fill then sets it to every control of the
        /// screen. CalculerConditionsAffichageStatutRem and RemplireQuestionText1258 read it.
        /// </summary>
        public List<global::Welvovo.Controls.Base.ControlesUtilisateur.Questions.QuestionBase> LesQuestions
        {
            get => _LesQuestions;
            set
            {
                // Compares references only. Assigning a new list notifies even when its contents
                // are equal, while changing the same list in place notifies nothing.
                if (_LesQuestions == value)
                    return;

                _LesQuestions = value;
                RaisePropertyChanged(LesQuestionsPropertyName);
            }
        }

        public List<global::Welvovo.Controls.Base.ControlesUtilisateur.Questions.QuestionGroupAbstract>
            LesQuestionsGroup
        {
            get => _LesQuestionsGroup;
            set
            {
                // The Clear() at the start of a fill raises no notification. The view refreshes
                // only when the newly built list is assigned after the category loop.
                if (_LesQuestionsGroup == value)
                    return;

                _LesQuestionsGroup = value;
                RaisePropertyChanged(LesQuestionsGroupPropertyName);
            }
        }

        /// <summary>
        /// Rubrique codes whose returned value means "hide". Each control's Visibility is bound
        /// one-way to this property through ConditionAffichageToVisibilityConverter, with the
        /// control's own condition code as parameter, so assigning a new list re-evaluates every
        /// control at once.
        /// </summary>
        public List<int> ConditonsAffichage
        {
            get => _conditonsAffichage;
            set
            {
                if (_conditonsAffichage == value)
                    return;

                _conditonsAffichage = value;
                RaisePropertyChanged(ConditonsAffichagePropertyName);
            }
        }

        public Dictionary<int, int> ValeursParDefauts
        {
            get => _ValeursParDefauts;
            set
            {
                if (_ValeursParDefauts == value)
                    return;

                _ValeursParDefauts = value;
                RaisePropertyChanged(ValeursParDefautsPropertyName);
            }
        }

        /// <summary>
        /// Receives the first validation condition of each question built during a fill, and is
        /// cleared at the start of each fill.
        /// </summary>
        public List<ConditionValidationQuestion> LesConditionsDeValidation
        {
            get => _LesConditionsDeValidation;
            set
            {
                if (_LesConditionsDeValidation == value)
                    return;

                _LesConditionsDeValidation = value;
                RaisePropertyChanged(LesConditionsDeValidationPropertyName);
            }
        }

        /// <summary>
        /// Created lazily once and shared by all controls. CreateControlsQuestions attaches it to
        /// required questions only; the Statut Rem builder also attaches it to questions that carry
        /// validation conditions.
        /// </summary>
        public RelayCommand<global::Welvovo.Controls.Base.ControlesUtilisateur.Questions.QuestionBase>
            VerifQuestionObligatoireCommand =>
            verifQuestionObligatoireCommand ??
            (verifQuestionObligatoireCommand =
                new RelayCommand<QuestionBase>(ExecuteVerifCommand, CanVerif));

        private bool CanVerif(global::Welvovo.Controls.Base.ControlesUtilisateur.Questions.QuestionBase questionBase)
        {
            if (questionBase != null && (questionBase.Obligatoire ||
                                         questionBase.ConditionValidation != null &&
                                         questionBase.ConditionValidation.Any()))
            {
                CanValidateEcran = true;
            }

            return CanValidateEcran;
        }

        /// <summary>
        /// Declared async void so it fits RelayCommand. Validate catches its own exceptions and
        /// reports the outcome through the control's Error and EnErreur, so the returned bool is
        /// discarded here.
        /// </summary>
        private async void ExecuteVerifCommand(global::Welvovo.Controls.Base.ControlesUtilisateur.Questions.QuestionBase questionBase)
        {
            await Validate(questionBase);
        }

        /// <summary>
        /// Handed to every control by PopulateControlQuestion. SetRefreshDefaultValue marks which
        /// control asks for new defaults when its value changes.
        /// </summary>
        public RelayCommand<global::Welvovo.Controls.Base.ControlesUtilisateur.Questions.QuestionBase> DefaultValueCommand =>
            relayCommand ??
            (relayCommand = new RelayCommand<global::Welvovo.Controls.Base.ControlesUtilisateur.Questions.QuestionBase>(ExecuteDefaultValueCommand,
                CanExecuteDefaultValueCommand));

        /// <summary>
        /// The argument is ignored and every queued default is requested again with no hypothesis,
        /// so on the STATUTREM path the formatter receives a null hypothesis. Exceptions are logged
        /// here so they do not escape the async void handler.
        /// </summary>
        private async void ExecuteDefaultValueCommand(QuestionBase question)
        {
            try
            {
                await SetDefaultValues();
            }
            catch (Exception exception)
            {
                LogHelper.MessageError(exception);
            }
        }

        /// <summary>
        /// Enabled only when the current screen declared at least one default-value rubrique code.
        /// Each fill call rebuilds that list.
        /// </summary>
        private bool CanExecuteDefaultValueCommand(global::Welvovo.Controls.Base.ControlesUtilisateur.Questions.QuestionBase question)
        {
            return _codesRubriquesValeurParDefaut.Any();
        }

        public RelayCommand<global::Welvovo.Controls.Base.ControlesUtilisateur.Questions.QuestionBase> ConditionAffichageCommand =>
            _conditionAffichageCommand ??
            (_conditionAffichageCommand =

                new RelayCommand<global::Welvovo.Controls.Base.ControlesUtilisateur.Questions.QuestionBase>(ExecuteConditionAffichageCommand,
                    CanExecuteConditionAffichageCommand));

        private async void ExecuteConditionAffichageCommand(QuestionBase question)
        {
            await CalculerConditionsAffichage(question);
        }

        /// <summary>
        /// Returns false while PopulateControlQuestion pushes a stored answer into a control
        /// through the Result binding. Loading saved values therefore does not start a service call
        /// for each question.
        /// </summary>
        private bool CanExecuteConditionAffichageCommand(global::Welvovo.Controls.Base.ControlesUtilisateur.Questions.QuestionBase question)
        {
            if (!CanCalculCondAff)
                return false;
            return _codeRubriquesConditionAffichage.Any();
        }

        /// <summary>
        /// Only the RETRAITE and PREVOYANCE missions are handled; for any other mission the call
        /// does nothing. The question is null when a fill calls this method, so the follow-ups that
        /// depend on the triggering question are skipped in that case.
        /// </summary>
        protected async Task CalculerConditionsAffichage(global::Welvovo.Controls.Base.ControlesUtilisateur.Questions.QuestionBase question)
        {
            try
            {
                switch (Item.MissionId)
                {
                    case EMission.SR:
                    {
                        // The formatter carries the study answers, career years, current
                        // hypothesis and client. SetRubriques then limits the request to the
                        // screen's condition codes.
                        var calculRetraiteJsonFormatter = new CalculRetraiteJsonFormatter(Item.Reponses,
                            Item.AnneeCarrieres.ToList(),
                            Item.HypotheseEnCours, _dataService.GetClient(Item.IdClient),
                            false, _dataWebApiService.ValeurValidationTrimestreCotiseFutur, Item);
                        var listWebApiValuesNotNull = _codeRubriquesConditionAffichage.ToList();
                        calculRetraiteJsonFormatter.SetRubriques(listWebApiValuesNotNull);

                        var retraiteCalcul = await aps.ValidateRubriques(calculRetraiteJsonFormatter);
                        // A code is hidden when the service returns it with Valeur "0". Example:
                        // codes 10 and 20 are sent, 10 comes back "0" and 20 comes back "1", so
                        // ConditonsAffichage becomes [10] and the questions bound with parameter
                        // 10 collapse. A null response gives an empty list, which shows every
                        // conditional question.
                        ConditonsAffichage =
                            retraiteCalcul
                                ?.Where(r => _codeRubriquesConditionAffichage.Contains(r.Id) && r.Valeur == "0")
                                .Select(r => r.Id).ToList() ?? new List<int>();

                        // Must run after ConditonsAffichage is assigned. It reads each control's
                        // Visibility, which the bound converters update when that property
                        // changes, and it hides a group whose questions are all collapsed.
                        QuestionGroupVisibility();

                        // Answering "Non" to question 1493 empties the results of every other
                        // question in the group that contains it.
                        if (question != null && question.QuestionId == 1493 && question.Result == "Non")
                        {
                            NettoyerReponsesRegimesSuppEnRente();
                        }

                        TraiterEcranDonneesComplementaires();

                        // Static event, so handlers attached through any instance of this closed
                        // generic type are notified.
                        ConditionAffichageChangedEvent?.Invoke();

                        // Only a change to question 1254 relabels question 1258, using the
                        // hypothesis answer to 1254.
                        if (question?.QuestionId == 1254)
                            RemplireQuestionText1258();
                        break;
                    }

                    case EMission.AP:
                    {
                        Mouse.OverrideCursor = Cursors.Wait;

                        var calculPrevoyanceJsonFormatter = new CalculPrevoyanceJsonFormatter(
                            _dataService.GetClient(Item.IdClient), Item,
                            Item.HypotheseEnCours);
                        var listWebApiValuesNotNullAp = _codeRubriquesConditionAffichage.ToList();
                        calculPrevoyanceJsonFormatter.SetRubriques(listWebApiValuesNotNullAp);

                        var calculAp = await aps.ValidateRubriquesAP(calculPrevoyanceJsonFormatter);
                        ConditonsAffichage =
                            calculAp?.Where(r => _codeRubriquesConditionAffichage.Contains(r.Id) && r.Valeur == "0")
                                .Select(r => r.Id).ToList() ?? new List<int>();

                        // Unlike the retirement branch, this branch does not recompute group
                        // visibility. It passes the triggering question to the event and leaves
                        // any further visibility work to the event's subscribers.
                        ConditionAffichageAPChangedEvent?.Invoke(question);

                        Mouse.OverrideCursor = null;

                        break;
                    }
                }
            }

            catch (Exception exception)
            {
                LogHelper.MessageError(exception);
                Mouse.OverrideCursor = null;
            }
        }

        /// <summary>
        /// Runs the same service round trip for STATUTREM with the given hypothesis, but with a
        /// broader hiding rule: a returned value of "0", or an empty or null value, hides the code.
        /// The result is written directly to each control's Visibility rather than through
        /// ConditonsAffichage, and group visibility is not recomputed here.
        /// </summary>
        protected async Task CalculerConditionsAffichageStatutRem(Hypothese hypotheseEnCour)
        {
            try
            {
                Mouse.OverrideCursor = Cursors.Wait;

                var client = _dataService.GetClient(Item.IdClient);

                var calculStatutRemJsonFormatter = new CalculStatutRemJsonFormatter(_dataService, client,
                    Item, hypotheseEnCour);
                var listWebApiValuesNotNullAp = _codeRubriquesConditionAffichage.ToList();
                calculStatutRemJsonFormatter.SetRubriques(listWebApiValuesNotNullAp);

                var calculAp = await aps.ValidateRubriquesSREM(calculStatutRemJsonFormatter);

                var conditionsAffichage =
                    calculAp?.Where(r => _codeRubriquesConditionAffichage.Contains(r.Id) &&
                                         (r.Valeur == "0" || string.IsNullOrEmpty(r.Valeur))).Select(r => r.Id).ToList() ??
                    new List<int>();

                // Only the controls in LesQuestions are updated. A control whose condition code is
                // not in the list is made visible again.
                foreach (var qb in LesQuestions)
                {
                    if (conditionsAffichage.Exists(code =>
                        code == qb.CodeRubriqueConditionAffichage))
                        qb.Visibility = Visibility.Collapsed;
                    else
                        qb.Visibility = Visibility.Visible;
                }

                CalculerConditionsAffichageStatutRemChangedEvent?.Invoke();

                Mouse.OverrideCursor = null;
            }

            catch (Exception exception)
            {
                LogHelper.MessageError(exception);
                Mouse.OverrideCursor = null;
            }
        }

        /// <summary>
        /// Sets the label of question 1258 from the hypothesis answer to 1254: 1 monthly, 2 every
        /// two months, 3 quarterly, 4 half-yearly, 5 yearly. Any other number leaves the label
        /// unchanged. A non-numeric value, or no answer to 1254 at all, makes this method throw,
        /// and CalculerConditionsAffichage logs the exception.
        /// </summary>
        private void RemplireQuestionText1258()
        {
            var rente = LesQuestions.FirstOrDefault(q => q.QuestionId == 1258);

            if (rente == null)
                return;

            switch (Convert.ToInt32(Item.HypotheseEnCours.Reponses.FirstOrDefault(r =>
                                            r.CodeQuestion == 1254)
                                        .Valeur))
            {
                case 1:
                    rente.QuestionText = "Montant de la rente viagère mensuelle à obtenir";
                    break;

                case 2:
                    rente.QuestionText = "Montant de la rente viagère bimestrielle à obtenir";
                    break;

                case 3:
                    rente.QuestionText = "Montant de la rente viagère trimestrielle à obtenir";
                    break;

                case 4:
                    rente.QuestionText = "Montant de la rente viagère semestrielle à obtenir";
                    break;

                case 5:
                    rente.QuestionText = "Montant de la rente viagère annuelle à obtenir";
                    break;
            }
        }

        /// <summary>
        /// Finds the first group that contains question 1493 and empties Result on all its other
        /// questions. The casts require each group's Questions to be a List&lt;QuestionBase&gt; and
        /// throw otherwise, which the caller logs.
        /// </summary>
        private void NettoyerReponsesRegimesSuppEnRente()
        {
            var frameGroup =
                LesQuestionsGroup.FirstOrDefault(g =>
                    ((List<QuestionBase>) g.Questions).Any(q => q.QuestionId == 1493));
            if (frameGroup != null)
            {
                foreach (var qb in ((List<QuestionBase>) frameGroup.Questions).Where(q => q.QuestionId != 1493))
                {
                    qb.Result = "";
                }
            }
        }

        /// <summary>
        /// On the BRCE_DonCompl screen, keeps the first control of the first group as a
        /// QuestionTextBox. It is assigned only while still null. A first control of another type
        /// makes the cast throw, and CalculerConditionsAffichage logs that exception.
        /// </summary>
        private void TraiterEcranDonneesComplementaires()
        {
            if (currentCodeEcran == "BRCE_DonCompl")
            {
                var QuestionsGroup = LesQuestionsGroup.FirstOrDefault();
                if (QuestionsGroup != null)
                {
                    var firstQuestionModelCome = QuestionsGroup.Questions.Cast<QuestionBase>().FirstOrDefault();
                    if (firstQuestionModelCome != null && FirstQuestionTxtBox == null)
                        FirstQuestionTxtBox = (QuestionTextBox)firstQuestionModelCome;
                }
            }
        }

        /// <summary>
        /// Loads a screen: clears the previous groups and conditions, selects the screen's
        /// definitions, fills the condition and default code lists, builds one group per category,
        /// and then applies display conditions and defaults, both of which need the controls to
        /// exist. A call written as (service, code, situation) binds to the other overload, so this
        /// one receives a situation only as its fourth argument.
        /// </summary>
        public virtual async Task FillEcranQuestionsDatas(IDataService _dataService, string CODE_ECRAN,
            ETypeQuestionGroup typeQuestionGroup = ETypeQuestionGroup.Normal, Situation situation = null)
        {
            try
            {
                IsLoading = true;
                LesQuestionsGroup.Clear();
                LesConditionsDeValidation.Clear();

                ListeQuestionsObligatoires.Clear();
                eqsAvecCodesValeurParDefaut.Clear();

                currentCodeEcran = CODE_ECRAN;
                var ecranQuestions = ListEcranDeQuestions.Where(obj => obj.CodeEcran == CODE_ECRAN);

                // OrderBy is stable, so the later sort by category order keeps this per-question
                // order inside each category, and GroupBy emits groups in order of first
                // appearance. Example: question A with Ordre 1 in a category of order 2 and
                // question B with Ordre 2 in a category of order 1 put B's category first.
                ecranQuestions = ecranQuestions.OrderBy(eq => eq.Ordre);

                // Definitions without a category are left out of the groups, but their condition
                // and default codes are still collected below.
                var eqsGroupebyCategories = ecranQuestions.Where(eq => eq.CodeCategorieNavigation != null)
                    .OrderBy(eq => eq.CodeCategorieNavigation.Ordre)
                    .GroupBy(obj => obj.CodeCategorie);

                // Must run before the controls are built, because both commands' CanExecute checks
                // and the calls after the loop read these lists.
                RemplirListConditionsAffichages(ecranQuestions);
                RemplirListDefaultValues(ecranQuestions);

                var questionGroupsTemp = new List<QuestionGroupAbstract>();
                foreach (var eqGroupByIdCategorie in eqsGroupebyCategories)
                {
                    var CategorieQuestion = new CategorieQuestion();
                    // A group whose key is null keeps a freshly created CategorieQuestion instead
                    // of one loaded from the data service.
                    if (eqGroupByIdCategorie.Key != null)
                    {
                        CategorieQuestion = _dataService.GetCategorieQuestion((int) eqGroupByIdCategorie.Key);
                    }

                    // Reassigned for each category, so the view is notified once per group built.
                    LesQuestions = new List<QuestionBase>();
                    LesQuestions = CreateControlsQuestions(_dataService,
                        eqGroupByIdCategorie.Select(obj => obj),
                        CODE_ECRAN);

                    switch (typeQuestionGroup)
                    {
                        case ETypeQuestionGroup.Normal:
                            // Groups start collapsed. Their visibility is decided after the loop,
                            // once the display conditions are known.
                            questionGroupsTemp.Add(new QuestionGroup
                            {
                                Questions = LesQuestions,
                                GroupName = CategorieQuestion.Libelle,
                                Visibility = Visibility.Collapsed
                            });
                            break;
                        case ETypeQuestionGroup.Optimiseur:
                            questionGroupsTemp.Add(new QuestionGroupTypeOptimiseur
                            {
                                Questions = LesQuestions,
                                GroupName = CategorieQuestion.Libelle,
                                Visibility = Visibility.Collapsed
                            });
                            break;
                    }
                }

                LesQuestionsGroup = questionGroupsTemp;

                // With condition codes, the service decides visibility. Without them, a group is
                // shown when it has a name and at least one visible question.
                if (_codeRubriquesConditionAffichage.Any())
                {
                    await CalculerConditionsAffichage(null);
                }
                else
                {
                    QuestionGroupVisibility();
                }

                // Defaults are applied after the display conditions. The situation may be null:
                // the retirement path ignores the hypothesis, and the STATUTREM path forwards
                // null.
                if (_codesRubriquesValeurParDefaut.Any())
                {
                    await SetDefaultValues(situation?.HypotheseEnCours);
                }

                IsLoading = false;
            }
            catch (Exception exception)
            {
                // A failure before the groups are assigned leaves the previous, already cleared
                // groups in place. The exception is logged and reported rather than rethrown, so
                // awaiting callers never see it.
                IsLoading = false;
                LogHelper.MessageFatal(exception);
                App.InsightHelper.TrackNonFatalExceptions(exception);
            }
        }

        /// <summary>
        /// STATUTREM variant. Answers come from the study or from the given situation's current
        /// hypothesis, and controls receive their values once through StatutRemHelper or local
        /// defaults instead of a Result binding. Display conditions go through
        /// CalculerConditionsAffichageStatutRem. This overload sets no group visibility itself, so
        /// groups keep the Collapsed value given at creation. situationEnCours is dereferenced
        /// without a null check.
        /// </summary>
        public virtual async Task FillEcranQuestionsDatas(IDataService _dataService, string CODE_ECRAN,
            Situation situationEnCours, ETypeQuestionGroup typeQuestionGroup = ETypeQuestionGroup.Normal)
        {
            try
            {
                IsLoading = true;
                LesQuestionsGroup.Clear();
                LesConditionsDeValidation.Clear();

                ListeQuestionsObligatoires.Clear();
                eqsAvecCodesValeurParDefaut.Clear();

                currentCodeEcran = CODE_ECRAN;
                var ecranQuestions = ListEcranDeQuestions.Where(obj => obj.CodeEcran == CODE_ECRAN);

                ecranQuestions = ecranQuestions.OrderBy(eq => eq.Ordre);

                var eqsGroupebyCategories = ecranQuestions.Where(eq => eq.CodeCategorieNavigation != null)
                    .OrderBy(eq => eq.CodeCategorieNavigation.Ordre)
                    .GroupBy(obj => obj.CodeCategorie);

                RemplirListConditionsAffichages(ecranQuestions);
                RemplirListDefaultValues(ecranQuestions);

                var questionGroupsTemp = new List<QuestionGroupAbstract>();
                foreach (var eqGroupByIdCategorie in eqsGroupebyCategories)
                {
                    var CategorieQuestion = new CategorieQuestion();
                    if (eqGroupByIdCategorie.Key != null)
                    {
                        CategorieQuestion = _dataService.GetCategorieQuestion((int) eqGroupByIdCategorie.Key);
                    }

                    LesQuestions = new List<QuestionBase>();
                    LesQuestions = CreateControlsQuestionsStatutRem(_dataService,
                        eqGroupByIdCategorie.Select(obj => obj),
                        CODE_ECRAN,
                        situationEnCours);

                    switch (typeQuestionGroup)
                    {
                        case ETypeQuestionGroup.Normal:
                            questionGroupsTemp.Add(new QuestionGroup
                            {
                                Questions = LesQuestions,
                                GroupName = CategorieQuestion.Libelle,
                                Visibility = Visibility.Collapsed
                            });
                            break;
                        case ETypeQuestionGroup.Optimiseur:
                            questionGroupsTemp.Add(new QuestionGroupTypeOptimiseur
                            {
                                Questions = LesQuestions,
                                GroupName = CategorieQuestion.Libelle,
                                Visibility = Visibility.Collapsed
                            });
                            break;
                    }
                }

                LesQuestionsGroup = questionGroupsTemp;
                LesQuestions = questionGroupsTemp.SelectMany(g => g.Questions.Cast<QuestionBase>()).ToList();

                if (_codeRubriquesConditionAffichage.Any())
                {
                    await CalculerConditionsAffichageStatutRem(situationEnCours.HypotheseEnCours);
                }

                if (_codesRubriquesValeurParDefaut.Any())
                {
                    await SetDefaultValues(situationEnCours.HypotheseEnCours);
                }

                IsLoading = false;
            }
            catch (Exception exception)
            {
                IsLoading = false;
                LogHelper.MessageFatal(exception);
                App.InsightHelper.TrackNonFatalExceptions(exception);
            }
        }

        /// <summary>
        /// Copies each saved value back onto the study answer with the same question code. Saved
        /// answers with no match, and study answers with no saved copy, are left unchanged. Only
        /// the study's Reponses are restored, never those of a hypothesis.
        /// </summary>
        protected void RemettreLesReponsesinitiales()
        {
            if (TempReponsesAuxQuestions != null)
                foreach (var reponse in TempReponsesAuxQuestions)
                {
                    var tempRep = Item.Reponses.FirstOrDefault(rep => rep.CodeQuestion == reponse.CodeQuestion);
                    if (tempRep != null) tempRep.Valeur = reponse.Valeur;
                }
        }

        /// <summary>
        ///     Obtient les valeurs par defaut venant du WEB
        /// </summary>
        /// <param name="codesRubriquesValeurParDefaut"></param>
        /// <returns></returns>
        protected async Task<List<Rubrique>> ObtenirValeurParDefautRetraite(List<int> codesRubriquesValeurParDefaut)
        {
            // Used for every mission except STATUTREM_ACCES, so the retirement formatter also
            // serves the other missions here. SetDefaultValues uses the Id of each returned
            // rubrique as a key into eqsAvecCodesValeurParDefaut.
            var calculRetraiteJsonFormatter = new CalculRetraiteJsonFormatter(Item.Reponses,
                Item.AnneeCarrieres.ToList(),
                Item.HypotheseEnCours, _dataService.GetClient(Item.IdClient),
                false, _dataWebApiService.ValeurValidationTrimestreCotiseFutur, Item);
            calculRetraiteJsonFormatter.SetRubriques(codesRubriquesValeurParDefaut);
            return await aps.ValidateRubriques(calculRetraiteJsonFormatter);
        }

        /// <summary>
        ///     Obtient les valeurs par defaut venant du WEB
        /// </summary>
        /// <param name="codesRubriquesValeurParDefaut"></param>
        /// <returns></returns>
        protected async Task<List<Rubrique>> ObtenirValeurParDefautStatutRem(List<int> codesRubriquesValeurParDefaut,
            Hypothese hypotheseEnCours)
        {
            // Same request built with the STATUTREM formatter. The hypothesis comes from the
            // caller and may be null when defaults are refreshed through DefaultValueCommand.
            var calculStatutRemJsonFormatter = new CalculStatutRemJsonFormatter(
                _dataService, _dataService.GetClient(Item.IdClient),
                Item, hypotheseEnCours);

            calculStatutRemJsonFormatter.SetRubriques(codesRubriquesValeurParDefaut);
            return await aps.ValidateRubriquesSREM(calculStatutRemJsonFormatter);
        }

        /// <summary>
        ///     Remplit la liste d'integer des codesRubriquesValeurParDefaut
        /// </summary>
        /// <param name="listEcranQuestions"></param>
        protected void RemplirListDefaultValues(IEnumerable<EcranQuestions> listEcranQuestions)
        {
            // DefaultValue holds a rubrique code, not the value itself. The code is sent to the
            // service, and the returned rubrique with that Id supplies the value. Duplicate codes
            // are kept in the list.
            _codesRubriquesValeurParDefaut = listEcranQuestions
                .Where(eq => eq.DefaultValue.HasValue)
                .Select(eq => (int) eq.DefaultValue).ToList();
        }


        /// <summary>
        ///     Remplit la liste des integer des conditions d'affichages
        /// </summary>
        /// <param name="listEcranQuestions"></param>
        protected void RemplirListConditionsAffichages(IEnumerable<EcranQuestions> listEcranQuestions)
        {
            // Rebuilt on every fill from the screen's definitions, including those without a
            // category. An empty result skips the display-condition round trip and disables
            // ConditionAffichageCommand.
            _codeRubriquesConditionAffichage =
                listEcranQuestions.Where(eq => eq.CodeRubriqueConditionAffichage.HasValue)
                    .Select(eq =>
                        (int) eq.CodeRubriqueConditionAffichage).ToList();
        }

        /// <summary>
        ///     Methode qui applique les conditions d'affichages aux Groupes
        /// </summary>
        private void QuestionGroupVisibility()
        {
            // Because && binds before ||, a group collapses when its list has no visible question
            // or when its name is null or empty. A group whose Questions is not a
            // List<QuestionBase> is judged by its name alone. Example: a named group whose three
            // questions are all collapsed is hidden, and an unnamed group is always hidden.
            foreach (var questionGroup in LesQuestionsGroup)
            {
                var questions = questionGroup.Questions as List<QuestionBase>;
                if (questions != null && !questions.Any(obj => obj.Visibility == Visibility.Visible) ||
                    string.IsNullOrEmpty(questionGroup.GroupName))
                {
                    questionGroup.Visibility = Visibility.Collapsed;
                }
                else
                {
                    questionGroup.Visibility = Visibility.Visible;
                }
            }
        }

        /// <summary>
        ///     Permet d'utiliser le concept de type dynamique pour joindre les Hypotheses et ReponseHypothese + Etudes et Reponses
        /// </summary>
        /// <returns></returns>
        public object DynamicEtudeOrHypothese()
        {
            // Returns the same object typed as Hypothese or Etude, so callers working through
            // dynamic reach the matching Reponses collection. A holder that is neither type yields
            // null.
            return EtudeOrHypothese is Hypothese ? (object) (EtudeOrHypothese as Hypothese) : EtudeOrHypothese as Etude;
        }

        /// <summary>
        /// Empties the stored value of every answer whose control is collapsed, so hidden questions
        /// do not keep old answers, and ties each such answer to the holder's client and to its
        /// hypothesis or study. Members are resolved at runtime through dynamic and throw
        /// RuntimeBinderException when missing. Controls of every group of the screen are checked.
        /// </summary>
        public virtual void GetEcranReponsesDatas(IDataService _dataService, string CODE_ECRAN)
        {
            currentCodeEcran = CODE_ECRAN;
            GetEtudeOrHypotheseByCodeEcran(currentCodeEcran);
            dynamic EtudeOrHypothese = DynamicEtudeOrHypothese();
            foreach (dynamic reponse in ((IEnumerable) EtudeOrHypothese.Reponses).Cast<dynamic>())
            {
                if (LesQuestionsGroup != null && LesQuestionsGroup.SelectMany(g => g.Questions.Cast<QuestionBase>()).Any(obj =>
                    obj.QuestionId == reponse.CodeQuestion &&
                    obj.Visibility == Visibility.Collapsed))
                {
                    reponse.Valeur = string.Empty;
                    reponse.IdClient = EtudeOrHypothese.IdClient;
                    reponse.IdClientNavigation = EtudeOrHypothese.IdClientNavigation;
                    if (EtudeOrHypothese is Hypothese)
                        reponse.IdHypothese = EtudeOrHypothese.Id;
                    else
                        reponse.IdEtude = Item.Id;
                }
            }
        }

        /// <summary>
        /// Builds the controls of one category in definition order. For each definition it resolves
        /// the answer holder, loads the question, records its first validation condition and
        /// creates the control through the factory. It then binds visibility to ConditonsAffichage,
        /// read-only state to IsReadOnly, and Result two-way to the answer's Valeur. Any exception
        /// discards the whole category and returns an empty list, so that group shows no questions.
        /// </summary>
        protected List<global::Welvovo.Controls.Base.ControlesUtilisateur.Questions.QuestionBase> CreateControlsQuestions(
            IDataService dataService,
            IEnumerable<EcranQuestions> ecranQuestions, string current_CODE_ECRAN)
        {
            try
            {
                var listQuestionsControlsTemp = new List<global::Welvovo.Controls.Base.ControlesUtilisateur.Questions.QuestionBase>();
                // indexTab starts at 0 and becomes each control's TabIndex. indexVisuQuestion
                // starts at 1 and is passed with questionsCount to the factory, so the second of
                // five questions receives 2 and 5.
                var indexTab = 0;
                var indexVisuQuestion = 0;
                var questionsCount = ecranQuestions.Count();
                foreach (var unEcranQuestion in ecranQuestions)
                {
                    indexVisuQuestion = indexVisuQuestion + 1;

                    global::Welvovo.Controls.Base.ControlesUtilisateur.Questions.QuestionBase controlQuestion = null;

                    // Sets EtudeOrHypothese, which GetReponse below and the binding setup both
                    // read.
                    GetEtudeOrHypotheseByCodeEcran(current_CODE_ECRAN);

                    var question = dataService.GetQuestion(unEcranQuestion.CodeQuestion.Value);
                    GetConditionValidationQuestion(LesConditionsDeValidation, question);
                    var uneReponse = EtudeOrHypothese.GetReponse(question.Code);

                    //STATUTREM
                    if (Item.MissionId == EMission.SREM)
                    {
                        // On StatutREM_RecEnv, an empty or "0" study answer is replaced by the
                        // answer from the current situation's hypothesis. Item must then be an
                        // EtudeSrem.
                        if (unEcranQuestion.CodeEcran == "StatutREM_RecEnv")
                        {
                            if (uneReponse.Valeur == "0" || string.IsNullOrEmpty(uneReponse.Valeur))
                            {
                                //les reponses situation en cours
                                uneReponse = (Item as EtudeSrem).SituationActuelle.HypotheseEnCours.GetReponse(question.Code);
                            }
                        }
                    }

                    controlQuestion = ControlQuestionFactory.Create(Item.MissionId, _dataService, unEcranQuestion,
                        controlQuestion, question, indexVisuQuestion, questionsCount);

                    // AttachedReponse always comes from the study's Reponses, even when the bound
                    // answer belongs to a hypothesis. It is null when the study has no answer for
                    // the code.
                    controlQuestion.AttachedReponse = Item.Reponses.FirstOrDefault(rep =>
                        rep.CodeQuestion == question.Code);
                    controlQuestion.AttachedEcranQuestion = unEcranQuestion;
                    controlQuestion.ConditionAffichageCommand = ConditionAffichageCommand;
                    if (question.ConditionValidationQuestion.Any())
                        controlQuestion.ConditionValidation = question.ConditionValidationQuestion.ToList();
                    if (question.EstObligatoire)
                    {
                        controlQuestion.VerificationCommand = VerifQuestionObligatoireCommand;
                    }

                    // Each control gets its own binding to this view model, with its own
                    // display-condition code as the converter parameter.
                    var bindingConditionAffichage = new Binding(ConditonsAffichagePropertyName)
                    {
                        Mode = BindingMode.OneWay,
                        Converter = new Wpf.Converters.ConditionAffichageToVisibilityConverter(),
                        ConverterParameter = unEcranQuestion.CodeRubriqueConditionAffichage,
                        Source = this
                    };

                    // The tuple gives the converter the question, the control and the answer
                    // collection of the chosen holder. Its collection type follows the holder:
                    // ReponseHypothese for a hypothesis, Reponse for a study.
                    dynamic params_q_EtudeOrHypothese;

                    if (EtudeOrHypothese is Hypothese)
                        params_q_EtudeOrHypothese =
                            new Tuple<Question, QuestionBase, ICollection<ReponseHypothese>>(question, controlQuestion,
                                ((Hypothese) EtudeOrHypothese).Reponses);
                    else
                        params_q_EtudeOrHypothese =
                            new Tuple<Question, QuestionBase, ICollection<Reponse>>(question, controlQuestion,
                                ((Etude) EtudeOrHypothese).Reponses);

                    // Binds the control to the Valeur of the answer found above. With TwoWay,
                    // edits flow back through the converter into that same answer object.
                    var bindingResult = new Binding("Valeur")
                    {
                        Mode = BindingMode.TwoWay,
                        Converter = new ResultPropertyToReponseConverter(),
                        ConverterParameter = params_q_EtudeOrHypothese ,
                        Source = uneReponse
                    };
                    var bindingReadOnly = new Binding(IsReadOnlyPropertyName)
                    {
                        Mode = BindingMode.OneWay,
                        Source = this
                    };


                    if (string.IsNullOrEmpty(question.Aide))
                    {
                        controlQuestion.QuestionHelpVisibility = Visibility.Collapsed;
                    }

                    var hypoteseTemp2 = EtudeOrHypothese as Hypothese;

                    // On StatutREM_RecEnv, questions 625, 632 and 1995 only display their answer.
                    // The binding is one-way and the answer is not added to the holder, so edits
                    // to these controls are not written back.
                    if (Item.MissionId == EMission.SREM &&
                        unEcranQuestion.CodeEcran == "StatutREM_RecEnv" &&
                        (question.Code == 625 || question.Code == 632 || question.Code == 1995))
                    {
                        bindingResult.Mode = BindingMode.OneWay;
                    }
                    else
                    {
                        // In every other case, the answer is added to the holder's collection when
                        // no answer with that code is present yet.
                        AddReponsesForEtudeOrHypothese(question, hypoteseTemp2);
                    }

                    // The three bindings are applied inside PopulateControlQuestion, which also
                    // guards the Result binding with CanCalculCondAff.
                    PopulateControlQuestion(indexTab, controlQuestion, question, bindingResult, bindingConditionAffichage,
                        bindingReadOnly, ConditionAffichageCommand, DefaultValueCommand);
                    ValeurParDefautReponse(uneReponse, question, unEcranQuestion, controlQuestion);

                    listQuestionsControlsTemp.Add(controlQuestion);

                    indexTab += 1;
                }

                return listQuestionsControlsTemp;
            }
            catch (Exception exception)
            {
                LogHelper.MessageFatal(exception);
                App.InsightHelper.TrackNonFatalExceptions(exception);
                return new List<QuestionBase>();
            }
        }

        /// <summary>
        /// Acts on an empty or missing answer, and always on questions 803, 1015, 479 and 1980.
        /// When the definition has a default-value rubrique code, the control is queued under that
        /// code; otherwise a local value is seeded: "0" for non-required numeric entries and for
        /// percentage entries, "Non" for ICOPIER. Example: two questions sharing code 7 end up in
        /// one list under key 7, and both receive the single value returned for 7.
        /// </summary>
        private void ValeurParDefautReponse(Reponse uneReponse, Question question, EcranQuestions unEcranQuestion,
            QuestionBase controlQuestion)
        {
            if (uneReponse == null || string.IsNullOrEmpty(uneReponse.Valeur) ||
                question.Code == 803 || question.Code == 1015 || question.Code == 479 || question.Code == 1980)
            {
                //Recuperation des codes valeurs par défaut pour les rubriques web et init 

                if (unEcranQuestion.DefaultValue.HasValue &&
                    !eqsAvecCodesValeurParDefaut.ContainsKey((int) unEcranQuestion.DefaultValue))
                {
                    eqsAvecCodesValeurParDefaut.Add((int) unEcranQuestion.DefaultValue,
                        new List<QuestionBase>
                        {
                            controlQuestion
                        });
                }
                else if (unEcranQuestion.DefaultValue.HasValue)
                {
                    eqsAvecCodesValeurParDefaut[(int) unEcranQuestion.DefaultValue].Add(controlQuestion);
                }
                else if (!unEcranQuestion.DefaultValue.HasValue && !question.EstObligatoire &&
                         question.TypeReponse == Question.ETypeReponse.Numerique ||
                         question.TypeReponse == Question.ETypeReponse.Pourcentage)
                {
                    controlQuestion.Result = "0";
                }
                else if (!unEcranQuestion.DefaultValue.HasValue)
                {
                    if (question.TypeReponse == Question.ETypeReponse.ICOPIER)
                        controlQuestion.Result = "Non";
                }
            }
        }

        /// <summary>
        /// Builds the controls of one STATUTREM category. There is no Result binding: each control
        /// is filled once from the answer found. That answer comes from the study when it holds one
        /// of type Etude for the code, otherwise from the situation's current hypothesis, otherwise
        /// it stays null. A failure returns an empty list, as in CreateControlsQuestions.
        /// </summary>
        protected List<global::Welvovo.Controls.Base.ControlesUtilisateur.Questions.QuestionBase> CreateControlsQuestionsStatutRem(
            IDataService dataService,
            IEnumerable<EcranQuestions> ecranQuestions, string current_CODE_ECRAN, Situation situationEnCours)
        {
            try
            {
                var listQuestionsControlsTemp = new List<global::Welvovo.Controls.Base.ControlesUtilisateur.Questions.QuestionBase>();
                var indexTab = 0;
                var indexVisuQuestion = 0;
                var quesionsCount = ecranQuestions.Count();

                foreach (var unEcranQuestion in ecranQuestions)
                {
                    indexVisuQuestion = indexVisuQuestion + 1;

                    global::Welvovo.Controls.Base.ControlesUtilisateur.Questions.QuestionBase controlQuestion = null;

                    GetEtudeOrHypotheseByCodeEcran(current_CODE_ECRAN);

                    var question = dataService.GetQuestion(unEcranQuestion.CodeQuestion.Value);
                    GetConditionValidationQuestion(LesConditionsDeValidation, question);
                    Reponse uneReponse = null;

                    if (Item.Reponses.Any(p => p.CodeQuestion == question.Code && p.TypeReponse == ETypeReponse.Etude))
                    {
                        uneReponse = Item.Reponses.FirstOrDefault(p => p.CodeQuestion == question.Code && p.TypeReponse == ETypeReponse.Etude);
                    }
                    else if (situationEnCours.HypotheseEnCours.Reponses.Any(p => p.CodeQuestion == question.Code))
                    {
                        uneReponse = situationEnCours.HypotheseEnCours.Reponses.FirstOrDefault(p =>
                            p.CodeQuestion == question.Code);
                    }


                    controlQuestion = ControlQuestionFactory.Create(Item.MissionId, _dataService, unEcranQuestion,
                        controlQuestion, question, indexVisuQuestion, quesionsCount);
                    // Unlike the retirement builder, the control here also carries its screen code
                    // and answer type, and no AttachedReponse or AttachedEcranQuestion is set.
                    controlQuestion.CodeEcranRattache = current_CODE_ECRAN;
                    controlQuestion.TypeReponse = question.TypeReponse;
                    controlQuestion.ConditionAffichageCommand = ConditionAffichageCommand;

                    if (question.ConditionValidationQuestion != null &&
                        question.ConditionValidationQuestion.Any())
                    {
                        controlQuestion.ConditionValidation = question.ConditionValidationQuestion.ToList();
                        controlQuestion.VerificationCommand = VerifQuestionObligatoireCommand;
                    }

                    if (question.EstObligatoire)
                    {
                        controlQuestion.VerificationCommand = VerifQuestionObligatoireCommand;
                    }

                    var bindingConditionAffichage = new Binding(ConditonsAffichagePropertyName)
                    {
                        Mode = BindingMode.OneWay,
                        Converter = new Wpf.Converters.ConditionAffichageToVisibilityConverter(),
                        ConverterParameter = unEcranQuestion.CodeRubriqueConditionAffichage,
                        Source = this
                    };
                    var bindingReadOnly = new Binding(IsReadOnlyPropertyName)
                    {
                        Mode = BindingMode.OneWay,
                        Source = this
                    };


                    if (string.IsNullOrEmpty(question.Aide))
                    {
                        controlQuestion.QuestionHelpVisibility = Visibility.Collapsed;
                    }

                    PopulateControlQuestionStatutRem(indexTab, controlQuestion, question, bindingConditionAffichage,
                        bindingReadOnly, ConditionAffichageCommand, DefaultValueCommand);

                    //STATUTREM
                    if (question.Code == 1966 && !string.IsNullOrEmpty(situationEnCours.PoucentagePartsDetenues))
                    {
                        StatutRemHelper.RemplirReponseQuestionStatutRem(uneReponse, controlQuestion, situationEnCours,
                            question, unEcranQuestion.CodeEcran);
                    }
                    else if (uneReponse == null || string.IsNullOrEmpty(uneReponse.Valeur))
                    {
                        if (unEcranQuestion.DefaultValue.HasValue &&
                            !eqsAvecCodesValeurParDefaut.ContainsKey((int) unEcranQuestion.DefaultValue))
                        {
                            eqsAvecCodesValeurParDefaut.Add((int) unEcranQuestion.DefaultValue,
                                new List<QuestionBase>
                                {
                                    controlQuestion
                                });
                        }
                        else if (unEcranQuestion.DefaultValue.HasValue)
                        {
                            eqsAvecCodesValeurParDefaut[(int) unEcranQuestion.DefaultValue].Add(controlQuestion);
                        }
                        else if (!unEcranQuestion.DefaultValue.HasValue && !question.EstObligatoire &&
                                 question.TypeReponse == Question.ETypeReponse.Numerique)
                        {
                            controlQuestion.Result = "0 €";
                        }
                        else if (!unEcranQuestion.DefaultValue.HasValue && !question.EstObligatoire &&
                                 question.TypeReponse == Question.ETypeReponse.Pourcentage)
                        {
                            controlQuestion.Result = "0 %";
                        }
                        else if (!unEcranQuestion.DefaultValue.HasValue)
                        {
                            if (question.TypeReponse == Question.ETypeReponse.ICOPIER)
                                controlQuestion.Result = "Non";
                        }
                    }
                    else
                    {
                        //STATUTREM
                        StatutRemHelper.RemplirReponseQuestionStatutRem(uneReponse, controlQuestion, situationEnCours,
                            question, unEcranQuestion.CodeEcran);
                    }

                    // The shared default rules also run, after the STATUTREM-specific ones above,
                    // when those did not already handle an empty answer.
                    if (question.Code == 1966 && !string.IsNullOrEmpty(situationEnCours.PoucentagePartsDetenues) ||
                        uneReponse != null && !string.IsNullOrEmpty(uneReponse.Valeur))
                        ValeurParDefautReponse(uneReponse, question, unEcranQuestion, controlQuestion);

                    listQuestionsControlsTemp.Add(controlQuestion);

                    indexTab += 1;
                }

                return listQuestionsControlsTemp;
            }
            catch (Exception exception)
            {
                LogHelper.MessageFatal(exception);
                App.InsightHelper.TrackNonFatalExceptions(exception);
                return new List<QuestionBase>();
            }
        }

        /// <summary>
        /// Sends every queued rubrique code in one call and writes each returned value to the
        /// controls queued under its Id, returning early when nothing is queued. The hypothesis is
        /// forwarded only for STATUTREM; other missions use the retirement formatter. A returned Id
        /// that was never queued makes the dictionary lookup throw, and the callers' catch blocks
        /// log that exception.
        /// </summary>
        internal async Task SetDefaultValues(Hypothese hypotheseEnCours = null)
        {
            if (!eqsAvecCodesValeurParDefaut.Keys.Any())
                return;
            List<Rubrique> rubriques;
            if (Item.MissionId == EMission.SREM)
            {
                rubriques =
                    await ObtenirValeurParDefautStatutRem(eqsAvecCodesValeurParDefaut.Keys.ToList(), hypotheseEnCours);
            }
            else
            {
                rubriques = await ObtenirValeurParDefautRetraite(eqsAvecCodesValeurParDefaut.Keys.ToList());
            }


            // Questions 803, 1015 and 1980 always take the returned value, overwriting any answer.
            // Question 483 takes the value times 100, so "0.25" becomes "25", and an unparsable
            // value gives "0". Question 1811 is always set to "2". Any other control is filled
            // only while still empty, using Commentaire instead of Valeur for Taux results.
            if (rubriques.Any())
                foreach (var rub in rubriques)
                    eqsAvecCodesValeurParDefaut[rub.Id].ForEach(qb =>
                    {
                        if (qb.QuestionId == 803 || qb.QuestionId == 1015 || qb.QuestionId == 1980)
                        {
                            qb.Result = rub.Valeur;
                        }
                        else if (qb.QuestionId == 483)
                        {
                            double.TryParse(rub.Valeur, out double val);
                            var percent = val * 100;
                            qb.Result = percent.ToString();
                        }
                        else if (qb.QuestionId == 1811)
                        {
                            qb.Result = "2";
                        }
                        else if (string.IsNullOrEmpty(qb.Result))
                        {
                            if (rub.TypeResultat != ETypeResultat.Pourcentage)
                                qb.Result = rub.Valeur;
                            else qb.Result = rub.Commentaire;
                        }
                    });
        }

        /// <summary>
        /// Adds the answer returned by GetReponse for the question only when the holder has no
        /// answer with that code, so rebuilding a screen does not duplicate answers. A hypothesis
        /// receives a new ReponseHypothese built from that answer; a study receives the answer
        /// object itself. hypoteseTemp2 only selects the branch.
        /// </summary>
        private void AddReponsesForEtudeOrHypothese(Question question, Hypothese hypoteseTemp2)
        {
            if (hypoteseTemp2 != null)
            {
                if (!((Hypothese)EtudeOrHypothese).Reponses.Any(obj => obj.CodeQuestion == EtudeOrHypothese
                    .GetReponse(question.Code).CodeQuestion))
                    ((Hypothese)EtudeOrHypothese).Reponses.Add(new ReponseHypothese(EtudeOrHypothese.GetReponse(question.Code)));
            }
            else
            {
                if (!((Etude)EtudeOrHypothese).Reponses.Any(obj =>
                    obj.CodeQuestion == EtudeOrHypothese.GetReponse(question.Code).CodeQuestion))
                    ((Etude)EtudeOrHypothese).Reponses.Add(EtudeOrHypothese.GetReponse(question.Code));
            }
        }

        /// <summary>
        /// Copies the question's text, help, id and required flag onto the control, sets its tab
        /// order and commands, marks it for refreshes and applies the three bindings. For question
        /// 1258, the label follows the hypothesis answer to 1254 with the same mapping as
        /// RemplireQuestionText1258, and falls back to a generic label when that answer is absent.
        /// </summary>
        protected void PopulateControlQuestion(int tabIndex, global::Welvovo.Controls.Base.ControlesUtilisateur.Questions.QuestionBase controlQuestion,
            Question question,
            Binding bindingResult,
            Binding bindingVisibility,
            Binding bindingReadOnly,
            RelayCommand<global::Welvovo.Controls.Base.ControlesUtilisateur.Questions.QuestionBase> conditionAffichageCommand,
            RelayCommand<global::Welvovo.Controls.Base.ControlesUtilisateur.Questions.QuestionBase> defaultValueCommand)
        {
            if (controlQuestion != null)
            {
                //Personalisation des questionText pour les questions sur la rentes
                if (question.Code == 1258)
                {
                    if (Item.HypotheseEnCours.Reponses.Any(r => r.CodeQuestion == 1254))
                    {
                        // A value that is null after ?. makes Convert.ToInt32 return 0, which
                        // reaches the default case and leaves the label unset.
                        switch (Convert.ToInt32(Item.HypotheseEnCours.Reponses.FirstOrDefault(r =>
                            r.CodeQuestion == 1254)?.Valeur))
                        {
                            case 1:
                                controlQuestion.QuestionText = "Montant de la rente viagère mensuelle à obtenir";
                                break;

                            case 2:
                                controlQuestion.QuestionText = "Montant de la rente viagère bimestrielle à obtenir";
                                break;

                            case 3:
                                controlQuestion.QuestionText = "Montant de la rente viagère trimestrielle à obtenir";
                                break;

                            case 4:
                                controlQuestion.QuestionText = "Montant de la rente viagère semestrielle à obtenir";
                                break;

                            case 5:
                                controlQuestion.QuestionText = "Montant de la rente viagère annuelle à obtenir";
                                break;

                            default:
                                break;
                        }
                    }
                    else
                    {
                        controlQuestion.QuestionText = "Montant de la rente viagère à obtenir";
                    }
                }
                else
                {
                    controlQuestion.QuestionText = question.Libelle;
                }

                controlQuestion.QuestionHelp = question.Aide;
                // QuestionId must be set before the two SetRefresh calls, which decide by it.
                controlQuestion.QuestionId = Convert.ToInt32(question.Code);
                controlQuestion.Obligatoire = Convert.ToBoolean(question.EstObligatoire);
                controlQuestion.TabIndex = tabIndex;
                controlQuestion.ConditionAffichageCommand = conditionAffichageCommand;
                controlQuestion.DefaultValueCommand = defaultValueCommand;
                SetRefreshConditionAffichage(controlQuestion);
                SetRefreshDefaultValue(controlQuestion);
                controlQuestion.SetBinding(QuestionBase.ReadOnlyProperty, bindingReadOnly);
                // CanCalculCondAff is false while the Result binding pushes the stored answer into
                // the control, so the display-condition command reports that it cannot run during
                // loading. It is restored immediately afterward.
                CanCalculCondAff = false;
                controlQuestion.SetBinding(QuestionBase.ResultProperty, bindingResult);
                CanCalculCondAff = true;
                controlQuestion.SetBinding(UIElement.VisibilityProperty, bindingVisibility);
            }
        }

        /// <summary>
        /// Same as PopulateControlQuestion without the Result binding and without the 1258 label
        /// rule. CanCalculCondAff is simply set to true here.
        /// </summary>
        protected void PopulateControlQuestionStatutRem(int tabIndex,
            global::Welvovo.Controls.Base.ControlesUtilisateur.Questions.QuestionBase controlQuestion,
            Question question,
            Binding bindingVisibility,
            Binding bindingReadOnly,
            RelayCommand<global::Welvovo.Controls.Base.ControlesUtilisateur.Questions.QuestionBase> conditionAffichageCommand,
            RelayCommand<global::Welvovo.Controls.Base.ControlesUtilisateur.Questions.QuestionBase> defaultValueCommand)
        {
            if (controlQuestion != null)
            {
                controlQuestion.QuestionText = question.Libelle;

                controlQuestion.QuestionHelp = question.Aide;
                controlQuestion.QuestionId = Convert.ToInt32(question.Code);
                controlQuestion.Obligatoire = Convert.ToBoolean(question.EstObligatoire);
                controlQuestion.TabIndex = tabIndex;
                controlQuestion.ConditionAffichageCommand = conditionAffichageCommand;
                controlQuestion.DefaultValueCommand = defaultValueCommand;
                SetRefreshConditionAffichage(controlQuestion);
                SetRefreshDefaultValue(controlQuestion);
                controlQuestion.SetBinding(QuestionBase.ReadOnlyProperty, bindingReadOnly);
                CanCalculCondAff = true;
                controlQuestion.SetBinding(UIElement.VisibilityProperty, bindingVisibility);
            }
        }

        /// <summary>
        /// Adds only the first condition of the question to the shared list.
        /// Verifieconditionvalidation instead reads the full condition list from each control.
        /// Exceptions are logged rather than rethrown.
        /// </summary>
        private static void GetConditionValidationQuestion(List<ConditionValidationQuestion> conditionValidationQuestions,
            Question question)
        {
            try
            {
                if (question.ConditionValidationQuestion != null &&
                    question.ConditionValidationQuestion.Any())
                {
                    conditionValidationQuestions.Add(question.ConditionValidationQuestion.First());
                }
            }
            catch (Exception exception)
            {
                LogHelper.MessageFatal(exception);
                App.InsightHelper.TrackNonFatalExceptions(exception);
            }
        }

        /// <summary>
        /// Marks the controls whose value change reruns the display conditions; every other
        /// question keeps the flag's default. A question that newly drives a display condition must
        /// be added to this list, or the screen will not react when it changes.
        /// </summary>
        private static void SetRefreshConditionAffichage(global::Welvovo.Controls.Base.ControlesUtilisateur.Questions.QuestionBase controlQuestion)
        {
            if (controlQuestion.QuestionId == 1493 || //regime additif a la retraite ?
                controlQuestion.QuestionId == 1144 || //type de produit 1
                controlQuestion.QuestionId == 1145 || //type de produit 2
                controlQuestion.QuestionId == 1682 || //salaire
                controlQuestion.QuestionId == 1683 || //salaire
                controlQuestion.QuestionId == 1684 || //salaire
                controlQuestion.QuestionId == 1812 || //societeassujet à l’IS
                controlQuestion.QuestionId == 1877 || //salarié possédant des actions ?
                controlQuestion.QuestionId == 506 || //surremuneration
                controlQuestion.QuestionId == 1823 || //regime2
                controlQuestion.QuestionId == 1824 || //regime 3
                controlQuestion.QuestionId == 1825 || //regime 4
                controlQuestion.QuestionId == 1826 || //regime 5
                controlQuestion.QuestionId == 1827 || //regime 6
                controlQuestion.QuestionId == 1820 || //salariale
                controlQuestion.QuestionId == 1821 || //salariale
                controlQuestion.QuestionId == 1822 || //salariale
                controlQuestion.QuestionId == 1830 || //patronale
                controlQuestion.QuestionId == 1831 || //patronale
                controlQuestion.QuestionId == 1832 || //patronale
                controlQuestion.QuestionId == 1833 || //patronale
                controlQuestion.QuestionId == 1834 || //patronale
                controlQuestion.QuestionId == 1835 || //patronale
                controlQuestion.QuestionId == 1836 || //patronale
                controlQuestion.QuestionId == 1837 || //patronale
                controlQuestion.QuestionId == 1838 || //patronale
                controlQuestion.QuestionId == 1839 || //patronale
                controlQuestion.QuestionId == 1132 || //fiscaliteFrequence
                controlQuestion.QuestionId == 766 || //fiscalite
                controlQuestion.QuestionId == 1135 || //fiscalite
                controlQuestion.QuestionId == 1840 || //fiscalite
                controlQuestion.QuestionId == 1724 || //hypothesedurée
                controlQuestion.QuestionId == 145 || //ageDepart
                controlQuestion.QuestionId == 146 || //taux de reversion
                controlQuestion.QuestionId == 476 || //TauxLimitationPer
                controlQuestion.QuestionId == 374 || //anneeLimitePer
                controlQuestion.QuestionId == 1254 || //profil du beneficiaire de la rente
                controlQuestion.QuestionId == 1970 || //avant-age
                controlQuestion.QuestionId == 1971 || //avant-age
                controlQuestion.QuestionId == 1972 || //avant-age
                controlQuestion.QuestionId == 1973 || //avant-age
                controlQuestion.QuestionId == 1974 || //avant-age
                controlQuestion.QuestionId == 481 ||
                controlQuestion.QuestionId == 980 || //capitalEpargneTTTTPEOuPERECO
                controlQuestion.QuestionId == 981 || //capitalEpargneTTTTPEOuPERECO
                controlQuestion.QuestionId == 982 || //capitalEpargneTTTTPEOuPERECO
                controlQuestion.QuestionId == 1292 || //contre 65

                controlQuestion.QuestionId == 1295 || //contre 66

                controlQuestion.QuestionId == 1297 || //contre67
                controlQuestion.QuestionId == 632 ||
                controlQuestion.QuestionId == 625 ||
                controlQuestion.QuestionId == 1293 || //depart 
                controlQuestion.QuestionId == 1300 || //Durée moyenne de versement
                controlQuestion.QuestionId == 1298 || //CotisationMenuelle
                controlQuestion.QuestionId == 1980 || //SalaireEnSaPossession
                controlQuestion.QuestionId == 1981 || //SalaireEnSaPossession
                controlQuestion.QuestionId == 1296 || //moins 65
                controlQuestion.QuestionId == 1294 || //moins 65
                controlQuestion.QuestionId == 1299 || //moins 65
                controlQuestion.QuestionId == 984 //cas d'acquisition rente 
            )
                controlQuestion.RefreshConditionDAffichageOnValueChanged = true;
        }

        /// <summary>
        /// Question 988 is the only one whose change requests new default values.
        /// </summary>
        private static void SetRefreshDefaultValue(global::Welvovo.Controls.Base.ControlesUtilisateur.Questions.QuestionBase controlQuestion)
        {
            if (controlQuestion.QuestionId == 988)
                controlQuestion.RefreshDefaultValueOnValueChanged = true;
        }

        /// <summary>
        /// Validates every visible question in every group of the current screen.
        /// </summary>
        public override async Task<bool> IsValid()
        {
            return await Validate(null);
        }


        /// <summary>
        /// With a question, checks only that one; with null, checks every visible question in all
        /// groups. Each question is checked even after a failure, so all empty required fields are
        /// marked at once. The service conditions are checked only when every local check passes.
        /// Any exception returns false.
        /// </summary>
        protected async Task<bool> Validate(global::Welvovo.Controls.Base.ControlesUtilisateur.Questions.QuestionBase questionBaseAValider)
        {
            Mouse.OverrideCursor = Cursors.Wait;
            try
            {
                var isValid = true;
                var questionBases = new List<global::Welvovo.Controls.Base.ControlesUtilisateur.Questions.QuestionBase>();
                if (questionBaseAValider != null)
                {
                    questionBases.Add(questionBaseAValider);
                }
                else
                {
                    foreach (var questionGroup in LesQuestionsGroup)
                    {
                        questionBases.AddRange(questionGroup.Questions.Cast<QuestionBase>()
                            .Where(qb => qb.Visibility == Visibility.Visible)
                            .ToList());
                    }
                }

                var valide = true;
                foreach (var question in questionBases)
                {
                    isValid = VerifQuestionsObligatoires(question);
                    if (!isValid)
                    {
                        valide = false;
                    }
                }

                isValid = valide;

                if (isValid)
                    isValid = await Verifieconditionvalidation(questionBases);


                Mouse.OverrideCursor = Cursors.Arrow;
                return isValid;
            }
            catch (Exception e)
            {
                LogHelper.MessageError(e);
                return false;
            }
            finally
            {
                // Also resets the cursor on the exception path, which returns before the reset in
                // the try block.
                Mouse.OverrideCursor = null;
            }
        }

        /// <summary>
        /// Sends the validation rubrique codes of all conditions on the given questions in one
        /// call. A code returned with Valeur "0" is a failed condition, and its question is marked
        /// with that condition's message. Example: a question with one condition coded 30 that
        /// comes back "0" shows the condition's MessageErreur, and the method returns false. The
        /// retirement formatter is used for every mission.
        /// </summary>
        protected async Task<bool> Verifieconditionvalidation(List<global::Welvovo.Controls.Base.ControlesUtilisateur.Questions.QuestionBase> questions)
        {
            var isValid = true;
            //recuperation des questions ayant une condition de validation
            var questionsAvecCV = questions.Where(qb => qb.ConditionValidation != null && qb.ConditionValidation.Any());

            //enonce des conditions aux questions recues
            var conditionValidations = questionsAvecCV.SelectMany(qb => qb.ConditionValidation).ToList();
            var calculRetraiteJsonFormatter = new CalculRetraiteJsonFormatter(Item.Reponses,
                Item.AnneeCarrieres.ToList(),
                Item.HypotheseEnCours, _dataService.GetClient(Item.IdClient),
                false, _dataWebApiService.ValeurValidationTrimestreCotiseFutur, Item);
            calculRetraiteJsonFormatter.SetRubriques(new List<int>(conditionValidations.Select(code =>
                (int) code.CodeRubriqueValidation)));

            // The service is called even when no question has a condition, in which case the code
            // list is empty.
            var listIdRubriques = await CallWebApi(calculRetraiteJsonFormatter);

            foreach (var questionWithConditionValidation in questionsAvecCV)
            {
                var enErreur = false;
                foreach (var conditionValidation in questionWithConditionValidation.ConditionValidation)
                {
                    if (conditionValidation.CodeRubriqueValidation != null && 
                        listIdRubriques.Any(code => code == conditionValidation.CodeRubriqueValidation))
                    {
                        UpdateMessageErrorQuestionObligatoire(questionWithConditionValidation,
                            conditionValidation.MessageErreur);
                        isValid = false;
                        enErreur = true;
                    }
                    else if (!enErreur)
                    {
                        questionWithConditionValidation.EnErreur = false;
                    }
                }
            }

            return isValid;
        }

        /// <summary>
        /// Returns false and marks the control in three cases: question 1247 showing "0,00 %";
        /// questions 1966, 472 or 673 holding a value already in error, whose existing message is
        /// kept; and a required question with an empty result. Otherwise it clears the error flag
        /// and returns true. Example: a required question with Result "" gets the default
        /// empty-field message.
        /// </summary>
        protected bool VerifQuestionsObligatoires(global::Welvovo.Controls.Base.ControlesUtilisateur.Questions.QuestionBase questionBase)
        {
            var isValid = false;


            if (questionBase.QuestionId == 1247 && questionBase.Result == "0,00 %")
            {
                UpdateMessageErrorQuestionObligatoire(questionBase,
                    "Cette valeur doit être supérieure à 0");
            }
            else if ((questionBase.QuestionId == 1966 || questionBase.QuestionId == 472 ||
                      questionBase.QuestionId == 673) &&
                     (!string.IsNullOrEmpty(questionBase.Result) && questionBase.EnErreur))
            {
                isValid = false; //on force l'erreur
            }
            else
            {
                if (questionBase.Obligatoire && string.IsNullOrEmpty(questionBase.Result))
                {
                    UpdateMessageErrorQuestionObligatoire(questionBase);
                }
                else
                {
                    questionBase.EnErreur = false;
                    isValid = true;
                }
            }


            return isValid;
        }

        /// <summary>
        /// The default message is used for empty required answers; callers pass the rule's or the
        /// condition's message in the other cases.
        /// </summary>
        private void UpdateMessageErrorQuestionObligatoire(global::Welvovo.Controls.Base.ControlesUtilisateur.Questions.QuestionBase questionBase,
            string errorMessage = "Ce champ ne peut être vide")
        {
            questionBase.Error = errorMessage;
            questionBase.EnErreur = true;
        }

        /// <summary>
        /// ConfigureAwait(false) affects only the filtering below, which touches no UI; the
        /// caller's own await resumes on its captured context. The result is a lazy sequence that
        /// is re-evaluated on each enumeration, and a null response becomes an empty list.
        /// </summary>
        protected async Task<IEnumerable<int>> CallWebApi(CalculRetraiteJsonFormatter jsonFormatter)
        {
            var rubriques = await aps.ValidateRubriques(jsonFormatter).ConfigureAwait(false);
            return rubriques?.Where(r => r.Valeur == "0").Select(r => r.Id) ?? new List<int>();
        }


        /// <summary>
        /// Maps screen codes to the holder of their answers: the study itself, the study's current
        /// hypothesis, or the current hypothesis of an EtudeSrem situation. A new screen code must
        /// be added here; otherwise the holder of the previously built screen is reused.
        /// </summary>
        private void GetEtudeOrHypotheseByCodeEcran(string current_CODE_ECRAN)
        {
            switch (current_CODE_ECRAN)
            {
                // Si l'ecran provient de l'étude (pas d'hypothese)
                case "StatutREM_CotDir":
                case "StatutREM_RecEnv":
                case "StatutREM_EntEtFiscalite":
                case "BRCE_CarriereComplements":
                case "StatutRem_FiscDir":
                case "BRCE_DonCompl":
                case "AP_DEFBESOIN":
                case "AP_CONTSOUSC":
                case "AP_DonCompl":
                    EtudeOrHypothese = Item;
                    break;

                // Sinon si l'ecran provient d'une hypothese (création d'hypothese)
                case "BRCE_REGIME_SUPP":
                case "BRCE_PERO_COTISATION_TAB":
                case "BRCE_PERECO":
                case "BRCE_RACHAT":
                case "BRCE_CER":
                case "BRCE_PEE":
                case "TAB_CER":
                case "BRCE_RenteViagereSaisie":
                case "BRCE_Hypothese":
                case "BRCE_CarriereFuture":
                case "AP_NotreProposition":
                case "BRCE_PER_ART154_BIS":
                case "BRCE_ARTICLE_83_TAB":
                case "BRCE_CONTRATS_SUPP":
                case "BRCE_PER_ART154_OA":
                case "BRCE_REGIME_SUPP_PARAMETRAGE":
                case "BRCE_PER_ART163":
                case "BRCE_ARTICLE_83":
                case "BRCE_PERP":
                case "BRCE_PERO":
                case "BRCE_PERCO":
                    EtudeOrHypothese = Item.HypotheseEnCours;
                    break;

                // These branches require Item to be an EtudeSrem. Otherwise the as-cast yields
                // null and the next access throws.
                case "StatutREM_RemuDir_SituationActuelle":
                    var item = Item as EtudeSrem;
                    EtudeOrHypothese = item.SituationActuelle.HypotheseEnCours;
                    break;

                case "StatutREM_RemuDir_SituationComparee":
                    var item2 = Item as EtudeSrem;
                    EtudeOrHypothese = item2.SituationComparee.HypotheseEnCours;
                    break;

                case "StatutREM_StatutDir":
                    var item3 = Item as EtudeSrem;
                    EtudeOrHypothese = item3.SituationActuelle.HypotheseEnCours;
                    break;
            }
        }


        /// <summary>
        /// Searches the groups in order and returns the first control with that id, or null if none
        /// matches. Unlike LesQuestions, the search covers every category of the screen.
        /// </summary>
        protected global::Welvovo.Controls.Base.ControlesUtilisateur.Questions.QuestionBase FindQuestionBase(int idQuestionBase)
        {
            global::Welvovo.Controls.Base.ControlesUtilisateur.Questions.QuestionBase question = null;
            foreach (var LesQuestionGroup in LesQuestionsGroup)
            {
                question = LesQuestionGroup.Questions.Cast<QuestionBase>()
                    .FirstOrDefault(qb => qb.QuestionId == idQuestionBase);
                if (question != null)
                    break;
            }

            return question;
        }

        /// <summary>
        /// Reads the screen code from the view model set as the control's DataContext, not from
        /// this instance. The cast throws when that DataContext is not an
        /// EcranQuestionsViewModel&lt;EtudeSrem&gt;.
        /// </summary>
        public string GetCurrentCodeEcran(global::Welvovo.Controls.Base.ControlesUtilisateur.Questions.QuestionBase questionBase)
        {
            return ((EcranQuestionsViewModel<EtudeSrem>) questionBase.DataContext).currentCodeEcran;
        }

        public const string LesQuestionsPropertyName = "LesQuestions";

        private List<global::Welvovo.Controls.Base.ControlesUtilisateur.Questions.QuestionBase> _LesQuestions;


        public const string LesQuestionsGroupPropertyName = "LesQuestionsGroup";

        private List<global::Welvovo.Controls.Base.ControlesUtilisateur.Questions.QuestionGroupAbstract> _LesQuestionsGroup =
            new List<global::Welvovo.Controls.Base.ControlesUtilisateur.Questions.QuestionGroupAbstract>();


        public const string ConditonsAffichagePropertyName = "ConditonsAffichage";

        private List<int> _conditonsAffichage = new List<int>();


        public const string ValeursParDefautsPropertyName = "ValeursParDefauts";

        private Dictionary<int, int> _ValeursParDefauts = new Dictionary<int, int>();

        public const string LesConditionsDeValidationPropertyName = "LesConditionsDeValidation";

        private List<ConditionValidationQuestion> _LesConditionsDeValidation = new List<ConditionValidationQuestion>();


        private RelayCommand<global::Welvovo.Controls.Base.ControlesUtilisateur.Questions.QuestionBase> verifQuestionObligatoireCommand;
        private RelayCommand<global::Welvovo.Controls.Base.ControlesUtilisateur.Questions.QuestionBase> relayCommand;
        private RelayCommand<global::Welvovo.Controls.Base.ControlesUtilisateur.Questions.QuestionBase> _conditionAffichageCommand;
        /// <summary>
        /// Guard read by CanExecuteConditionAffichageCommand; PopulateControlQuestion lowers it
        /// only while binding Result.
        /// </summary>
        protected bool CanCalculCondAff = true;
        protected List<int> _codeRubriquesConditionAffichage = new List<int>();
        /// <summary>
        /// Maps a default-value rubrique code to the controls waiting for its value. It is filled
        /// while controls are built and consumed by SetDefaultValues; each fill call clears it first.
        /// </summary>
        protected Dictionary<int, List<global::Welvovo.Controls.Base.ControlesUtilisateur.Questions.QuestionBase>> eqsAvecCodesValeurParDefaut =
            new Dictionary<int, List<global::Welvovo.Controls.Base.ControlesUtilisateur.Questions.QuestionBase>>();

        protected List<int> _codesRubriquesValeurParDefaut = new List<int>();
        protected List<global::Welvovo.Controls.Base.ControlesUtilisateur.Questions.QuestionBase> ListeQuestionsObligatoires =
            new List<global::Welvovo.Controls.Base.ControlesUtilisateur.Questions.QuestionBase>();

        /// <summary>
        /// Saved answer values that RemettreLesReponsesinitiales copies back onto the study's
        /// answers.
        /// </summary>
        protected List<Reponse> TempReponsesAuxQuestions = new List<Reponse>();

        public delegate void ConditionAffichageChangedDelegate();

        /// <summary>
        /// Static, so a handler attached through one instance stays referenced and fires for every
        /// instance with the same T until it is removed.
        /// </summary>
        public static event ConditionAffichageChangedDelegate ConditionAffichageChangedEvent;

        public delegate void ConditionAffichageStatutRemChangedDelegate();

        public static event ConditionAffichageStatutRemChangedDelegate CalculerConditionsAffichageStatutRemChangedEvent;

        public delegate void ConditionAffichageAPChangedDelegate(global::Welvovo.Controls.Base.ControlesUtilisateur.Questions.QuestionBase questionBase);

        public static event ConditionAffichageAPChangedDelegate ConditionAffichageAPChangedEvent;

        /// <summary>
        /// Chooses the group class a fill creates: QuestionGroup or QuestionGroupTypeOptimiseur.
        /// Any other value adds no group for that category.
        /// </summary>
        public enum ETypeQuestionGroup
        {
            Normal = 1,
            Optimiseur = 2
        }
    }
}
