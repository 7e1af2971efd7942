/*
 * Turns the screen's question groups into a wizard of steps, with one StepItem per group and Ids
 * numbered in order from 1. On navigation it first clears the existing hypotheses or pre-fills
 * answers, then builds the steps and selects the first visible one. The SelectedStepItem setter
 * and EtapeSuivanteCommand move through the steps, and both depend on those ordered Ids. Two
 * static event subscriptions keep step visibility and the linked answers to questions 1068 and
 * 1069 up to date. NextCommand saves through AuditPrevoyanceHelper and moves the parent audit
 * forward only when EstValidee ends up true.
 */
using Welvovo.Controls.Base.ControlesUtilisateur.Questions;
using Choice = Welvovo.Controls.Base.ControlesUtilisateur.Questions.Choice;
using Welvovo.Controls.VNext.ControlesUtilisateur;
using Welvovo.Model.Entity;
using System;
using System.Linq;
using GalaSoft.MvvmLight.Command;
using System.Threading.Tasks;
using TortaTix.Wpf.Services;
using TortaTix.Wpf.Services.Interfaces;
using System.Windows.Threading;
using System.Windows;
using TortaTix.Wpf.Helpers;
using GalaSoft.MvvmLight;
using static Welvovo.Model.Entity.Question;
using ETypeReponse = Welvovo.Model.Entity.Question.ETypeReponse;
using System.Windows.Input;
using TortaTix.Wpf.Views.UserControls.ucAP;
using System.Collections.Generic;
using TortaTix.Wpf.ViewModels.AbstractViewModels;

namespace TortaTix.Wpf.ViewModels.APVM
{
    public class APDonneesComplementairesViewModel : EcranQuestionsViewModel<Etude>
    {
        private readonly INotificationService _notificationService;
        /// <summary>
        /// Screen code passed to FillEcranQuestionsDatas, which fills LesQuestionsGroup before any
        /// steps are built.
        /// </summary>
        private readonly string CODE_ECRAN = "AP_DonCompl";

        #region QUESTIONS
        /// <summary>
        /// Set in ChargementEcran only when the screen contains the matching question, and stays
        /// null otherwise. QuestionBase_ResultChangedEvent casts both fields to QuestionChoices.
        /// </summary>
        QuestionBase QuestionSageFemme;
        QuestionBase QuestionChirurgienDentiste;
        #endregion

        public APDonneesComplementairesViewModel(IDataService dataService, IWebDataService webDataService, INotificationService notificationService, IDataWebApiService dataWebApiService)
            : base(dataService, webDataService, notificationService, dataWebApiService)
        {
            _notificationService = notificationService;
        }

        public delegate void AfficheContratSouscritChangedDelegate(bool? estAffiche);
        /// <summary>
        /// Static, so handlers attached here outlive any single view model instance. It receives
        /// the bool? returned by the existing-contracts dialog.
        /// </summary>
        public static event AfficheContratSouscritChangedDelegate AfficheContratSouscritChangedEvent;

        #region WS_Calcul

        #endregion
        #region AllStepItems
        // The name of the property exposed in the ViewModel  
        public const string AllStepItemsPropertyName = "AllStepItems";

        // Private member for the property  
        List<StepItem> _allStepItems = null;

        // Expose the property  
        public List<StepItem> AllStepItems
        {
            get
            {
                return _allStepItems;
            }

            // Equality here is by reference, so assigning a new list always raises the
            // notification, even when its contents are the same.
            set
            {
                // If the values don't changes, no need to raise the event  
                if (_allStepItems == value)
                {
                    return;
                }
                _allStepItems = value;
                RaisePropertyChanged(AllStepItemsPropertyName);
            }
        }
        #endregion

        #region SelectedStepItem
        // The name of the property exposed in the ViewModel  
        public const string SelectedStepItemPropertyName = "SelectedStepItem";

        // Private member for the property  
        StepItem _selectedStepItem = null;

