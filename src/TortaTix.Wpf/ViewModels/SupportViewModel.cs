/*
 * Backs the support page: each navigation records a "Support" page-view telemetry event and then
 * hands over to the base navigation, and the class adds no other behaviour.
 */
using TortaTix.Wpf.Navigation;
using Welvovo.Model.Entity;
using GalaSoft.MvvmLight.CommandWpf;
using MvvmDialogs;
using Microsoft.ApplicationInsights.DataContracts;

namespace TortaTix.Wpf.ViewModels
{
	public class SupportViewModel : NavigationFrameViewModel<User>
	{
		public SupportViewModel(IDialogService dialogService)
		{
		}

		public override void OnNavigateTo(NavigationEventArgs argument)
		{
#pragma warning disable CS0618 // Le type ou le membre est obsolète
			App.InsightHelper.TrackPageView(new PageViewTelemetry("Support"));
#pragma warning restore CS0618 // Le type ou le membre est obsolète
			base.OnNavigateTo(argument);
		}
	}
}
