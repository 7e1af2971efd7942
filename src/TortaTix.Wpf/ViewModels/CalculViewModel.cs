/*
 * Runs the retirement calculation for the study's current hypothesis when the page loads. It
 * builds a request from the client, the answers and the career, and sends it to the web service
 * while a background loop fills the progress bar. It then stamps the results, attaches them to the
 * hypothesis, merges the computed quarter answers into its answers, saves the study and opens the
 * results page. Every failure or cancellation becomes a message string that NavigateLoaded shows.
 * Reset cancels a running call through the shared cancellation source.
 */
using TortaTix.Wpf.Views.Pages;
using System;
using System.Linq;
using System.Threading;
using System.Threading.Tasks;
using System.Windows;
using TortaTix.Wpf.Asserts.JsonFormatter;
using TortaTix.Wpf.Helpers;
using TortaTix.Wpf.Navigation;
using TortaTix.Wpf.Services;
using TortaTix.Wpf.Services.Interfaces;
using TortaTix.Wpf.Views.UserControls;
using Welvovo.Model.Entity;
using Welvovo.Model.Helpers;
using GalaSoft.MvvmLight;
using GalaSoft.MvvmLight.Ioc;
using Microsoft.ApplicationInsights.DataContracts;
using CommunityToolkit.Mvvm.DependencyInjection;
using MvvmDialogs;
using Newtonsoft.Json;

namespace TortaTix.Wpf.ViewModels
{
    public class CalculViewModel : NavigationFrameViewModel<Etude>
    {
        #region fields

        private readonly IWebDataService _webDataService;
        private readonly IDataService _dataService;
        private readonly IDialogService _dialogService;
        private readonly INotificationService _notificationService;

        private readonly IDataWebApiService _dataWebApiService;

        #endregion

        #region public constructors

        public CalculViewModel(IDataService dataService, IWebDataService webDataService, IDialogService dialogService,
            INotificationService notificationService, IDataWebApiService dataWebApiService)
        {
            Title = "Lancement des calculs";

            _webDataService = webDataService;
            _dataService = dataService;
            _dialogService = dialogService;
            _notificationService = notificationService;

            _dataWebApiService = dataWebApiService;
        }

        #endregion

        #region private methods

        /// <summary>
        /// Animates the progress bar while waiting for the service. With 5 requests there are 50
        /// steps and timeOut = 95 / 50 = 1.9, so the last step (i = 50) gives 95. With 10 ms sleeps
        /// this takes about half a second. The bar never reaches 100 here; that is left to
        /// EndLoadingBar.
        /// </summary>
        private void StartLoadingBar(CancellationToken cancellationToken)
        {
            var numberOfRequests = 5;

            var timeOut = 95 / (double)(numberOfRequests * 10);

            for (int i = 0; i <= numberOfRequests * 10; i++)
            {
                if (cancellationToken.IsCancellationRequested)
                {
                    return;
                }
                Thread.Sleep(10);
                // The cast truncates: i = 3 gives 5.7, shown as 5. The service's progress callback
                // writes the same property, so the last writer wins.
                CurrentProgress = (int)(i * timeOut);
            }
        }

        /// <summary>
        /// Called only after the results have been saved, just before moving to the results page.
        /// </summary>
        private void EndLoadingBar()
        {
            CurrentProgress = 100;
        }

        #endregion

        /// <summary>
        /// Created for each calculation and cleared in the finally block, so Reset can only cancel
        /// while a service call is running.
        /// </summary>
        private CancellationTokenSource _calculRetaiteCancellationToken;

        /// <summary>
        /// Le nom de la propriété dépendante <see cref="CurrentProgress" />.
        /// </summary>
        public const string CurrentProgressPropertyName = "CurrentProgress";

        private int _currentProgress;
        /// <summary>
        /// Progression du chargement
        /// </summary>
        public int CurrentProgress
        {
            get
            {
                return _currentProgress;
            }

            set
            {
                // Skipping equal values avoids extra notifications when consecutive loading steps
                // truncate to the same integer.
                if (_currentProgress == value)
                {
                    return;
                }

                _currentProgress = value;
                RaisePropertyChanged(CurrentProgressPropertyName);
            }
        }

