/*
 * Builds the page that lists every study across all clients, newest modification first, and lets
 * the user filter, open or delete them. On arrival, the page fills the list and the row toolbar on
 * a background task and shows a busy overlay meanwhile. It then installs a search box bound
 * two-way to SearchText and sets the shared navigation chrome. Filtering always starts from the
 * full ListeEtude and writes its result to ListeTriee. Opening a study picks a current hypothesis
 * and a target page from the study's mission and from whether every hypothesis already has
 * results. Both delete paths reload the lists and the title afterwards, so the count stays in
 * step.
 */
using TortaTix.Wpf.Helpers;
using TortaTix.Wpf.Navigation;
using TortaTix.Wpf.Services.Interfaces;
using TortaTix.Wpf.ViewModels.AbstractViewModels;
using TortaTix.Wpf.Views.Pages;
using TortaTix.Wpf.Views.UserControls;
using Welvovo.Controls.Base.ToolBar;
using Welvovo.FontWelvovo;
using Welvovo.Model;
using Welvovo.Model.CustomListView;
using Welvovo.Model.Entity;
using Welvovo.Model.STATUTREM;
using GalaSoft.MvvmLight.Command;
using Microsoft.ApplicationInsights.DataContracts;
using MvvmDialogs;
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Diagnostics;
using System.Linq;
using System.Threading.Tasks;
using System.Windows;
using System.Windows.Data;
using System.Windows.Input;

namespace TortaTix.Wpf.ViewModels
{
    /// <summary>
    /// Base class supplies Item, ListeTriee, SearchText, IsBusy, Title and the Modifier/Supprimer
    /// commands that dispatch to the overrides here.
    /// </summary>
    public class EtudesViewModel : CustomListeViewModel<Etude>
    {
        #region Commands

        protected readonly INotificationService _notificationService;

        private RelayCommand<object> _supprHypotheseCommand;

        /// <summary>
        /// Created lazily on first access, so every binding shares one command instance.
        /// </summary>
        public RelayCommand<object> SupprHypotheseCommand => _supprHypotheseCommand ?? (_supprHypotheseCommand = new RelayCommand<object>(ExecuteSupprHypotheseCommand));

        /// <summary>
        /// Permet de supprimer l'hypothese sélectionné
        /// </summary>
        private async void ExecuteSupprHypotheseCommand(object hypothese)
        {
            // Timing starts before the confirmation prompt, so the tracked duration includes the
            // time the user spends answering.
            var stopwatch = Stopwatch.StartNew();

            try
            {
                if (_dialogService.ShowMessageBox(this, "Êtes-vous sûr de vouloir supprimer cette hypothese ?", "Espace Welvovo", MessageBoxButton.YesNo, MessageBoxImage.Question) == MessageBoxResult.Yes)
                {
                    Mouse.OverrideCursor = Cursors.Wait;

                    ViewModelLocator.MainWindowVM.ChangeWindowOpacity();

                    IsBusy = true;

                    // Deletion runs off the UI thread. The screenshot is removed before the
                    // hypothesis itself. An argument that is not a Hypothese deletes nothing, but
                    // the list is still reloaded.
                    await Task.Run(() =>
                    {
                        if (hypothese is Hypothese h)
                        {
                            ViewModelLocator.CumulEmploiRetraiteVM.SupprimerScreenShotCER(h);
                            _dataService.SupprimerHypothese(h);
                        }
                    });

                    // The reload and title refresh resume after the await, so they see the state
                    // left by the background deletion.
                    RemplirListe();
                    ReloadTitle();

                    IsBusy = false;

                    ViewModelLocator.MainWindowVM.ResetWindowOpacity();
                }
            }
            catch (Exception ex)
            {
                IsBusy = false;
                ViewModelLocator.MainWindowVM.ResetWindowOpacity();
                LogHelper.MessageError(ex);
                App.InsightHelper.TrackNonFatalExceptions(ex);
            }
            finally
            {
                // Cursor reset and telemetry run on every path, including when the user answers
                // No.
                stopwatch.Stop();

                Mouse.OverrideCursor = Cursors.Arrow;

                App.InsightHelper.TrackEvent(new EventTelemetry(nameof(EtudesViewModel) + "/" + nameof(ExecuteSupprHypotheseCommand)), stopwatch.Elapsed.TotalSeconds);
            }
        }

