/*
 * Shows every client grouped under the first letter of the surname, with each study's title
 * rebuilt for display, and lets the user filter, open, delete and transfer clients. All client
 * data comes from the data service's ListeClientsWithEtudes. RemplirListe copies it into
 * ListeClients. ConstruireList turns any client collection into the letter groups bound to the
 * view. Both search paths and every delete path rebuild those groups from that data. Long
 * operations run on the thread pool, and every change to the bound groups goes through the
 * application dispatcher. Export writes a JSON file of the client plus copies of its documents
 * in a temporary folder, zips them next to the chosen file, then deletes the loose files.
 */
using TortaTix.Wpf.Views.Pages;
using TortaTix.Wpf.Helpers;
using TortaTix.Wpf.Model.ListViewGroup;
using TortaTix.Wpf.Navigation;
using TortaTix.Wpf.Services.Implementations;
using TortaTix.Wpf.Services.Interfaces;
using TortaTix.Wpf.ViewModels.AbstractViewModels;
using TortaTix.Wpf.Views.UserControls;
using Welvovo.Controls.Base.ToolBar;
using Welvovo.Model.CustomListView;
using Welvovo.Model.Entity;
using Microsoft.ApplicationInsights.DataContracts;
using CommunityToolkit.Mvvm.Input;
using Microsoft.Win32;
using MvvmDialogs;
using Newtonsoft.Json;
using Syncfusion.Compression;
using Syncfusion.Compression.Zip;
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Threading.Tasks;
using System.Windows;
using System.Windows.Data;
using System.Windows.Input;
using System.Windows.Threading;

namespace TortaTix.Wpf.ViewModels
{
    /// <summary>
    /// View model for the client list screen. Open, delete and export commands receive a
    /// ContentItem whose IdItem is the client's Id and whose TypeObject says what kind of row was
    /// acted on.
    /// </summary>
    public class ClientsViewModel : CustomListeViewModel<Client>
    {
        #region commande

        /// <summary>
        /// Source of clients and studies, and performer of every deletion. Set once in the
        /// constructor.
        /// </summary>
        private readonly IDataService _dataService;
        /// <summary>
        /// Starts empty, so the first non-empty value typed always passes the equality guard and
        /// triggers a filter.
        /// </summary>
        private string _textBoxSearchContent = string.Empty;
        private RelayCommand<string> _triListeCommand;

        /// <summary>
        /// The command is created on first access and then reused, so bindings always see the same
        /// instance.
        /// </summary>
        public RelayCommand<string> TriListeCommand => _triListeCommand ?? (_triListeCommand = new RelayCommand<string>(ExecuteTriListeCommand));

        private void ExecuteTriListeCommand(string searchText)
        {
            TriListe(searchText);
        }

        #endregion commande

        #region Binding

        public string TextBoxSearchContent
        {
            get => _textBoxSearchContent;
            set
            {
                // Skipping an unchanged value avoids rebuilding every group for nothing.
                if (_textBoxSearchContent == value)
                {
                    return;
                }

                _textBoxSearchContent = value;
                // The groups are refiltered before the change notification, so listeners see the
                // new text only after the list already matches it.
                TriListe(value);
                RaisePropertyChanged(TextBoxSearchContentPropertyName);
            }
        }

        /// <summary>
        /// The letter groups the view binds to. The collection is cleared and refilled in place by
        /// ConstruireList, and replaced outright when a deletion re-sorts it.
        /// </summary>
        private ObservableCollection<ListViewGroupItem> _listClientsGroupingByAlpha =
            new ObservableCollection<ListViewGroupItem>();

        public ObservableCollection<ListViewGroupItem> ListClientsGroupingByAlpha
        {
            get => _listClientsGroupingByAlpha;
            set
            {
                if (_listClientsGroupingByAlpha == value)
                {
                    return;
                }

                _listClientsGroupingByAlpha = value;
                RaisePropertyChanged(ListClientsGroupingByAlphaPropertyName);
            }
        }

        /// <summary>
        /// Always the full client set taken from the data service. Filtering builds a separate
        /// collection, so every search starts again from all clients.
        /// </summary>
        private ObservableCollection<Client> listeClients;

