/*
 * Collects, for the current situation and an optional compared one, the answers used to compute
 * the company head's contributions, optional benefits and savings schemes, keeping one question
 * model per situation. NavigateLoaded builds those models through FillEcran, then up to four steps
 * whose mandatory questions come from category lookups on the models, pre-answers a question tied
 * to the pension fund, computes display conditions and only then subscribes to each model's
 * PropertyChanged. Each answer edit goes through QuestionSituation_PropertyChanged, which writes
 * the answer into one or both situations, recomputes display conditions and re-rates the selected
 * step. That rating is stored per study, step id and screen code, and it is read back on the next
 * load. IsValid checks those marks and every visible question before saving the study, and the
 * Suivant command runs it before moving to the next screen.
 */
using Welvovo.Controls.Base.ControlesUtilisateur.Questions;
using Welvovo.Controls.VNext.ControlesUtilisateur.STATUTREM;
using Welvovo.Model.Entity;
using static Welvovo.Model.Entity.Question;
using ETypeReponse = Welvovo.Model.Entity.Question.ETypeReponse;
using static Welvovo.Model.Entity.ResultatStatutRem;
using Welvovo.Model.STATUTREM;
using TortaTix.Wpf.Helpers;
using TortaTix.Wpf.Model.STATUTREM;
using TortaTix.Wpf.Model.STATUTREM.Ecran3Cotisations;
using TortaTix.Wpf.Services;
using TortaTix.Wpf.Services.Interfaces;
using TortaTix.Wpf.ViewModels.AbstractViewModels;
using TortaTix.Wpf.Views.UserControls.ucStatutRem.ucCotisationsDir;
using GalaSoft.MvvmLight.CommandWpf;
using MvvmDialogs;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using System.Threading.Tasks;
using System.Windows;

namespace TortaTix.Wpf.ViewModels.STATUTREMVM;

public class StatutRemCotisationDirViewModel : EcranQuestionsViewModel<EtudeSrem>
{
    #region private attributes

    /// <summary>
    /// Used to read and store the per-step check marks and handed to the study save helper;
    /// FillEcran passes _dataService instead of this field.
    /// </summary>
    private readonly IDataService DataService;
    private readonly INotificationService NotificationService;
    private readonly IDialogService _dialogService;

    #endregion private attributes

    /// <summary>
    /// Passes the shared services to the base class and keeps the data and notification services
    /// for step marks, saving and user messages.
    /// </summary>
    public StatutRemCotisationDirViewModel(IDataService dataService, IWebDataService webDataService, INotificationService notificationService, IDataWebApiService dataWebApiService, IDialogService dialogService)
        : base(dataService, webDataService, notificationService, dataWebApiService)
    {
        DataService = dataService;
        NotificationService = notificationService;
        _dialogService = dialogService;
    }

    #region registerMessages

    /// <summary>
    /// The <see cref="QuestionBasesPrestationsSocialesRepondues" /> property's name.
    /// </summary>
    public const string QuestionBasesPrestationsSocialesReponduesPropertyName = "QuestionBasesPrestationsSocialesRepondues";

    /// <summary>
    /// Answers awaiting confirmation in a dialog, keyed by the situation model they belong to; the
    /// validate and cancel commands write them into that model's situation and then empty the
    /// dictionary.
    /// </summary>
    private Dictionary<ModelEcran3CotDir, List<QuestionBase>> _QuestionBasesPrestationsSocialesRepondues = new ();

    public Dictionary<ModelEcran3CotDir, List<QuestionBase>> QuestionBasesPrestationsSocialesRepondues
    {
        get => _QuestionBasesPrestationsSocialesRepondues;

        set
        {
            // The comparison is by reference, so assigning the same instance raises nothing;
            // changes made in place, such as the Clear calls in the commands, never notify
            // bindings either.
            if (_QuestionBasesPrestationsSocialesRepondues == value)
            {
                return;
            }

            _QuestionBasesPrestationsSocialesRepondues = value;
            RaisePropertyChanged(QuestionBasesPrestationsSocialesReponduesPropertyName);
        }
    }

    private RelayCommand<Window> _validatePrestationsSocialesCommand;

    /// <summary>
    /// For each model the change handler is detached while its pending answers are written and
    /// reattached afterwards, so QuestionSituation_PropertyChanged does not run for that model
    /// during these writes.
    /// </summary>
    public RelayCommand<Window> ValidatePrestationsSocialesCommand
    {
        get
        {
            return _validatePrestationsSocialesCommand
                ?? (_validatePrestationsSocialesCommand = new RelayCommand<Window>(window =>
                {
                    foreach (var kvp in QuestionBasesPrestationsSocialesRepondues)
                    {
                        kvp.Key.PropertyChanged -= QuestionSituation_PropertyChanged;

                        // The loop runs over a copy of the list, so it is not disturbed if the
                        // list changes while answers are saved.
                        foreach (var qb in kvp.Value.ToList())
                        {
                            StatutRemHelper.SaveReponseInSituation(qb.QuestionId, qb.Result, kvp.Key.SituationEnCours);
                        }

                        kvp.Key.PropertyChanged += QuestionSituation_PropertyChanged;
                    }

                    // Emptying the dictionary after both loops keeps a later validate or cancel
                    // from writing these answers a second time; the window is closed last, so a
                    // null window parameter throws only after the answers are saved and the
                    // dictionary cleared.
                    QuestionBasesPrestationsSocialesRepondues.Clear();

                    window.Close();
                }));
        }
    }

    private RelayCommand<Window> _cancelPrestationsSocialesCommand;

