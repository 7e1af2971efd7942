/*
 * Drives the client search popup. InitPopupClientViewModel loads every client that has studies
 * from the data service and clears the search text, and FilteredListeClients rebuilds the visible
 * list from that text each time it changes. Commands bound to list rows open an existing study,
 * start a new one for a client, open a client's record for editing, or create a new client; each
 * closes the modal through ViewModelLocator, and most time themselves and send the duration to
 * telemetry. Opening or starting a study goes through NavigateToEtude, which picks the results
 * page or the study page for the study's mission.
 */
using System;
using System.Collections.ObjectModel;
using System.Diagnostics;
using System.Linq;
using System.Threading.Tasks;
using System.Windows;
using System.Windows.Input;
using TortaTix.Wpf.Helpers;
using TortaTix.Wpf.Navigation;
using TortaTix.Wpf.Services.Interfaces;
using TortaTix.Wpf.Views.Pages;
using TortaTix.Wpf.Views.UserControls;
using Welvovo.Model;
using Welvovo.Model.Entity;
using GalaSoft.MvvmLight.Command;
using Microsoft.ApplicationInsights.DataContracts;
using MvvmDialogs;
using ContentItem = Welvovo.Model.CustomListView.ContentItem;
using ListGroupItems = Welvovo.Model.CustomListView.ListGroupItems;
using ListGenericItems = Welvovo.Model.CustomListView.ListGenericItems;
using IListGeneric = Welvovo.Model.CustomListView.IListGeneric;
using Welvovo.Model.STATUTREM;
using System.Collections.Generic;

namespace TortaTix.Wpf.ViewModels
{
    public class PopupViewModel : NavigationViewModel
    {
        #region Attributs

        private readonly IDataService _dataService;
        private readonly IDialogService _dialogService;

        #endregion

        #region Constructeur
        /// <summary>
        /// Constructeur
        /// </summary>
        /// <param name="dataService"></param>
        /// <param name="dialogService"></param>
        public PopupViewModel(IDataService dataService, IDialogService dialogService)
        {
            _dataService = dataService;
            _dialogService = dialogService;
        }

        #endregion

        #region Commandes

     
        private RelayCommand _CloseCommand;

        /// <summary>
        /// Gets the CloseCommand.
        /// </summary>
        public RelayCommand CloseCommand
            => _CloseCommand
               ?? (_CloseCommand = new RelayCommand(ExecuteCloseCommand));

        private void ExecuteCloseCommand()
        {
            
            // The stopwatch covers the whole command and its elapsed seconds go to telemetry under
            // the command's name; the same pattern repeats in the commands below.
            var time = Stopwatch.StartNew();
            ViewModelLocator.ModalVM.CloseModal();
            // Dispatcher.Invoke blocks until the loading popup's Close has run at Render priority,
            // so the measured time includes it.
            Application.Current.Dispatcher.Invoke(System.Windows.Threading.DispatcherPriority.Render,
                new Action(() =>
                {
                    ViewModelLocator.PopupChargementVM.Close();
                }));
           
            time.Stop();
            App.InsightHelper.TrackEvent(new EventTelemetry("PopupViewModel/CloseCommand"), time.Elapsed.TotalSeconds);
        }

        private RelayCommand<ContentItem> _OuvrirEtudeCommand;

        /// <summary>
        /// Gets the OuvrirEtudeCommand.
        /// </summary>
        public RelayCommand<ContentItem> OuvrirEtudeCommand
            => _OuvrirEtudeCommand
               ?? (_OuvrirEtudeCommand = new RelayCommand<ContentItem>(ExecuteOuvrirEtudeCommand));

        private async void ExecuteOuvrirEtudeCommand(ContentItem contentItem)
        {
            var time = Stopwatch.StartNew();
            if (contentItem != null)
            {
                // The row's AttachedObject must be an Etude or the cast throws. Its career years
                // of type Simple are loaded before navigation, replacing any collection already on
                // the study.
                Etude letude = (Etude)contentItem.AttachedObject;
                letude.AnneeCarrieres = new ObservableCollection<AnneeCarriere>(_dataService.GetCarriere(letude, ETypeCarriere.Simple));
                // NavigateToEtude is awaited, so the modal closes once the navigation work on its
                // background task has finished, and a failure is logged.
                try
                {
                    await NavigateToEtude(letude);
                }
                catch (Exception ex)
                {
                    LogHelper.MessageError(ex);
                    App.InsightHelper.TrackNonFatalExceptions(ex);
                }
                ViewModelLocator.ModalVM.CloseModal();
            }
            else
            {
                // A null row, for example when nothing is selected, shows an information box
                // instead and leaves the popup open.
                _dialogService.ShowMessageBox(
                    this,
                    "Aucune étude sélectionnée dans la liste.",
                    "TortaTix",
                    MessageBoxButton.OK,
                    MessageBoxImage.Asterisk
                    );
            }
            time.Stop();
            App.InsightHelper.TrackEvent(new EventTelemetry("PopupViewModel/OuvrirEtudeCommand"), time.Elapsed.TotalSeconds);
        }
        