        // Expose the property  
        public StepItem SelectedStepItem
        {
            get
            {
                return _selectedStepItem;
            }

            // A null value is stored but raises no notification and changes no step flags.
            set
            {
                // If the values don't changes, no need to raise the event  
                if (_selectedStepItem == value)
                {
                    return;
                }

                _selectedStepItem = value;
                if (_selectedStepItem != null)
                {
                    // Clears every step first, so exactly one step stays active and fully opaque,
                    // and all the others are dimmed to 0.5.
                    AllStepItems.ForEach(step => step.IsActive = false);
                    AllStepItems.Where(step => step.IsActive == false).ToList().ForEach(step => step.Opacity = 0.5);

                    _selectedStepItem.IsActive = true;
                    _selectedStepItem.Opacity = 1;

                    var lastStep = AllStepItems.Last();

                    // Only the last step loses its next-step button, because there is no later
                    // step for it to go to.
                    if (SelectedStepItem.Id == lastStep.Id)
                    {
                        SelectedStepItem.StepQuestionsDetail.ButtonEtapeSuivanteVisibility = Visibility.Hidden;
                    }

                    RaisePropertyChanged(SelectedStepItemPropertyName);
                }
            }
        }
        #endregion

        #region EtapeSuivanteCommand
        private RelayCommand _etapeSuivanteCommand;
        public RelayCommand EtapeSuivanteCommand
        {
            get
            {
                return _etapeSuivanteCommand
                    ?? (_etapeSuivanteCommand = new RelayCommand(
                    ExecuteEtapeSuivanteCommand));
            }
        }
        /// <summary>
        /// Ids are sequential from 1, so the first visible step with a higher Id is the next one.
        /// For example, from step 2 with step 3 collapsed, it goes to step 4. When no such step
        /// exists, the current step stays selected and is not dimmed.
        /// </summary>
        private void ExecuteEtapeSuivanteCommand()
        {
            var nextStepItem = AllStepItems.FirstOrDefault(step => step.Id > SelectedStepItem.Id && step.Visibility == Visibility.Visible);

            if (nextStepItem != null)
            {
                SelectedStepItem.Opacity = 0.5;
                SelectedStepItem = nextStepItem;
                SelectedStepItem.IsActive = true;
                SelectedStepItem.Opacity = 1;

            }
        }
        #endregion

        #region NextCommand

        private RelayCommand<bool> _nextCommand;
        public RelayCommand<bool> NextCommand
        {
            get
            {
                return _nextCommand
                    ?? (_nextCommand = new RelayCommand<bool>(
                        async (isEnabled) =>
                        {
                            // The lambda is async void, so any exception that escaped it would
                            // reach the dispatcher. It is logged here instead.
                            try
                            {
                                if (isEnabled)
                                {
                                    // This order matters. The dialog path may already save and set
                                    // EstValidee, and the second call then saves again only when
                                    // that did not succeed.
                                    await CheckDisplayPopupContratsSouscritsAndSave();
                                    await CheckEstValideeAndGoNext();

                                    Mouse.OverrideCursor = null;
                                }
                            }
                            catch (Exception ex)
                            {
                                LogHelper.MessageError(ex);
                            }
                        }));
            }
        }

        /// <summary>
        /// Runs only when the study has no computed hypothesis yet. The dialog's answer is
        /// broadcast through the static event and then decides the bAvecHypothese flag of the save.
        /// </summary>
        private async Task CheckDisplayPopupContratsSouscritsAndSave()
        {
            if (IsPopupContratsSouscritsDisplay())
            {
                var modal = new APContratsDejaSouscritsModal();
                var result = modal.ShowDialog();


                // Shows a wait cursor for the save that follows the dialog. NextCommand resets it
                // after the navigation step.
                Mouse.OverrideCursor = Cursors.Wait;

                if (AfficheContratSouscritChangedEvent != null)
                {
                    AfficheContratSouscritChangedEvent(result);
                }

                EstValidee = await AuditPrevoyanceHelper.CalculerEtSauvegarder(Item, aps, _dataService, true, !result.Value);
            }
        }

        private async Task CheckEstValideeAndGoNext()
        {
            // Falls back to a save with hypotheses whenever the dialog was not shown or the
            // earlier save failed.
            if (!EstValidee)
            {
                EstValidee = await AuditPrevoyanceHelper.CalculerEtSauvegarder(Item, aps, _dataService, true, true);
            }

            if (EstValidee)
            {
                _notificationService.Show(string.Empty, "La sauvegarde de l'étude a été effectuée.", "/TortaTix;component/images/information.png");

                // Moves the parent audit to its next screen, but only after a successful save.
                ViewModelLocator.AuditPrevoyanceVM.MoveNextCommand.Execute(null);
            }
            else
            {
                _notificationService.Show(string.Empty, "Erreur dans la sauvegarde de l'etude.", "/TortaTix;component/images/warning.png");
            }
        }