    /// <summary>
    /// Follows the same walk as the validate command, but every pending answer is forced to "0"
    /// before it is written, so closing the dialog through cancel records "0" in the situation
    /// instead of what was typed.
    /// </summary>
    public RelayCommand<Window> CancelPrestationsSocialesCommand
    {
        get
        {
            return _cancelPrestationsSocialesCommand
                ?? (_cancelPrestationsSocialesCommand = new RelayCommand<Window>(window =>
                {
                    foreach (var kvp in QuestionBasesPrestationsSocialesRepondues)
                    {
                        kvp.Key.PropertyChanged -= QuestionSituation_PropertyChanged;

                        foreach (var qb in kvp.Value.ToList())
                        {
                            // remise à 0 si on ne repond pas à la question ouverture porte à FP
                            qb.Result = "0";
                            
                            StatutRemHelper.SaveReponseInSituation(qb.QuestionId, qb.Result, kvp.Key.SituationEnCours);
                        }

                        kvp.Key.PropertyChanged += QuestionSituation_PropertyChanged;
                    }

                    QuestionBasesPrestationsSocialesRepondues.Clear();

                    window.Close();
                }));
        }
    }

    private RelayCommand _buttonSuivantCommand;

    /// <summary>
    /// The handler is created once and cached; the async lambda awaits the whole sequence, so
    /// validation and saving finish before listening stops and navigation starts.
    /// </summary>
    public RelayCommand ButtonSuivantCommand
    {
        get
        {
            return _buttonSuivantCommand
                ?? (_buttonSuivantCommand = new RelayCommand(async() => await ExecuteButtonSuivantCommand()));
        }
    }

    /// <summary>
    /// IsValid is awaited first and a false result keeps the screen as it is; otherwise
    /// base-question listening is stopped on every situation model, and only after that does the
    /// screen move forward.
    /// </summary>
    private async Task ExecuteButtonSuivantCommand()
    {
        if (!await this.IsValid())
        {
            return;
        }

        // arret écoute des questions des salariés de base suite à coche dans les écrans suivants
        foreach (var model in this.QuestionsBySituation.Values)
        {
            model.StopEcouteQuestionsBase();
        }

        // Navigation goes through the shared StatutREMVM command with a null parameter, so this
        // screen does not choose the target step itself.
        ViewModelLocator.StatutREMVM.MoveNextCommand.Execute(null);
    }

    /// <summary>
    /// Works in three stages: any step explicitly marked invalid fails at once, then each visible
    /// question is validated, then the study is saved. For example, if step 3 has EstValide false,
    /// no question is validated, nothing is saved and false is returned; a step whose mark is still
    /// null does not block. A failed save also returns false.
    /// </summary>
    public override async Task<bool> IsValid()
    {
        bool valid = true;

        // si question non valide => on met ecran en non valide 
        // la notion de valid est apporté par le composant StepItem avec la propriété EstValide
        if (this.StepItems.Any(s => s.EstValide.HasValue && s.EstValide.Value == false))
        {
            valid = false;
        }

        // vérification si toutes les questions sont valides
        if (valid)
        {
            if (this.QuestionsBySituation != null)
            {
                if (this.QuestionsBySituation.Any(qs => qs.Key.HasFlag(ETypesSituation.ACTUELLE)))
                {
                    // Only questions with IsVisible are validated, so a hidden question never
                    // blocks the screen.
                    var questionBaseList = QuestionsBySituation[ETypesSituation.ACTUELLE].AllQuestionsBase.Where(qb => qb.IsVisible).ToList();

                    // Comparison questions are appended after the current ones, so the current
                    // situation's questions are validated first and the first failure in either
                    // list stops the loop.
                    if (this.QuestionsBySituation.Any(qs => qs.Key.HasFlag(ETypesSituation.COMPAREE)))
                    {
                        questionBaseList.AddRange(QuestionsBySituation[ETypesSituation.COMPAREE].AllQuestionsBase.Where(qb => qb.IsVisible));
                    }

                    foreach (var questionBase in questionBaseList)
                    {
                        // valid takes each result in turn and the loop breaks at the first false,
                        // so after the loop it is false exactly when some visible question failed.
                        valid = await this.Validate(questionBase);

                        if (!valid)
                        {
                            break;
                        }
                    }
                }
            }
        }

        if (valid)
        {
            // On sauvegarde l'état de la question
            if (await StatutRemHelper.Sauvegarder(this.Item, this.DataService))
            {
                // This screen code is recorded as the last one saved on the in-memory study, and
                // EstValidee is set, only when the save helper reports success; the same code keys
                // the step marks.
                this.Item.DernierEcransSauvegarder = "StatutREM_CotDir";

                EstValidee = true;

                this.NotificationService.Show(
                        string.Empty,
                        "La sauvegarde de l'étude a été effectuée.",
                        "/TortaTix;component/images/information.png");
            }
            else
            {
                this.NotificationService.Show(
                        string.Empty,
                        "Erreur lors de la sauvegarde de l'étude.",
                        "/TortaTix;component/images/warning.png");
                valid = false;
            }
        }

        return valid;
    }

    /// <summary>
    /// Going back does not call IsValid, so no study save happens on the way to the previous
    /// screen.
    /// </summary>
    private RelayCommand _buttonPrecedentCommand;

    public RelayCommand ButtonPrecedentCommand
    {
        get
        {
            return _buttonPrecedentCommand
                ?? (_buttonPrecedentCommand = new RelayCommand(ExecuteButtonPrecedentCommand));
        }
    }

    private bool _estFormulaireValide = true;

    public bool EstFormulaireValide
    {
        get
        {
            return _estFormulaireValide;
        }

        set
        {
            if (_estFormulaireValide != value)
            {
                _estFormulaireValide = value;
                RaisePropertyChanged("EstFormulaireValide");
            }
        }
    }