        public ObservableCollection<Client> ListeClients
        {
            get => listeClients;
            set
            {
                if (listeClients == value)
                {
                    return;
                }

                listeClients = value;
                RaisePropertyChanged(ListeClientsPropertyName);
            }
        }

        public const string TextBoxSearchContentPropertyName = "TextBoxSearchContent";

        public const string ListClientsGroupingByAlphaPropertyName = "ListClientsGroupingByAlpha";

        public const string ListeClientsPropertyName = "ListeClients";

        #endregion Binding

        public ClientsViewModel(IDataService dataService, IDialogService dialogService)
        {
            Title = "Liste de clients";
            _dataService = dataService;
            // The dialog service is kept in a base-class field, and every message box on this
            // screen is shown through it.
            _dialogService = dialogService;
        }

        #region Navigate Metods

        /// <summary>
        /// Runs each time the screen is shown. The list is filled on the thread pool while a busy
        /// overlay is displayed. Because the method starts on the UI thread, the code after the
        /// await resumes there, so the toolbar and navigation properties are set on the UI thread.
        /// </summary>
        public override async void OnNavigateTo(NavigationEventArgs argument)
        {
            // Gestion suivi App Insight
            App.InsightHelper.TrackPageView(new PageViewTelemetry("Liste de clients"));

            NavigationService.Instance.Title = "Liste de clients";

            base.OnNavigateTo(argument);

            Mouse.OverrideCursor = Cursors.Wait;
            try
            {
                ViewModelLocator.MainWindowVM.ChangeWindowOpacity();

                // Background priority lets the busy text and overlay be queued behind pending
                // rendering work before the heavy load starts.
                Application.Current.Dispatcher.Invoke(DispatcherPriority.Background,
                    () =>
                    {
                        TextIsBusy = "Ouverture de la liste des clients...";

                        IsBusy = true;
                    });

                NavigationService.Instance.MissionCourante = EMission.Indetermine;

                // RemplirListe runs off the UI thread, which is why ConstruireList wraps each
                // change to the bound groups in Dispatcher.Invoke.
                await Task.Run(() => { RemplirListe(); });

                // Gestion de la connexion
                ConnexionHelper.VerifyConnexionAndMessageNavigation();

                // A new search box is inserted at the front of the shared toolbar on every visit.
                AddSearchText();

                // Affichage des boutons en haut à gauche
                NavigationService.Instance.ButtonNewClientVisibility = Visibility.Visible;
                NavigationService.Instance.ButtonRecupClientVisibility = Visibility.Visible;
                NavigationService.Instance.TextBoxSearchVisibility = Visibility.Collapsed;

                // Changement du positionnement du titre de fiche
                NavigationService.Instance.TitreMarginLeft = new Thickness(80, 30, 0, 0);

                //// Affichage des infos sur la fiche client
                NavigationService.Instance.TuileFicheClientVisibility = Visibility.Collapsed;

                //// Affichage des icones S et Rem
                NavigationService.Instance.VisibilityIconSRem = Visibility.Collapsed;

                NavigationService.Instance.ResetTitleForeground();
            }
            catch (Exception e)
            {
                App.InsightHelper.TrackNonFatalExceptions(e);
            }
            finally
            {
                // The finally block hides the overlay and restores the cursor and opacity even if
                // loading failed.
                IsBusy = false;
                ViewModelLocator.MainWindowVM.ResetWindowOpacity();
                Mouse.OverrideCursor = Cursors.Arrow;
            }
        }

        /// <summary>
        /// Reverses the top-bar changes made on arrival: the client buttons are hidden and the
        /// global search box is visible again.
        /// </summary>
        public override void OnNavigateFrom()
        {
            // Affichage des boutons en haut à gauche
            NavigationService.Instance.ButtonNewClientVisibility = Visibility.Hidden;
            NavigationService.Instance.ButtonRecupClientVisibility = Visibility.Hidden;

            NavigationService.Instance.TextBoxSearchVisibility = Visibility.Visible;

            // Sends the MVVM Light message "Menu2Out" with the token "ChangeForegroundMenu", so
            // only recipients registered for that token receive it.
            MessengerInstance.Send<string>("Menu2Out", "ChangeForegroundMenu");

            base.OnNavigateFrom();
        }

