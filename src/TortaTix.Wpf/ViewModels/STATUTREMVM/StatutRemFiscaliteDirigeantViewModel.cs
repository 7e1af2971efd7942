/*
 * Drives the wizard step where the company head's personal tax questions are answered.
 * NavigateLoaded takes the study from the parent wizard view model, loads this screen's question
 * groups and wraps them in a ModelEcran5FiscDir. It then splits them by category into five
 * dictionaries and builds one StepItem per category, each with its user control, required
 * questions, visibility and stored tick. Changes raised by the model, and leaving a step through
 * SelectedStepItem, re-check that step's required answers and write its tick through the data
 * service. The Next command saves the study and moves forward, while Previous moves back without
 * saving.
 */
using TortaTix.Wpf.Helpers;
using TortaTix.Wpf.Model.STATUTREM;
using TortaTix.Wpf.Model.STATUTREM.Ecran5FiscDir;
using TortaTix.Wpf.Services;
using TortaTix.Wpf.Services.Interfaces;
using TortaTix.Wpf.ViewModels.AbstractViewModels;
using TortaTix.Wpf.Views.UserControls.ucStatutRem.ucFiscaliteDirigeant;
using Welvovo.Controls.Base.ControlesUtilisateur.Questions;
using Welvovo.Controls.VNext.ControlesUtilisateur.STATUTREM;
using Welvovo.Model.STATUTREM;
using GalaSoft.MvvmLight.CommandWpf;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using System.Windows;

namespace TortaTix.Wpf.ViewModels.STATUTREMVM
{
    public class StatutRemFiscaliteDirigeantViewModel : EcranQuestionsViewModel<EtudeSrem>
    {
        #region Private

        /// <summary>
        /// Kept here as well as passed to the base, because the save helper, the step tick reads
        /// and writes and the notifications all use these references directly.
        /// </summary>
        private readonly IDataService _dataService;
        private readonly INotificationService _notificationService;

        /// <summary>
        /// Built in NavigateLoaded and then shared by the change handler and the Next command, so
        /// neither may run before the screen has loaded.
        /// </summary>
        private ModelEcran5FiscDir Model;

        /// <summary>
        /// Both commands are created lazily on first read of their property and then reused, so
        /// bindings always receive the same instance.
        /// </summary>
        private RelayCommand _buttonPrecedentCommand;
        private RelayCommand _buttonSuivantCommand;

        #endregion

        #region Commands

        /// <summary>
        /// Gets the ButtonPrécedent.
        /// </summary>
        public RelayCommand ButtonPrecedentCommand
        {
            get
            {
                return _buttonPrecedentCommand ?? (_buttonPrecedentCommand = new RelayCommand(ExecuteButtonPrecedentCommand));
            }
        }

        private void ExecuteButtonPrecedentCommand()
        {
            // Only delegates to the parent wizard; nothing on this screen is saved or validated
            // when going back.
            ViewModelLocator.StatutREMVM.MovePreviousCommand.Execute(null);
        }

        /// <summary>
        /// Gets the ButtonSuivant.
        /// </summary>
        public RelayCommand ButtonSuivantCommand
        {
            get
            {
                return _buttonSuivantCommand ?? (_buttonSuivantCommand = new RelayCommand(ExecuteButtonSuivantCommand));
            }
        }

        /// <summary>
        /// Being async void, the command returns to the UI at the first await, and the outcome is
        /// reported only through the notifications below.
        /// </summary>
        private async void ExecuteButtonSuivantCommand()
        {
            // The screen key is set on the study before saving, so the saved study records this
            // screen as the last one saved.
            Item.DernierEcransSauvegarder = "StatutRem_FiscDir";
            var isSaved = await StatutRemHelper.Sauvegarder(Item, _dataService);
            if (isSaved)
            {
                // EstValidee is set only when the helper reports success; on failure it is left
                // unchanged and the user stays on this screen.
                EstValidee = true;
                _notificationService.Show(string.Empty, @"La sauvegarde de l'étude a été effectuée.", @"/TortaTix;component/images/information.png");

                // Called only after a successful save and before navigating, so a failed save
                // leaves the model as it was.
                Model.StopEcouteQuestionsBase();

                ViewModelLocator.StatutREMVM.MoveNextCommand.Execute(null);
            }
            else
            {
                _notificationService.Show(string.Empty, @"Erreur lors de la sauvegarde de l'étude.", @"/TortaTix;component/images/warning.png");
            }
        }

        #endregion

        #region Properties

