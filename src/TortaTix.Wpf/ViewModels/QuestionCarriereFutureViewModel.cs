/*
 * Runs the future-career screen as a wizard of steps, one per question group loaded for this
 * screen. NavigateLoaded builds the steps, which start collapsed. The display-condition event then
 * clears answers of hidden questions, shows only steps that still have a visible question, and
 * picks the first visible step. SelectedStepItem and EtapeSuivanteCommand move the highlight
 * between visible steps by Id. NextCommand sends two answers to a web calculation, caps the
 * returned value at the current year's entry from the pass service, writes it into the MICROSSI
 * career years, then asks the parent wizard to move on.
 */
#region using directives

using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Linq;
using System.Windows;
using TortaTix.Wpf.Asserts.JsonFormatter;
using TortaTix.Wpf.Helpers;
using TortaTix.Wpf.Services;
using Welvovo.Controls.Base.ControlesUtilisateur.Questions;
using Welvovo.Controls.VNext.ControlesUtilisateur;
using Welvovo.Model.Entity;
using GalaSoft.MvvmLight;
using GalaSoft.MvvmLight.Command;
using GalaSoft.MvvmLight.Ioc;
using Microsoft.ApplicationInsights.DataContracts;
using TortaTix.Wpf.Services.Interfaces;
using TortaTix.Wpf.ViewModels.AbstractViewModels;


#endregion using directives

namespace TortaTix.Wpf.ViewModels
{
    /// <summary>
    /// Item, LesQuestionsGroup, IsReadOnly, FirstQuestionTxtBox and the display-condition
    /// calculation come from the base screen class. The services passed to it are also kept here
    /// for direct calls.
    /// </summary>
    public class QuestionCarriereFutureViewModel : EcranQuestionsViewModel<Etude>
    {
        private readonly IDataService _dataService;
        private readonly IWebDataService _webDataService;
        private readonly IDataWebApiService _dataWebApiService;

        #region Fields & constants

        /// <summary>
        /// Screen code given to FillEcranQuestionsDatas to choose which question groups this screen
        /// loads.
        /// </summary>
        private const string CODE_ECRAN = "BRCE_CarriereFuture";

        public const string IsDarkModePropertyName = "IsDarkMode";
        private bool _IsDarkMode = false;

        public const string AllStepItemsPropertyName = "AllStepItems";
        private List<StepItem> _allStepItems;

        public const string SelectedStepItemPropertyName = "SelectedStepItem";
        private StepItem _selectedStepItem;

        public const string VisibilityBoutonDelegationPropertyName = "VisibilityBoutonDelegation";
        /// <summary>
        /// Starts collapsed and is set from the data service each time the screen loads.
        /// </summary>
        private Visibility _visibilityBoutonDelegation = Visibility.Collapsed;

        private RelayCommand _deleguerLiquidationCommand;
        private RelayCommand<bool> _nextCommand;
        private RelayCommand<bool> _previousCommand;
        private RelayCommand _etapeSuivanteCommand;

        public const string HideNavigationButtonsPropertyName = "HideNavigationButtons";
        private bool _HideNavigationButtons = false;

        #endregion Fields & Constants



        public QuestionCarriereFutureViewModel(IDataService dataService, IWebDataService webDataService,
            INotificationService notificationService, IDataWebApiService dataWebApiService) 
            : base(dataService, webDataService, notificationService, dataWebApiService)
        {
            _dataService = dataService;
            _webDataService = webDataService;
            _dataWebApiService = dataWebApiService;
        }

        #region Properties

        

        public bool IsDarkMode
        {
            get => _IsDarkMode;

            // The setter is private, so only NavigateLoaded and the main window's dark-mode event
            // change this value.
            private set
            {
                if (_IsDarkMode == value)
                    return;

                _IsDarkMode = value;
                RaisePropertyChanged(IsDarkModePropertyName);
            }
        }

        public List<StepItem> AllStepItems
        {
            get => _allStepItems;

            set
            {
                // This compares references, so assigning a new list always notifies the view,
                // while changing the same list in place does not.
                if (_allStepItems == value)
                {
                    return;
                }
                _allStepItems = value;
                RaisePropertyChanged(AllStepItemsPropertyName);
            }
        }