        private void AddSearchText()
        {
            // The toolbar search control is bound two-way to the property named by
            // SearchTextPropertyName on this view model. Text typed there flows back into this
            // view model, and programmatic changes flow back to the control.
            var mySecondBinding = new Binding(SearchTextPropertyName)
            {
                Source = this,
                Mode = BindingMode.TwoWay
            };

            var search = new SearchToolBarType();
            BindingOperations.SetBinding(search, SearchToolBarType.SearchTextProperty, mySecondBinding);
            search.Width = 300;
            search.TextWaterMark = "Nom, Prénom, Code Postal, Ville...";

            NavigationService.Instance.ToolBarActions?.Insert(0, search);
        }

        #endregion Navigate Metods

        #region Execute Metods

        // Modification d'une étude avec ouverture de la fiche
        public override void ExecuteModifierEtudeCommand(Etude etude)
        {
            // The study is reloaded with its children, because the hypotheses and their results
            // are read just below.
            etude = _dataService.GetEtudeChildrens(etude);
            // A working-time study with at least one hypothesis opens directly on its results
            // page. This happens only when every hypothesis already has a result. Every other
            // study opens in the editor for its mission type.
            if (etude.MissionId == EMission.SR
                && etude.Hypothese != null
                && etude.Hypothese.Count > 0)
            {
                bool allhavecalcul = true;

                foreach (var hyp in etude.Hypothese)
                {
                    // Once one hypothesis lacks results, the && short-circuits, so later
                    // hypotheses are not inspected.
                    allhavecalcul = allhavecalcul && hyp.ResultatHypothese.Any();
                }

                if (allhavecalcul)
                {
                    // Descending order followed by LastOrDefault picks the hypothesis with the
                    // earliest DateDernierCalcul. Example: dates in March and May give the March
                    // one.
                    etude.HypotheseEnCours = etude.Hypothese
                        .OrderByDescending(obj => obj.DateDernierCalcul)
                        .LastOrDefault();
                    // On recupère le premier résultat
                    // pour l'afficher à l'ouverture de l'étude

                    NavigationService.Instance.Navigate(typeof(ResultatEtude), etude, true);
                    return;
                }
            }

            NavigationService.Instance.Navigate(
                TypeHelper.GetTypeEtude(etude.MissionId), etude, true);
        }

        public override void ExecuteModifierCommand(ContentItem contentItem)
        {
            // Rows that are not clients are ignored.
            if (contentItem.TypeObject == EtypeObject.Client)
            {
                var client = _dataService.GetClient(contentItem.IdItem);

                NavigationService.Instance.GoFicheClient(_dataService, false, client);
            }
        }

        // Suppression d'un client avec confirmation

        public override async void ExecuteSupprimerCommand(ContentItem contentItem)
        {
            try
            {
                // The result is null for non-client rows, which ends the command before any
                // confirmation is asked.
                var clientAÉtéTrouvé = VérifierClient(contentItem);
                if (clientAÉtéTrouvé is null)
                {
                    return;
                }

                // The order is: confirm, subscribe to progress messages and show the overlay,
                // delete off the UI thread, then patch the groups locally instead of reloading
                // everything.
                if (DemanderConfirmation())
                {
                    InitialiserSuppression(clientAÉtéTrouvé);

                    if (await SupprimerClient(clientAÉtéTrouvé))
                    {
                        ListeClients?.Remove(ListeClients.FirstOrDefault(cl => cl.Id == clientAÉtéTrouvé.Id));
                        MiseÀJourListe(contentItem);
                    }
                    else
                    {
                        _dialogService.ShowMessageBox(this,
                            "Erreur de suppression du client : " + clientAÉtéTrouvé.Nom + " " +
                            clientAÉtéTrouvé.Prenom, "Suppression client");
                    }
                }
            }
            catch (Exception exception)
            {
                LogHelper.MessageError(exception);
                App.InsightHelper.TrackNonFatalExceptions(exception);
            }
            finally
            {
                // The finally block also runs when the user answers No or the row is not a client.
                // The overlay, cursor and event subscription are therefore reset on every path.
                FinaliserSuppression();
            }
        }