        #endregion

        /// <summary>
        /// The &amp;&amp; binds tighter than ||, so this is true for no hypotheses at all, or for
        /// exactly one hypothesis whose ResultatHypothese list is empty. For example, one
        /// hypothesis with zero results shows the dialog, while one with two results does not.
        /// </summary>
        private bool IsPopupContratsSouscritsDisplay()
        {
            return Item.Hypothese == null
                || !Item.Hypothese.Any()
                || Item.Hypothese.Count == 1 && Item.Hypothese.First().ResultatHypothese != null && Item.Hypothese.First().ResultatHypothese.Count < 1;
        }

        #region CS

        /// <summary>
        /// Handles a change in display conditions. Collapsed questions get a neutral value. Each
        /// step shows its exclamation label only while it has a visible mandatory question, and a
        /// step whose questions are all collapsed is hidden so that EtapeSuivanteCommand skips it.
        /// </summary>
        private void APDonnComplViewModel_ConditionAffichageAPChangedEvent(QuestionBase questionBase)
        {
            if (AllStepItems == null && !AllStepItems.Any())
                return;

            foreach (var item in AllStepItems)
            {
                foreach (var question in item.StepQuestionsDetail.ListQuestions)
                {
                    // The answer type is looked up per question through the data service to choose
                    // the neutral value.
                    var typeReponse = _dataService.GetQuestion(question.QuestionId).TypeReponse;
                    string valeur = ETypeReponse_montant(typeReponse);

                    if (question.Visibility == Visibility.Collapsed)
                    {
                        question.Result = valeur;
                    }
                }

                if (!item.StepQuestionsDetail.ListQuestions.Any(qb => qb.Obligatoire && qb.Visibility == Visibility.Visible))
                {
                    item.ExclamationLabelVisibility = Visibility.Collapsed;
                }
                else
                {
                    item.ExclamationLabelVisibility = Visibility.Visible;
                }

                if (item.StepQuestionsDetail.ListQuestions.All(qb => qb.Visibility == Visibility.Collapsed))
                {
                    item.Visibility = Visibility.Collapsed;
                }
                else
                {
                    item.Visibility = Visibility.Visible;
                }
            }
        }


        /// <summary>
        /// Returns "0" for amount-type answers and an empty string for every other type, including
        /// null.
        /// </summary>
        private string ETypeReponse_montant(ETypeReponse? eTypeReponse)
        {
            string valeurPourReponse = String.Empty;
            if (eTypeReponse == ETypeReponse.Montant)
                valeurPourReponse = "0";

            return valeurPourReponse;
        }

        public override async void NavigateLoaded()
        {
            Microsoft.ApplicationInsights.DataContracts.PageViewTelemetry page = new Microsoft.ApplicationInsights.DataContracts.PageViewTelemetry("APDonneesComplementaires");
            App.InsightHelper.TrackPageView(page);

            // A fresh current hypothesis is set on every arrival on the screen, before answers are
            // loaded.
            Item.HypotheseEnCours = new Hypothese();
            if (Item.Hypothese == null || Item.Hypothese.Count == 0) //Si on crée une nouvelle hypothese
            {
                // Answers are copied from a previous study only when no hypothesis exists.
                // Otherwise the existing hypotheses are deleted and recomputed on save.
                ObtenirReponsesEtudePrecedente();
            }
            else //Si on modifie une hypothese existente
            {
                // Enumerates a copy, so deleting through the data service does not modify the
                // collection being looped over.
                foreach (Hypothese h in Item.Hypothese.ToList())
                {
                    _dataService.SupprimerHypotheseInTransaction(h);
                }

                Item.Hypothese = new System.Collections.ObjectModel.ObservableCollection<Hypothese>();
            }

            AllStepItems ??= new List<StepItem>();
            // An empty list is assigned on the first load, so ChargementEcran can query
            // AllStepItems without it being null; on a later load it still holds the earlier steps.
            AllStepItems = await ChargementEcran();
            // Subscriptions are made only after the steps exist, because both handlers walk the
            // steps or the cached questions.
            EcranQuestionsViewModel<Etude>.ConditionAffichageAPChangedEvent -= new EcranQuestionsViewModel<Etude>.ConditionAffichageAPChangedDelegate(APDonnComplViewModel_ConditionAffichageAPChangedEvent);
            EcranQuestionsViewModel<Etude>.ConditionAffichageAPChangedEvent += new EcranQuestionsViewModel<Etude>.ConditionAffichageAPChangedDelegate(APDonnComplViewModel_ConditionAffichageAPChangedEvent);
            QuestionBase.ResultChangedEvent -= QuestionBase_ResultChangedEvent;
            QuestionBase.ResultChangedEvent += QuestionBase_ResultChangedEvent;
            SelectedStepItem = AllStepItems.FirstOrDefault(step => step.Visibility == Visibility.Visible);

            base.NavigateLoaded();
        }