        public StepItem SelectedStepItem
        {
            get => _selectedStepItem;

            set
            {
                if (_selectedStepItem == value)
                {
                    return;
                }

                _selectedStepItem = value;

                // A null selection only raises the change; the steps keep their active flags and
                // opacity. A non-null selection needs AllStepItems to be set.
                if (_selectedStepItem != null)
                {
                    //Set all step item to not active
                    AllStepItems.ForEach(step =>
                    {
                        step.IsActive = false;
                    });

                    // Every step was just made inactive, so this filter matches every step and
                    // dims them all. The selected step is restored to full opacity below.
                    AllStepItems.Where(step => step.IsActive == false).ToList().ForEach(step =>
                    {
                        step.Opacity = 0.5;
                    });


                    _selectedStepItem.IsActive = true;
                    _selectedStepItem.Opacity = 1;

                    //Disable ButtonEtapeSuivante des derniers StepItem visible
                    var stepItemVisible = AllStepItems.Last(step => step.Visibility == Visibility.Visible);
                    // Last throws when no step is visible. For example, with steps 1 to 4 and step
                    // 4 collapsed, selecting step 3 hides its "next step" button because step 3 is
                    // the last visible step.
                    if (SelectedStepItem.Id == stepItemVisible.Id)
                        SelectedStepItem.StepQuestionsDetail.ButtonEtapeSuivanteVisibility = Visibility.Hidden;
                    else
                        SelectedStepItem.StepQuestionsDetail.ButtonEtapeSuivanteVisibility = Visibility.Visible;
                }
                RaisePropertyChanged(SelectedStepItemPropertyName);
            }
        }

        public Visibility VisibilityBoutonDelegation
        {
            get => _visibilityBoutonDelegation;

            set
            {
                if (_visibilityBoutonDelegation == value)
                    return;

                _visibilityBoutonDelegation = value;
                RaisePropertyChanged(VisibilityBoutonDelegationPropertyName);
            }
        }

        #endregion Properties

        #region Commands

        public RelayCommand DeleguerLiquidationCommand
        {
            // The command is built once on first access. Passing false does not keep a strong
            // reference to the action's target. The form opens with the shell's default handler,
            // and the time taken to launch it is sent as the event's value.
            get => _deleguerLiquidationCommand ??= new RelayCommand(() =>
            {
                var stopwatch = Stopwatch.StartNew();
                const string url = "https://form.example/externaliser-missions-retraite";
                Process.Start(new ProcessStartInfo { FileName = url, UseShellExecute = true });
                stopwatch.Stop();
                App.InsightHelper.TrackEvent(new EventTelemetry("QuestionCarriereFutureViewModel/DeleguerLiquidationCommand"), stopwatch.Elapsed.TotalSeconds);

            }, false);
        }

