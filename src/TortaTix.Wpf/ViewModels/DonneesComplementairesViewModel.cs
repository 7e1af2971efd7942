/*
 * Builds the extra-data question screen of a study as a list of steps, one per question group, and
 * keeps their visibility and selection in step with display conditions. NavigateLoaded loads the
 * groups through the base class and wraps each group in a StepItem. It then subscribes to the
 * static display-condition event and only after that publishes AllStepItems. The event handler
 * collapses steps whose questions are all hidden and selects the first visible step. IsValid saves
 * the study before running base validation, and NavigateNext gathers answers, sends telemetry and
 * blanks linked answers before the base navigation runs.
 */
using TortaTix.Wpf.Services;
using TortaTix.Wpf.Services.Interfaces;
using TortaTix.Wpf.ViewModels.AbstractViewModels;
using Welvovo.Controls.VNext.ControlesUtilisateur;
using Welvovo.Model.Entity;
using GalaSoft.MvvmLight.CommandWpf;
using Microsoft.ApplicationInsights.DataContracts;
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Linq;
using System.Threading.Tasks;
using System.Windows;
using static TortaTix.Wpf.ViewModels.AbstractViewModels.EcranQuestionsViewModel<Welvovo.Model.Entity.Etude>;

namespace TortaTix.Wpf.ViewModels
{
    /// <summary>
    /// This class contains properties that a View can data bind to.
    /// <para>
    /// You can also use Blend to data bind with the tool's support.
    /// </para>
    /// <para>
    /// See http://www.galasoft.ch/mvvm
    /// </para>
    /// </summary>
    public class DonneesComplementairesViewModel : EcranQuestionsViewModel<Etude>
    {
        /// <summary>
        /// Question code whose answer value NavigateNext sends to telemetry when an answer with
        /// this code exists.
        /// </summary>
        private const int CODE_QUESTION_REVENU_ANNUEL_NET = 768;

        private readonly IDataService _dataService;
        private readonly INotificationService _notificationService;

        /// <summary>
        /// Screen code passed to the base class both when loading questions and when gathering
        /// answers, so both address the same set of questions.
        /// </summary>
        public readonly string CODE_ECRAN = "BRCE_DonCompl";

        #region AllStepItems - List<StepItem>
        /// <summary>
        /// AllStepItems List<StepItem> Property
        /// 
        /// </summary>
        public const string AllStepItemsPropertyName = "AllStepItems";

        /// <summary>
        /// Null until NavigateLoaded first publishes its list. The setter compares references, so
        /// changing items inside the same list raises no notification.
        /// </summary>
        private List<StepItem> _allStepItems = null;
        public List<StepItem> AllStepItems
        {
            get
            {
                return _allStepItems;
            }
            set
            {
                if (_allStepItems == value)
                {
                    return;
                }

                _allStepItems = value;

                // Update bindings, no broadcast
                RaisePropertyChanged(AllStepItemsPropertyName);
            }
        }
        #endregion

        #region SelectedStepItem - StepItem
        /// <summary>
        /// SelectedStepItem StepItem Property
        /// 
        /// </summary>
        public const string SelectedStepItemPropertyName = "SelectedStepItem";

        private StepItem _selectedStepItem = null;
        public StepItem SelectedStepItem
        {
            get
            {
                return _selectedStepItem;
            }
            set
            {
                if (_selectedStepItem == value)
                {
                    return;
                }

                _selectedStepItem = value;

                // Selecting a step deactivates every step and dims them all to half opacity, then
                // gives only the new selection full opacity and the active flag.
                if (_selectedStepItem != null)
                {
                    AllStepItems.ForEach(step => step.IsActive = false);
                    AllStepItems.Where(step => step.IsActive == false).ToList().ForEach(step => step.Opacity = 0.5);
                    _selectedStepItem.IsActive = true;
                    _selectedStepItem.Opacity = 1;
                    // The last visible step hides its own next-step button because no later
                    // visible step exists. Last throws when no step is visible, so a selection is
                    // expected only while some step is shown.
                    StepItem LastStepVisible = AllStepItems.Last(step => step.Visibility == Visibility.Visible);
                    if (SelectedStepItem.Id == LastStepVisible.Id)
                    {
                        SelectedStepItem.StepQuestionsDetail.ButtonEtapeSuivanteVisibility = Visibility.Hidden;
                    }
                    else
                    {
                        SelectedStepItem.StepQuestionsDetail.ButtonEtapeSuivanteVisibility = Visibility.Visible;
                    }
                }

                // Update bindings, no broadcast
                RaisePropertyChanged(SelectedStepItemPropertyName);
            }
        }
        #endregion