        private async Task<List<StepItem>> ChargementEcran()
        {
            List<StepItem> stepItems = new List<StepItem>();
            await FillEcranQuestionsDatas(_dataService, CODE_ECRAN);

            var newScreenWithoutReponse = true;
            StepItem updateStep = null;

            // Each question group becomes one step. The questions are shared by reference, so
            // changes made through a step appear in LesQuestionsGroup.
            foreach (QuestionGroupAbstract qga in this.LesQuestionsGroup)
            {
                if (qga.Questions.Cast<QuestionBase>().Any(qb => qb.QuestionId == 1068))//On vérifie si la question avec l'id 1068 est affichée dans un des QuestionGroupAbstract
                {
                    QuestionChirurgienDentiste = qga.Questions.Cast<QuestionBase>().First(qb => qb.QuestionId == 1068);
                }
                if (qga.Questions.Cast<QuestionBase>().Any(qb => qb.QuestionId == 1069))//On vérifie si la question avec l'id 1069 est affichée dans un des QuestionGroupAbstract
                {
                    QuestionSageFemme = qga.Questions.Cast<QuestionBase>().First(qb => qb.QuestionId == 1069);
                }

                // Id is the 1-based position of the group. Both the navigation by Id and the
                // last-step check rely on this.
                StepItem stepItem = new StepItem()
                {
                    Id = stepItems.Count + 1,
                    TextePrincipal = qga.GroupName,
                    Height = 90,
                    Width = 440,
                    IsActive = true,
                };

                List<QuestionBase> questions = qga.Questions.Cast<QuestionBase>().ToList();
                stepItem.StepQuestionsDetail = new StepQuestionsDetails()
                {
                    Title = stepItem.TextePrincipal,
                    ListQuestions = questions,
                    EtapeSuivanteCommand = this.EtapeSuivanteCommand
                };

                // Searches the steps currently held in AllStepItems, not the list being built: on
                // a later load, the steps of the earlier visit.
                if (AllStepItems.Select(step => step.StepQuestionsDetail).SelectMany(sqd => sqd.ListQuestions).Any(q => q.Visibility == Visibility.Visible && q.AttachedReponse != null && q.AttachedReponse.IdEtude == Item.Id))
                {
                    updateStep = AllStepItems.FirstOrDefault(step => step.StepQuestionsDetail.ListQuestions.Any(qb => questions.Any(qb2 => qb2.QuestionId == qb.QuestionId)));
                }

                if (updateStep == null)
                {
                    // newScreenWithoutReponse is carried from group to group. Once one question
                    // with a saved answer is found, it stays false for all the groups that follow.
                    newScreenWithoutReponse = NouvelEcranSansReponse(questions, newScreenWithoutReponse);
                }
                else
                {
                    stepItem.EstValide = updateStep.EstValide;
                }                

                stepItems.Add(stepItem);
            }

            // Validation runs only when at least one saved answer (Id not 0) exists.
            if (!newScreenWithoutReponse)
                await IsValid();

            base.NavigateLoaded();

            // Closes the loading popup on the UI thread at render priority, after the questions
            // have been loaded.
            Application.Current.Dispatcher.Invoke(DispatcherPriority.Render, new Action(() =>
            {
                ViewModelLocator.PopupChargementVM.Close();
            }));

            return stepItems;
        }