        /// <summary>
        /// Each category dictionary, keyed by QuestionId, is handed to one step's user control; the
        /// setter ignores the same reference and otherwise raises the change notification under the
        /// matching constant name.
        /// </summary>
        public const string Questions_Categorie_UnPropertyName = "Questions_Categorie_Un";
        private Dictionary<int, QuestionBase> _questions_Categorie_Un;
        public Dictionary<int, QuestionBase> Questions_Categorie_Un
        {
            get
            {
                return _questions_Categorie_Un;
            }
            set
            {
                if (_questions_Categorie_Un == value)
                {
                    return;
                }
                _questions_Categorie_Un = value;
                RaisePropertyChanged(Questions_Categorie_UnPropertyName);
            }
        }

        public const string Questions_Categorie_DeuxPropertyName = "Questions_Categorie_Deux";
        private Dictionary<int, QuestionBase> _questions_Categorie_Deux;
        public Dictionary<int, QuestionBase> Questions_Categorie_Deux
        {
            get
            {
                return _questions_Categorie_Deux;
            }
            set
            {
                if (_questions_Categorie_Deux == value)
                {
                    return;
                }
                _questions_Categorie_Deux = value;
                RaisePropertyChanged(Questions_Categorie_DeuxPropertyName);
            }
        }

        public const string Questions_Categorie_TroisPropertyName = "Questions_Categorie_Trois";
        private Dictionary<int, QuestionBase> _questions_Categorie_Trois;
        public Dictionary<int, QuestionBase> Questions_Categorie_Trois
        {
            get
            {
                return _questions_Categorie_Trois;
            }
            set
            {
                if (_questions_Categorie_Trois == value)
                {
                    return;
                }
                _questions_Categorie_Trois = value;
                RaisePropertyChanged(Questions_Categorie_TroisPropertyName);
            }
        }

        public const string Questions_Categorie_QuatrePropertyName = "Questions_Categorie_Quatre";
        private Dictionary<int, QuestionBase> _questions_Categorie_Quatre;
        public Dictionary<int, QuestionBase> Questions_Categorie_Quatre
        {
            get
            {
                return _questions_Categorie_Quatre;
            }
            set
            {
                if (_questions_Categorie_Quatre == value)
                {
                    return;
                }
                _questions_Categorie_Quatre = value;
                RaisePropertyChanged(Questions_Categorie_QuatrePropertyName);
            }
        }

        public const string Questions_Categorie_CinqPropertyName = "Questions_Categorie_Cinq";
        private Dictionary<int, QuestionBase> _questions_Categorie_Cinq;
        public Dictionary<int, QuestionBase> Questions_Categorie_Cinq
        {
            get
            {
                return _questions_Categorie_Cinq;
            }
            set
            {
                if (_questions_Categorie_Cinq == value)
                {
                    return;
                }
                _questions_Categorie_Cinq = value;
                RaisePropertyChanged(Questions_Categorie_CinqPropertyName);
            }
        }