        private RelayCommand<object> _nouvelleEtudeCommand;

        /// <summary>
        /// Gets the NouvelleEtudeCommand.
        /// </summary>
        public RelayCommand<object> NouvelleEtudeCommand
            => _nouvelleEtudeCommand
               ?? (_nouvelleEtudeCommand = new RelayCommand<object>(ExecuteNouvelleEtudeCommand));

        private async void ExecuteNouvelleEtudeCommand(object obj)
        {
            // Only a ListGroupItems argument does anything; any other argument, including null, is
            // ignored. The group's AttachedObject must be a Client.
            if (obj is ListGroupItems listGroupItems)
            {
                Client cli = (Client)listGroupItems.AttachedObject;
                ViewModelLocator.ModalVM.CloseModal();
                var mission = NavigationService.Instance.MissionCourante;
                // Shows the loading popup, labelled with the current mission, before navigation
                // starts.
                ViewModelLocator.PopupChargementVM.Init(mission.ToString());
                // The new study carries only the client id and the current mission, so
                // NavigateToEtude routes it by that mission.
                Etude letude = new Etude
                {
                    IdClient = cli.Id,
                    MissionId = mission
                };
                await NavigateToEtude(letude);
            }
        }
        /// <summary>
        /// The decision runs on a thread-pool task. A study whose hypotheses all have results goes
        /// straight to ResultatEtude; otherwise the first hypothesis without results becomes
        /// HypotheseEnCours and the page is chosen on the UI thread. Example: three hypotheses with
        /// 2, 0 and 1 results fail the All test, so the second one becomes current.
        /// </summary>
        private async Task NavigateToEtude(Etude letude)
        {
            await Task.Factory.StartNew(() =>
            {
                
                // The Count test is needed because All returns true for an empty list; without it
                // a study with no hypotheses would open the results page.
                if (letude.Hypothese.Count > 0 && letude.Hypothese.All(hyp => hyp.ResultatHypothese.Any()))
                {
                    Application.Current.Dispatcher.Invoke(new Action(() =>
                    {
                        NavigationService.Instance.Navigate(typeof(ResultatEtude), letude, true);
                    }));
                }
                else
                {
                    //si l'étude possede une hypothèse alors on prend la premiere qui n'a pas de resultat
                    if (letude.Hypothese.Count > 0)
                    {
                        letude.HypotheseEnCours = letude.Hypothese.FirstOrDefault(hyp => hyp.ResultatHypothese.Count == 0);
                    }
                    // BeginInvoke queues the work at Background priority and returns at once, so
                    // the awaited task can finish before the page is shown.
                    Application.Current.Dispatcher.BeginInvoke(System.Windows.Threading.DispatcherPriority.Background,
                        new Action(() =>
                    {
                        // The mission id picks the page type; the StatutRem page receives an
                        // EtudeSrem built from the study, and every other page receives the Etude
                        // itself.
                        Type type = TypeHelper.GetTypeEtude(letude.MissionId);
                        if (type == typeof(StatutRem))
                        {
                            // Built as the other study openers build it, so each hypothesis is
                            // placed in the situation of its type, where the page reads it.
                            EtudeSrem cast = new EtudeSrem().ConvertiEtudeEnEtudeSREM(letude);
                            // Runs on the copy before Navigate, so whatever it sets on the copy is
                            // in place when the page receives it.
                            ViewModelLocator.PopUpChoixEtudeVM.GetReponsesDerniereEtude(cast);
                            NavigationService.Instance.Navigate(type, cast, true);
                        }
                        else
                        {
                            NavigationService.Instance.Navigate(type, letude, true);
                        }
                    }));
                }
            });

        }

        private RelayCommand<IListGeneric> _ModifierClientCommand;

        /// <summary>
        /// Gets the ModifierClientCommand.
        /// </summary>
        public ICommand ModifierClientCommand
            => _ModifierClientCommand
               ?? (_ModifierClientCommand = new RelayCommand<IListGeneric>(ExecuteModifierClientCommand));

        private void ExecuteModifierClientCommand(IListGeneric listGenericItem)
        {
            var time = Stopwatch.StartNew();
            // The row's AttachedObject must be a Client; it is handed as-is to the FicheClient
            // page, and the modal closes afterwards.
            Client client = (Client)listGenericItem.AttachedObject;
            NavigationService.Instance.Navigate(typeof(Views.Pages.FicheClient), client, true);
            ViewModelLocator.ModalVM.CloseModal();
            time.Stop();
            App.InsightHelper.TrackEvent(new EventTelemetry("PopupViewModel/ModifierClientCommand"), time.Elapsed.TotalSeconds);
        }
        private RelayCommand _CreerClientCommand;

        /// <summary>
        /// Gets the CreerClientCommand.
        /// </summary>
        public RelayCommand CreerClientCommand
            => _CreerClientCommand
               ?? (_CreerClientCommand = new RelayCommand(ExecuteCreerClientCommand));

