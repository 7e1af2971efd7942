/*
 * Hosts the buyback screen as tabs. On entry it takes the study passed as a parameter, registers
 * the calculation, pension-effect and documentation view models, and then runs the base
 * navigation. On exit it passes the exit on to the tab being shown.
 */
using Microsoft.ApplicationInsights.DataContracts;
using TortaTix.Wpf.Helpers;
using TortaTix.Wpf.Navigation;
using TortaTix.Wpf.Services.Interfaces;
using Welvovo.Model.Entity;
using GalaSoft.MvvmLight;

namespace TortaTix.Wpf.ViewModels
{
    public class RachatViewModel : TabNavigationViewModel<Etude>
    {
        private readonly IDataService _dataService;

        public RachatViewModel(IDataService dataService) : base(dataService)
        {
            _dataService = dataService;
        }

        public override void OnNavigateTo(NavigationEventArgs argument)
        {
            App.InsightHelper.TrackPageView(new PageViewTelemetry("Rachat"));

            // Any other parameter leaves the study already held in Item.
            if (argument.Parameter is Etude etude)
            {
                Item = etude;
            }

            InitChildsViewModels();
            base.OnNavigateTo(argument);
        }

        public override void OnNavigateFrom()
        {
            base.OnNavigateFrom();
            // This runs after the base exit, so the active tab also gets its own exit hook, for
            // example the pension-effect tab saving its graph.
            this.CurrentContent.OnNavigateFrom();
        }

        #region OnNavigateTo
        public override void InitChildsViewModels()
        {
            RegisterViewModel(ViewModelLocator.RachatCalculVM, false, "Calculs");
            RegisterViewModel(ViewModelLocator.RachatIncidenceRetraiteVM, false, "Incidence sur la retraite");
            RegisterViewModel(ViewModelLocator.RachatDocumentationVM, false, "Documentation");
        }
        #endregion
		
        /// <summary>
        /// Leaving this screen is always allowed.
        /// </summary>
        public override bool CanNavigate()
        {
            return true;
        }
    }
}