    private void ExecuteButtonPrecedentCommand()
    {
        ViewModelLocator.StatutREMVM.MovePreviousCommand.Execute(null);
    }

    /// <summary>
    /// The <see cref="QuestionsBySituation" /> property's name.
    /// </summary>
    public const string QuestionsBySituationPropertyName = "QuestionsBySituation";

    /// <summary>
    /// Always holds the Actuelle key after loading and holds the Comparaison key only when the
    /// study has a comparison; most lookups in this class index it directly, so those that skip the
    /// presence check throw for a missing key.
    /// </summary>
    private Dictionary<ETypesSituation, ModelEcran3CotDir> _questionsBySituation = new ();

    public Dictionary<ETypesSituation, ModelEcran3CotDir> QuestionsBySituation
    {
        get => _questionsBySituation;

        set
        {
            if (_questionsBySituation == value)
            {
                return;
            }

            _questionsBySituation = value;
            RaisePropertyChanged(QuestionsBySituationPropertyName);
        }
    }

    /// <summary>
    /// The <see cref="QuestionBySituationChoisi" /> property's name.
    /// </summary>
    public const string QuestionBySituationChoisiPropertyName = "QuestionBySituationChoisi";

    /// <summary>
    /// The model of the situation whose step is selected; it changes only when a selected step's
    /// type carries the Actuelle or Comparaison flag, otherwise the previously chosen model stays.
    /// </summary>
    private ModelEcran3CotDir _questionBySituationChoisi;

    public ModelEcran3CotDir QuestionBySituationChoisi
    {
        get => _questionBySituationChoisi;

        set
        {
            if (_questionBySituationChoisi == value)
            {
                return;
            }

            _questionBySituationChoisi = value;
            RaisePropertyChanged(QuestionBySituationChoisiPropertyName);
        }
    }

    /// <summary>
    /// The <see cref="StepItems" /> property's name.
    /// </summary>
    public const string StepItemsPropertyName = "StepItems";

    /// <summary>
    /// Holds the steps in display order: step 1 for the current situation, step 2 only when a
    /// comparison exists with a different social status, then steps 3 and 4.
    /// </summary>
    private List<StepItem> _stepItems;

    public List<StepItem> StepItems
    {
        get => _stepItems;

        set
        {
            if (_stepItems == value)
            {
                return;
            }

            _stepItems = value;
            RaisePropertyChanged(StepItemsPropertyName);
        }
    }

    /// <summary>
    /// The <see cref="SelectedStepItem" /> property's name.
    /// </summary>
    public const string SelectedStepItemPropertyName = "SelectedStepItem";

    private StepItem _selectedStepItem;

    /// <summary>
    /// The step being left is rated before the switch, so moving from step 1 to step 3 first checks
    /// step 1's visible mandatory questions against the current situation and stores its mark, then
    /// selects step 3 and updates the chosen model.
    /// </summary>
    public StepItem SelectedStepItem
    {
        get => _selectedStepItem;

        set
        {
            if (_selectedStepItem == value)
            {
                return;
            }

            // When nothing was selected before, as on the first assignment during loading, no
            // rating takes place.
            if (_selectedStepItem != null)
            {
                UpdateCocheSelectedStepItem();
            }

            _selectedStepItem = value;
            UpdateQuestionBySituationChoisi(_selectedStepItem);
            RaisePropertyChanged(SelectedStepItemPropertyName);
        }
    }
#endregion

    #region private methods

    /// <summary>
    /// The guard reads the field while the lookup uses the parameter; the setter passes the field
    /// itself, so both are the same step. The step's full TypeSituation is used as the dictionary
    /// key, so it must match a key exactly.
    /// </summary>
    private void UpdateQuestionBySituationChoisi(StepItem selectedStepItem)
    {
        if (_selectedStepItem != null)
        {
            if (_selectedStepItem.TypeSituation.HasFlag(ETypesSituation.ACTUELLE) ||
                _selectedStepItem.TypeSituation.HasFlag(ETypesSituation.COMPAREE))
            {
                QuestionBySituationChoisi = QuestionsBySituation[selectedStepItem.TypeSituation];
            }
        }
    }

    #endregion private methods

    #region protected methods

