/*
 * Shows the settings page for the current user as a set of child tabs. Each navigation logs a page
 * view, registers the tabs according to the user's role, loads the user as Item, runs the base
 * navigation and then sets the shared navigation title.
 */
using TortaTix.Wpf.Navigation;
using TortaTix.Wpf.Services.Interfaces;
using Welvovo.Model.Entity;
using Microsoft.ApplicationInsights.DataContracts;

namespace TortaTix.Wpf.ViewModels
{
	public class SettingsViewModel : TabNavigationViewModel<User>
	{
		public static readonly string ParametreTitle = "Paramètres";

		#region constructor

		public SettingsViewModel(IDataService dataService) : base(dataService)
		{
			Title = ParametreTitle;
		}
		#endregion

		public override void OnNavigateTo(NavigationEventArgs argument)
		{
#pragma warning disable CS0618 // Le type ou le membre est obsolète
			App.InsightHelper.TrackPageView(new PageViewTelemetry("Settings"));
#pragma warning restore CS0618 // Le type ou le membre est obsolète
			InitChildsViewModels();
			this.Item = NavigationService.Instance.GetUser();
			base.OnNavigateTo(argument);
			NavigationService.Instance.Title = Title;
		}

		/// <summary>
		/// User management and tools are always enabled. Main data is enabled for CONCEPTEUR,
		/// ADMINISTRATEUR and MAINTENANCE and shown disabled to every other role, and maintenance
		/// is added only for CONCEPTEUR.
		/// </summary>
		public override void InitChildsViewModels()
		{
			User user = NavigationService.Instance.GetUser();

			RegisterViewModel(ViewModelLocator.GestionUtilisateurVM, isReadOnly: false, stepName: "Gestion des utilisateurs");
			RegisterViewModel(ViewModelLocator.OutilsVM, isReadOnly: false, stepName: "Outils");
			if (user.Role == User.ERole.CONCEPTEUR || user.Role == User.ERole.Admin || user.Role == User.ERole.MAINTENANCE)
			{
				RegisterViewModel(ViewModelLocator.ParametresUtilisateurVM, isReadOnly: false, stepName: "Données principales");
			}
			else
			{
				RegisterViewModel(ViewModelLocator.ParametresUtilisateurVM, isReadOnly: true, stepName: "Données principales");
			}

			if (user.Role == User.ERole.CONCEPTEUR)
			{
				RegisterViewModel(ViewModelLocator.MaintenanceVM, isReadOnly: false, stepName: "Maintenance");
			}
		}
	}
}
