/*
 * The pension-effect tab of the buyback screen logs a page view on entry and, on exit, saves the
 * calculation tab's rate graph.
 */
using Microsoft.ApplicationInsights.DataContracts;
using TortaTix.Wpf.Helpers;
using TortaTix.Wpf.Navigation;
using Welvovo.Model.Entity;

namespace TortaTix.Wpf.ViewModels
{
    public class RachatIncidenceRetraiteViewModel : NavigationFrameViewModel<Etude>
    {
        public RachatIncidenceRetraiteViewModel()
        {
        }

        public override void OnNavigateFrom()
        {
            base.OnNavigateFrom();
            // Both the graph and the method that saves it belong to the locator's shared
            // calculation view model, not to this tab.
            ViewModelLocator.RachatCalculVM.SaveGraphics(ViewModelLocator.RachatCalculVM.GraphRachatTaux, "GraphRachatTaux");
        }

        public override void OnNavigateTo(NavigationEventArgs argument)
        {
            App.InsightHelper.TrackPageView(new PageViewTelemetry("RachatIncidenceRetraite"));
            base.OnNavigateTo(argument);
        }
    }
}