    /// <summary>
    /// Order matters here: the models must exist before the steps, because each step pulls its
    /// mandatory questions from them. Automatic answers are written before display conditions are
    /// computed. The change handlers are attached last, so nothing raised during loading is handled
    /// as a user edit. Any exception is logged and reported as non-fatal.
    /// </summary>
    public override async void NavigateLoaded()
    {
        try
        {
            ViewModelLocator.MainWindowVM.ChangeWindowOpacity();
            TextIsBusy = "Chargement des questions...";
            IsBusy = true;

            // The old dictionary is emptied in place; GetQuestionsBySituation then replaces it
            // with a new instance, which raises the property notification.
            QuestionsBySituation.Clear();

            await this.GetQuestionsBySituation();

            // The current situation is chosen by default; GetQuestionsBySituation always adds that
            // key, so this lookup holds whenever loading succeeded.
            this.QuestionBySituationChoisi = QuestionsBySituation[ETypesSituation.ACTUELLE];

            var stepItems = new List<StepItem>();

            #region step situation actuelle

            // Step ids must match ESTEP_ID values, since UpdateCocheSelectedStepItem maps them
            // back to that enum. GetCocheForStepItem returns the stored mark for study, step and
            // screen code, and null means the step was never rated.
            var stepId = 1;
            bool? estValide = DataService.GetCocheForStepItem(Item.Id, stepId, "StatutREM_CotDir");
            var statutSituation = QuestionsBySituation[ETypesSituation.ACTUELLE].SituationEnCours.StatutSocialChoisi;
            // Stays Aucun when there is no comparison model, so step 2 is built only when a
            // comparison exists and its status differs.
            var statutSituationRef = StatutSocial.AUCUN;
            if (QuestionsBySituation.Any(qs => qs.Key.HasFlag(ETypesSituation.COMPAREE)))
            {
                statutSituationRef = QuestionsBySituation[ETypesSituation.COMPAREE].SituationEnCours.StatutSocialChoisi;
            }

            statutSituation = QuestionsBySituation[ETypesSituation.ACTUELLE].SituationEnCours.StatutSocialChoisi;

            List<QuestionBase> questionsObligatoires = new List<QuestionBase>();

            // Only Salarie and TravailleurNonSalarie fill the list. Any other status leaves step 1
            // without mandatory questions, so its rating loop finds nothing unanswered and marks
            // it valid. For TravailleurNonSalarie the categories 56 and 57 are appended after its
            // own category.
            switch (statutSituation) 
            {
                case StatutSocial.Salarie:
                    questionsObligatoires = QuestionsBySituation[ETypesSituation.ACTUELLE].GetQuestionsObligatoiresByCategorie((int)ModelEcran3CotDir.ECODE_CATAGORIE_ECRAN.PARAMETRES_COT_SALARIE);
                    break;

                case StatutSocial.TNS:
                    questionsObligatoires = QuestionsBySituation[ETypesSituation.ACTUELLE].GetQuestionsObligatoiresByCategorie((int)ModelEcran3CotDir.ECODE_CATAGORIE_ECRAN.PARAMETRES_COT_TNS);
                    // specifique TNS
                    questionsObligatoires.AddRange(QuestionsBySituation[ETypesSituation.ACTUELLE].GetQuestionsObligatoiresByCategorie(56));
                    questionsObligatoires.AddRange(QuestionsBySituation[ETypesSituation.ACTUELLE].GetQuestionsObligatoiresByCategorie(57));
                    break;
            }

            var parametresCalcul = new ucParametresCalcul();

            // Despite its name, this step carries Id 1 through stepId; it is selected and made
            // active right away.
            StepItem step2 = new StepItem()
            {
                Id = stepId,
                EstValide = estValide,
                TextePrincipal = "Paramètres de calcul des cotisations",
                StatutSocial = QuestionsBySituation[ETypesSituation.ACTUELLE].SituationEnCours.StatutSocialChoisi,
                QuestionsObligatoires = questionsObligatoires,
                TypeSituation = ETypesSituation.ACTUELLE,
                StepQuestionsDetail = new StepQuestionsDetails()
                {
                    StepContent = parametresCalcul
                }
            };

            stepItems.Add(step2);

            // StepItems is assigned only later, so this selection happens before the list is
            // published; with no previous selection nothing is rated, and the chosen model stays
            // the current one.
            SelectedStepItem = step2;
            SelectedStepItem.IsActive = true;

            #endregion

            #region step situation de référence

            // The comparison step exists only when a comparison is present and its social status
            // differs from the current one. For example, current Salarie with compared
            // TravailleurNonSalarie gives a step 2 with the TNS categories of the comparison
            // model, while two Salarie situations give no step 2.
            if (this.QuestionsBySituation.Any(qs => qs.Key.HasFlag(ETypesSituation.COMPAREE)) && statutSituation != statutSituationRef)
            {
                stepId = 2;

                List<QuestionBase> questionsObligatoiresRef = new List<QuestionBase>();
                switch (statutSituationRef)
                {
                    case StatutSocial.Salarie:
                        questionsObligatoiresRef = QuestionsBySituation[ETypesSituation.COMPAREE].GetQuestionsObligatoiresByCategorie((int)ModelEcran3CotDir.ECODE_CATAGORIE_ECRAN.PARAMETRES_COT_SALARIE);
                        break;

                    case StatutSocial.TNS:
                        questionsObligatoiresRef = QuestionsBySituation[ETypesSituation.COMPAREE].GetQuestionsObligatoiresByCategorie((int)ModelEcran3CotDir.ECODE_CATAGORIE_ECRAN.PARAMETRES_COT_TNS);
                        // specifique TNS
                        questionsObligatoiresRef.AddRange(QuestionsBySituation[ETypesSituation.COMPAREE].GetQuestionsObligatoiresByCategorie(56));
                        questionsObligatoiresRef.AddRange(QuestionsBySituation[ETypesSituation.COMPAREE].GetQuestionsObligatoiresByCategorie(57));
                        break;
                }

                // The stored mark for id 2 is read only when this step is built, and it replaces
                // the step 1 value held in estValide.
                estValide = DataService.GetCocheForStepItem(Item.Id, stepId, "StatutREM_CotDir");

                var parametresCalculR = new ucParametresCalcul();

                StepItem stepR = new StepItem()
                {
                    Id = stepId,
                    EstValide = estValide,
                    TextePrincipal = "Paramètres de calcul des cotisations",
                    StatutSocial = QuestionsBySituation[ETypesSituation.COMPAREE].SituationEnCours.StatutSocialChoisi,
                    TypeSituation = ETypesSituation.COMPAREE,
                    QuestionsObligatoires = questionsObligatoiresRef,
                    StepQuestionsDetail = new StepQuestionsDetails()
                    {
                        StepContent = parametresCalculR
                    }
                };

                stepItems.Add(stepR);
            }

            #endregion

            // Step 3 collects the TNS and then the salarié contribution categories of the current
            // model, plus the same two categories in reverse order from the comparison model.
            // Because the rating checks each question by QuestionId in both models when comparing,
            // a question taken from either list must be answered in both situations.
            estValide = DataService.GetCocheForStepItem(Item.Id, 3, "StatutREM_CotDir");
            var questionsObligatoirespfs = QuestionsBySituation[ETypesSituation.ACTUELLE].GetQuestionsObligatoiresByCategorie((int)ModelEcran3CotDir.ECODE_CATAGORIE_ECRAN.COTISATIONS_TNS);
            questionsObligatoirespfs.AddRange(QuestionsBySituation[ETypesSituation.ACTUELLE].GetQuestionsObligatoiresByCategorie((int)ModelEcran3CotDir.ECODE_CATAGORIE_ECRAN.COTISATIONS_SALARIE));
            if (this.QuestionsBySituation.Any(qs => qs.Key.HasFlag(ETypesSituation.COMPAREE)))
            {
                questionsObligatoirespfs.AddRange(this.QuestionsBySituation[ETypesSituation.COMPAREE].GetQuestionsObligatoiresByCategorie((int)ModelEcran3CotDir.ECODE_CATAGORIE_ECRAN.COTISATIONS_SALARIE));
                questionsObligatoirespfs.AddRange(this.QuestionsBySituation[ETypesSituation.COMPAREE].GetQuestionsObligatoiresByCategorie((int)ModelEcran3CotDir.ECODE_CATAGORIE_ECRAN.COTISATIONS_TNS));
            }

            var ucPFS = new ucCotisationsFacultatives();

            StepItem step3 = new StepItem()
            {
                Id = 3,
                EstValide = estValide,
                QuestionsObligatoires = questionsObligatoirespfs,
                TextePrincipal = string.Concat("Cotisations / prestations facultatives", Environment.NewLine, "sociales du chef d’entreprise"),
                Visibility = Visibility.Visible,
                StepQuestionsDetail = new StepQuestionsDetails()
                {
                    StepContent = ucPFS
                },
            };

            stepItems.Add(step3);

            #region step ES

            // Step 4 takes only the current situation's savings category, and its rating checks
            // only the current model, so comparison answers never affect it.
            estValide = DataService.GetCocheForStepItem(Item.Id, 4, "StatutREM_CotDir");
            var questionsObligatoiresES = QuestionsBySituation[ETypesSituation.ACTUELLE].GetQuestionsObligatoiresByCategorie((int)ModelEcran3CotDir.ECODE_CATAGORIE_ECRAN.EPARGNE_SALARIALE);

            var ucES = new ucEpargneSalariale();

            StepItem step4 = new StepItem()
            {
                Id = 4,
                EstValide = estValide,
                QuestionsObligatoires = questionsObligatoiresES,
                TextePrincipal = "Les dispositifs d’épargne salariale",
                Visibility = Visibility.Visible,
                StepQuestionsDetail = new StepQuestionsDetails()
                {
                    StepContent = ucES
                }
            };

            stepItems.Add(step4);

            #endregion

            // The list is assigned once it is complete, so bindings receive all steps in a single
            // notification.
            this.StepItems = stepItems;

            #region REPONSE AUTOMATIQUES

            // Runs before the display conditions are computed, and those computations read the
            // HypotheseEnCours of the same situations passed to SaveReponseInSituation.
            ReponseAutomatiqueQuestionCaisseTNS();

            #endregion REPONSE AUTOMATIQUES

            #region CALCUL CONDITION AFFICHAGE

            // LesQuestions is pointed at each model's questions right before that model's
            // computation, first the current one and then the comparison one;
            // QuestionSituation_PropertyChanged uses the same pairing.
            this.LesQuestions = this.QuestionBySituationChoisi.AllQuestionsBase;

            await CalculerConditionsAffichageStatutRem(this.QuestionBySituationChoisi.SituationEnCours.HypotheseEnCours);

            if (this.QuestionsBySituation.Any(qs => qs.Key.HasFlag(ETypesSituation.COMPAREE)))
            {
                LesQuestions = this.QuestionsBySituation[ETypesSituation.COMPAREE].AllQuestionsBase;
                await CalculerConditionsAffichageStatutRem(this.QuestionsBySituation[ETypesSituation.COMPAREE].SituationEnCours.HypotheseEnCours);
            }

            #endregion

            #region EVENTS

            // The handlers are attached only after automatic answers and display conditions are
            // done, so only later edits reach QuestionSituation_PropertyChanged.
            this.QuestionsBySituation[ETypesSituation.ACTUELLE].PropertyChanged += this.QuestionSituation_PropertyChanged;
            if (this.QuestionsBySituation.Any(qs => qs.Key.HasFlag(ETypesSituation.COMPAREE)))
            {
                this.QuestionsBySituation[ETypesSituation.COMPAREE].PropertyChanged += this.QuestionSituation_PropertyChanged;
            }

            #endregion

            IsBusy = false;
            TextIsBusy = String.Empty;

            ViewModelLocator.MainWindowVM.ResetWindowOpacity();
        }
        catch (Exception ex)
        {
            // The error is logged and sent as a non-fatal exception; nothing is rethrown because
            // the method is async void.
            LogHelper.MessageError(ex);
            App.InsightHelper.TrackNonFatalExceptions(ex);
        }
    }

