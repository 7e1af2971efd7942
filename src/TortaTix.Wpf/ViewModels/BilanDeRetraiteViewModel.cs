/*
 * Opens a retirement assessment for the Etude passed as the navigation parameter and lays out its
 * five steps. OnNavigateTo first decides whether the study has any calculated hypothesis and
 * prepares its answers: fresh defaults, pruned of BRCE_RACHAT and career-record questions, then
 * merged with the client's own answers. It registers the steps, with labels that depend on the
 * user's software codes, and adds a Résultats action that opens ResultatEtude once the calculation
 * step reports 100. It then sets the shell title, client tile and icon, and always closes the
 * loading popup.
 */
using TortaTix.Wpf.Views.Pages;
using GalaSoft.MvvmLight.Messaging;
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Linq;
using System.Windows;
using System.Windows.Media;
using TortaTix.Wpf.Asserts.JsonFormatter;
using TortaTix.Wpf.Helpers;
using TortaTix.Wpf.Messages;
using TortaTix.Wpf.Navigation;
using TortaTix.Wpf.Services;
using TortaTix.Wpf.Services.Interfaces;
using TortaTix.Wpf.Views.UserControls;
using Welvovo.Controls.Base.Extensions;
using Welvovo.Model.Entity;
using Microsoft.ApplicationInsights.DataContracts;
using CommunityToolkit.Mvvm.Input;
using MvvmDialogs;

namespace TortaTix.Wpf.ViewModels
{
    public class BilanDeRetraiteViewModel : CheminDeFerViewModel<Etude>
    {
        private readonly IDataService _dataService;
        private readonly IWebDataService _webDataService;
        private readonly IDialogService _dialogService;
        private readonly INotificationService _notificationService;
        private readonly IDataWebApiService _dataWebApiService;

        public BilanDeRetraiteViewModel(IDialogService dialogService, IDataService dataService, IWebDataService webDataService, INotificationService notificationService, IDataWebApiService dataWebApiService) 
            : base(dialogService)
        {
            _dataService = dataService;
            _webDataService = webDataService;
            _dialogService = dialogService;
            _notificationService = notificationService;
            _dataWebApiService = dataWebApiService;
        }
        private RelayCommand _zoomRisCommand;

        public RelayCommand ZoomRisCommand =>
            _zoomRisCommand ?? (_zoomRisCommand = new RelayCommand(ExecuteZoomRisCommand));

        private void ExecuteZoomRisCommand()
        {
            // The zoom is forwarded only when the career step is the one on screen; otherwise the
            // command does nothing.
            if (CurrentContent is CarriereViewModel carriereViewModel)
            {
                carriereViewModel.ZoomRISCommand.Execute(null);
            }
        }

        private RelayCommand _goFicheClientCommand;

        public RelayCommand GoFicheClientCommand =>
           _goFicheClientCommand ?? (_goFicheClientCommand = new RelayCommand(ExecuteGoFicheClientCommand));

        private void ExecuteGoFicheClientCommand()
        {
            var isCalculNeeded = false;
            // A calculation is flagged when the current hypothesis has no results, or when there
            // is no current hypothesis but the study has been saved (Id above 0). A new unsaved
            // study with no current hypothesis gives false.
            if ((Item.HypotheseEnCours != null && Item.HypotheseEnCours.ResultatHypothese.Count == 0) || (Item.HypotheseEnCours == null && Item.Id > 0))
            {
                isCalculNeeded = true;
            }

            var client = _dataService.GetClient(Item.IdClient);

            Service.GoFicheClient(_dataService, isCalculNeeded, client);
        }


