/*
 * Runs the audit calculation step with a progress bar and a notification. When the page loads, it
 * calls the processing method, which returns an empty string on success or a message to show. A
 * message is displayed in a dialog and marks the step as not validated. Processing animates the
 * bar on a pool thread, adds three fixed responses to the study, stops the animation, fills the
 * bar to 100 and shows a notification based on the validation flag saying whether the results were
 * saved.
 */
using System;
using System.Linq;
using System.Threading;
using System.Threading.Tasks;
using System.Windows;
using TortaTix.Wpf.Helpers;
using TortaTix.Wpf.Services.Interfaces;
using TortaTix.Wpf.Views.UserControls;
using Welvovo.Model;
using Welvovo.Model.Entity;
using TortaTix.Wpf.Helpers;
using TortaTix.Wpf.Services.Interfaces;
using GalaSoft.MvvmLight.Messaging;
using MvvmDialogs;
using Newtonsoft.Json;
using Microsoft.ApplicationInsights.DataContracts;
using CommunityToolkit.Mvvm.Input;


namespace TortaTix.Wpf.ViewModels.APVM
{
    public class APCalculViewModel : NavigationFrameViewModel<Etude>
    {
        private readonly IDialogService _dialogService;
        private readonly INotificationService _notificationService;
        private CancellationTokenSource _calculAuditCancellationToken;

        #region Propriétés

        #region NomHypothese - Indique le nom de l'hypothèse

        /// <summary>
        /// The <see cref="NomHypothese" /> property's name.
        /// </summary>
        public const string NomHypothesePropertyName = "NomHypothese";

        private string _nomHypothese = string.Empty;

        /// <summary>
        /// Sets and gets the NomHypothese property.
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

        #endregion

        #region IsCalculating - Indique si une calcul est en cours

        /// <summary>
        /// The <see cref="IsCalculating" /> property's name.
        /// </summary>
        public const string IsCalculatingPropertyName = "IsCalculating";

        /// <summary>
        /// When this is true, processing returns a busy message instead of running.
        /// </summary>
        private bool _isCalculating = false;

        /// <summary>
        /// Sets and gets the IsCalculating property.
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

        #endregion


        #region CurrentProgress - Indique l'avancement de la barre de progression du calcul

        /// <summary>
        /// The <see cref="CurrentProgress" /> property's name.
        /// </summary>
        public const string CurrentProgressPropertyName = "CurrentProgress";

        /// <summary>
        /// Progress shown by the bar, from 0 to 100. It is written both from the pool thread
        /// running the animation and from the calling code.
        /// </summary>
        private int _currentProgress = 0;

        /// <summary>
        /// Sets and gets the CurrentProgress property.
        /// </summary>
        public int CurrentProgress
        {
            get
            {
                return _currentProgress;
            }

            set
            {
                if (_currentProgress == value)
                {
                    return;
                }

                _currentProgress = value;
                RaisePropertyChanged(CurrentProgressPropertyName);
            }
        }

        #endregion
        #endregion
     
        public APCalculViewModel(IDialogService dialogService, INotificationService notificationService)
        {
            Title = "Lancement des calculs";

            _dialogService = dialogService;
            _notificationService = notificationService;
        }

        #region Méthodes

        /// <summary>
        /// Appelé quand la page est affichée
        /// Execute le calcul audit correspondant
        /// </summary>
        public override async void NavigateLoaded()
        {
            App.InsightHelper.TrackPageView(new PageViewTelemetry("APCalcul"));
            base.NavigateLoaded();
            // Any non-empty result, including the busy and cancellation messages, is treated as a
            // failure.
            string valide = await TraitementCalcul();
            if (!string.IsNullOrWhiteSpace(valide))
            {
                _dialogService.ShowMessageBox(this, valide, "Hypothese", MessageBoxButton.OK,
                    MessageBoxImage.None);
                EstValidee = false;
            }
        }

        #endregion

        #region Méthodes privées