        #region NextCommand - RelayCommand<bool>
        /// <summary>
        /// Gets the command.
        /// </summary>
        /// <value>
        /// The command.
        /// </value>
        private RelayCommand<bool> _nextCommand;
        /// <summary>
        /// Acts only when the bound parameter is true, forwarding to the retirement-review screen's
        /// move-next command. Exceptions are logged instead of propagated.
        /// </summary>
        public RelayCommand<bool> NextCommand
        {
            get
            {
                return _nextCommand ?? (_nextCommand = new RelayCommand<bool>(async isEnabled =>
                {
                    try
                    {
                        if (isEnabled)
                        {
                            ViewModelLocator.BilanRetraiteVM.MoveNextCommand.Execute(null);
                        }
                    }
                    catch (Exception ex)
                    {
                        Helpers.LogHelper.MessageError(ex);
                    }
                }, false));
            }
        }
        #endregion

        #region PreviousCommand - RelayCommand<bool>
        /// <summary>
        /// Gets the command.
        /// </summary>
        /// <value>
        /// The command.
        /// </value>
        private RelayCommand<bool> _previousCommand;
        /// <summary>
        /// Mirrors NextCommand but forwards to the move-previous command, again only when the
        /// parameter is true.
        /// </summary>
        public RelayCommand<bool> PreviousCommand
        {
            get
            {
                return _previousCommand ?? (_previousCommand = new RelayCommand<bool>(async isEnabled =>
                {
                    try
                    {
                        if (isEnabled)
                        {
                            ViewModelLocator.BilanRetraiteVM.MovePreviousCommand.Execute(null);
                        }
                    }
                    catch (Exception ex)
                    {
                        Helpers.LogHelper.MessageError(ex);
                    }
                }, false));
            }
        }
        #endregion


        #region EtapeSuivanteCommand
        private RelayCommand _etapeSuivanteCommand;
        /// <summary>
        /// Created once and handed to every step's details, so each step's next-step button runs
        /// ExecuteEtapeSuivanteCommand against whatever SelectedStepItem is current.
        /// </summary>
        public RelayCommand EtapeSuivanteCommand
        {
            get
            {
                return _etapeSuivanteCommand
                    ?? (_etapeSuivanteCommand = new RelayCommand(ExecuteEtapeSuivanteCommand, false));
            }
        }
        #endregion

        #region VisibilityBoutonDelegation
        /// <summary>
        /// The <see cref="VisibilityBoutonDelegation" /> property's name.
        /// </summary>
        public const string VisibilityBoutonDelegationPropertyName = "VisibilityBoutonDelegation";

        /// <summary>
        /// Starts collapsed. NavigateLoaded sets it from the data service on each load.
        /// </summary>
        private Visibility _visibilityBoutonDelegation = Visibility.Collapsed;

        /// <summary>
        /// Sets and gets the VisibilityBoutonDelegation property.
        /// Changes to that property's value raise the PropertyChanged event. 
        /// </summary>
        public Visibility VisibilityBoutonDelegation
        { 
            get{
                return _visibilityBoutonDelegation;
            }
            set{
                if(_visibilityBoutonDelegation == value){
                    return;
                }
                _visibilityBoutonDelegation = value;

                RaisePropertyChanged(VisibilityBoutonDelegationPropertyName);
            } 
        }

        #endregion


        #region DeleguerLiquidation
        private RelayCommand _deleguerLiquidationCommand;
        /// <summary>
        /// Opens the external form through the shell and records the elapsed seconds under a
        /// telemetry event name. The stopwatch measures only the launch call.
        /// </summary>
        public RelayCommand DeleguerLiquidationCommand
        {
            get
            {
                return _deleguerLiquidationCommand
                    ?? (_deleguerLiquidationCommand = new RelayCommand(
                    () =>
                    {
                    var sw = Stopwatch.StartNew();

                    string url = "https://form.example/externaliser-missions-retraite";

                    // UseShellExecute set to true lets the operating system open the address with
                    // its registered handler instead of treating it as an executable path.
                    var processStartInfo = new ProcessStartInfo
                        {
                            FileName = url,
                            UseShellExecute = true
                        };

                        Process.Start(processStartInfo);

                    sw.Stop();
                    App.InsightHelper.TrackEvent(new EventTelemetry("HypothesesViewModel/DeleguerLiquidationCommand"), sw.Elapsed.TotalSeconds);
                }, false));
            }
        }
        #endregion