    /// <summary>
    /// Builds a fresh dictionary and assigns it in one step, which raises a single notification;
    /// EstAvecComparaison must have a value, because .Value on a null flag throws, and that
    /// exception ends in NavigateLoaded's catch.
    /// </summary>
    private async Task GetQuestionsBySituation()
    {
        Dictionary<ETypesSituation, ModelEcran3CotDir> questionsBySituation = new();

        // Both calls use the same screen code and are awaited one after the other; FillEcran reads
        // LesQuestionsGroup right after refilling it, so the two loads must not overlap.
        var ecran1 = await FillEcran(Item.SituationActuelle, "StatutREM_CotDir", ETypesSituation.ACTUELLE);

        questionsBySituation.Add(ETypesSituation.ACTUELLE, ecran1);

        if (this.Item.EstAvecComparaison.Value)
        {
            var ecran3Comp = await FillEcran(Item.SituationComparee, "StatutREM_CotDir", ETypesSituation.COMPAREE);

            questionsBySituation.Add(ETypesSituation.COMPAREE, ecran3Comp);
        }
        
        this.QuestionsBySituation = questionsBySituation;
    }

    /// <summary>
    /// Méthode permettant de mettre à jour les questions dépendantes
    /// de la question modifiée par l'utilisateur. Sauvegarde également
    /// le changement dans l'étude en cours.
    /// </summary>
    /// <param name="sender"></param>
    /// <param name="e"></param>
    private async void QuestionSituation_PropertyChanged(object sender, PropertyChangedEventArgs e)
    {
        // The handler is attached only to ModelEcran3CotDir instances, so the cast always yields a
        // model.
        var model = sender as ModelEcran3CotDir;

        // Runs only when the notification names QuestionBaseChanged and a question is set.
        if (model.QuestionBaseChanged != null && e.PropertyName == nameof(ModelEcran3CotDir.QuestionBaseChanged))
        {
            if (this.QuestionsBySituation.Any())
            {
                // si il y une situation de référence on copie la réponse 

                string result = "";

                // Option and choice questions are saved as the selected choice's IdChoice in text
                // form; other questions use Result, and amount or rate types get their unit
                // reapplied on the question only. For example, Result "1200" of type
                // TypeDateMontant becomes "1200 €" on the question while "1200" is what gets
                // saved.
                switch (model.QuestionBaseChanged)
                {
                    case QuestionOptions qbq:
                        result = qbq.SelectedChoice.IdChoice.ToString();
                        break;

                    case QuestionChoices qbc:
                        result = qbc.SelectedChoice.IdChoice.ToString();
                        break;

                    default:
                        result = model.QuestionBaseChanged.Result;
                        FormatResultByTypeReponse(model.QuestionBaseChanged, result);
                        break;
                }

                // The same QuestionId is looked up in each model; FirstOrDefault on a dictionary
                // yields a default pair whose Value is null when the id is absent, and the code
                // expects the current model to hold it.
                var questionBaseSituationEnCours = QuestionsBySituation[ETypesSituation.ACTUELLE].DicoQuestions.FirstOrDefault(p => p.Key == model.QuestionBaseChanged.QuestionId).Value;
                QuestionBase questionBaseSituationRef = null;

                if (this.Item.EstAvecComparaison == true)
                {
                    questionBaseSituationRef = QuestionsBySituation[ETypesSituation.COMPAREE].DicoQuestions.FirstOrDefault(p => p.Key == model.QuestionBaseChanged.QuestionId).Value;
                }

                // Decides where to save: visible in both means both situations, visible only in
                // the current one (comparison absent or collapsed) means current only, and
                // collapsed in the current but visible in the comparison means comparison only. If
                // both are collapsed nothing is saved. An edit made in the comparison model is
                // also copied into the current situation when both are visible.
                if (questionBaseSituationEnCours.Visibility == Visibility.Visible && questionBaseSituationRef != null && questionBaseSituationRef != null
                    && questionBaseSituationRef.Visibility == Visibility.Visible)
                {
                    StatutRemHelper.SaveReponseInSituation(model.QuestionBaseChanged.QuestionId, result, this.QuestionsBySituation[ETypesSituation.ACTUELLE].SituationEnCours);
                    StatutRemHelper.SaveReponseInSituation(model.QuestionBaseChanged.QuestionId, result, this.QuestionsBySituation[ETypesSituation.COMPAREE].SituationEnCours);
                }
                else if (questionBaseSituationEnCours.Visibility == Visibility.Visible
                    && (questionBaseSituationRef == null || (questionBaseSituationRef != null && questionBaseSituationRef.Visibility == Visibility.Collapsed)))
                {
                    StatutRemHelper.SaveReponseInSituation(model.QuestionBaseChanged.QuestionId, result, this.QuestionsBySituation[ETypesSituation.ACTUELLE].SituationEnCours);
                }
                else if (questionBaseSituationEnCours.Visibility == Visibility.Collapsed && questionBaseSituationRef != null && questionBaseSituationRef != null
                    && questionBaseSituationRef.Visibility == Visibility.Visible)
                {
                    StatutRemHelper.SaveReponseInSituation(model.QuestionBaseChanged.QuestionId, result, this.QuestionsBySituation[ETypesSituation.COMPAREE].SituationEnCours);
                }

                // on met à jour tout le tableau de bord
                this.LesQuestions = model.AllQuestionsBase;
                // Display conditions are recomputed only for the model that raised the change,
                // using its own questions and hypothesis.
                await CalculerConditionsAffichageStatutRem(model.SituationEnCours.HypotheseEnCours);

                // change la cotation des stepItem en fonction des réponses au changement de situation
                UpdateCocheSelectedStepItem();
            }
        }
    }

