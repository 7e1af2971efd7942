/*
 * Builds the tile of client documents, newest first, and opens a document's file when it is
 * clicked. Init gathers every document of every client and finds each document's owner by
 * IdClient. It then builds an entry from that client's Clone() holding the file name, creation
 * date, a type icon and the document in AttachedItem. A click passes the stored path to
 * Process.Start. Setting the count last reruns RefreshFilteredListItems on the finished list.
 */
using GalaSoft.MvvmLight.Command;
using System;
using System.Collections.ObjectModel;
using System.Diagnostics;
using System.Linq;
using TortaTix.Wpf.Services.Interfaces;
using Welvovo.FontWelvovo;
using Welvovo.Model;
using Welvovo.Model.Entity;
using MvvmDialogs;
using TortaTix.Wpf.Helpers;
using System.Collections.Generic;
using TortaTix.Wpf.ViewModels.AbstractViewModels;
using Microsoft.ApplicationInsights.DataContracts;

namespace TortaTix.Wpf.ViewModels
{
	public class TuileDocumentsViewModel : TuileContextMenuViewModel
	{
		#region Fields

		private RelayCommand _AutresElementsCommand;
		#endregion Fields

		#region Overrides

		/// <summary>
		/// Each change reruns RefreshFilteredListItems.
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
								// The elapsed time sent to telemetry covers only the dialog
								// set-up.
								var sw = Stopwatch.StartNew();

								InputBoxAutresViewModel myModalDialogViewModel = ViewModelLocator.InputBoxAutresVM;

								myModalDialogViewModel.TrierCommand = TrierAutresCommand;
								myModalDialogViewModel.NbElements = SelectedNbItemsDisplayed;
								myModalDialogViewModel.TextQuestion = "Veuillez saisir un nombre de documents à afficher ";

								sw.Stop();
								App.InsightHelper.TrackEvent(new EventTelemetry(nameof(TuileDocumentsViewModel) + "/" + nameof(AutresElementsCommand)), sw.Elapsed.TotalSeconds);
								OpenAutresDialog(myModalDialogViewModel);
							}, false));
			}
		}

		#endregion Commands

		#region Constructors

		public TuileDocumentsViewModel(IDataService dataService, IDialogService dialogService)
		{
			DataService = dataService;
			DialogService = dialogService;
		}

		#endregion Constructors

		#region Execute commands

		public override void ExecuteClickItemCommand(IItemForList itemForList)
		{
			// A null AttachedItem does nothing. Process.Start with a file path opens the file with
			// the program associated with its type; failures such as a missing file are logged and
			// tracked, not shown to the user.
			var doc = (Document)itemForList.AttachedItem;
			if (doc != null)
			{
				try
				{
					Process.Start(doc.NomDocument);
				}
				catch (Exception ex)
				{
					LogHelper.MessageError(ex);
					App.InsightHelper.TrackNonFatalExceptions(ex);
				}
			}
		}
		#endregion Execute commands

		#region Methods

		public override void Init()
		{
			// Ordered by DateCreation descending across all clients, so the newest document of any
			// client comes first.
			var listeDocsSorted =
				DataService
				.ListeClientsWithEtudes
				.SelectMany(obj => obj.Value.Document)
				.OrderByDescending(obj => obj.DateCreation);

			var tmp = new List<Client>();
			foreach (var doc in listeDocsSorted)
			{
				// The owner is looked up by Id among the same client values whose documents are
				// being listed.
				var client = (Client)DataService.ListeClientsWithEtudes.Values.FirstOrDefault(cl => cl.Id == doc.IdClient).Clone();

				client.BigTitre = client.Prenom + " " + (client.Nom).ToUpper();
				// Keeps the text after the last backslash, so C:\Docs\releve.pdf gives releve.pdf;
				// with no backslash, LastIndexOf returns -1 and the whole name stays.
				client.SousTitre1 = doc.NomDocument.Substring(doc.NomDocument.LastIndexOf(@"\") + 1);
				client.SousTitre2 = string.Format("{0:d MMMMM}", doc.DateCreation);
				client.ToolTipSousTitre2 = doc.DateCreation.ToShortDateString() + " " + doc.DateCreation.ToShortTimeString();
				client.AttachedItem = doc;
				// DocumentAdministratif and DossierRetraite share one icon; any other type keeps
				// the icon value the clone already carries.
				switch (doc.TypesDeDocument)
				{
					case ETypesDeDocument.Releve:
						client.FontWelvovoIcon = FontWelvovoIconEnum.Fichier;
						break;

					case ETypesDeDocument.Note:
						client.FontWelvovoIcon = FontWelvovoIconEnum.Note;
						break;
					case ETypesDeDocument.DocumentAdministratif:
					case ETypesDeDocument.DossierRetraite:
						client.FontWelvovoIcon = FontWelvovoIconEnum.Dossiers;
						break;
				}
				tmp.Add(client);
			}
			ListeItems = new ObservableCollection<Client>(tmp);
			// Set after ListeItems so the refresh triggered by the setter sees the new entries.
			SelectedNbItemsDisplayed = 5;
		}
		#endregion Methods
	}
}