        /// <summary>
        /// Keeps its own references to the data and notification services, which are also passed to
        /// the base class, for loading, saving and notifications.
        /// </summary>
        public DonneesComplementairesViewModel(IDataService dataService, IWebDataService webDataService, INotificationService notificationService, IDataWebApiService dataWebApiService)
            : base(dataService, webDataService, notificationService, dataWebApiService)
        {
            Title = "Données complémentaires";
            _dataService = dataService;
            _notificationService = notificationService;
        }

        public override async void NavigateLoaded()
        {
            // Delegation button visibility is refreshed first, and its change notification is
            // raised again at the end of loading.
            VisibilityBoutonDelegation = _dataService.GetCTAVisibility();
            App.InsightHelper.TrackPageView(new PageViewTelemetry("DonneesComplementaires"));
            TextBoxSearchVisibility = Visibility.Collapsed;
            // Window opacity and the busy message are set for the duration of the load and
            // restored near the end.
            ViewModelLocator.MainWindowVM.ChangeWindowOpacity();
            TextIsBusy = "Chargement des questions...";
            IsBusy = true;

            // Empties the list from an earlier visit. The rebuilt list is assigned only after the
            // loop.
            var previousStepItems = AllStepItems?.ToList();
            AllStepItems?.Clear();

            var stepItems = new List<StepItem>();
            await FillEcranQuestionsDatas(_dataService, CODE_ECRAN, ETypeQuestionGroup.Normal);
            // Stays true until some group has a saved answer, and that decides whether IsValid
            // runs at the end of loading.
            bool newScreenWithoutReponse = true;
            StepItem lastStepFilled = null;

            foreach (var group in LesQuestionsGroup)
            {
                // Ids are numbered from 1 in group order, so the first group gets Id 1 and the
                // third gets Id 3. ExecuteEtapeSuivanteCommand relies on this order. Every step
                // starts collapsed until the display-condition handler makes it visible.
                var step = new StepItem()
                {
                    Id = stepItems.Count + 1,
                    TextePrincipal = group.GroupName,
                    Height = 90,
                    Width = 440,
                    IsActive = false,
                    Visibility = Visibility.Collapsed
                };

                var questions = group.Questions.Cast<Welvovo.Controls.Base.ControlesUtilisateur.Questions.QuestionBase>().ToList();
                // Both branches set the enabled flag on every question, so no earlier enabled
                // state survives.
                if (IsReadOnly)
                {
                    questions.ForEach(qb => qb.IsEnabled = false);
                }
                else
                {
                    questions.ForEach(qb => qb.IsEnabled = true);
                }

                step.StepQuestionsDetail = new StepQuestionsDetails()
                {
                    Title = step.TextePrincipal,
                    ListQuestions = questions,
                    EtapeSuivanteCommand = EtapeSuivanteCommand,
                    ButtonEtapeSuivanteEnabled = true
                };

                // Looks in the steps kept from the earlier visit for a visible question answered on
                // this study. When one is found, the earlier step that shares a question with the
                // current group supplies its EstValide flag. Once lastStepFilled is set, it stays
                // set for the rest of the loop.
                if (previousStepItems?.SelectMany(step => step.StepQuestionsDetail.ListQuestions).Any(q => q.Visibility == Visibility.Visible && q.AttachedReponse != null && q.AttachedReponse.IdEtude == Item.Id) == true)
                {
                    lastStepFilled = previousStepItems.FirstOrDefault(step => step.StepQuestionsDetail.ListQuestions.Any(qb => questions.Any(qb2 => qb2.QuestionId == qb.QuestionId)));
                }

                // Without such a step, the group's questions are checked against saved answers;
                // with one, the validity flag is carried over instead.
                if (lastStepFilled == null)
                {
                    newScreenWithoutReponse = ChangeNewScreenWithoutReponse(questions, newScreenWithoutReponse);
                }
                else
                {
                    step.EstValide = lastStepFilled.EstValide;
                }
                
                stepItems.Add(step);
            }

            // The handler is attached to the static event before the display conditions are
            // computed, so it can collapse empty steps and pick the first visible one. The
            // computation is started here without being awaited.
            EcranQuestionsViewModel<Etude>.ConditionAffichageChangedEvent -= DonneesComplementairesViewModel_ConditionAffichageChangedEvent;
            EcranQuestionsViewModel<Etude>.ConditionAffichageChangedEvent += DonneesComplementairesViewModel_ConditionAffichageChangedEvent;
            CalculerConditionsAffichage(null).ConfigureAwait(false);

            AllStepItems = stepItems;
            
            // Only studies with at least one saved answer on this screen run IsValid on load,
            // which also saves the study when it is not read-only.
            if (!newScreenWithoutReponse)
            {
                await IsValid();//permet de mettre à jour les A_completer
            }

            IsBusy = false;
            TextIsBusy = string.Empty;
            ViewModelLocator.MainWindowVM.ResetWindowOpacity();
            base.NavigateLoaded();

            // Raised again so the binding re-reads the delegation visibility after
            // base.NavigateLoaded has run.
            RaisePropertyChanged(VisibilityBoutonDelegationPropertyName);
        }

