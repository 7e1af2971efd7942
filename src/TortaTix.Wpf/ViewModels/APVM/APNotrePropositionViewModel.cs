/*
 * Drives the "our proposal" step screen and moves the audit forward once the study is saved.
 * NavigateLoaded first prepares the current hypothesis, then loads the question groups for
 * CODE_ECRAN and builds one StepItem per group. Every step shares EtapeSuivanteCommand, which
 * moves to the next visible step. A change in a display condition clears the answers of hidden
 * questions and recomputes step and exclamation visibility. NextCommand calculates and saves the
 * study through AuditPrevoyanceHelper, then asks the parent audit view model to move on.
 */
using TortaTix.Wpf.Helpers;
using TortaTix.Wpf.Services;
using TortaTix.Wpf.Services.Interfaces;
using TortaTix.Wpf.ViewModels.AbstractViewModels;
using Welvovo.Controls.Base.ControlesUtilisateur.Questions;
using Welvovo.Controls.VNext.ControlesUtilisateur;
using Welvovo.Model.Entity;
using Welvovo.Model.STATUTREM;
using GalaSoft.MvvmLight.CommandWpf;
using MvvmDialogs;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows;
using System.Windows.Input;
using static Welvovo.Controls.VNext.ControlesUtilisateur.StepItem;

namespace TortaTix.Wpf.ViewModels.APVM
{
    /// <summary>
    /// Ecran de simulation, section "Notre proposition"
    /// </summary>
    public class APNotrePropositionViewModel : EcranQuestionsViewModel<Etude>
    {
        #region Champs

        private readonly INotificationService _notificationService;
        /// <summary>
        /// Screen code passed to FillEcranQuestionsDatas to pick this screen's question groups.
        /// </summary>
        public readonly string CODE_ECRAN = "AP_NotreProposition";
        #endregion

        #region Proprietes

        public const string AllStepItemsPropertyName = "AllStepItems";
        private List<StepItem> _allStepItems = null;
        /// <summary>
        /// Replaced as a whole on each load. The setter raises a change only when the reference
        /// differs.
        /// </summary>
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

