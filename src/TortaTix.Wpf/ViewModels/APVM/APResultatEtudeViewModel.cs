/*
 * Drives the results screen of a study. On navigation it takes the study from the parameter,
 * registers the summary and documents tabs, rebuilds the action buttons with a single
 * new-hypothesis button, and sets the title with the client's name. The new-hypothesis action
 * clears the current hypothesis and queues navigation back to the audit page with the same study,
 * timing it for telemetry.
 */
using System;
using System.Diagnostics;
using System.Windows;
using System.Windows.Threading;
using TortaTix.Wpf.Helpers;
using TortaTix.Wpf.Navigation;
using TortaTix.Wpf.Services.Interfaces;
using TortaTix.Wpf.Views.Pages;
using Welvovo.Controls.Base.Extensions;
using Welvovo.Model.Entity;
using GalaSoft.MvvmLight.Command;
using Microsoft.ApplicationInsights.DataContracts;

namespace TortaTix.Wpf.ViewModels.APVM
{
    public class APResultatEtudeViewModel : TabNavigationViewModel<Etude>
    {

        private readonly IDataService _dataService;

        public APResultatEtudeViewModel(IDataService dataService) : base(dataService)
        {
            {
                _dataService = dataService;
            }
        }

        /// <summary>
        /// If tab registration fails, the error is logged and reported but not rethrown, so
        /// navigation continues.
        /// </summary>
        public override void InitChildsViewModels()
        {
            try
            {
                RegisterViewModel(ViewModelLocator.APSyntheseVM, false, "Synthèse");
                RegisterViewModel(ViewModelLocator.APGenerationDocumentVM, false, "Documents");
            }
            catch (Exception ex)
            {
                LogHelper.MessageError(ex);
                if (App.InsightHelper != null)
                {
                    App.InsightHelper.TrackNonFatalExceptions(ex);
                }
            }
        }

        public override void OnNavigateTo(NavigationEventArgs argument)
        {
            App.InsightHelper.TrackPageView(new PageViewTelemetry("APResultatEtude"));
            // A parameter that is not an Etude leaves Item unchanged, and the client lookup below
            // then uses that earlier study.
            if (argument.Parameter is Etude e)
            {
                Item = e;
            }

            InitChildsViewModels();

            // The list is cleared first so that navigating here again does not stack duplicate
            // buttons.
            BoutonsActionList.Clear();

            AddBoutonsAction(this, "Nouvelle Hypothèse", new RelayCommand(actionButtonNewHypothese));

            Client client = _dataService.GetClient(Item.IdClient);

            Title = EMission.AP.GetDescription() + " : étude ";

            ComplementaryTitle = client.Prenom + " " + client.Nom;

            base.OnNavigateTo(argument);
        }

        /// <summary>
        /// Action sur le bouton nouvelle hypothèse
        /// </summary>
        private void actionButtonNewHypothese()
        {
            Stopwatch stopwatch = Stopwatch.StartNew();
            // The study is passed on with no current hypothesis.
            Item.HypotheseEnCours = null;

            // The navigation is queued on the dispatcher and runs after this handler returns. The
            // measured time therefore includes the wait in the queue, and IsBusy is reset only
            // once navigation is done.
            Application.Current.Dispatcher.BeginInvoke(DispatcherPriority.Normal,
                new System.Threading.SendOrPostCallback(a =>
                {
                    NavigationService.Instance.Navigate(typeof(AuditPrevoyance), Item, false, true);
                    IsBusy = false;
                    stopwatch.Stop();
                    App.InsightHelper.TrackEvent(new EventTelemetry($"{nameof(APResultatEtudeViewModel)}/actionButtonNewHypothese"), stopwatch.Elapsed.TotalSeconds);
                }), null);
        }

    }
}