        public const string StepItemsPropertyName = "StepItems";
        /// <summary>
        /// Holds the five steps in display order, from Id 1 to Id 5, and is assigned once per load.
        /// </summary>
        private List<StepItem> _stepItems;
        public List<StepItem> StepItems
        {
            get
            {
                return _stepItems;
            }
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

        public const string SelectedStepItemPropertyName = "SelectedStepItem";
        private StepItem _selectedStepItem;
        public StepItem SelectedStepItem
        {
            get
            {
                return _selectedStepItem;
            }
            // Before switching, the step being left is re-checked, so its tick reflects the
            // answers given while it was open. The first assignment at load has no previous step,
            // so nothing is checked or saved then.
            set
            {
                if (_selectedStepItem == value)
                {
                    return;
                }
                if (_selectedStepItem != null)
                {
                    VerifieQuestionsObligatoires(_selectedStepItem);
                }
                _selectedStepItem = value;
                RaisePropertyChanged(SelectedStepItemPropertyName);
            }
        }
        #endregion

        #region Constructors
        /// <summary>
        /// All four services go to the base class; only the data and notification services are also
        /// stored here.
        /// </summary>
        public StatutRemFiscaliteDirigeantViewModel(IDataService dataService, IWebDataService webDataService, INotificationService notificationService, IDataWebApiService dataWebApiService)
            : base(dataService, webDataService, notificationService, dataWebApiService)
        {
            this._dataService = dataService;
            this._notificationService = notificationService;
        }
        #endregion

        #region Public Methods

        /// <summary>
        /// The order matters. The study must be set before FillEcranQuestionsDatas reads
        /// Item.SituationActuelle. The model must be built from LesQuestionsGroup after that fill.
        /// Display conditions must be computed before the category visibilities are read.
        /// </summary>
        public override async void NavigateLoaded()
        {
            //On atténue la fenêtre pour pas qu'il y ai de clic qui se fasse pendant le chargement des controles
            ViewModelLocator.MainWindowVM.ChangeWindowOpacity();

            TextIsBusy = "Chargement des questions...";
            IsBusy = true;

            //Récupération de l'étude
            Item = ViewModelLocator.StatutREMVM.Item;

            //On recupere toutes les questions de l'écran fiscalité du dirigeant
            await FillEcranQuestionsDatas(_dataService, "StatutRem_FiscDir", ETypeQuestionGroup.Normal, Item.SituationActuelle);

            Model = new ModelEcran5FiscDir
            {
                DicoQuestions = LesQuestionsGroup.SelectMany(qg => qg.Questions.Cast<QuestionBase>()).ToDictionary(x => x.QuestionId)
            };

            // Subscribed once per load, so each call to NavigateLoaded adds another handler to the
            // new model.
            Model.PropertyChanged += ModelEcranStatutRem_PropertyChanged;

            LesQuestions = Model.AllQuestionsBase;

            // Runs against the current hypothesis of the study's current situation, so that each
            // question's Visibility is set before VisibiliteCategorie reads it below.
            await CalculerConditionsAffichageStatutRem(Item.SituationActuelle.HypotheseEnCours);

            //Récupération des questions des "cartes" par rapport aux catégories
            Questions_Categorie_Un = Model.AllQuestionsBase.Where(qb => qb.Categorie.Id == Convert.ToInt32(ECATEGORIE_FISCAL_DIR.PARAMETRES_FISCAUX)).ToDictionary(x => x.QuestionId);

            Questions_Categorie_Deux = Model.AllQuestionsBase.Where(qb => qb.Categorie.Id == Convert.ToInt32(ECATEGORIE_FISCAL_DIR.AUTRES_REVENUS_PRO_FOYER)).ToDictionary(x => x.QuestionId);

            Questions_Categorie_Trois= Model.AllQuestionsBase.Where(qb => qb.Categorie.Id == Convert.ToInt32(ECATEGORIE_FISCAL_DIR.AUTRES_REVENUS_NONPRO_FOYER)).ToDictionary(x => x.QuestionId);

            Questions_Categorie_Quatre = Model.AllQuestionsBase.Where(qb => qb.Categorie.Id == Convert.ToInt32(ECATEGORIE_FISCAL_DIR.PARAMETRES_IMPOTS)).ToDictionary(x => x.QuestionId);

            Questions_Categorie_Cinq = Model.AllQuestionsBase.Where(qb => qb.Categorie.Id == Convert.ToInt32(ECATEGORIE_FISCAL_DIR.REVENUS_EXCEPTIONNELS)).ToDictionary(x => x.QuestionId);

            bool? estValide;
            // Reads the stored tick for this study, this step number and the key
            // "StatutREM_EntEtFiscalite"; the same key and numbers are used when
            // VerifieQuestionsObligatoires saves it.
            estValide = _dataService.GetCocheForStepItem(Item.Id, 1, "StatutREM_EntEtFiscalite");
            StepItem stepI = new StepItem
            {
                Id = 1,
                TextePrincipal = "Paramètres fiscaux du dirigeant",
                EstValide = estValide,
                QuestionsObligatoires = Questions_Categorie_Un.Values.Where(p => p.Obligatoire).ToList(),
                Visibility = VisibiliteCategorie(Questions_Categorie_Un.Values),
                StepQuestionsDetail = new StepQuestionsDetails
                {
                    StepContent = new ucParamFiscDirigeant()
                    {
                        Questions = Questions_Categorie_Un,
                    },
                }
            };
            estValide = _dataService.GetCocheForStepItem(Item.Id, 2, "StatutREM_EntEtFiscalite");
            StepItem stepII = new StepItem
            {
                Id = 2,
                TextePrincipal = "Autres revenus professionnels du foyer",
                EstValide = estValide,
                QuestionsObligatoires = Questions_Categorie_Deux.Values.Where(p => p.Obligatoire).ToList(),
                Visibility = VisibiliteCategorie(Questions_Categorie_Deux.Values),
                StepQuestionsDetail = new StepQuestionsDetails
                {
                    StepContent = new ucRevenuProFoyer()
                    {
                        Questions = Questions_Categorie_Deux,
                    },
                }
            };
            estValide = _dataService.GetCocheForStepItem(Item.Id, 3, "StatutREM_EntEtFiscalite");
            StepItem stepIII = new StepItem
            {
                Id = 3,
                TextePrincipal = "Autres revenus non professionnels du foyer",
                EstValide = estValide,
                QuestionsObligatoires = Questions_Categorie_Trois.Values.Where(p => p.Obligatoire).ToList(),
                Visibility = VisibiliteCategorie(Questions_Categorie_Trois.Values),
                StepQuestionsDetail = new StepQuestionsDetails
                {
                    StepContent = new ucRevenuNonProFoyer()
                    {
                        Questions = Questions_Categorie_Trois,
                    },
                }
            };
            estValide = _dataService.GetCocheForStepItem(Item.Id, 4, "StatutREM_EntEtFiscalite");
            StepItem stepIV = new StepItem
            {
                Id = 4,
                TextePrincipal = "Autres paramètres pour le calcul de l’impôt",
                EstValide = estValide,
                QuestionsObligatoires = Questions_Categorie_Quatre.Values.Where(p => p.Obligatoire).ToList(),
                Visibility = VisibiliteCategorie(Questions_Categorie_Quatre.Values),
                StepQuestionsDetail = new StepQuestionsDetails
                {
                    StepContent = new ucParamCalculImpot()
                    {
                        Questions = Questions_Categorie_Quatre,
                    },
                }
            };
            estValide = _dataService.GetCocheForStepItem(Item.Id, 5, "StatutREM_EntEtFiscalite");
            StepItem stepV = new StepItem
            {
                Id = 5,
                TextePrincipal = "Revenus exceptionnels",
                EstValide = estValide,
                QuestionsObligatoires = Questions_Categorie_Cinq.Values.Where(p => p.Obligatoire).ToList(),
                Visibility = VisibiliteCategorie(Questions_Categorie_Cinq.Values),
                StepQuestionsDetail = new StepQuestionsDetails
                {
                    StepContent = new ucRevenusExceptionnels()
                    {
                        Questions = Questions_Categorie_Cinq,
                    },
                }
            };
            // The list order sets the display order, and the first step is selected without any
            // check because no step was selected before.
            List<StepItem> listStep = new List<StepItem>() { stepI, stepII, stepIII, stepIV, stepV };
            StepItems = listStep;
            SelectedStepItem = StepItems.First();
            // The busy state and the window opacity are restored only at the end, after all steps
            // exist.
            IsBusy = false;
            TextIsBusy = string.Empty;
            //On rétablit l'opacité de la fenêtre une fois les controles chargés
            ViewModelLocator.MainWindowVM.ResetWindowOpacity();
        }

        /// <summary>
        /// Returns early only when the model holds no changed question and the event is for another
        /// property. In every other case, the step whose required list contains that question is
        /// re-checked. Display conditions are then recomputed for the current hypothesis.
        /// </summary>
        private async void ModelEcranStatutRem_PropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            if (Model.QuestionBaseChanged == null && e.PropertyName != "QuestionBaseChanged")
            {
                return;
            }
            // SingleOrDefault gives null when the changed question is optional or null, so only
            // display conditions are refreshed. It would throw if two steps listed the same
            // question.
            var step = StepItems.SingleOrDefault(s => s.QuestionsObligatoires.Contains(Model.QuestionBaseChanged));
            if (step != null)
            {
                VerifieQuestionsObligatoires(step);
            }
            await CalculerConditionsAffichageStatutRem(Item.SituationActuelle.HypotheseEnCours);
        }