        /// <summary>
        /// Returns false as soon as one of the questions has a stored answer with a non-zero Id,
        /// and otherwise returns the incoming flag unchanged.
        /// </summary>
        private bool NouvelEcranSansReponse(List<QuestionBase> questions, bool newScreenWithoutReponse)
        {
            foreach (var question in questions)
            {
                if (Item.Reponses.Any(rep => rep.CodeQuestion == question.QuestionId && rep.Id != 0) && newScreenWithoutReponse)
                {
                    newScreenWithoutReponse = false;
                    break;
                }
            }

            return newScreenWithoutReponse;
        }

        private void ObtenirReponsesEtudePrecedente()
        {
            if (_dataService.ListeClientsWithEtudes[Item.IdClient].Etude.Any())
            {
                if (_dataService.ListeClientsWithEtudes[Item.IdClient].Etude.Any(et => et.MissionId == EMission.AP))
                {
                    // The studies are sorted newest first, so FirstOrDefault takes the matching
                    // study with the latest DateModification, other than this study once it is saved.
                    Etude etudePrecedente = _dataService.ListeClientsWithEtudes[Item.IdClient].Etude.OrderByDescending(et => et.DateModification).FirstOrDefault(et => et.MissionId == EMission.AP && et.Id != Item.Id);
                    if (etudePrecedente != null)
                    {
                        // The study gets copies, which the save stores under it; the earlier
                        // study keeps its own answers. Clone leaves each copy's Id at 0 so the
                        // copied answers count as unsaved. As a result, NouvelEcranSansReponse
                        // does not treat a pre-filled screen as one with existing answers.
                        Item.Reponses = new System.Collections.ObjectModel.ObservableCollection<Reponse>(etudePrecedente.Reponses.Select(rep => rep.Clone()));
                    }
                }
            }
        }

        private void QuestionBase_ResultChangedEvent(QuestionBase questionBase)
        {
            // The handler detaches itself while it changes the other question, so that any
            // ResultChangedEvent raised by setting SelectedChoice does not re-enter it. It
            // reattaches at the end.
            QuestionBase.ResultChangedEvent -= QuestionBase_ResultChangedEvent;

            // Keeps questions 1068 and 1069 opposite. A "oui" on one selects "non" on the other,
            // and the other way round. Other answers, and any other question, leave both
            // unchanged.
            if (questionBase.QuestionId == 1069)
            {
                if (questionBase.Result?.ToLower() == "oui")
                {
                    ((QuestionChoices)QuestionChirurgienDentiste).SelectedChoice = ((QuestionChoices)QuestionChirurgienDentiste).Choices.Cast<Choice>().FirstOrDefault(qc => qc.ChoiceText.ToLower() == "non");
                }
            }

            if (questionBase.QuestionId == 1069)
            {
                if (questionBase.Result?.ToLower() == "non")
                {
                    ((QuestionChoices)QuestionChirurgienDentiste).SelectedChoice = ((QuestionChoices)QuestionChirurgienDentiste).Choices.Cast<Choice>().FirstOrDefault(qc => qc.ChoiceText.ToLower() == "oui");
                }
            }

            if (questionBase.QuestionId == 1068)
            {
                if (questionBase.Result?.ToLower() == "oui")
                {
                    ((QuestionChoices)QuestionSageFemme).SelectedChoice = ((QuestionChoices)QuestionSageFemme).Choices.Cast<Choice>().FirstOrDefault(qc => qc.ChoiceText.ToLower() == "non");
                }
            }

            if (questionBase.QuestionId == 1068)
            {
                if (questionBase.Result?.ToLower() == "non")
                {
                    ((QuestionChoices)QuestionSageFemme).SelectedChoice = ((QuestionChoices)QuestionSageFemme).Choices.Cast<Choice>().FirstOrDefault(qc => qc.ChoiceText.ToLower() == "oui");
                }
            }

            // Reattached here so that the next user change is handled again.
            QuestionBase.ResultChangedEvent += QuestionBase_ResultChangedEvent;
        }
        #endregion

    }
}