        /// <summary>
        /// Returns false as soon as one question has a saved answer on the current study, meaning a
        /// response with a matching question code and a non-zero Id. Otherwise it returns the
        /// incoming flag, so a flag that is already false stays false.
        /// </summary>
        private bool ChangeNewScreenWithoutReponse(List<Welvovo.Controls.Base.ControlesUtilisateur.Questions.QuestionBase> questions, bool newScreenWithoutReponse)
        {
            foreach (var question in questions)
            {
                if (Item.Reponses.Any(rep => rep.CodeQuestion == question.QuestionId && rep.Id != 0) && newScreenWithoutReponse == true)
                {
                    newScreenWithoutReponse = false;
                    break;
                }
            }

            return newScreenWithoutReponse;
        }

        /// <summary>
        /// Runs on every display-condition change. It clears hidden questions and sets the
        /// visibility of every step, selects the first visible step only if none of the current
        /// steps is selected yet, and then focuses the first text question if there is one.
        /// </summary>
        private void DonneesComplementairesViewModel_ConditionAffichageChangedEvent()
        {
            if (AllStepItems != null && AllStepItems.Any())
            {
                foreach (var step in AllStepItems)
                {
                    SetNullResultQuestionCollapsed(step);
                    SetCollapsedStepWithNoVisibleQuestion(step);
                }
            }

            if (SelectedStepItem != null && AllStepItems.Contains(SelectedStepItem))
            {
                SelectedStepItem.StepQuestionsDetail.ButtonEtapeSuivanteVisibility =
                    SelectedStepItem.Id == AllStepItems.LastOrDefault(step => step.Visibility == Visibility.Visible)?.Id ? Visibility.Hidden : Visibility.Visible;
            }

            if (SelectedStepItem == null || !AllStepItems.Contains(SelectedStepItem))
            {
                // FirstOrDefault gives null when no step is visible, which leaves nothing
                // selected.
                SelectedStepItem = AllStepItems.FirstOrDefault(step => step.Visibility == Visibility.Visible);
            }

            if (FirstQuestionTxtBox != null)
            {
                FirstQuestionTxtBox.TxtResultFocused = true;
            }
        }

        /// <summary>
        /// A step with no questions also counts as collapsed, since All is true on an empty list.
        /// </summary>
        private static void SetCollapsedStepWithNoVisibleQuestion(StepItem stepItem)
        {
            if (stepItem.StepQuestionsDetail.ListQuestions.All(qb => qb.Visibility == Visibility.Collapsed) == true)
            {
                stepItem.Visibility = Visibility.Collapsed;
            }
            else
            {
                stepItem.Visibility = Visibility.Visible;
            }
        }

        /// <summary>
        /// Only hidden questions without a default-value command lose their result. Visible
        /// questions, and hidden ones with a default command, keep their value.
        /// </summary>
        private static void SetNullResultQuestionCollapsed(StepItem stepItem)
        {
            foreach (var qb in stepItem.StepQuestionsDetail.ListQuestions)
            {
                if (qb.Visibility == Visibility.Collapsed)
                {
                    if (qb.DefaultValueCommand == null)
                    {
                        qb.Result = null;
                    }
                }
            }
        }