    /// <summary>
    /// Méthode permettant de mettre à jour la validité visuelle du step en cours sélectionné.
    /// </summary>
    private void UpdateCocheSelectedStepItem()
    {
        if (SelectedStepItem != null)
        {
            bool estValide = true;

            // The step id is parsed from its text into ESTEP_ID; a number without a matching
            // member still parses and falls through every case, which leaves the mark unchanged.
            switch ((ESTEP_ID)(Enum.Parse(typeof(ESTEP_ID), SelectedStepItem.Id.ToString())))
            {
                case ESTEP_ID.PARAMETRES_COT_SIT_ACTU:
                    // Only visible mandatory questions count, and the first unanswered one stops
                    // the loop with false; an empty list rates the step valid. Step 1 is rated
                    // every time, while the other steps are rated only once some step already
                    // holds a mark.
                    foreach (var qb in SelectedStepItem.QuestionsObligatoires.Where(qb => qb.IsVisible).ToList())
                    {
                        // On test si une question obligatoire est répondue
                        if (!(QuestionsBySituation[ETypesSituation.ACTUELLE].VerifieQuestionEstRepondue(qb.QuestionId)))
                        {
                            estValide = false;
                            break;
                        }
                    }
                    SelectedStepItem.EstValide = estValide;
                    // The mark is stored under study id, step id and screen code, the same key
                    // NavigateLoaded reads back on the next load.
                    DataService.SaveStepItemCoche(Item.Id, SelectedStepItem.Id, "StatutREM_CotDir", estValide);
                    break;

                case ESTEP_ID.PARAMETRES_COT_SIT_COMP:
                    // While every step's mark is still null this step is not rated; for example,
                    // on a new study a first edit on step 2 leaves its mark null.
                    if ((StepItems.Any(s => s.EstValide.HasValue)))
                    {
                        foreach (var qb in SelectedStepItem.QuestionsObligatoires.Where(qb => qb.IsVisible).ToList())
                        {
                            // On test si une question obligatoire est répondue
                            if (!(QuestionsBySituation[ETypesSituation.COMPAREE].VerifieQuestionEstRepondue(qb.QuestionId)))
                            {
                                estValide = false;
                                break;
                            }
                        }
                        SelectedStepItem.EstValide = estValide;
                        DataService.SaveStepItemCoche(Item.Id, SelectedStepItem.Id, "StatutREM_CotDir", estValide);
                    }
                    break;

                case ESTEP_ID.COTISATIONS_FACULTATIVES:
                    if ((StepItems.Any(s => s.EstValide.HasValue)))
                    {
                        foreach (var qb in SelectedStepItem.QuestionsObligatoires.Where(qb => qb.IsVisible).ToList())
                        {
                            // With a comparison each mandatory question must be answered in both
                            // models; without one only the current model is checked.
                            if ((this.Item.EstAvecComparaison != null) && (this.Item.EstAvecComparaison == true))
                            {
                                // On test si une question obligatoire est répondue
                                if (!(QuestionsBySituation[ETypesSituation.ACTUELLE].VerifieQuestionEstRepondue(qb.QuestionId)))
                                {
                                    estValide = false;
                                    break;
                                }

                                // On test si une question de la situation de référence obligatoire est répondue
                                if (!(QuestionsBySituation[ETypesSituation.COMPAREE].VerifieQuestionEstRepondue(qb.QuestionId)))
                                {
                                    estValide = false;
                                    break;
                                }
                            }
                            else
                            {
                                // On test si une question obligatoire est répondue
                                if (!QuestionsBySituation[ETypesSituation.ACTUELLE].VerifieQuestionEstRepondue(qb.QuestionId))
                                {
                                    estValide = false;
                                    break;
                                }
                            }
                        }
                        SelectedStepItem.EstValide = estValide;
                        DataService.SaveStepItemCoche(Item.Id, SelectedStepItem.Id, "StatutREM_CotDir", estValide);
                    }
                    break;

                case ESTEP_ID.EPARGNES_SALARIALES:
                    if ((StepItems.Any(s => s.EstValide.HasValue)))
                    {
                        // Savings questions are checked in the current model alone, matching the
                        // way step 4 gathers them from the current situation only.
                        foreach (var qb in SelectedStepItem.QuestionsObligatoires.Where(qb => qb.IsVisible).ToList())
                        {
                            // On test si une question obligatoire est répondue
                            if (!(QuestionsBySituation[ETypesSituation.ACTUELLE].VerifieQuestionEstRepondue(qb.QuestionId)))
                            {
                                estValide = false;
                                break;
                            }
                        }
                        SelectedStepItem.EstValide = estValide;
                        DataService.SaveStepItemCoche(Item.Id, SelectedStepItem.Id, "StatutREM_CotDir", estValide);
                    }
                    break;
            }
        }
    }