        public RelayCommand<bool> NextCommand
        {
            // The async lambda runs as an async void. The try/catch is the only thing that catches
            // a failure after the await, and it logs it. When the parameter is false, nothing
            // happens.
            get => _nextCommand ??= new RelayCommand<bool>(async isEnabled =>
                        {
                            try
                            {
                                if (isEnabled)
                                {
                                    // When this answer is missing, the capping is skipped but the
                                    // wizard still advances.
                                    var reponseEffetAnnuelPasse = Item.HypotheseEnCours.Reponses.FirstOrDefault(rep => rep.CodeQuestion == 1984);

                                    //Ne pas executer Plafonnage Microsimulation lors du calcule des droits si "Mon effet annuel sur le passé" est absent ou null
                                    if (reponseEffetAnnuelPasse != null)
                                    {
                                        //Plafonnage Microsimulation
                                        var jsonFormatter = new CalculRetraiteJsonFormatter
                                        {
                                            LesReponses = new List<Reponse>()
                                        };

                                        // The answer with code 1982 is sent in the same request as
                                        // the answer with code 1984.
                                        var avis = Item.HypotheseEnCours.Reponses.FirstOrDefault(rep => rep.CodeQuestion == 1982);

                                        jsonFormatter.LesReponses.Add(reponseEffetAnnuelPasse);
                                        jsonFormatter.LesReponses.Add(avis);
                                        // Only this one rubrique is asked for, so its computed
                                        // value is read from the first result.
                                        jsonFormatter.LesRubriquesACalculer.Add(new RubriqueACalculer(546956));

                                        var rubrique = await _webDataService.ValidateRubriques(jsonFormatter);

                                        // First throws if the service returns no rubrique. The
                                        // catch logs it and the wizard does not advance.
                                        var valeurRubrique = ConversionHelper.ConvertStringToDouble(rubrique.First().Valeur);

                                        var passService = SimpleIoc.Default.GetService(typeof(IPassService)) as IPassService;
                                        // The ceiling is taken from the current calendar year. If
                                        // no entry exists for that year, First throws, and the
                                        // move is logged and dropped as above.
                                        var pass = passService.LesPASS.First(pass => pass.Annee == DateTime.Now.Year);
                                        foreach (var anneCarriere in Item.HypotheseEnCours.AnneeCarrieres)
                                        {
                                            if (anneCarriere.Regime.Acronyme == "MICROSSI")
                                            {
                                                // Example: a value of 52000 against a ceiling of
                                                // 46368 becomes 46368, while 30000 stays 30000.
                                                // Every MICROSSI year receives the same value.
                                                if (valeurRubrique > pass.Valeur)
                                                {
                                                    valeurRubrique = pass.Valeur;
                                                }

                                                anneCarriere.RevenuRevalorise = valeurRubrique;
                                            }
                                        }
                                    }

                                    // This runs whether or not the capping took place, but only
                                    // when nothing above threw.
                                    ViewModelLocator.BilanRetraiteVM.MoveNextCommand.Execute(null);
                                }
                            }
                            catch (Exception e)
                            {
                                LogHelper.MessageError(e);
                            }
                        }, false);
        }

        public RelayCommand<bool> PreviousCommand
        {
            // The lambda contains no await, so any exception from the parent's command is thrown
            // synchronously and caught here.
            get => _previousCommand ??= new RelayCommand<bool>(async isEnabled =>
                        {
                            try
                            {
                                if (isEnabled)
                                {
                                    ViewModelLocator.BilanRetraiteVM.MovePreviousCommand.Execute(null);
                                }
                            }
                            catch (Exception e)
                            {
                                LogHelper.MessageError(e);
                            }
                        }, false);
        }

        public RelayCommand EtapeSuivanteCommand
        {
            get => _etapeSuivanteCommand ??= new RelayCommand(ExecuteEtapeSuivanteCommand, false);
        }

        public bool HideNavigationButtons
        {
            get => _HideNavigationButtons;

            set
            {
                if (_HideNavigationButtons == value)
                {
                    return;
                }
                _HideNavigationButtons = value;
                RaisePropertyChanged(HideNavigationButtonsPropertyName);
            }
        }

        /// <summary>
        /// The next step is the first visible step with a higher Id. This relies on NavigateLoaded
        /// giving Ids in list order, starting at 1. If no later step is visible, the selection
        /// stays the same.
        /// </summary>
        private void ExecuteEtapeSuivanteCommand()
        {
            var newStepItemSelected = AllStepItems.FirstOrDefault((step) =>
                                    step.Id > SelectedStepItem.Id && step.Visibility == Visibility.Visible);

            if (newStepItemSelected != null)
            {
                SelectedStepItem.Opacity = 0.5;
                SelectedStepItem = newStepItemSelected;
                SelectedStepItem.IsActive = true;
                SelectedStepItem.Opacity = 1;
            }
        }

        #endregion Commands