        private void ExecuteCreerClientCommand()
        {
            var time = Stopwatch.StartNew();
            
            // Closes the modal and changes the main window opacity before opening the client
            // record with a new empty Client and isClientExistant set to false.
            ViewModelLocator.ModalVM.CloseModal();
            ViewModelLocator.MainWindowVM.ChangeWindowOpacity();
            Client client = new Client();
            bool isClientExistant = false;
            NavigationService.Instance.GoFicheClient(_dataService, isClientExistant, client);
            time.Stop();
            App.InsightHelper.TrackEvent(new EventTelemetry("PopupViewModel/CreerClientCommand"), time.Elapsed.TotalSeconds);
        }

        #endregion
        #region Propriétés
        public const string ListeClientsPropertyName = "ListeClients";

        /// <summary>
        /// Starts empty, so the filter never enumerates null before InitPopupClientViewModel runs.
        /// </summary>
        private ObservableCollection<Client> _listeClients = new ObservableCollection<Client>();

        /// <summary>
        /// Sets and gets the ListeClients property.
        /// Changes to that property's value raise the PropertyChanged event.
        /// </summary>
        public ObservableCollection<Client> ListeClients
        {
            get => _listeClients;
            set
            {
                // The check is by reference, so a different collection holding the same clients
                // still notifies. FilteredListeClients is not raised here; it refreshes when
                // RechercheClientTxt changes.
                if (ReferenceEquals(_listeClients, value))
                {
                    return;
                }

                _listeClients = value;

                // Update bindings, no broadcast
                RaisePropertyChanged(ListeClientsPropertyName);
                
            }
        }
        public const string FilteredListeClientsPropertyName = "FilteredListeClients";
        public ObservableCollection<Client> FilteredListeClients
        {
            get
            {
                // Builds a new collection on every read, and an empty or null search shows all
                // clients. Name, first name, both name orders, company name and town are compared
                // in lower case, while the postcode is matched as typed. Example: the search "ab
                // c" matches Prenom "Ab" and Nom "Cd" through "cd ab"? no, through "ab cd", and
                // "750" matches any address whose postcode contains it.
                IEnumerable<Client> clientsFiltre = null;
                if (string.IsNullOrEmpty(RechercheClientTxt))
                {
                    clientsFiltre = ListeClients;
                }
                else
                {
                    clientsFiltre = ListeClients.Where(obj => obj.Nom.ToLower().Contains(RechercheClientTxt.ToLower()) ||
                    (!string.IsNullOrEmpty(obj.Prenom) && obj.Prenom.ToLower().Contains(RechercheClientTxt.ToLower())) ||
                    (obj.Nom.ToLower() + " " + obj.Prenom?.ToLower()).Contains(RechercheClientTxt.ToLower()) ||
                    (obj.Prenom?.ToLower() + " " + obj.Nom.ToLower()).Contains(RechercheClientTxt.ToLower()) ||
                    (!string.IsNullOrEmpty(obj.RaisonSociale) && obj.RaisonSociale.ToLower().Contains(RechercheClientTxt.ToLower())) ||
                    (obj.AdresseClient.Any() && obj.AdresseClient.Any(obj2 => !string.IsNullOrEmpty(obj2.Ville.ViCodepostal) && obj2.Ville.ViCodepostal.Contains(RechercheClientTxt))) ||
                    (obj.AdresseClient.Any() && obj.AdresseClient.Any(obj2 => !string.IsNullOrEmpty(obj2.Ville.ViCommune) && obj2.Ville.ViCommune.ToLower().Contains(RechercheClientTxt.ToLower())))
                    );
                }

                return new ObservableCollection<Client>(clientsFiltre);
            }
        }

        public const string RechercheClientTxtPropertyName = "RechercheClientTxt";

        private string _rechercheClientTxt = string.Empty;

        /// <summary>
        /// Sets and gets the RechercheClientTxt property.
        /// Changes to that property's value raise the PropertyChanged event.
        /// </summary>
        public string RechercheClientTxt
        {
            get => _rechercheClientTxt;
            set
            {
                if (_rechercheClientTxt == value)
                {
                    return;
                }

                _rechercheClientTxt = value;


                RaisePropertyChanged(RechercheClientTxtPropertyName);
                // FilteredListeClients is raised after the text, so bindings re-read the filtered
                // list with the new search.
                RaisePropertyChanged(FilteredListeClientsPropertyName);
            }

           
        }

        #endregion

        #region Méthodes

        public void InitPopupClientViewModel()
        {
            // Copies the values of the clients-with-studies dictionary into a new collection, then
            // clears the search text; if the text was already empty, that setter returns early and
            // raises nothing.
            ListeClients = new ObservableCollection<Client>(_dataService.ListeClientsWithEtudes.Values);
            RechercheClientTxt = string.Empty;
            RaisePropertyChanged(FilteredListeClientsPropertyName);
            
        }
       
        #endregion
    }
}