    /// <summary>
    /// Rewrites the question's Result with a single space and the unit: for example, "1 500€" or "1
    /// 500 €" both become "1 500 €", and "15%" becomes "15 %". Null or empty input and other answer
    /// types leave the question unchanged, and TypeReponse must have a value.
    /// </summary>
    private void FormatResultByTypeReponse(QuestionBase question, string result)
    {
        if (!String.IsNullOrEmpty(result))
        {
            switch (question.TypeReponse.Value)
            {
                case ETypeReponse.TypeDateMontant:

                    result = result.TrimEnd('€');
                    result = result.TrimEnd();

                    question.Result = result + " €";

                    break;

                case ETypeReponse.TypeDateTaux:

                    result = result.TrimEnd('%');
                    result = result.TrimEnd();

                    question.Result = result + " %";

                    break;
            }
        }
    }

    /// <summary>
    /// Each situation whose status is TravailleurNonSalarie has its code-146 answer read from its
    /// hypothesis. The fund read from the current situation wins when that situation has one,
    /// otherwise the compared one is used. The matching enum member selects one fixed question id,
    /// which is set to "True" in every TNS situation, so with two TNS situations both receive the
    /// question for the current situation's fund.
    /// </summary>
    private void ReponseAutomatiqueQuestionCaisseTNS()
    {
        var statutSituation = QuestionsBySituation[ETypesSituation.ACTUELLE].SituationEnCours.StatutSocialChoisi;
        var statutSituationRef = StatutSocial.AUCUN;
        // Without a comparison model the compared status stays Aucun, so only the current
        // situation can be answered.
        if (QuestionsBySituation.TryGetValue(ETypesSituation.COMPAREE, out ModelEcran3CotDir qec))
        {
            statutSituationRef = this.QuestionsBySituation[ETypesSituation.COMPAREE].SituationEnCours.StatutSocialChoisi;
        }

        ReponseHypothese codeQuestionCaisseRetraite = null;
        ReponseHypothese codeQuestionCaisseRetraiteRef = null;

        var caisseRetraiteActuelle = false;
        var caisseRetraiteRef = false;

        if (statutSituation == StatutSocial.TNS)
        {
            caisseRetraiteActuelle = true;
            // Every CodeQuestion is converted to an integer while searching, so a non-numeric code
            // throws.
            codeQuestionCaisseRetraite = this.QuestionsBySituation[ETypesSituation.ACTUELLE].SituationEnCours.HypotheseEnCours.Reponses
                .FirstOrDefault(rep => Convert.ToInt32(rep.CodeQuestion) == 146);
        }

        if (statutSituationRef == StatutSocial.TNS)
        {
            caisseRetraiteRef = true;
            codeQuestionCaisseRetraiteRef = this.QuestionsBySituation[ETypesSituation.COMPAREE].SituationEnCours.HypotheseEnCours.Reponses
                .FirstOrDefault(rep => Convert.ToInt32(rep.CodeQuestion) == 146);
        }

        if (codeQuestionCaisseRetraiteRef != null || codeQuestionCaisseRetraite != null)
        {
            ECAISSE_RETRAITE_TNS tnsCaisseRetraite = ECAISSE_RETRAITE_TNS.AUCUN;

            if (codeQuestionCaisseRetraite != null)
            {
                // Valeur must be a member name or numeric value of ECAISSE_RETRAITE_TNS; any other
                // text makes Enum.Parse throw.
                tnsCaisseRetraite = (ECAISSE_RETRAITE_TNS)Enum.Parse(typeof(ECAISSE_RETRAITE_TNS), codeQuestionCaisseRetraite.Valeur);
            }
            else
            {
                tnsCaisseRetraite = (ECAISSE_RETRAITE_TNS)Enum.Parse(typeof(ECAISSE_RETRAITE_TNS), codeQuestionCaisseRetraiteRef.Valeur);
            }

            // Each handled member writes its own question id as "True"; AUCUN and the other
            // members write nothing.
            switch (tnsCaisseRetraite)
            {
                case ECAISSE_RETRAITE_TNS.CAVEC:
                    if (caisseRetraiteActuelle)
                    {
                        StatutRemHelper.SaveReponseInSituation(506, "True", this.QuestionsBySituation[ETypesSituation.ACTUELLE].SituationEnCours);
                    }
                    if (caisseRetraiteRef)
                    {
                        StatutRemHelper.SaveReponseInSituation(506, "True", this.QuestionsBySituation[ETypesSituation.COMPAREE].SituationEnCours);
                    }
                    break;
                case ECAISSE_RETRAITE_TNS.CAVAMAC:
                    if (caisseRetraiteActuelle)
                    {
                        StatutRemHelper.SaveReponseInSituation(963, "True", this.QuestionsBySituation[ETypesSituation.ACTUELLE].SituationEnCours);
                    }
                    if (caisseRetraiteRef)
                    {
                        StatutRemHelper.SaveReponseInSituation(963, "True", this.QuestionsBySituation[ETypesSituation.COMPAREE].SituationEnCours);
                    }
                    break;
                case ECAISSE_RETRAITE_TNS.CNBF:
                    if (caisseRetraiteActuelle)
                    {
                        StatutRemHelper.SaveReponseInSituation(660, "True", this.QuestionsBySituation[ETypesSituation.ACTUELLE].SituationEnCours);
                    }
                    if (caisseRetraiteRef)
                    {
                        StatutRemHelper.SaveReponseInSituation(660, "True", this.QuestionsBySituation[ETypesSituation.COMPAREE].SituationEnCours);
                    }
                    break;
                default:
                    break;
            }
        }
    }