        /// <summary>
        /// Outside read-only mode the study is saved first. A failed save shows a warning and
        /// returns false without base validation. A successful save shows a confirmation and calls
        /// the base OnNavigateFrom before validating.
        /// </summary>
        public override async Task<bool> IsValid()
        {
            if (!IsReadOnly)
            {
                var resultat = _dataService.SauvegarderEtude(Item, true, true);
                if (resultat)
                {
                    _notificationService.Show(string.Empty, "La sauvegarde de l'étude a été effectuée.", "/TortaTix;component/images/information.png");
                    base.OnNavigateFrom();
                }
                else
                {
                    _notificationService.Show(string.Empty, "Erreur lors de la sauvegarde de l'étude.", "/TortaTix;component/images/warning.png");
                    return resultat;
                }
            }

            // After base validation, any step whose EstValide is still null is marked valid; steps
            // already set to true or false keep their value. The returned value is the base
            // result.
            bool result = await base.IsValid();

            foreach (var stepItem in AllStepItems)
            {
                if (stepItem.EstValide is null)
                {
                    stepItem.EstValide = true;
                }
            }

            if (FirstQuestionTxtBox != null)
            {
                FirstQuestionTxtBox.TxtResultFocused = true;
            }

            return result;
        }

        public override void NavigateNext()
        {
            // Only an editable, loaded study collects answers and gets the clean-up below, while
            // base.NavigateNext runs in every case.
            if (Item != null && !IsReadOnly)
            {
                TextIsBusy = "Validation en cours...";

                // Answers are read back from the screen into Item.Reponses before the checks below
                // look them up by question code.
                GetEcranReponsesDatas(_dataService, CODE_ECRAN);

                var revenuAnnuel = Item.Reponses.FirstOrDefault(rep => rep.CodeQuestion == CODE_QUESTION_REVENU_ANNUEL_NET);
                // Telemetry is sent only when FirstOrDefault found an answer with this code.
                if(revenuAnnuel != default)
                {
                    App.InsightHelper.TrackRevenuActuelNet(revenuAnnuel.Valeur);
                }

                // When the answer with code 1493 is "Non", the answers with the six listed codes
                // get empty values. Codes with no answer are skipped, the answers stay in the
                // list, and only the first answer per code is changed.
                if (Item.Reponses.Any(r => r.CodeQuestion == 1493))
                {
                    if (Item.Reponses.First(r => r.CodeQuestion == 1493).Valeur == "Non")
                    {
                        int[] codesQuestion = { 1141, 1142, 1147, 1148, 1144, 1145 };
                        foreach (var codeQuestion in codesQuestion)
                        {
                            if (Item.Reponses.Any(r => r.CodeQuestion == codeQuestion))
                            {
                                Item.Reponses.First(r => r.CodeQuestion == codeQuestion).Valeur = string.Empty;
                            }
                        }
                    }
                }
            }
            base.NavigateNext();
        }
        #region HideNavigationButtons
        /// <summary>
        /// The <see cref="HideNavigationButtons" /> property's name.
        /// </summary>
        public const string HideNavigationButtonsPropertyName = "HideNavigationButtons";

        /// <summary>
        /// Exposed for binding only; nothing in this class changes it from false.
        /// </summary>
        private bool _HideNavigationButtons = false;
        public bool HideNavigationButtons
        {
            get
            {
                return _HideNavigationButtons;
            }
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
        #endregion
        /// <summary>
        /// Moves to the next visible step with a larger Id, skipping collapsed ones: from step 2,
        /// with step 3 collapsed and step 4 visible, step 4 is chosen. With no next step the current
        /// step stays selected and is not dimmed. SelectedStepItem must be set.
        /// </summary>
        private void ExecuteEtapeSuivanteCommand()
        {
            StepItem nextStep = AllStepItems.FirstOrDefault(step => step.Id > SelectedStepItem.Id && step.Visibility == Visibility.Visible);
            if (nextStep is not null)
            {
                SelectedStepItem.Opacity = 0.5;
                SelectedStepItem = nextStep;
                SelectedStepItem.IsActive = true;
                SelectedStepItem.Opacity = 1;
            }
        }
    }
}