        public override void ExecuteModifierCommand(ContentItem contentItem)
        {
            if (contentItem is null)
            {
                return;
            }

            var etude = (Etude)contentItem?.AttachedObject;

            // Opens only when the signed-in user has a module whose CodeLogiciel equals the
            // mission's numeric value. Otherwise, as with a null study, the user gets the message
            // below.
            if (etude != null && NavigationService.Instance.GetUser().Logiciel.Any(obj => obj.CodeLogiciel == (int)etude.MissionId))
            {
                var stopwatch = Stopwatch.StartNew();

                // When there is at least one hypothesis and every one has results, the study opens
                // on its results screen; otherwise it opens in its editing screen.
                if (etude.Hypothese?.Count > 0 && etude.Hypothese.All(hyp => hyp.ResultatHypothese.Any()))
                {
                    // Sorting newest-first and taking the last element selects the hypothesis with
                    // the earliest DateDernierCalcul. For calc dates 1 March and 5 March, the 1
                    // March hypothesis is chosen.
                    etude.HypotheseEnCours = etude.Hypothese.OrderByDescending(obj => obj.DateDernierCalcul).LastOrDefault();
                    if (etude.MissionId == EMission.SR)
                        NavigationService.Instance.Navigate(typeof(ResultatEtude), etude, true, false);
                    if (etude.MissionId == EMission.AP)
                        NavigationService.Instance.Navigate(typeof(AuditPrevoyance), etude, true, false);
                    if (etude.MissionId == EMission.SREM)
                    {
                        // StatutRem needs its report table loaded from the data service before
                        // conversion to EtudeSrem; the converted object, not the Etude, is passed
                        // to the page.
                        etude.TableauRapports = _dataService.GetTableauRapportByIdEtude(etude.Id);
                        EtudeSrem etudeSrem = new EtudeSrem().ConvertiEtudeEnEtudeSREM(etude);
                        NavigationService.Instance.Navigate(typeof(StatutRem), etudeSrem, true, false);
                    }
                }
                else
                {
                    if (etude.Hypothese?.Count > 0)
                    {
                        // Resumes on the first hypothesis still lacking results; with no
                        // hypotheses, HypotheseEnCours is left as it was.
                        etude.HypotheseEnCours = etude.Hypothese.FirstOrDefault(hyp => !hyp.ResultatHypothese.Any());
                    }

                    switch (etude.MissionId)
                    {
                        case EMission.SR:
                            NavigationService.Instance.Navigate(typeof(BilanRetraite), etude, true, false);
                            break;
                        case EMission.AP:
                            // The study is reloaded with its children, and the earliest-calculated
                            // hypothesis then replaces whatever was picked just above.
                            etude = _dataService.GetEtudeChildrens(etude);
                            etude.HypotheseEnCours = etude.Hypothese.OrderByDescending(obj => obj.DateDernierCalcul).LastOrDefault();
                            NavigationService.Instance.Navigate(typeof(AuditPrevoyance), etude, true, false);
                            break;
                        case EMission.SREM:
                            etude.TableauRapports = _dataService.GetTableauRapportByIdEtude(etude.Id);
                            EtudeSrem etudeSrem = new EtudeSrem().ConvertiEtudeEnEtudeSREM(etude);
                            // Only this branch marshals the navigation onto the UI dispatcher.
                            Application.Current.Dispatcher.Invoke(() =>
                            {
                                NavigationService.Instance.Navigate(typeof(StatutRem), etudeSrem, true, false);
                            });
                            break;
                        default:
                            // Any other mission maps to its page type through GetTypeEtude.
                            NavigationService.Instance.Navigate(TypeHelper.GetTypeEtude(etude.MissionId), etude, true, false);
                            break;
                    }
                }

                stopwatch.Stop();

                App.InsightHelper.TrackEvent(new EventTelemetry(nameof(EtudesViewModel) + "/" + nameof(ModifierCommand)), stopwatch.Elapsed.TotalSeconds);
            }
            else
            {
                _dialogService.ShowMessageBox(this, "Le logiciel qui permet d'ouvrir et de modifier cette étude, ne semble pas être disponible. Vérifiez dans les paramètres qu'il a bien été activé, sinon veuillez contacter l'assistance Welvovo.");
            }
        }

        // A study handed alone opens or is deleted as its row is; a study is exported with its client, as the clients list does.
        public override void ExecuteModifierEtudeCommand(Etude etude)
        {
            ExecuteModifierCommand(new ContentItem { AttachedObject = etude });
        }

        public override void ExecuteSupprimerEtudeCommand(Etude etude)
        {
            ExecuteSupprimerCommand(new ContentItem { AttachedObject = etude });
        }

