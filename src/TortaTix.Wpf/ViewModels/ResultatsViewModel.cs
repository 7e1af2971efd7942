/*
 * The view model for a study's results screen. On navigation it takes the study from the parameter
 * and registers three child tabs. It gives the career tab its last year, then titles the screen
 * with the client's name and shows a ribbon tile that opens the client's file. Leaving the screen
 * puts the ribbon back. Item must be set before InitChildsViewModels runs, because the year
 * calculation reads it.
 */
using TortaTix.Wpf.Helpers;
using TortaTix.Wpf.Navigation;
using TortaTix.Wpf.Services.Interfaces;
using Welvovo.Controls.Base;
using Welvovo.Controls.Base.Extensions;
using Welvovo.Model.Entity;
using GalaSoft.MvvmLight.Command;
using Microsoft.ApplicationInsights.DataContracts;
using System;
using System.Linq;
using System.Windows;

namespace TortaTix.Wpf.ViewModels
{
    public class ObjectChartZoomRis
    {
        public int YProperty { get; set; }

        public string XProperty { get; set; }
    }

    public class ResultatEtudeViewModel : TabNavigationViewModel<Etude>
    {
        private readonly IDataService _dataService;
        private RelayCommand _goFicheClientCommand;

        public ResultatEtudeViewModel(IDataService dataService) : base(dataService)
        {
            _dataService = dataService;
        }

        /// <summary>
        /// Built on first use and then reused, so every navigation hands the ribbon tile the same
        /// command instance.
        /// </summary>
        public RelayCommand GoFicheClientCommand => _goFicheClientCommand ?? (_goFicheClientCommand = 
                                                        new RelayCommand(ExecuteGoFicheClientCommand));

        private void ExecuteGoFicheClientCommand()
        {
            var refreshHypStd = false;

            var client = _dataService.GetClient(Item.IdClient);

            // The client is fetched again from the data service at click time, using the study's
            // IdClient.
            NavigationService.Instance.GoFicheClient(_dataService, refreshHypStd, client);
        }

        public override void InitChildsViewModels()
        {
            try
            {
                RegisterViewModel(ViewModelLocator.SyntheseVM, false, "Synthèse");
                RegisterViewModel(ViewModelLocator.TableauCarriereSyntheseVM, true, "Carrière");

                // Career years from the current hypothesis replace those of the study rather than
                // merging with them. The hypothesis end year then acts as a floor. Example: study
                // max 2030, hypothesis max 2028 → 2028; end date in 2035 → 2035.
                int maxYear = 0;
                if (Item.AnneeCarrieres != null && Item.AnneeCarrieres.Any())
                {
                    maxYear = Item.AnneeCarrieres.Max(ac => ac.Annee);
                }

                // HypotheseEnCours is dereferenced without a null check. A null value throws here,
                // and the catch below handles it.
                if (Item.HypotheseEnCours.AnneeCarrieres != null && Item.HypotheseEnCours.AnneeCarrieres.Any())
                {
                    maxYear = Item.HypotheseEnCours.AnneeCarrieres.Max(ac => ac.Annee);
                }

                maxYear = Math.Max(Item.HypotheseEnCours.DateFinHypothese.Year, maxYear);

                ViewModelLocator.TableauCarriereSyntheseVM.MaxYearsValue = maxYear;

                RegisterViewModel(ViewModelLocator.GenerationDocumentVM, false, "Documents");
            }
            catch (Exception ex)
            {
                // An exception is only logged and reported as non-fatal. Any tab not yet
                // registered when it occurs stays missing.
                LogHelper.MessageError(ex);
                if (App.InsightHelper != null) App.InsightHelper.TrackNonFatalExceptions(ex);
            }
        }

        public override void OnNavigateTo(NavigationEventArgs argument)
        {
            App.InsightHelper.TrackPageView(new PageViewTelemetry("ResultatEtude"));
            // A parameter that is not an Etude leaves the previous Item in place.
            if (argument.Parameter is Etude etude) Item = etude;

            InitChildsViewModels();

            base.OnNavigateTo(argument);

            // The client is also stored as the navigation service's current client, shared with
            // other screens.
            var client = NavigationService.Instance.ClientEnCours = _dataService.GetClient(Item.IdClient);
            Title = $@"{EMission.SR.GetDescription()} : Résultats et hypothèses de l'étude ";
            ComplementaryTitle = $@"{client.Prenom} {client.Nom}";

            // Gestion des onglets du ruban
            NavigationService.Instance.TextBoxSearchVisibility = Visibility.Collapsed;
            NavigationService.Instance.TuileFicheClientVisibility = Visibility.Visible;
            NavigationService.Instance.TuileFicheClientBandeauTitreCommand = GoFicheClientCommand;
        }

        public override void OnNavigateFrom()
        {
            // Gestion des onglets du ruban
            NavigationService.Instance.TuileFicheClientVisibility = Visibility.Collapsed;
            NavigationService.Instance.TextBoxSearchVisibility = Visibility.Visible;

            base.OnNavigateFrom();
        }
    }
}