        private Client VérifierClient(ContentItem contentItem)
        {
            // The client is looked up by IdItem in the data service's client collection, not in
            // the filtered view.
            return contentItem.TypeObject == EtypeObject.Client ? _dataService.ListeClientsWithEtudes[contentItem.IdItem] : null;
        }

        private bool DemanderConfirmation()
        {
            return (_dialogService.ShowMessageBox(this,
                       "Êtes-vous sûr de vouloir supprimer ce client ?", "TortaTix",
                       MessageBoxButton.YesNo,
                       MessageBoxImage.Exclamation) == MessageBoxResult.Yes);
        }

        private void InitialiserSuppression(Client client)
        {
            // While the deletion runs, progress messages raised by the data service are shown as
            // the busy text.
            DataService.SendMessageEvent += DataService_SupprimerEtudeChangedEvent;

            Mouse.OverrideCursor = Cursors.Wait;
            ViewModelLocator.MainWindowVM.ChangeWindowOpacity();

            Application.Current.Dispatcher.Invoke(() =>
            {
                TextIsBusy = "Suppression du client : " + client.Nom + " " + client.Prenom;

                IsBusy = true;
            });
        }

        /// <summary>
        /// The synchronous data-service deletion runs on the thread pool so the UI stays
        /// responsive. Its boolean result is captured and returned after the await.
        /// </summary>
        private async Task<bool> SupprimerClient(Client client)
        {
            var clientSupprime = false;
            await Task.Run(() =>
            {
                clientSupprime = _dataService.SupprimerClient(client);
            });
            return clientSupprime;
        }

        private void MiseÀJourListe(ContentItem contentItem)
        {
            // This method runs after the await, back on the UI thread. The dispatcher calls then
            // execute directly.
            Application.Current.Dispatcher.Invoke(() => { TextIsBusy = "Client supprimé Mise à jour de la liste"; });

            ListViewGroupItem groupItemAModifier = null;
            // Finds the letter group that holds the deleted client's row. If no group holds it,
            // the list is left unchanged.
            foreach (var alpha in ListClientsGroupingByAlpha)
            {
                if (alpha.ContentItems.Any(ci => ci.IdItem == contentItem.IdItem))
                {
                    groupItemAModifier = alpha;
                    break;
                }
            }

            if (groupItemAModifier is null)
            {
                return;
            }

            // The row is removed from the group's plain list, which raises no collection
            // notification. Removing and re-adding the whole group makes the bound view redraw it.
            // A group left with no rows is still added back.
            Application.Current.Dispatcher.Invoke(() => ListClientsGroupingByAlpha.Remove(groupItemAModifier));
            groupItemAModifier.ContentItems.Remove(contentItem);
            Application.Current.Dispatcher.Invoke(() =>
            {
                // Re-adding puts the group at the end, so the groups are re-sorted by letter. The
                // sorted result becomes a new collection, and the property setter then notifies
                // the view.
                ListClientsGroupingByAlpha.Add(groupItemAModifier);
                //Trier la liste par ordre Alphabétique
                ListClientsGroupingByAlpha = new ObservableCollection<ListViewGroupItem>(
                    ListClientsGroupingByAlpha.OrderBy(group => group.IdAlpha));
            });
        }

        private void FinaliserSuppression()
        {
            // Unsubscribes so progress messages from later data-service work no longer update this
            // screen's busy text.
            DataService.SendMessageEvent -= DataService_SupprimerEtudeChangedEvent;
            ViewModelLocator.MainWindowVM.ResetWindowOpacity();
            IsBusy = false;
            Mouse.OverrideCursor = Cursors.Arrow;
        }

        private void DataService_SupprimerEtudeChangedEvent(string message)
        {
            // The event may be raised from the deletion's worker thread, so the busy text is set
            // through the dispatcher.
            Application.Current.Dispatcher.Invoke(() => { TextIsBusy = message; });
        }