                RaisePropertyChanged(AllStepItemsPropertyName);
            }
        }

        public const string SelectedStepItemPropertyName = "SelectedStepItem";
        private StepItem _selectedStepItem;
        public StepItem SelectedStepItem
        {
            get => _selectedStepItem;
            // A non-null value needs a non-null AllStepItems. Setting null skips all restyling but
            // still raises the change.
            set
            {
                if (_selectedStepItem == value)
                {
                    return;
                }

                _selectedStepItem = value;

                if (_selectedStepItem != null)
                {
                    AllStepItems.ForEach(step => step.IsActive = false);

                    AllStepItems.Where(step => !step.IsActive).ToList().ForEach(step => { step.Opacity = 0.5; });

                    _selectedStepItem.IsActive = true;

                    _selectedStepItem.Opacity = 1;

                    //Si c'est le dernier item, on affiche le bouton Valider.
                    var lastStep = AllStepItems.Last();
                    // Ids run 1..n in build order, so the last list entry has the highest Id. Its
                    // next-step button is collapsed.
                    if (this.SelectedStepItem.Id == lastStep.Id)
                    {
                        this.SelectedStepItem.StepQuestionsDetail.ButtonEtapeSuivanteVisibility = System.Windows.Visibility.Collapsed;
                    }
                }

                RaisePropertyChanged(SelectedStepItemPropertyName);
            }
        }

        private RelayCommand _etapeSuivanteCommand;
        /// <summary>
        /// Gets the EtapeSuivanteCommand.
        /// </summary>
        public RelayCommand EtapeSuivanteCommand
            => _etapeSuivanteCommand ?? (_etapeSuivanteCommand = new RelayCommand(
                                  ExecuteEtapeSuivanteCommand, false
                              ));

        private void ExecuteEtapeSuivanteCommand()
        {
            // Takes the first visible step with a higher Id. With step 2 selected, step 3
            // collapsed and step 4 visible, the result is step 4.
            var nextStep = AllStepItems.FirstOrDefault(step => step.Id > this.SelectedStepItem.Id && step.Visibility == Visibility.Visible);
            // If nextStep is null, the current step stays selected at full opacity.
            if (nextStep != null)
            {
                this.SelectedStepItem.Opacity = 0.5;
                this.SelectedStepItem = nextStep;

                this.SelectedStepItem.IsActive = true;
                this.SelectedStepItem.Opacity = 1;
            }
        }
        #endregion


        #region Methodes
        private RelayCommand<bool> _nextCommand;

        /// <summary>
        /// Gets the RelayCommand<Boolean>.
        /// </summary>
        public RelayCommand<bool> NextCommand
            => _nextCommand ?? (_nextCommand = new RelayCommand<bool>(async isEnabled =>
            {
                // The wait cursor is reset after the try/catch, so a logged exception still
                // restores the cursor.
                Mouse.OverrideCursor = Cursors.Wait;

                try
                {
                    // When isEnabled is false, nothing is calculated or saved.
                    if (isEnabled)
                    {
                        // EstValidee keeps the save outcome. Only a true result shows the
                        // confirmation and advances the audit; false shows a warning.
                        EstValidee = await AuditPrevoyanceHelper.CalculerEtSauvegarder(Item, aps, _dataService, false, true);
                        if (EstValidee)
                        {
                            _notificationService.Show(string.Empty, "La sauvegarde de l'étude a été effectuée.",
                                                    "/TortaTix;component/images/information.png");
                            ViewModelLocator.AuditPrevoyanceVM.MoveNextCommand.Execute(null);
                        }
                        else
                        {
                            _notificationService.Show(string.Empty, "Erreur dans la sauvegarde de l'etude.",
                                                    "/TortaTix;component/images/warning.png");
                        }
                    }                    
                }
                catch (Exception e)
                {
                    // Exceptions are logged and not rethrown, so the screen stays on this step.
                    LogHelper.MessageError(e);
                }

                Mouse.OverrideCursor = null;
            }));



        /// <summary>
        /// Initialise le ViewModel avec les données
        /// </summary>
        public APNotrePropositionViewModel(IDataService dataService, IWebDataService webDataService, 
                                           INotificationService notificationService, IDataWebApiService dataWebApiService, 
                                           IDialogService dialogService)
            : base(dataService, webDataService, notificationService, dataWebApiService)
        {
            _notificationService = notificationService;
        }

        public override async void NavigateLoaded()
        {
            // Records a page view each time the screen loads.
            App.InsightHelper.TrackPageView(new Microsoft.ApplicationInsights.DataContracts.PageViewTelemetry("APNotreProposition"));

            // Sets HypotheseEnCours before the questions are loaded.
            GererHypotheseEnCours();

            List<StepItem> stepItems = new List<StepItem>();
            // Fills the inherited LesQuestionsGroup with the Normal-type groups for this screen.
            await FillEcranQuestionsDatas(_dataService, CODE_ECRAN, ETypeQuestionGroup.Normal, null);

            // Starts true and is set false by VerifierSiEcranDejaAfficher once any question has an
            // answer with a non-zero Id. oldStepItem is passed by ref, so it is not reset between
            // groups.
            bool newScreenWithoutReponse = true;
            StepItem oldStepItem = null;
            foreach (QuestionGroupAbstract qg in LesQuestionsGroup)
            {
                // Ids are 1-based and sequential. Three groups give steps 1, 2 and 3, which
                // ExecuteEtapeSuivanteCommand and the last-step check rely on.
                StepItem stepItem = new StepItem()
                {
                    Id = stepItems.Count + 1,
                    TextePrincipal = qg.GroupName,
                    Height = 90,
                    Width = 440,
                    IsActive = true,
                };

                List<QuestionBase> listQuestions = qg.Questions.Cast<QuestionBase>().ToList();

                stepItem.StepQuestionsDetail = new StepQuestionsDetails
                {
                    Title = stepItem.TextePrincipal,
                    ListQuestions = listQuestions,
                    EtapeSuivanteCommand = this.EtapeSuivanteCommand
                };

                VerifierSiEcranDejaAfficher(ref newScreenWithoutReponse, ref oldStepItem, stepItem, listQuestions);

                stepItems.Add(stepItem);
            }

            if (AllStepItems != null && AllStepItems.Any())
            {
                AllStepItems.Clear();
            }

            // The list is assigned before SelectedStepItem is set, because the setter iterates
            // AllStepItems.
            AllStepItems = stepItems;

            ConditionAffichageAPChangedEvent -= APNotrePropositionViewModel_ConditionAffichageAPChangedEvent;
            ConditionAffichageAPChangedEvent += APNotrePropositionViewModel_ConditionAffichageAPChangedEvent;

            // If no step is visible, this is null and no step gets highlighted.
            SelectedStepItem = AllStepItems.FirstOrDefault(step => step.Visibility == Visibility.Visible);

            if (!newScreenWithoutReponse) //On a déjà enregistré des réponses, on fait la validation des écrans
            {
                // Validation runs only when at least one answer with a non-zero Id was found.
                await IsValid();
            }

            base.NavigateLoaded();
        }

        /// <summary>
        /// Looks for a step in the current AllStepItems that shares a question with the new group.
        /// If it finds one, the new step copies its EstValide flag. Otherwise it scans the study's
        /// answers to set newScreenWithoutReponse.
        /// </summary>
        private void VerifierSiEcranDejaAfficher
            (ref bool newScreenWithoutReponse, ref StepItem oldStepItem, StepItem stepItem, List<QuestionBase> questions)
        {
            if (AllStepItems != null)
            {
                // True when any visible question across the existing steps has an answer attached
                // to this study (matching Item.Id).
                bool isFromBack = AllStepItems.SelectMany(step => step.StepQuestionsDetail.ListQuestions)
                                        .Any(q => q.Visibility == Visibility.Visible && q.AttachedReponse != null && q.AttachedReponse.IdEtude == Item.Id);
                if (isFromBack)
                {
                    // Matches by QuestionId. The first existing step holding any of the new
                    // group's questions is taken.
                    oldStepItem = AllStepItems.FirstOrDefault(step => step.StepQuestionsDetail.ListQuestions
                                                    .Any(qb => questions.Any(qb2 => qb2.QuestionId == qb.QuestionId)));
                }
            }

            if (oldStepItem == null)
            {
                foreach (QuestionBase question in questions)
                {
                    // Checks Item.Reponses for an answer to this question with a non-zero Id. The
                    // loop stops at the first hit.
                    bool questionAlreadyExist = Item.Reponses.Any(rep => rep.CodeQuestion == question.QuestionId && rep.Id != 0);
                    if (newScreenWithoutReponse && questionAlreadyExist)
                    {
                        newScreenWithoutReponse = false;
                        break;
                    }
                }
            }
            else //On a déjà valider l'écran
            {
                // The new step inherits the validation state of the matching existing step.
                stepItem.EstValide = oldStepItem.EstValide;
            }
        }

        /// <summary>
        /// With one hypothesis, a fresh Hypothese becomes current without being added to
        /// Item.Hypothese. With two, the one with the highest Id is reused after its results are
        /// cleared. Any other count leaves HypotheseEnCours unchanged.
        /// </summary>
        private void GererHypotheseEnCours()
        {
            if (Item.Hypothese.Count == 1) //Première hypothese, pas de rapport avec le proprietaire
            {
                Item.HypotheseEnCours = new Hypothese();
            }
            else if (Item.Hypothese.Count == 2) //Deuxième hypothese, vérification du proprietaire.
            {
                Hypothese oldHypo = Item.Hypothese.OrderBy(hyp => hyp.Id).LastOrDefault();
                if (oldHypo != null && oldHypo.ResultatHypothese != null && oldHypo.ResultatHypothese.Any())
                {
                    // Removes the stored results and their sections through the data service. The
                    // in-memory set is then replaced with an empty one so both stay in step.
                    _dataService.SupprimerResultatHypotheseAvecRubriques(oldHypo.ResultatHypothese);
                    oldHypo.ResultatHypothese = new HashSet<ResultatHypothese>();
                }
                Item.HypotheseEnCours = Item.Hypothese.OrderBy(hyp => hyp.Id).Last();
            }
        }

        /// <summary>
        /// Every step is refreshed, not only the one holding the changed question. A condition on
        /// one question can hide questions in other steps.
        /// </summary>
        private void APNotrePropositionViewModel_ConditionAffichageAPChangedEvent(QuestionBase questionBase)
        {
            if(AllStepItems != null && AllStepItems.Any())
            {
                foreach(StepItem stepItem in AllStepItems)
                {
                    foreach(QuestionBase qb in stepItem.StepQuestionsDetail.ListQuestions)
                    {
                        if(qb.Visibility == Visibility.Collapsed)
                        {
                            // Clearing Result keeps answers of hidden questions from being kept.
                            qb.Result = null;
                        }
                    }

                    MasquerPointExclamation(stepItem);

                    MasquerStep(stepItem);
                }
            }
        }

        private static void MasquerStep(StepItem stepItem)
        {
            // All is true on an empty list, so a group with no questions is also collapsed.
            if (stepItem.StepQuestionsDetail.ListQuestions.All(qb => qb.Visibility == Visibility.Collapsed))
            {
                stepItem.Visibility = Visibility.Collapsed;
            }
            else
            {
                stepItem.Visibility = Visibility.Visible;
            }
        }

        private static void MasquerPointExclamation(StepItem stepItem)
        {
            // The exclamation mark shows only while at least one visible question is mandatory. An
            // empty step hides it.
            if (!stepItem.StepQuestionsDetail.ListQuestions.Any(qb => qb.Obligatoire && qb.Visibility == Visibility.Visible))
            {
                stepItem.ExclamationLabelVisibility = Visibility.Collapsed;
            }
            else
            {
                stepItem.ExclamationLabelVisibility = Visibility.Visible;
            }
        }
        #endregion
    }
}