        /// <summary>
        /// Collapses a category when it is empty or none of its questions is visible. For example,
        /// three questions that are all Collapsed give Collapsed, while one Visible among them
        /// gives Visible. The value is computed once at load and is not refreshed by the change
        /// handler.
        /// </summary>
        private Visibility VisibiliteCategorie(IEnumerable<QuestionBase> questionBase)
        {
            Visibility visibility = Visibility.Visible;
            if (questionBase.Any())
            {
                if (!questionBase.Any(qu => qu.Visibility == Visibility.Visible)) //Si l'état de visibilité des éléments contenu dans le stackPanel ne sont pas visible alors on cache le stackPanel
                {
                    visibility = Visibility.Collapsed;
                }
            }
            if (!questionBase.Any())
            {
                visibility = Visibility.Collapsed;
            }
            return visibility;
        }


        /// <summary>
        /// A step with no required questions is always valid and saved as ticked. Otherwise only
        /// required questions that are currently visible are tested, and each needs a non-empty
        /// Result. For example, with three required questions where one is hidden and empty and two
        /// are visible and answered, the step is valid. If every required question is hidden, All
        /// on an empty sequence gives true. The resulting tick is always written back under the
        /// same key.
        /// </summary>
        private void VerifieQuestionsObligatoires(StepItem step)
        {
            if (step!=null)
            {
                if (!step.QuestionsObligatoires.Any())
                {
                    step.EstValide = true;
                    // Returns right after saving, so the visibility test below never runs for a
                    // step without required questions.
                    _dataService.SaveStepItemCoche(Item.Id, step.Id, "StatutREM_EntEtFiscalite", step.EstValide.Value);
                    return;
                }
                if (step.QuestionsObligatoires.Where(qu => qu.Visibility == Visibility.Visible).All(qu => !string.IsNullOrEmpty(qu.Result)))
                {
                    step.EstValide = true;
                }
                else
                {
                    step.EstValide = false;
                }
                _dataService.SaveStepItemCoche(Item.Id, step.Id, "StatutREM_EntEtFiscalite", step.EstValide.Value);
            }            
        }
        #endregion
    }
}