        public override void OnNavigateTo(NavigationEventArgs argument)
        {
            App.InsightHelper.TrackPageView(new PageViewTelemetry("BilanRetraite"));
            try
            {
                var listLog = NavigationService.Instance.GetUser().Logiciel.ToList();
                var isEtudeSansCalcul = true;
                Client clientEnCours;

                if (argument.Parameter is Etude etude)
                {
                    // True when there are no hypotheses or none of them has a result. It decides
                    // below whether default answers are loaded and whether returning from the
                    // results page starts on the hypotheses step.
                    isEtudeSansCalcul = (etude.Hypothese == null || etude.Hypothese.Count == 0 || etude.Hypothese.All(hyp => hyp.ResultatHypothese.Count == 0));
                    Item = etude;

                    clientEnCours = _dataService.ListeClientsWithEtudes[etude.IdClient];
                    NavigationService.Instance.NomClient = clientEnCours.Nom.FirstCharToUpper() + " " + clientEnCours.Prenom?.FirstCharToUpper();
                    Service.ButtonNewClientVisibility = Visibility.Collapsed;
                    Service.ButtonRecupClientVisibility = Visibility.Collapsed;
                    Service.TextBoxSearchVisibility = Visibility.Collapsed;
                    var jsonFormatter = new CalculRetraiteJsonFormatter();
                    GetReponsesNewEtude(isEtudeSansCalcul, etude, jsonFormatter, clientEnCours);

                    // True when there is at least one hypothesis and either a current hypothesis
                    // among two or more, or no current hypothesis but some hypothesis with
                    // results. A lone current hypothesis (count 1) gives false; two hypotheses
                    // with one current gives true. Only the first two steps receive it; the others
                    // get false.
                    var showimage = etude.Hypothese != null && etude.Hypothese.Any() && ((etude.HypotheseEnCours != null && etude.Hypothese.Count  >= 2 ) || (etude.HypotheseEnCours is null && etude.Hypothese.Count >= 1 && etude.Hypothese.Any(obj => obj.ResultatHypothese.Any())));
                    // Union keeps the first occurrence, so where SameQuestionReponseComparer
                    // judges two answers equal, the client's answer wins over the study's.
                    Item.Reponses = new ObservableCollection<Reponse>(jsonFormatter.GetReponsesClient(clientEnCours).Union(Item.Reponses, new SameQuestionReponseComparer()));

                    RegisterViewModel(ViewModelLocator.CarriereVM, showimage, "Carrière");

                    // The second step's label depends on the user's software codes: 21 without 1
                    // gives the calculate/optimise label, and any other combination gives the
                    // complementary-data label.
                    if (listLog.Any(log => log.CodeLogiciel == 21))
                    {
                        if (!listLog.Any(log => log.CodeLogiciel == 1))
                        {
                            RegisterViewModel(ViewModelLocator.DonneesComplementairesVM, showimage, "Calculer/optimiser la retraite");
                        }
                        else
                        {
                            RegisterViewModel(ViewModelLocator.DonneesComplementairesVM, showimage, "Données complémentaires");
                        }
                    }
                    else
                    {
                        RegisterViewModel(ViewModelLocator.DonneesComplementairesVM, showimage, "Données complémentaires");
                    }
                    RegisterViewModel(ViewModelLocator.HypothesesVM, false, "Hypothèse");
                    RegisterViewModel(ViewModelLocator.QuestionCarriereFutureVM, false, "Questions carrière" + System.Environment.NewLine + "future");
                    // The calculation step is created anew on each call rather than taken from
                    // ViewModelLocator.
                    RegisterViewModel(new CalculViewModel(_dataService, _webDataService, _dialogService, _notificationService, _dataWebApiService), false, "Calcul");
                    ViewModelLocator.DonneesComplementairesVM.HideNavigationButtons = false;

                    // The Résultats action belongs to the calculation step; its condition casts
                    // CurrentContent to CalculViewModel and is true only at progress 100.
                    RegisterCustomAction(typeof(CalculViewModel), "Résultats", () =>
                    {

                        NavigationService.Instance.Navigate(typeof(ResultatEtude), Item, false, false);
                    }, () =>
                    {
                        return ((CalculViewModel)(CurrentContent)).CurrentProgress == 100;
                    });


                }
                else
                {
                    // A parameter other than an Etude ends here; the catch logs it and the finally
                    // block still closes the popup.
                    throw new InvalidOperationException("Aucune étude.");
                }

                // Returning from the results page to a study that has been calculated starts on
                // the hypotheses step; this is registered before base.OnNavigateTo is called.
                if (!isEtudeSansCalcul && argument.SourcePageType == typeof(ResultatEtude))
                {
                    RegisterStartStep(typeof(HypothesesViewModel));
                }
                base.OnNavigateTo(argument);

                NavigationService.Instance.ClientEnCours = clientEnCours;
                // The title and client name are set only when the client has a surname.
                if (clientEnCours.Nom != null)
                {
                    Title = EMission.SR.GetDescription();
                    ComplementaryTitle = clientEnCours.Prenom + " " + clientEnCours.Nom;
                }

                NavigationService.Instance.TuileFicheClientVisibility = Visibility.Visible;
                NavigationService.Instance.TuileFicheClientBandeauTitreCommand = GoFicheClientCommand;
                NavigationService.Instance.TitreMarginLeft = new Thickness(80, 30, 0, 0);
                NavigationService.Instance.UpdateTitleForeground(new SolidColorBrush((Color)ColorConverter.ConvertFromString("#11B1A9")));
                Service.VisibilityIconSRem = Visibility.Visible;
                NavigationService.Instance.TitleIcon = "\uf277";

            }
            catch (Exception ex)
            {
                LogHelper.MessageError(ex);
                App.InsightHelper?.TrackNonFatalExceptions(ex);
            }
            finally
            {
                // Runs on every path, including failures, so the loading popup is closed; the
                // close is dispatched to the UI thread at Render priority.
                Application.Current.Dispatcher.Invoke(System.Windows.Threading.DispatcherPriority.Render, new Action(() =>
                {
                    ViewModelLocator.PopupChargementVM.Close();
                }));
            }
        }