        /// <summary>
        /// This is async void: everything after the first await runs later, once the screen's
        /// questions have loaded.
        /// </summary>
        public override async void NavigateLoaded()
        {
            // The button's visibility comes from the data service, and the change is raised again
            // at the end of loading.
            VisibilityBoutonDelegation = _dataService.GetCTAVisibility();

            App.InsightHelper.TrackPageView(new PageViewTelemetry("QuestionCarriereFuture"));

            // The window is dimmed and the busy message shown while questions load. Both are reset
            // below.
            ViewModelLocator.MainWindowVM.ChangeWindowOpacity();
            this.TextIsBusy = "Chargement de l'écran Hypothèse...";
            this.IsBusy = true;

            IsDarkMode = ViewModelLocator.MainWindowVM.DarkMode;
            MainViewModel.DarkModeChangedEvent -= MainViewModel_DarkModeChangedEvent;
            MainViewModel.DarkModeChangedEvent += MainViewModel_DarkModeChangedEvent;

            // Nettoyage des anciens StepItem
            var anciensStepItems = AllStepItems?.ToList();
            AllStepItems?.Clear();
            SelectedStepItem = null;

            // Steps are collected in a new list and assigned once at the end, so the view gets a
            // single change notification.
            var stepItems = new List<StepItem>();

            // Fills LesQuestionsGroup, which the loop below walks in order.
            await FillEcranQuestionsDatas(_dataService, CODE_ECRAN);

            var newScreenWithoutReponse = true;

            StepItem stepItemToSelect = null;
            foreach (QuestionGroupAbstract questionGroup in LesQuestionsGroup)
            {
                // Ids run 1, 2, 3 in group order. Each step stays collapsed until the display
                // conditions are computed.
                var stepItem = new StepItem
                {
                    Id = stepItems.Count + 1,
                    TextePrincipal = questionGroup.GroupName,
                    Height = 90,
                    Width = 440,
                    IsActive = false,
                    Visibility = Visibility.Collapsed
                };

                var questions = questionGroup.Questions.Cast<QuestionBase>().ToList();

                // Questions are enabled or disabled according to the screen's read-only flag,
                // every time the screen loads.
                if (IsReadOnly)
                {
                    questions.ForEach(qb => qb.IsEnabled = false);
                }
                else
                {
                    questions.ForEach(qb => qb.IsEnabled = true);
                }

                // Every step shares the same EtapeSuivanteCommand instance, so any step's button
                // moves from the current selection.
                stepItem.StepQuestionsDetail = new StepQuestionsDetails()
                {
                    Title = stepItem.TextePrincipal,
                    ListQuestions = questions,
                    EtapeSuivanteCommand = EtapeSuivanteCommand,
                    ButtonEtapeSuivanteEnabled = true
                };

                if (anciensStepItems?.SelectMany(step => step.StepQuestionsDetail.ListQuestions).Any(q => q.Visibility == Visibility.Visible && q.AttachedReponse != null && q.AttachedReponse.IdEtude == Item.Id) ?? false)
                {
                    stepItemToSelect = anciensStepItems.FirstOrDefault(step => step.StepQuestionsDetail.ListQuestions.Any(qb => questions.Any(qb2 => qb2.QuestionId == qb.QuestionId)));
                }

                if (stepItemToSelect == null)
                {
                    newScreenWithoutReponse = ChangeNewScreenWithoutReponse(questions, newScreenWithoutReponse);
                }
                else
                {
                    stepItem.EstValide = stepItemToSelect.EstValide;
                }

                //Add Step to StepItem 
                stepItems.Add(stepItem);
            }
            AllStepItems = stepItems;

            // The handler is attached before the conditions are computed, so the first calculation
            // already sets which steps are visible. AffichagerEcran runs after that calculation
            // has finished.
            ConditionAffichageChangedEvent -= QuestionCarriereFutureViewModel_ConditionAffichageChangedEvent;
            ConditionAffichageChangedEvent += QuestionCarriereFutureViewModel_ConditionAffichageChangedEvent;
            CalculerConditionsAffichage(null).ContinueWith(AffichagerEcran);

            // The busy state is cleared without waiting for the display-condition calculation
            // started just above.
            this.IsBusy = false;
            TextIsBusy = string.Empty;
            ViewModelLocator.MainWindowVM.ResetWindowOpacity();

            base.NavigateLoaded();

            RaisePropertyChanged(VisibilityBoutonDelegationPropertyName);
        }

