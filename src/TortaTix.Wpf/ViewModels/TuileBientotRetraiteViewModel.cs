/*
 * Builds the home-screen tile listing every client with studies, oldest birth date first, and
 * opens a client's page when one is clicked. Init writes display text and an icon onto each
 * client, then sets the display count, whose overridden setter reruns RefreshFilteredListItems.
 * The constructor also starts a background Web API call that fills
 * NombresMoisDepartRetraiteLegale, and it returns before that call ends. AutresElementsCommand
 * gives the locator's input-box view model this tile's sort command, current count and question
 * before opening it.
 */
using Welvovo.Model.Entity;
using Welvovo.Model;
using GalaSoft.MvvmLight.Command;
using System;
using System.Windows;
using MvvmDialogs;
using Welvovo.FontWelvovo;
using TortaTix.Wpf.Navigation;
using TortaTix.Wpf.ViewModels.AbstractViewModels;
using TortaTix.Wpf.Views.Pages;
using System.Threading.Tasks;
using GalaSoft.MvvmLight;
using System.Collections.ObjectModel;
using System.Dynamic;
using System.Runtime.CompilerServices;
using System.Linq;
using TortaTix.Wpf.Services.Interfaces;
using System.Diagnostics;
using Microsoft.ApplicationInsights.DataContracts;
using TortaTix.Wpf.Services;
using System.Collections.Generic;

namespace TortaTix.Wpf.ViewModels
{
	public class TuileBientotRetraiteViewModel : TuileContextMenuViewModel
	{
		#region Fields

		private RelayCommand _AutresElementsCommand;
		#endregion Fields

		#region Overrides

		/// <summary>
		/// Every new count reruns RefreshFilteredListItems, so setting the count is what refreshes
		/// the visible items.
		/// </summary>
		public override int SelectedNbItemsDisplayed
		{
			get
			{
				return base.SelectedNbItemsDisplayed;
			}
			set
			{
				base.SelectedNbItemsDisplayed = value;

				RefreshFilteredListItems();
			}
		}

		#endregion Overrides

		#region Commands

		public RelayCommand AutresElementsCommand
		{
			get
			{
				// Created on first get and cached in the field, so bindings always receive the
				// same command instance.
				return _AutresElementsCommand ??
					 (_AutresElementsCommand = new RelayCommand(
							() =>
							{
								// The stopwatch stops before OpenAutresDialog, so the tracked
								// seconds cover only preparing the dialog, not the time it stays
								// open.
								var sw = Stopwatch.StartNew();

								// All three properties are set on every run, so the dialog always
								// gets this tile's sort command and current count.
								InputBoxAutresViewModel myModalDialogViewModel = ViewModelLocator.InputBoxAutresVM;
								myModalDialogViewModel.TrierCommand = TrierAutresCommand;
								myModalDialogViewModel.NbElements = SelectedNbItemsDisplayed;
								myModalDialogViewModel.TextQuestion = "Veuillez saisir un nombre de clients à afficher ?";

								sw.Stop();
								App.InsightHelper.TrackEvent(new EventTelemetry(nameof(TuileBientotRetraiteViewModel) + "/" + nameof(AutresElementsCommand)), sw.Elapsed.TotalSeconds);
								OpenAutresDialog(myModalDialogViewModel);
							}, false));
			}
		}
		#endregion Commands

		#region Execute commands

		public override void ExecuteClickItemCommand(IItemForList itemForList)
		{
			// The client page opens only when the user's Logiciel list has an entry with
			// CodeLogiciel 1; otherwise a message box is shown and nothing opens. Items here are
			// the Client objects themselves, hence the direct cast.
			if (NavigationService.Instance.GetUser().Logiciel.Any(obj => obj.CodeLogiciel == 1))
			{
				NavigationService.Instance.Navigate(typeof(FicheClient), (Client)itemForList);
			}
			else
			{
				DialogService.ShowMessageBox(
					this,
					"Le logiciel qui permet d'ouvrir et de modifier cette étude, ne semble pas être disponible. Vérifiez dans les paramètres qu'il a bien été activé, sinon veuillez contacter l'assistance Welvovo.",
					string.Empty,
					MessageBoxButton.OK,
					MessageBoxImage.None,
					MessageBoxResult.None);
			}
		}

		#endregion Execute commands

		#region Constructors

		public TuileBientotRetraiteViewModel(
			IDataService _dataService,
			IWebDataService _webDataService,
			IDialogService _dialogService)
		{
			DataService = _dataService;
			DialogService = _dialogService;
			WebdataService = _webDataService;
			// Nothing waits for this task, so the constructor returns at once and
			// NombresMoisDepartRetraiteLegale stays unset until the Web API answers.
			Task.Run(async () =>
			{
				try
				{
					await GetDonneesFromWebApi();
				}
				catch (Exception ex)
				{
					TortaTix.Wpf.Helpers.LogHelper.MessageError(ex);
				}
			});

		}

		public async Task GetDonneesFromWebApi()
		{

			var taskNbMoisParAnneeAsync= WebdataService.GetNombreDeMoisRetraiteLegaleParAnneeNaissanceAsync();

			// WhenAll over a single task just awaits it; results[0] is that task's dictionary
			// keyed by three-int tuples.
			var results = await Task.WhenAll(new Task<Dictionary<Tuple<int, int, int>, int>>[] { taskNbMoisParAnneeAsync});
			NombresMoisDepartRetraiteLegale = results[0];

		}
		#endregion Constructors

		#region Methods

		public override void Init()
		{
			// Nullable birth dates sort first, because LINQ orders null before any date.
			ListeItems = new ObservableCollection<Client>(
				DataService.ListeClientsWithEtudes
				.Select(cl => cl.Value)
				.OrderBy(obj => obj.DateDeNaissance));

			// These are the same Client instances held in DataService, not new objects, so the
			// titles and icon are written onto them directly.
			foreach (var client in ListeItems)
			{
				// A null Nom leaves only the first name followed by a space.
				client.BigTitre = client.Prenom + " " + client.Nom?.ToUpper();
				client.SousTitre1 = client.DateDeNaissance?.ToShortDateString();
				client.FontWelvovoIcon = FontWelvovoIconEnum.Retraite;
			}

			// IsChecked2Ans is set before the count because the count's setter triggers the
			// refresh, which then runs with both values in place.
			IsChecked2Ans = true;
			SelectedNbItemsDisplayed = 5;
		}

		#endregion Methods
	}
}
