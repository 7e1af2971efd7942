/*
 * Builds the tile of recently modified studies across all clients and opens the chosen study on
 * the matching page. Init flattens every client's studies, newest modification first, and builds
 * one entry per study from its client's Clone(), carrying display text, icon state and the study
 * itself in AttachedItem. A click checks the user's software list, then OpenEtude sets the current
 * mission and picks the current hypothesis. It opens a results page when every hypothesis has
 * results, and the mission's input page otherwise; a SREM study opens StatutRem in both cases.
 * Setting the display count at the end of Init reruns RefreshFilteredListItems.
 */
using Welvovo.Controls.Base.Extensions;
using Welvovo.FontWelvovo;
using Welvovo.Model;
using Welvovo.Model.Entity;
using Welvovo.Model.STATUTREM;
using TortaTix.Wpf.Helpers;
using TortaTix.Wpf.Navigation;
using TortaTix.Wpf.Services.Interfaces;
using TortaTix.Wpf.ViewModels.AbstractViewModels;
using TortaTix.Wpf.Views.Pages;
using TortaTix.Wpf.Views.UserControls;
using MvvmDialogs;
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Diagnostics;
using System.Linq;
using System.Windows;
using System.Windows.Input;
using GalaSoft.MvvmLight.Command;
using Microsoft.ApplicationInsights.DataContracts;

namespace TortaTix.Wpf.ViewModels
{
	public class TuileDernieresEtudesViewModel : TuileContextMenuViewModel
	{
		#region Fields

		private RelayCommand _AutresElementsCommand;

		#endregion Fields

		#region Overrides