        public override void ExecuteExporterCommand(ContentItem contentItem)
        {
            if (contentItem?.AttachedObject is Etude etude)
            {
                ViewModelLocator.ClientsVM.RemplirListe();
                ViewModelLocator.ClientsVM.ExecuteExporterCommand(new ContentItem { TypeObject = EtypeObject.Client, IdItem = etude.IdClient });
            }
        }

        public override void ExecuteCreerCommand()
        {
            // New studies always start in the retirement workflow, whatever the mission.
            NavigationService.Instance.Navigate(typeof(BilanRetraite), Item, true, false);
        }

        /// <summary>
        /// Supprime l'étude
        /// </summary>
        public override void ExecuteSupprimerCommand(ContentItem contentItem)
        {
            try
            {
                var etude = (Etude)contentItem.AttachedObject;
                // The study is read before confirming, so a non-Etude attachment throws into the
                // catch without showing the prompt.
                if (_dialogService.ShowMessageBox(this, "Souhaitez-vous supprimer cette étude ?", "Suppression", MessageBoxButton.YesNo, MessageBoxImage.Warning) == MessageBoxResult.Yes)
                {
                    Mouse.OverrideCursor = Cursors.Wait;

                    // Deletion here is synchronous on the UI thread, unlike hypothesis deletion.
                    _dataService.SupprimerEtude(etude);

                    RemplirListe();
                    ReloadTitle();

                    // The notification is shown only after a successful delete and reload; any
                    // exception skips it.
                    _notificationService.Show(string.Empty, "L'étude a été supprimée.", "/TortaTix;component/images/information.png");
                }
            }
            catch (Exception ex)
            {
                LogHelper.MessageError(ex);
                App.InsightHelper.TrackNonFatalExceptions(ex);
            }
            finally
            {
                Mouse.OverrideCursor = Cursors.Arrow;
            }
        }

        #endregion Commands

        #region Properties

        public const string ListeEtudePropertyName = "ListeEtude";

        private ObservableCollection<Etude> _listEtude;

        public ObservableCollection<Etude> ListeEtude
        {
            get
            {
                return _listEtude;
            }

            set
            {
                // Assigning the same instance raises no notification; a new collection with the
                // same items still does.
                if (_listEtude == value)
                {
                    return;
                }

                _listEtude = value;

                RaisePropertyChanged(ListeEtudePropertyName);
            }
        }

        public const string ListActionsToolBarEtudePropertyName = "ListActionsToolBarEtude";

        private List<ActionBaseType> _listActionsToolBarEtude = new List<ActionBaseType>();

        public List<ActionBaseType> ListActionsToolBarEtude
        {
            get
            {
                return _listActionsToolBarEtude;
            }

            set
            {
                if (_listActionsToolBarEtude == value)
                {
                    return;
                }

                _listActionsToolBarEtude = value;

                RaisePropertyChanged(ListActionsToolBarEtudePropertyName);
            }
        }

        #endregion Properties

        #region Constructors

        public EtudesViewModel(IDataService dataService, IDialogService dialogService, INotificationService notificationService)
        {
            // _dataService and _dialogService are inherited fields and must be set here before any
            // command or navigation runs.
            _dataService = dataService;
            _dialogService = dialogService;
            _notificationService = notificationService;
        }

        #endregion Constructors

        #region MethodsOverrides