        /// <summary>
        /// Démarre le barre de chargement
        /// </summary>
        private void StartLoadingBar(CancellationToken cancellationToken)
        {
            // Animates the bar up to 95 over 51 ticks of about 10 ms each. The step is 95 / 50 =
            // 1.9 and the int cast truncates, so tick 1 gives 1, tick 2 gives 3 and tick 50 gives
            // 95. A cancelled token stops the loop at the next tick without any further write.
            const int timeToWait = 5;

            var stepProgess = (double)95 / (timeToWait * 10);

            for (var i = 0; i <= timeToWait * 10; i++)
            {
                if (cancellationToken.IsCancellationRequested)
                    return;

                Thread.Sleep(10);
                CurrentProgress = (int)(i * stepProgess);
            }
        }

        /// <summary>
        /// Termine la barre de chargement
        /// </summary>
        private void EndLoadingBar()
        {
            CurrentProgress = 100;
        }
        /// <summary>
        /// Traitement des calculs de l'audit prévoyance
        /// </summary>
        public async Task<string> TraitementCalcul()
        {
            // A new source is created on each run and is set back to null in the finally block,
            // whatever the outcome.
            _calculAuditCancellationToken = new CancellationTokenSource();
            CancellationTokenSource cancellationLoadingBar = new CancellationTokenSource();

            try
            {
                // Démarrage du loading bar
                var taskLoadingBar = Task.Run(() =>
                {
                    StartLoadingBar(cancellationLoadingBar.Token);
                });

                if (IsCalculating)
                    return "Le calcul est en cours.";

                if (Item.HypotheseEnCours == null)
                {
                    cancellationLoadingBar.Cancel();
                    return "Erreur lors du traitement de l'hypothèse en cours.";
                }


                AddReponsesManquantesPourCalcul();
                CurrentProgress = 0;
                // Arrêt de la loading bar
                cancellationLoadingBar.Cancel();
                // Cancelling and then calling Wait blocks the calling thread until the loop sees
                // the token, which takes at most about one 10 ms tick.
                taskLoadingBar.Wait();

                if (!Item.Reponses.Any())
                    return "Erreur lors du calcul de l'étude en cours";

                // Filling the bar to 100 runs on a pool thread and is awaited before the
                // notification appears.
                await Task.Run((() => { EndLoadingBar(); }));

                // The notification reflects EstValidee as it stands at this point; the method
                // returns an empty string in either case.
                if (EstValidee)
                {
                    _notificationService.Show(string.Empty, "La sauvegarde des résultats de l'étude a été effectuée.", "/TortaTix;component/images/information.png");
                }
                else
                {
                    _notificationService.Show(string.Empty, "Erreur dans la sauvegarde de l'etude.", "/TortaTix;component/images/warning.png");
                }
            }
            catch (OperationCanceledException oce)
            {
                // On cancellation, the bar is stopped, the case is logged as a warning and
                // tracked, and a message is returned.
                cancellationLoadingBar.Cancel();
                LogHelper.MessageWarning("Le traitement a été annulé");
                App.InsightHelper.TrackNonFatalExceptions(oce);
                return "Le traitement a été annulé.";
            }
            catch (Exception e)
            {
                LogHelper.MessageError(e);
                App.InsightHelper.TrackNonFatalExceptions(e);
                // Other failures are logged and tracked, and their message is returned for the
                // dialog after a line break.
                return "Erreur lors des calculs :" + Environment.NewLine + e.Message;
            }
            finally
            {
                _calculAuditCancellationToken = null;
            }
            return string.Empty;
        }
        

        /// <summary>
        /// Appends three responses with fixed question codes, each valued 100. Every run appends
        /// them again, because nothing here checks whether they are already present.
        /// </summary>
        private void AddReponsesManquantesPourCalcul()
        {
            Item.Reponses.Add(new Reponse(1203, "100"));
            Item.Reponses.Add(new Reponse(1204, "100"));
            Item.Reponses.Add(new Reponse(1205, "100"));
        }
        #endregion
    }
}