        /// <summary>
        /// Le nom de la propriété dépendante <see cref="IsCalculating" />.
        /// </summary>
        public const string IsCalculatingPropertyName = "IsCalculating";

        private bool _isCalculating;
        /// <summary>
        /// Indique si le calcul est en cours.
        /// </summary>
        public bool IsCalculating
        {
            get
            {
                return _isCalculating;
            }

            set
            {
                if (_isCalculating == value)
                {
                    return;
                }

                _isCalculating = value;
                RaisePropertyChanged(IsCalculatingPropertyName);
            }
        }

        /// <summary>
        /// Le nom de la propriété dépendante <see cref="NomHypothese" />.
        /// </summary>
        public const string NomHypothesePropertyName = "NomHypothese";

        private string _nomHypothese = string.Empty;
        /// <summary>
        /// Le nom de l'hypothèse en cours de calcul.
        /// </summary>
        public string NomHypothese
        {
            get
            {
                return _nomHypothese;
            }

            set
            {
                if (_nomHypothese == value)
                {
                    return;
                }

                _nomHypothese = value;
                RaisePropertyChanged(NomHypothesePropertyName);
            }
        }

        #region implemented abstract members of FrameNavigationViewModelBase

        public override bool CanMoveTo() => false;

        /// <summary>
        /// Starts the calculation as soon as the page is shown. Any non-empty return is a message
        /// for the user. EstValidee is reset on every outcome; on success, navigation has already
        /// happened inside TraitementCalcul.
        /// </summary>
        public override async void NavigateLoaded()
        {
            base.NavigateLoaded();

            var retour = await TraitementCalcul();

            if (!string.IsNullOrWhiteSpace(retour))
            {
                _dialogService.ShowMessageBox(this, retour, "Hypothese", MessageBoxButton.OK, MessageBoxImage.None, MessageBoxResult.None);
            }

            EstValidee = false;
        }
        /// <summary>
        /// Returns an empty string on success, otherwise the text to display. Unexpected exceptions
        /// are logged, tracked and turned into text rather than rethrown.
        /// </summary>
        private async Task<string> TraitementCalcul()
        {
            //Analytics Azure
            App.InsightHelper.TrackPageView(new PageViewTelemetry("Calcul"));

            //Vérifie si le user à déjà lancé le calcul
            if (IsCalculating)
            {
                //Déjà en cours de calcul
                return "Le calcul est en cours.";
            }
            // Without a current hypothesis there is nothing to send or to attach results to.
            if (Item.HypotheseEnCours == null)
            {
                return "Erreur lors du traitement de l'hypothèse en cours.";
            }

            // Read before any await, so every result row is tagged with the id of the hypothesis
            // that was actually sent.
            long IdHypotheseEnCours = Item.HypotheseEnCours.Id;

            CurrentProgress = 0;
            var client = _dataService.GetClient(Item.IdClient);
            var reponses = Item.Reponses;
            // Stays null when AnneeCarrieres is null and is passed to the formatter as is.
            var carriere = Item.AnneeCarrieres?.ToList();

            // The same formatter is reused after the call to compute the quarter answers.
            var calculRetraiteJsonFormatter = new CalculRetraiteJsonFormatter(reponses,
                carriere,
                Item.HypotheseEnCours,
                client, false, _dataWebApiService.ValeurValidationTrimestreCotiseFutur, Item);

            //Calcul des points et trim via une méthode WebService
            _calculRetaiteCancellationToken = new CancellationTokenSource();

            //Indicateur de progression             
            var progress = new Progress<double>(percents =>
            {
                CurrentProgress = (int)percents;
            });

            // This source only stops the loading loop; it is separate from the one that Reset
            // cancels.
            var cts = new CancellationTokenSource();

            IsCalculating = true;
            try
            {
                var t = Task.Run(() => StartLoadingBar(cts.Token));

                // A missing birth date makes .Value throw InvalidOperationException, which the
                // general catch turns into an error message.
                var result = await _webDataService.SendHypothesisCalculationDataAsync(calculRetraiteJsonFormatter,
                    client.DateDeNaissance.Value, Item.HypotheseEnCours.DateDebutHypothese, progress, _calculRetaiteCancellationToken.Token);

                // The loop is stopped and waited for so that none of its late steps can overwrite
                // the progress set afterwards, such as the final 100.
                cts.Cancel();
                t.Wait();
                // An empty or null result counts as a failure, and nothing is saved.
                if (result == null || result.Count == 0)
                {
                    return "Erreur lors du calcul de l'étude en cours";
                }

                // Each row gets the hypothesis id, the current user and UTC ticks. DateTime.UtcNow
                // is read once per row, so the stamps may differ slightly.
                result.ForEach(obj =>
                {
                    obj.IdHypothese = IdHypotheseEnCours;
                    //Assignation des id_utilisateur et date_modification
                    obj.IdUtilisateurModification = NavigationService.Instance.GetUser().Id;
                    obj.DateModification = DateTimeHelper.ConvertDateTimeToTicks(DateTime.UtcNow);
                });

                Item.HypotheseEnCours.DateDernierCalcul = DateTime.UtcNow;
                Item.HypotheseEnCours.ResultatHypothese = result;

                // The Hypothese list may hold its own instance with the same Id. Only the first
                // match receives the results.
                if (Item.Hypothese.Any(obj => obj.Id == Item.HypotheseEnCours.Id))
                {
                    Item.Hypothese.First(obj => obj.Id == Item.HypotheseEnCours.Id).ResultatHypothese = result;
                }

                // Union keeps the first occurrence for each question under the comparer. Computed
                // answers come first, so they replace existing answers to the same question, while
                // existing answers to other questions are kept.
                Item.HypotheseEnCours.Reponses = new System.Collections.ObjectModel.ObservableCollection<ReponseHypothese>(calculRetraiteJsonFormatter.GetReponsesTrimestresCalcules(Item.HypotheseEnCours, false, Item).Union(Item.HypotheseEnCours.Reponses, new SameQuestionReponseHypotheseComparer()));

                // Runs over a copy and sets ownership on every answer, including the newly
                // computed ones.
                Item.HypotheseEnCours.Reponses.ToList().ForEach(obj =>
                {
                    obj.IdClient = Item.HypotheseEnCours.IdClient;
                    obj.IdClientNavigation = Item.HypotheseEnCours.IdClientNavigation;
                    obj.IdHypothese = Item.HypotheseEnCours.Id;
                });

                //Sauvegarde
                if (!_dataService.SauvegarderEtude(Item, false, true))
                {
                    // A failed save is logged, tracked and reported to the user. No notification
                    // or navigation follows.
                    LogHelper.MessageWarning("CalculViewModel : Erreur lors de la sauvegarde de l'étude, après les calculs");
                    App.InsightHelper.TrackNonFatalExceptions(new Exception("CalculViewModel : Erreur lors de la sauvegarde de l'étude, après les calculs"));
                    return "Erreur lors de la sauvegarde de l'étude, après les calculs";
                }

                //Affiche un pop-up pour dire que les résultats ont été calculés
                _notificationService.Show(string.Empty, "La sauvegarde des résultats de l'étude a été effectuée.", "/TortaTix;component/images/information.png");

                // Sets 100 before the results page opens.
                await Task.Run(() => EndLoadingBar());
                NavigationService.Instance.Navigate(typeof(ResultatEtude), Item, false, false);
            }
            catch (OperationCanceledException e)
            {
                // Raised when Reset cancels the service call. The loading loop is signalled to
                // stop but is not waited for here.
                cts.Cancel();
                LogHelper.MessageWarning("Le traitement a été annulé");
                App.InsightHelper.TrackNonFatalExceptions(e);
                return "Le traiment a été annulé.";
            }
            catch (Exception exception)
            {
                LogHelper.MessageError(exception);
                App.InsightHelper.TrackNonFatalExceptions(exception);
                return "Erreur lors des calculs :" + Environment.NewLine + exception.Message;
            }
            finally
            {
                // Cleared on every path, so a later Reset finds null and its ?. call does nothing.
                _calculRetaiteCancellationToken = null;
                IsCalculating = false;
            }

            return string.Empty;
        }

        public override void Reset()
        {
            // Cancelling makes the pending service call end with OperationCanceledException, which
            // TraitementCalcul turns into the cancellation message.
            _calculRetaiteCancellationToken?.Cancel();
            base.Reset();
        }
        #endregion
    }
}