		/// <summary>
		/// Every change reruns RefreshFilteredListItems, which Init relies on when it sets the
		/// count last.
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
				return _AutresElementsCommand ??
					 (_AutresElementsCommand = new RelayCommand(
							() =>
							{
								// Only the dialog set-up is timed; the stopwatch stops before
								// OpenAutresDialog.
								var sw = Stopwatch.StartNew();

								InputBoxAutresViewModel myModalDialogViewModel = ViewModelLocator.InputBoxAutresVM;
								myModalDialogViewModel.TrierCommand = TrierAutresCommand;
								myModalDialogViewModel.NbElements = SelectedNbItemsDisplayed;
								myModalDialogViewModel.TextQuestion = "Veuillez saisir un nombre d'études à afficher ?";

								sw.Stop();
								App.InsightHelper.TrackEvent(new EventTelemetry(nameof(TuileDernieresEtudesViewModel) + "/" + nameof(AutresElementsCommand)), sw.Elapsed.TotalSeconds);
								OpenAutresDialog(myModalDialogViewModel);
							}, false));
			}
		}

		#endregion Commands

		#region Execute commands

		public override void ExecuteClickItemCommand(IItemForList itemForList)
		{
			var listLogiciel = NavigationService.Instance.GetUser().Logiciel;
			// Items are client entries whose AttachedItem holds the Etude stored by Init.
			var selectedEtude = (Etude)itemForList.AttachedItem;
			var missionSelected = NavigationService.Instance.MissionCourante;
			// The loading popup gets MissionCourante as read here, before OpenEtude replaces it
			// with the study's mission.
			ViewModelLocator.PopupChargementVM.Init(missionSelected.ToString());
			// The study opens only when the user has an entry with CodeLogiciel 1; otherwise a
			// message box is shown and there is no navigation.
			if (listLogiciel.Any(obj => obj.CodeLogiciel == 1))
			{
				OpenEtude(selectedEtude);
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

		private void OpenEtude(Etude selectedEtude)
		{
			// Set before navigating so the target page sees the study's mission; the nullable
			// Mission value is narrowed to short before the enum cast.
			NavigationService.Instance.MissionCourante = (EMission)(short)selectedEtude.Mission.Value;

			// The finally block restores the arrow cursor even after the early return or an
			// exception.
			try
			{
				// Curseur pas bloqué par le chargement d'une étude (secure)
				Mouse.OverrideCursor = Cursors.Wait;
				if (selectedEtude.Hypothese != null
					&& selectedEtude.Hypothese.Count > 0)
				{
					// When every hypothesis has results, the one with the latest DateDernierCalcul
					// becomes current and a results page opens (StatutRem for a SREM study). For
					// example, with calculations dated 3 May and 10 May, the 10 May one is chosen.
					// The return skips the input-page navigation below.
					if (selectedEtude.Hypothese.All(hyp => hyp.ResultatHypothese.Any()))
					{
						selectedEtude.HypotheseEnCours =
							selectedEtude
								.Hypothese
								.OrderByDescending(obj => obj.DateDernierCalcul)
								.FirstOrDefault();

						if (selectedEtude.MissionId == EMission.SR)
						{
							NavigationService.Instance.Navigate(typeof(ResultatEtude), selectedEtude);
						}
						else if (selectedEtude.MissionId == EMission.AP)
						{
							NavigationService.Instance.Navigate(typeof(APResultatEtude), selectedEtude);
						}
						else if (selectedEtude.MissionId == EMission.SREM)
						{
							selectedEtude.TableauRapports = DataService.GetTableauRapportByIdEtude(selectedEtude.Id);
							NavigationService.Instance.Navigate(typeof(StatutRem), new EtudeSrem().ConvertiEtudeEnEtudeSREM(selectedEtude));
						}
						return;
					}

				}

				// Reached when there are no hypotheses or at least one has no result. The first
				// hypothesis without results becomes current: A with results and B without gives
				// B. With no hypotheses, HypotheseEnCours keeps its previous value.
				if (selectedEtude.Hypothese != null
					&& selectedEtude.Hypothese.Count > 0)
				{
					selectedEtude.HypotheseEnCours =
						selectedEtude
							.Hypothese
							.FirstOrDefault(hyp => hyp.ResultatHypothese.Count == 0);
				}

				// Input pages by mission; SREM opens StatutRem.
				if (selectedEtude.MissionId == EMission.SR)
				{
					NavigationService.Instance.Navigate(typeof(BilanRetraite), selectedEtude);
				}
				else if (selectedEtude.MissionId == EMission.AP)
				{
					NavigationService.Instance.Navigate(typeof(AuditPrevoyance), selectedEtude);
				}
				else if (selectedEtude.MissionId == EMission.SREM)
				{
					selectedEtude.TableauRapports = DataService.GetTableauRapportByIdEtude(selectedEtude.Id);
					NavigationService.Instance.Navigate(typeof(StatutRem), new EtudeSrem().ConvertiEtudeEnEtudeSREM(selectedEtude));
				}
			}
			catch (Exception ex)
			{
				// Errors are logged and sent as non-fatal telemetry, and are not rethrown to the
				// caller.
				LogHelper.MessageError(ex);
				App.InsightHelper.TrackNonFatalExceptions(ex);
			}
			finally
			{
				// Curseur pas bloqué par le chargement d'une étude (secure)
				Mouse.OverrideCursor = Cursors.Arrow;
			}
		}

		#endregion Execute commands

		#region Constructors

		public TuileDernieresEtudesViewModel(IDataService dataService, IDialogService dialogService)
		{
			DataService = dataService;
			DialogService = dialogService;
		}

		public override void Init()
		{
			// This is a deferred query, sorted when the loop enumerates it, with the newest
			// DateModification first.
			var etudesSorted =
				 DataService
					  .ListeClientsWithEtudes
					  .SelectMany(obj => obj.Value.Etude)
					  .OrderByDescending(obj => obj.DateModification);

			var tmp = new List<Client>();
			foreach (var etude in etudesSorted)
			{
				// Each study yields one entry built from its client's Clone(), carrying that
				// study's subtitles and AttachedItem; a client with three studies gives three
				// entries.
				var client = (Client)etude.IdClientNavigation.Clone();
				client.BigTitre = client.Prenom + " " + (client.Nom).ToUpper();
				client.SousTitre1 = etude.MissionId.GetDescription();
				// The format d MMMMM prints the day without a leading zero and the full month name
				// in the current culture, for example 5 March; the tooltip shows the short date
				// and time.
				client.SousTitre2 = string.Format("{0:d MMMMM}", etude.DateModification);
				client.ToolTipSousTitre2 = etude.DateModification.ToShortDateString() + " " + etude.DateModification.ToShortTimeString();
				client.AttachedItem = etude;
				// A study counts as unfinished when it has no hypotheses or none with a result,
				// and its icon is hidden; otherwise AddIconsByMission sets the icons.
				if (etude.Hypothese == null || etude.Hypothese.Count == 0 || etude.Hypothese.All(hyp=> hyp.ResultatHypothese.Count == 0))
				{
					client.ToolTipIcone = "Étude non finalisée";
					client.VisibilityIcone = Visibility.Collapsed;
				}
				else
				{
					AddIconsByMission(etude, client);
				}
				tmp.Add(client);
			}
			// The count is set after ListeItems so the refresh its setter triggers works on the
			// new list.
			ListeItems = new ObservableCollection<Client>(tmp);
			SelectedNbItemsDisplayed = 5;
		}

		#endregion Constructors
	}
}