        /// <summary>
        /// async void: exceptions thrown after the await reach the dispatcher and are not caught
        /// here.
        /// </summary>
        public override async void OnNavigateTo(NavigationEventArgs argument)
        {
            App.InsightHelper.TrackPageView(new PageViewTelemetry("Etudes"));

            ConnexionHelper.VerifyConnexionAndMessageNavigation();

            IsBusy = true;

            ViewModelLocator.MainWindowVM.ChangeWindowOpacity();

            // StopBusy is chained with ContinueWith, so the busy state and opacity are cleared
            // once the task finishes, whether or not it faulted.
            var chargement = Task.Factory.StartNew(() =>
            {
                SetToolBarEtudeListActions();

                RemplirListe();

            });
            await chargement.ContinueWith(StopBusy);

            if (chargement.IsFaulted)
            {
                LogHelper.MessageError(chargement.Exception.InnerException);
                App.InsightHelper.TrackNonFatalExceptions(chargement.Exception);
            }

            // Paired with the "Menu3Out" sent on leaving, this highlights and un-highlights this
            // page's menu entry.
            MessengerInstance.Send("Menu3In", "ChangeForegroundMenu");

            // Two-way binding keeps the toolbar box and SearchText in sync in both directions.
            var searchTextBinding = new Binding(SearchTextPropertyName) { Source = this, Mode = BindingMode.TwoWay };

            var toolBarSearchElement = new SearchToolBarType() { Width = 300, TextWaterMark = "Client, études, hypothèse..." };
            BindingOperations.SetBinding(toolBarSearchElement, SearchToolBarType.SearchTextProperty, searchTextBinding);

            // Toolbar actions left by the previous page are cleared, then replaced by just the
            // search box.
            NavigationService.Instance.ToolBarActions?.Clear();
            NavigationService.Instance.ToolBarActionsVisibility = (int)Visibility.Hidden;
            NavigationService.Instance.ToolBarActions = new List<ActionBaseType> { toolBarSearchElement };
            NavigationService.Instance.TitreMarginLeft = new Thickness(80, 30, 0, 0);
            NavigationService.Instance.TuileFicheClientVisibility = Visibility.Collapsed;
            NavigationService.Instance.VisibilityIconSRem = Visibility.Collapsed;

            NavigationService.Instance.ResetTitleForeground();

            // Runs after the awaited fill, so the count reflects the loaded list.
            if (!chargement.IsFaulted)
                ReloadTitle();
        }

        private void ReloadTitle()
        {
            // Counts the full list, not the filtered one; 12 studies gives "Liste des études (12)"
            // even while a search hides some.
            Title = "Liste des études (" + ListeEtude.Count.ToString() + ")";
        }

        private void StopBusy(Task param)
        {
            IsBusy = false;

            ViewModelLocator.MainWindowVM.ResetWindowOpacity();
        }

        public override void OnNavigateFrom()
        {
            MessengerInstance.Send("Menu3Out", "ChangeForegroundMenu");

            base.OnNavigateFrom();
        }

        #endregion MethodsOverrides

        #region Methods

        /// <summary>
        /// Set toolBar actions
        /// </summary>
        private void SetToolBarEtudeListActions()
        {
            // Both buttons reuse the inherited commands, so they reach ExecuteModifierCommand and
            // ExecuteSupprimerCommand.
            ListActionsToolBarEtude = new List<ActionBaseType>
            {
                new EmbeddedActionButtonType { ButtonText = "Modifier", ButtonIcon = FontWelvovoIconEnum.Edit, ButtonCommand = ModifierCommand },
                new EmbeddedActionButtonType { ButtonText = "Supprimer", ButtonIcon = FontWelvovoIconEnum.Delete, ButtonCommand = SupprimerCommand }
            };
        }

        public override void TriListe(string searchText)
        {
            // Always filters the unfiltered ListeEtude, so narrowing or widening a search never
            // depends on the previous result.
            var listFiltered = new ObservableCollection<Etude>();
            foreach (var etude in ListeEtude)
            {
                // A study is kept if the text matches its client's name or any hypothesis name.
                // The study's own name is not tested.
                if (IsClientExist(etude.IdClientNavigation, searchText) || IsHypotheseExist(etude, searchText))
                {
                    listFiltered.Add(etude);
                }
            }

            ListeTriee = listFiltered;
        }

        private bool IsHypotheseExist(Etude etude, string searchText)
        {
            // Case-insensitive substring test via ToUpper; an empty search text matches any study
            // that has at least one hypothesis.
            return etude.Hypothese.Any(hyp => hyp.Nom.ToUpper().Contains(searchText.ToUpper()));
        }

        private bool IsClientExist(Client client, string searchText)
        {
            // Prenom may be null and is checked first; Nom is read without a check. Searching
            // "dup" matches a client "Dupont".
            return client.Nom.ToUpper().Contains(searchText.ToUpper()) || (client.Prenom != null && client.Prenom.ToUpper().Contains(searchText.ToUpper()));
        }

        public override void RemplirListe()
        {
            // Flattens every client's studies into one sequence, most recently modified first. The
            // query is deferred and runs again on each enumeration below.
            var list =
                (from cli in _dataService.ListeClientsWithEtudes
                 from et in cli.Value.Etude
                 orderby et.DateModification descending
                 select et);

            // The two enumerations yield two separate collections holding the same studies, so
            // replacing ListeTriee during a search leaves ListeEtude intact.
            ListeEtude = new ObservableCollection<Etude>(list);
            ListeTriee = new ObservableCollection<Etude>(list);
        }

        #endregion Methods
    }
}