        /// <summary>
        /// Method to execute the command for export a client
        /// </summary>
        /// <param name="contentItem">Client sélectionné</param>
        public override void ExecuteExporterCommand(ContentItem contentItem)
        {
            try
            {
                // Measures only a successful or cancelled export. The elapsed seconds are sent as
                // telemetry, and the exception path sends none.
                Stopwatch stopwatch = Stopwatch.StartNew();

                //Lecture des informations du client sélectionné
                //  via la valeur de contentItem.IdItem
                Client clientEnCoursDeTraitement =
                    contentItem.TypeObject == EtypeObject.Client ? _dataService.ListeClientsWithEtudes[contentItem.IdItem] : null;

                int? idSelectedClient = clientEnCoursDeTraitement?.Id;

                // recherche le client à exporter dans la liste complète des clients
                Client currentClient = ListeClients.FirstOrDefault(cl => cl.Id == idSelectedClient);

                string json = CreerJson(currentClient);

                SaveFileDialog sfd = OuvrirSaveFileDialog(currentClient);

                var listeFichiersCrees = new List<string>();

                bool clientOk = false;

                // The save dialog reopens as long as the user refuses to overwrite an existing
                // archive. Cancelling the dialog leaves clientOk false, which reports the
                // operation as cancelled.
                while (!clientOk && sfd.ShowDialog().Value)
                {
                    // lecture du dossier sélectionné
                    string newFolder = Path.GetDirectoryName(sfd.FileName);
                    // lecture du nom du fichier sélectionné
                    string nomClient = Path.GetFileNameWithoutExtension(sfd.FileName);
                    // recréation du nom du fichier zip
                    string zipFile = nomClient + ".zip";

                    if (File.Exists(Path.Combine(newFolder, zipFile)))
                    {
                        if (_dialogService.ShowMessageBox(this,
                            "Le fichier pour le client " +
                            nomClient +
                            " existe déjà, voulez-vous l'écraser ?", "Transfert Client",
                            MessageBoxButton.YesNo,
                            MessageBoxImage.None) == MessageBoxResult.No)
                        {
                            clientOk = false;
                        }
                        else
                        {
                            clientOk = true;
                        }
                    }
                    else
                    {
                        clientOk = true;
                    }
                }

                if (!clientOk)
                {
                    _dialogService.ShowMessageBox(this, "Opération annulée",
                        "Transfert client");
                }
                else
                {
                    TraiterTransfert(currentClient, json, sfd, listeFichiersCrees);

                    _dialogService.ShowMessageBox(this, "Le dossier zip a bien été créé",
                        "Transfert client");
                }

                stopwatch.Stop();
                App.InsightHelper.TrackEvent(new EventTelemetry("ClientsViewModel / ExecuteExporterCommand"), stopwatch.Elapsed.TotalSeconds);
            }
            catch (Exception exception)
            {
                _dialogService.ShowMessageBox(this,
                    "La copie du ou des fichier(s) a rencontré un problème",
                    "Transfert client");
                LogHelper.MessageError(exception);
                App.InsightHelper.TrackNonFatalExceptions(exception);
            }
        }

        private static string CreerJson(Client newClient)
        {
            // Objects get $id/$ref markers, so a shared or circular reference is written once.
            // Every object also carries a $type name without assembly version, so the exact
            // runtime types can be rebuilt when the file is read back.
            var jsonSerializerSettings = new JsonSerializerSettings()
            {
                PreserveReferencesHandling = PreserveReferencesHandling.Objects,
                TypeNameHandling = TypeNameHandling.All,
                TypeNameAssemblyFormatHandling = TypeNameAssemblyFormatHandling.Simple
            };

            return JsonConvert.SerializeObject(newClient, Newtonsoft.Json.Formatting.None, jsonSerializerSettings);
        }

        private SaveFileDialog OuvrirSaveFileDialog(Client newClient)
        {
            // The dialog opens in the user's Documents folder and suggests the client's surname
            // with a .json extension. RestoreDirectory puts the process's current directory back
            // after the dialog closes.
            return new SaveFileDialog()
            {
                InitialDirectory = Environment.GetFolderPath(Environment.SpecialFolder.Personal),
                Filter = "json | *.json",
                RestoreDirectory = true,
                FileName = newClient.Nom + ".json",
                DefaultExt = "json"
            };
        }

