/*
 * Hosts the Login and Support tabs on the connection page, registering each child view model under
 * its `ESousPages` name. A page view is tracked on each navigation.
 */
using TortaTix.Wpf.Navigation;
using TortaTix.Wpf.Services.Interfaces;
using TortaTix.Wpf.ViewModels.AbstractViewModels;
using Welvovo.Model.Entity;
using Microsoft.ApplicationInsights.DataContracts;
using MvvmDialogs;

namespace TortaTix.Wpf.ViewModels
{
    public class ConnexionViewModel : TabNavigationViewModel<User>
    {
        public ConnexionViewModel(IDataService dataService, IDialogService dialogService) : base(dataService)
        {
        }

        public override void InitChildsViewModels()
        {
            RegisterViewModel(ViewModelLocator.LoginVM, false, ESousPages.Login.ToString());
            RegisterViewModel(ViewModelLocator.SupportVM, false, ESousPages.Support.ToString());
        }

        public override void OnNavigateTo(NavigationEventArgs argument)
        {
            App.InsightHelper.TrackPageView(new PageViewTelemetry("Connexion"));

            // Children are registered before the base navigation runs, and again on every visit.
            InitChildsViewModels();
            base.OnNavigateTo(argument);
        }
    }
}