        /// <summary>
        /// Permet de recuperer les reponses d'etude a partir de l'etude en cours
        /// </summary>
        /// <param name="jsonFormatter"></param>
        /// <param name="clientEnCours"></param>
        private void GetReponsesNewEtude(bool isEtudeSansCalcul, Etude etude, CalculRetraiteJsonFormatter jsonFormatter, Client clientEnCours)
        {
            // Defaults are loaded only for a study that has no results and no answers; otherwise
            // the existing answers are kept as they are.
            if (isEtudeSansCalcul)
            {
                if (Item.Reponses == null || Item.Reponses.Count == 0)
                {
                    Item.Reponses = _dataService.GetNewEtudeReponses(etude);
                    // Drops the default answers for the BRCE_RACHAT screen and for the extra codes
                    // added by AjoutCodeQuestionRachatHorsEC.
                    RemoveReponsesOptimisation("BRCE_RACHAT");

                    // Each question returned by GetReponsesReleveDeCarriere is removed from the
                    // defaults. When a code has no default, FirstOrDefault yields null and Remove
                    // just returns false.
                    foreach (var reponse in jsonFormatter.GetReponsesReleveDeCarriere(Item.AnneeCarrieres?.ToList(), clientEnCours))
                    {
                        Item.Reponses.Remove(Item.Reponses.FirstOrDefault(obj => obj.CodeQuestion == reponse.CodeQuestion));
                    }
                }
            }
        }

        private void RemoveReponsesOptimisation(string codeEcran)
        {
            // Collects the question codes listed for this screen code.
            var ecranQuestionOptimisation =
                _dataService.GetEcranQuestions().Where(ec => ec.CodeEcran == codeEcran).ToList();

            var listCodeQuestion = new List<long>();
            ecranQuestionOptimisation.ForEach(ec => listCodeQuestion.Add(ec.CodeQuestion.Value));

            if (codeEcran == "BRCE_RACHAT")
            {
                AjoutCodeQuestionRachatHorsEC(ref listCodeQuestion);
            }

            // Only the first answer for each code is removed, so a code answered twice keeps one
            // answer.
            foreach (var codeQuestion in listCodeQuestion)
            {
                if (Item.Reponses.Any(rep => rep.CodeQuestion == codeQuestion))
                {
                    var rep = Item.Reponses.FirstOrDefault(r => r.CodeQuestion == codeQuestion);
                    Item.Reponses.Remove(rep);
                }
            }
        }

        private void AjoutCodeQuestionRachatHorsEC(ref List<long> listCodeQuestion)
        {
            // Adds the inclusive range 1885 to 1901, 17 codes, to the removal list.
            for (int i = 1885; i <= 1901; i++)
            {
                listCodeQuestion.Add(i);
            }
        }
    }
}