        private void AffichagerEcran(System.Threading.Tasks.Task obj)
        {
            // The continuation can run off the UI thread, so the check and the navigation run on
            // the dispatcher.
            Application.Current.Dispatcher.Invoke(() =>
            {
                // When every step is collapsed, the screen has nothing to ask and the wizard moves
                // on by itself. An empty list also counts as all collapsed.
                var tousInvisible = AllStepItems.All(p => p.Visibility == Visibility.Collapsed);
                if (tousInvisible)
                {
                    ViewModelLocator.BilanRetraiteVM.MoveNextCommand.Execute(null);
                }
            });
        }

        private void QuestionCarriereFutureViewModel_ConditionAffichageChangedEvent()
        {
            // Answers of hidden questions are cleared before each step's visibility is recomputed
            // from its questions.
            if (AllStepItems != null && AllStepItems.Any())
            {
                foreach (var stepItem in AllStepItems)
                {
                    // Pour chaque step, on vide les réponses des questions qui sont devenue off.
                    SetNullResultQuestionCollapsed(stepItem);
                    SetCollapsedStepWithNoVisibleQuestion(stepItem);
                }
            }

            if (SelectedStepItem != null)
            {
                SelectedStepItem.StepQuestionsDetail.ButtonEtapeSuivanteVisibility =
                    SelectedStepItem.Id == AllStepItems.LastOrDefault(step => step.Visibility == Visibility.Visible)?.Id ? Visibility.Hidden : Visibility.Visible;
            }

            // A step is chosen only when none is selected yet, so later condition changes keep the
            // user's place. If no step is visible, FirstOrDefault gives null and the setter
            // changes nothing.
            if (SelectedStepItem == null)
            {
                SelectedStepItem = AllStepItems.FirstOrDefault(step => step.Visibility == Visibility.Visible);
            }

            // Puts the focus on the first text question after each condition change.
            if (FirstQuestionTxtBox != null)
            {
                FirstQuestionTxtBox.TxtResultFocused = true;
            }
        }

        /// <summary>
        /// Returns false as soon as Item.Reponses holds a saved answer (Id not 0) for any of these
        /// questions. Otherwise it returns the flag unchanged. Example: questions 10 and 11, with a
        /// saved answer only for 11, return false.
        /// </summary>
        private bool ChangeNewScreenWithoutReponse(List<QuestionBase> questions, bool newScreenWithoutReponse)
        {
            // On parcourt chaque question de l'écran, on cherche si l'answer de la question est null
            foreach (var question in questions)
            {
                var reponseQuestion = Item.Reponses.Any(rep => rep.CodeQuestion == question.QuestionId && rep.Id != 0);
                if (reponseQuestion && newScreenWithoutReponse)
                {
                    // S'il y a des réponses on ne se positionne pas sur l'écran
                    newScreenWithoutReponse = false;
                    break;
                }
            }

            return newScreenWithoutReponse;
        }

        /// <summary>
        /// Hidden questions that have a default-value command keep their result; the others lose
        /// it.
        /// </summary>
        private static void SetNullResultQuestionCollapsed(StepItem stepItem)
        {
            // Pour chaque step, on vide les réponses des questions qui sont devenue off.
            foreach (var question in stepItem.StepQuestionsDetail.ListQuestions)
            {
                // Si elle est collapsed et sans valeur par défaut on met la reponse a null
                if (question.Visibility == Visibility.Collapsed && question.DefaultValueCommand == null)
                {
                    question.Result = null;
                }
            }
        }

        /// <summary>
        /// A step is visible only if at least one of its questions is visible. A step with no
        /// questions is collapsed, because All is true on an empty list.
        /// </summary>
        private static void SetCollapsedStepWithNoVisibleQuestion(StepItem stepItem)
        {
            if (stepItem.StepQuestionsDetail.ListQuestions.All(qb => qb.Visibility == Visibility.Collapsed))
            {
                stepItem.Visibility = Visibility.Collapsed;
            }
            else
            {
                stepItem.Visibility = Visibility.Visible;
            }
        }

        /// <summary>
        /// Attached on every load of the screen, this keeps IsDarkMode in step with the main
        /// window.
        /// </summary>
        private void MainViewModel_DarkModeChangedEvent(bool isDarkMode)
        {
            this.IsDarkMode = isDarkMode;
        }     
    }
}
