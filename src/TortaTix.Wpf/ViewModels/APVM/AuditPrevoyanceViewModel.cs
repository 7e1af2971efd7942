/*
 * Drives the guided pension audit for one study as a sequence of steps. Navigation receives the
 * study, loads its client and merges computed client responses into the stored ones. It then
 * registers the step view models, choosing the starting step from how many calculated hypotheses
 * exist. Next it runs the base navigation on the dispatcher and sets the shared title bar,
 * including a client-file tile bound to a command that opens the client record. A toggle raised by
 * the complementary-data step inserts or removes the already-held contracts step, and deletes that
 * step's answers when the step is removed.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows;
using System.Windows.Input;
using System.Windows.Media;
using System.Windows.Threading;
using TortaTix.Wpf.Asserts.JsonFormatter;
using TortaTix.Wpf.Helpers;
using TortaTix.Wpf.Navigation;
using TortaTix.Wpf.Services;
using TortaTix.Wpf.Services.Interfaces;
using TortaTix.Wpf.Views.UserControls;
using Welvovo.Controls.Base.Extensions;
using Welvovo.Model.Entity;
using MvvmDialogs;

namespace TortaTix.Wpf.ViewModels.APVM
{
    public class AuditPrevoyanceViewModel : CheminDeFerViewModel<Etude>
    {
        #region Variables

        private readonly IDataService _dataService;

        #endregion
        #region Commandes
        /// <summary>
        /// The command is created on first access and reused afterwards, so the title-bar tile
        /// always gets the same instance.
        /// </summary>
        private CommunityToolkit.Mvvm.Input.RelayCommand _goFicheClientCommand;
        public CommunityToolkit.Mvvm.Input.RelayCommand GoFicheClientCommand
        {
            get { return _goFicheClientCommand ?? (_goFicheClientCommand = new CommunityToolkit.Mvvm.Input.RelayCommand(ExecuteGoFicheClientCommand)); }
        }
        #endregion
        #region Constructeurs

        public AuditPrevoyanceViewModel(IDialogService dialogService, IDataService dataService, IWebDataService webDataService, INotificationService notificationService)
            : base(dialogService)
        {
            _dataService = dataService;

        }

        #endregion
        /// <summary>
        /// Est appelé lors du clic sur le bouton correspondant.
        /// </summary>
        #region Méthodes

        private void ExecuteGoFicheClientCommand()
        {
            // Contracts are shown on the client record only while the study has at most one
            // hypothesis; once a proposition exists, the flag is false.
            bool affichageContrat = true;
            if (Item.Hypothese != null && Item.Hypothese.Count > 1)
            {
                affichageContrat = false;
            }
            Client client = _dataService.GetClient(Item.IdClient);
            Service.GoFicheClient(_dataService,affichageContrat,client);
        }
        #endregion

        #region Méthodes publiques

        /// <summary>
        /// Because this method is async void, its caller cannot observe failures. The try block
        /// logs every exception instead, and the wait cursor is cleared afterwards in either case.
        /// </summary>
        public override async void OnNavigateTo(NavigationEventArgs argument)
        {
            try
            {
                #region Navigation
                var etude = argument.Parameter as Etude;

                if (etude == null)
                {
                    // Returns before the wait cursor is set, so nothing needs restoring on this
                    // path.
                    LogHelper.MessageInfo("Aucune étude.");
                    return;
                }

                Mouse.OverrideCursor = Cursors.Wait;

                Item = etude;

                NavigationService.Instance.MissionCourante = EMission.AP;

                var client = _dataService.ListeClientsWithEtudes[Item.IdClient];
                #endregion

                // A null first name is skipped by the null-conditional call and concatenates as
                // empty, which leaves a leading space. The surname has no such guard.
                NavigationService.Instance.NomClient = client.Prenom?.FirstCharToUpper() + " " + client.Nom.FirstCharToUpper();

                CalculPrevoyanceJsonFormatter calculPrevoyanceReponses = new CalculPrevoyanceJsonFormatter(client, Item, Item.HypotheseEnCours);

                // Union keeps the first of each pair the comparer deems equal. Client-derived
                // responses therefore take precedence over the stored ones they match, and
                // unmatched stored responses follow them.
                Item.Reponses = new System.Collections.ObjectModel.ObservableCollection<Reponse>(calculPrevoyanceReponses.GetReponsesClient(client).Union(Item.Reponses, new SameQuestionReponseComparer()));


                #region Création et ajout de tous les viewmodels propre à cette étude

                RegisterViewModel(ViewModelLocator.APDonneesComplementairesVM, false, "Données complémentaires", string.Empty, string.Empty);
                APDonneesComplementairesViewModel.AfficheContratSouscritChangedEvent -= APDonneesComplementairesViewModel_AfficheContratSouscritChangedEvent;
                APDonneesComplementairesViewModel.AfficheContratSouscritChangedEvent += APDonneesComplementairesViewModel_AfficheContratSouscritChangedEvent;
                // Resumes only when at least one hypothesis exists and every hypothesis has
                // results; otherwise the steps start at complementary data. For example, two
                // hypotheses with results make the latest one current, add the held-contracts step
                // and start at the proposition result. A single hypothesis starts at the
                // current-coverage synthesis.
                if (Item.Hypothese != null && Item.Hypothese.Count > 0 && !Item.Hypothese.Any(h => h.ResultatHypothese.Count == 0))
                {
                    ChangementDesRubrique();
                    if (Item.Hypothese.Count == 1)
                    {
                        AppelRegisterViewModel();

                        RegisterStartStep(typeof(APSyntheseViewModel));
                    }
                    else if (Item.Hypothese.Count > 1)
                    {
                        Item.HypotheseEnCours = Item.Hypothese.OrderBy(hyp => hyp.Id).LastOrDefault();

                        RegisterViewModel(ViewModelLocator.APContratsSouscrits1VM, false, "Contrats déja souscrits", string.Empty, string.Empty);

                        // The synthesis view model receives the study and the latest hypothesis,
                        // so its chart can be saved before that screen is ever shown.
                        ViewModelLocator.APSyntheseVM.Item = Item;
                        ViewModelLocator.APSyntheseVM.Item.HypotheseEnCours = Item.HypotheseEnCours;
                        ViewModelLocator.APSyntheseVM.MethodeSauvegarderGraphique();

                        AppelRegisterViewModel();
                        RegisterStartStep(typeof(APSyntheseNotrePropositionViewModel));
                    }
                }
                else
                {
                    AppelRegisterViewModel();
                    RegisterStartStep(typeof(APDonneesComplementairesViewModel));

                }

                #endregion

                #region Affectation de l'UI

                // Base navigation is queued at background priority and awaited, so the title-bar
                // settings below are applied only after it has run.
                await Application.Current.Dispatcher.BeginInvoke(DispatcherPriority.Background, (Action)(() => base.OnNavigateTo(argument)));

                #region Manip NavigationService
                NavigationService.Instance.ClientEnCours = client;

                NavigationService.Instance.TitreMarginLeft = new Thickness(80, 30, 0, 0);
                NavigationService.Instance.TuileFicheClientVisibility = Visibility.Visible;
                NavigationService.Instance.TuileFicheClientBandeauTitreCommand = GoFicheClientCommand;
                NavigationService.Instance.UpdateTitleForeground(new SolidColorBrush((Color)ColorConverter.ConvertFromString("#11B1A9")));
                NavigationService.Instance.VisibilityIconSRem = Visibility.Visible;
                NavigationService.Instance.TitleIcon = "\uE2BC";

                NavigationService.Instance.Title = EnumExtension.GetDescription(EMission.AP);
                #endregion

                #endregion
            }
            catch (Exception exception)
            {
                LogHelper.MessageError(exception);
                App.InsightHelper?.TrackNonFatalExceptions(exception);
            }

            // Reached after success or after a caught exception, so the cursor set above is
            // cleared whenever it was set.
            Mouse.OverrideCursor = null;
        }
        #endregion
        #region Méthodes privées

        /// <summary>
        /// Enregistre les viewmodels de synthèse et de proposition de l'étude
        /// </summary>
        public void AppelRegisterViewModel()
        {
            RegisterViewModel(ViewModelLocator.APSyntheseVM, false, "Votre prévoyance" + Environment.NewLine + "actuelle", string.Empty, string.Empty);
            RegisterViewModel(ViewModelLocator.APNotrePropositionVM, false, "Proposition de" + Environment.NewLine + "contrats", string.Empty, string.Empty);
            RegisterViewModel(ViewModelLocator.APSyntheseNotrePropositionVM, false, "Votre nouvelle" + Environment.NewLine + "prévoyance", string.Empty, string.Empty);
        }

        /// <summary>
        /// For each hypothesis, loads rubrics by the first result's Id when that result has an
        /// empty rubric list. A null or empty result list makes the null-conditional chain yield
        /// null, and the ?? turns that into false, so nothing is loaded. A first result with zero
        /// rubrics gives Any false, which is negated to true and triggers the load.
        /// </summary>
        public void ChangementDesRubrique()
        {
            foreach (var hyp in Item.Hypothese)
            {
                bool rubriqueVide = !hyp.ResultatHypothese?.FirstOrDefault()?.Rubrique.Any() ?? false;
                if (rubriqueVide)
                {
                    List<Rubrique> rubriques = _dataService.GetRubriques(hyp.ResultatHypothese.FirstOrDefault().Id.Value);
                    hyp.ResultatHypothese.FirstOrDefault().Rubrique = rubriques;
                }
            }

        }
        /// <summary>
        /// A null argument does nothing. True inserts the held-contracts step right after the
        /// complementary-data step unless it is already registered; for example, a data step at
        /// index 0 puts it at index 1. False deletes every response whose question code belongs to
        /// the screen coded AP_CONTSOUSC, first from storage and then from the study, and then
        /// unregisters the step.
        /// </summary>
        private void APDonneesComplementairesViewModel_AfficheContratSouscritChangedEvent(bool? estAffiche)
        {
            if (estAffiche.HasValue)
            {
                if (estAffiche.Value)           //booléen retourné true et viewmodel pas encore existant
                {
                    var index = IndexOfViewModel(ViewModelLocator.APDonneesComplementairesVM);
                    if (IndexOfViewModel(ViewModelLocator.APContratsSouscrits1VM) == -1)
                        RegisterViewModelAt(ViewModelLocator.APContratsSouscrits1VM, false, "Contrats déja souscrits", string.Empty, string.Empty, index + 1);
                }
                else          // suppression des réponses des contrats souscrits et du viewmodel correspondant
                {
                    if (estAffiche.Value == false)
                    {
                        List<EcranQuestions> questionsEcranContratsSouscrits = _dataService.GetEcranQuestionsByCodeEcran("AP_CONTSOUSC");
                        List<Reponse> listReponse = Item.Reponses.Where(rep => questionsEcranContratsSouscrits.FirstOrDefault(ecran => ecran.CodeQuestion == rep.CodeQuestion) != null)?.ToList();
                        if (listReponse != null && listReponse.Any())
                        {
                            _dataService.SupprimerReponses(listReponse);

                            foreach (var reponse in listReponse)
                            {

                                Item.Reponses.Remove(reponse);
                            }
                        }
                        UnRegisterViewModel(ViewModelLocator.APContratsSouscrits1VM);
                    }
                }
            }
        }


        #endregion

    }
}