        private static void TraiterTransfert(Client newClient, string json, SaveFileDialog sfd, List<string> listeFichiersCrees)
        {
            // The JSON takes the file name chosen in the dialog, in a new temporary folder, so
            // files of the same names in the chosen folder are left untouched. Every file written
            // here is recorded, so the files can be zipped and then removed.
            string folderName = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName());
            Directory.CreateDirectory(folderName);
            string jsonFileName = Path.Combine(folderName, Path.GetFileName(sfd.FileName));
            File.WriteAllText(jsonFileName, json);
            listeFichiersCrees.Add(jsonFileName);

            // Gestion des documents associés au client
            if (newClient.Document.Any())
            {
                foreach (var doc in newClient.Document)
                {
                    // Each existing document is copied beside the JSON under its bare file name,
                    // and documents missing on disk are skipped. Two documents with the same file
                    // name end up as one copy holding the later one's content. Example:
                    // a\rapport.pdf and b\rapport.pdf give a single rapport.pdf, and the Contains
                    // check keeps it listed once.
                    string fileName = Path.GetFileName(doc.NomDocument);

                    if (File.Exists(doc.NomDocument))
                    {
                        string fullFileName = Path.Combine(folderName, fileName);
                        File.Copy(doc.NomDocument, fullFileName, true);

                        if (!listeFichiersCrees.Contains(fullFileName))
                        {
                            listeFichiersCrees.Add(Path.Combine(folderName, fileName));
                        }
                    }
                }
            }

            CreerZipFichiers(sfd, listeFichiersCrees);
            Directory.Delete(folderName);
        }

        /// <summary>
        /// The archive takes the chosen file's base name with a .zip extension in the same folder.
        /// When called from TraiterTransfert the list always holds at least the JSON file.
        /// </summary>
        private static void CreerZipFichiers(SaveFileDialog sfd, List<string> listeFichiersCrees)
        {
            // Définition du zip
            ZipArchive archive = new ZipArchive
            {
                DefaultCompressionLevel = CompressionLevel.Best
            };

            //Add the files to Zip archive
            if (listeFichiersCrees.Any())
            {
                try
                {
                    foreach (var file in listeFichiersCrees)
                    {
                        archive.AddFile(file);
                    }

                    archive.Save(Path.Combine(Path.GetDirectoryName(sfd.FileName),
                        Path.GetFileNameWithoutExtension(sfd.FileName) + ".zip"), true);
                }
                finally
                {
                    archive.Close();
                }

                // After the archive is saved and closed, the loose JSON and document copies are
                // deleted, so only the zip remains in the target folder.
                foreach (var file in listeFichiersCrees)
                {
                    File.Delete(file);
                }
            }
        }

        #endregion Execute Metods

        #region Import transfert client

        private RelayCommand _recupererClientTransfereCommand;

        /// <summary>
        /// The command wraps an async lambda. The lambda is awaited inside itself, so the busy flag
        /// is cleared only after the import and reload finish.
        /// </summary>
        public RelayCommand RecupererClientTransfereCommand => _recupererClientTransfereCommand ?? (_recupererClientTransfereCommand = new RelayCommand(async () =>
        {
            await ExecuteRecupererClientTransfereCommandAsync();
        }));

        private async Task ExecuteRecupererClientTransfereCommandAsync()
        {
            IsBusy = true;

            // The import itself is handled by the tools view model. This screen only reloads its
            // list afterwards so the transferred client appears.
            await ViewModelLocator.OutilsVM.ExecuteRecupererClientTransfereCommand();

            RemplirListe();

            IsBusy = false;
        }

        #endregion Import transfert client

        #region Utilitaires

        public override void RemplirListe()
        {
            // Takes a fresh snapshot of the service's clients and rebuilds all groups. Any active
            // search filter is therefore dropped.
            ListeClients = new ObservableCollection<Client>(_dataService.ListeClientsWithEtudes.Values);

            ConstruireList(ListeClients);
        }