    /// <summary>
    /// Loads the question groups of one situation for the screen code, flattens them into a
    /// dictionary keyed by QuestionId and wraps it with the situation and its type. Stored amount
    /// and rate answers are then reformatted with their unit for display.
    /// </summary>
    private async Task<ModelEcran3CotDir> FillEcran(Situation situation, string codeEcran, ETypesSituation typesSituation)
    {
        // Obligatoire pour rendre les questions de type question liste déroulante accessible
        await FillEcranQuestionsDatas(_dataService, codeEcran, situation, ETypeQuestionGroup.Normal);

        // ToDictionary throws when two groups hold the same QuestionId, so ids must be unique
        // across all groups of the screen.
        var dicoQuestions = LesQuestionsGroup.SelectMany(qg => qg.Questions.Cast<QuestionBase>()).ToDictionary(x => x.QuestionId, y => y);

        var model = new ModelEcran3CotDir()
        {
            TypesSituation = typesSituation,
            SituationEnCours = situation,
            DicoQuestions = dicoQuestions
        };

        // The model shares these question instances, so the unit formatting applied here is what
        // its DicoQuestions later exposes; only non-empty amount and rate answers are touched.
        foreach (QuestionBase qb in dicoQuestions.Values)
        {
            if (!String.IsNullOrEmpty(qb.Result))
            {
                switch (qb.TypeReponse)
                {
                    case ETypeReponse.TypeDateMontant:
                        FormatResultByTypeReponse(qb, qb.Result);
                        break;

                    case ETypeReponse.TypeDateTaux:
                        FormatResultByTypeReponse(qb, qb.Result);
                        break;
                }
            }
        }

        return model;
    }

    #endregion protected methods
}
