/*
 * The documentation tab of the buyback screen records a page view in Application Insights on each
 * visit, then lets the base class finish the navigation.
 */
using Microsoft.ApplicationInsights.DataContracts;
using TortaTix.Wpf.Helpers;
using TortaTix.Wpf.Navigation;
using Welvovo.Model.Entity;
using TortaTix.Wpf.Services.Interfaces;

namespace TortaTix.Wpf.ViewModels
{
    public class RachatDocumentationViewModel : NavigationFrameViewModel<Etude>
    {
        private readonly IDataService _dataService;
		
        public RachatDocumentationViewModel(IDataService dataService)
        {
            _dataService = dataService;
        }

        public override void OnNavigateTo(NavigationEventArgs argument)
        {
            App.InsightHelper.TrackPageView(new PageViewTelemetry("RachatDocumentation"));
            base.OnNavigateTo(argument);
		}
    }
}