        private void ConstruireList(ObservableCollection<Client> listeClients)
        {
            // Every collection change is marshalled through the dispatcher because this method is
            // also reached from the thread-pool load on navigation.
            Application.Current.Dispatcher.Invoke(() => ListClientsGroupingByAlpha.Clear());

            //Boucle sur les clients regroupés par la première lettre de leur nom de famille
            foreach (IGrouping<char, Client> clientGroupedByAlpha in listeClients.OrderBy(cl => cl.Nom)
                .GroupBy(cl => cl.Nom.FirstOrDefault()))
            {
                var listContentItems = new List<ContentItem>();
                //Pour chacun de ces clients regroupés par la première lettre du nom
                foreach (Client client in clientGroupedByAlpha)
                {
                    foreach (var etude in client.Etude)
                    {
                        string missionString = string.Empty;
                        // Missions outside these three cases get an empty label. Example: study 12
                        // of a mission outside these cases gets "Etude  N° 12, modifiée le …" with
                        // a double space, while StatutRem gives "Etude Statut REM N° 12, modifiée
                        // le …".
                        switch (etude.MissionId)
                        {
                            case EMission.SR:
                                missionString = "Stratégie Retraite";
                                break;

                            case EMission.SREM:
                                missionString = "Statut REM";
                                break;

                            case EMission.AP:
                                missionString = "Audit Prévoyance";
                                break;
                        }

                        etude.BigTitre = $"Etude {missionString} N° {etude.Id}, modifiée le {etude.DateModification.ToShortDateString()}";
                    }

                    // One row per client. The row keeps the client's Id for the open, delete and
                    // export commands, and the studies are attached so they can be opened or
                    // deleted from the row.
                    listContentItems.Add(new ContentItem
                    {
                        IdItem = client.Id,
                        TypeObject = EtypeObject.Client,
                        BigTitre1 = client.Nom + " " + client.Prenom,
                        Note = client.Commentaire,
                        ListObjectName = client.Etude.Select(et => et.Libelle).ToList(),
                        AttachedObject = client.Etude
                    });
                }
                var item = new ListViewGroupItem()
                {
                    IdAlpha = clientGroupedByAlpha.Key,
                    ContentItems = listContentItems
                };

                Application.Current.Dispatcher.Invoke(() => ListClientsGroupingByAlpha.Add(item));
            }
        }

        public override void TriListe(string searchText)
        {
            // && binds tighter than ||, so a client matches when either a non-empty surname or a
            // non-empty first name contains the text, ignoring case by upper-casing both. An empty
            // search text matches every client that has a surname or a first name.
            var resultat = new
                ObservableCollection<Client>(
                    ListeClients
                        .Where(cl =>
                            !string.IsNullOrEmpty(cl.Nom) &&
                            cl.Nom.ToUpper().Contains(searchText.ToUpper()) ||
                            !string.IsNullOrEmpty(cl.Prenom) &&
                            cl.Prenom.ToUpper().Contains(searchText.ToUpper())));
            ConstruireList(resultat);
        }

        public override void ExecuteCreerCommand()
        {
            NavigationService.Instance.GoFicheClient(_dataService, false, new Client());
        }

        /// <summary>
        /// Unlike client deletion, the study is deleted on the UI thread and the whole list is then
        /// rebuilt from all clients, so any active search filter is cleared.
        /// </summary>
        public override void ExecuteSupprimerEtudeCommand(Etude etude)
        {
            try
            {
                Mouse.OverrideCursor = Cursors.Wait;
                if (_dialogService.ShowMessageBox(this,
                        "Souhaitez-vous supprimer cette étude ?", "Suppression",
                        MessageBoxButton.YesNo,
                        MessageBoxImage.Exclamation) ==
                    MessageBoxResult.Yes)
                {
                    _dataService.SupprimerEtude(etude);

                    RemplirListe();
                }
            }
            catch (Exception exception)
            {
                LogHelper.MessageError(exception);
                App.InsightHelper.TrackNonFatalExceptions(exception);
            }
            finally
            {
                Mouse.OverrideCursor = Cursors.Arrow;
            }
        }

        #endregion Utilitaires
    }
}
