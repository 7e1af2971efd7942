/*
 * Shows one client's studies as a searchable list and lets the user open or delete them.
 * NavigateLoaded places a search box in the shared toolbar, loads the client's studies from the
 * data service's ListeClientsWithEtudes into _listeEtude, exposes them through ListeEtudeTriee and
 * builds the Modifier/Supprimer row buttons. Typing in the search box sets SearchText, which
 * rebuilds ListeEtudeTriee from _listeEtude. ModifierCommand sends a study to a results page or an
 * editing page, depending on its mission and on whether every hypothesis has results.
 * SupprimerCommand confirms, deletes through the data service and drops the row. Both commands
 * record their duration as telemetry.
 */
using TortaTix.Wpf.Helpers;
using TortaTix.Wpf.Navigation;
using TortaTix.Wpf.Services.Interfaces;
using TortaTix.Wpf.Views.Pages;
using TortaTix.Wpf.Views.UserControls;
using Welvovo.Controls.Base.Extensions;
using Welvovo.Controls.Base.ToolBar;
using Welvovo.Controls.VNext.ControlesUtilisateur;
using Welvovo.FontWelvovo;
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
using System.Runtime.CompilerServices;
using System.Windows;
using System.Windows.Data;

namespace TortaTix.Wpf.ViewModels
{
    /// <summary>
    /// This class contains properties that a View can data bind to.
    /// </summary>
    public class ListeEtudeViewModel : NavigationFrameViewModel<Client>
    {
        /// <summary>
        /// The data service supplies cached studies, report tables and deletion. The dialog service
        /// shows the delete confirmation with this view model as owner.
        /// </summary>
        private readonly IDataService _dataService;
        private readonly IDialogService _dialogService;

        /// <summary>
        /// When this is MainApp (the default), opening a study also closes every open PopupVNext
        /// window.
        /// </summary>
        public ETypeContext Context { get; set; } = ETypeContext.MainApp;

        /// <summary>
        /// Collection des etudes du client
        /// </summary>
        private ObservableCollection<Etude> _listeEtude = new ObservableCollection<Etude>();

        /// <summary>
        /// Only stores the services; the study list stays empty until NavigateLoaded fills it.
        /// </summary>
        public ListeEtudeViewModel(IDataService dataService, IDialogService dialogService)
        {
            _dataService = dataService;
            _dialogService = dialogService;
        }

        #region SearchText

        /// <summary>
        /// The <see cref="SearchText" /> property's name.
        /// </summary>
        public const string SearchTextPropertyName = "SearchText";

        //Champ record systématique
        private string _searchText = "";

        /// <summary>
        /// Gets or sets the searchText.
        /// </summary>
        public string SearchText
        {
            get
            {
                return _searchText;
            }
            set
            {
                if (_searchText == value)
                {
                    return;
                }
                _searchText = value;
                RaisePropertyChanged(SearchTextPropertyName);
                // Every change, including one written back by the toolbar's two-way binding,
                // filters the list again straight away.
                TrierListe(SearchText);
            }
        }

        /// <summary>
        /// Builds a fresh result list from the full _listeEtude, never from the current filtered
        /// list, so widening the search brings back studies an earlier search hid. For example, the
        /// text "base" keeps a study that has a hypothesis named "Hyp BASE".
        /// </summary>
        private void TrierListe(string searchText)
        {
            ObservableCollection<Etude> ListeRes = new ObservableCollection<Etude>();
            //On parcours la liste des étude a la récherche de l'élément en question
            foreach (Etude ChaqueEtude in _listeEtude)
            {
                foreach (Hypothese UneHypothese in ChaqueEtude.Hypothese)
                {
                    // Both sides are upper-cased, so matching ignores case. An empty search text
                    // matches every name, so every study with at least one hypothesis comes back,
                    // while a study with no hypotheses never appears in a filtered result.
                    if (UneHypothese.Nom.ToUpper().Contains(searchText.ToUpper()))
                    {
                        ListeRes.Add(ChaqueEtude);
                        // Stops at the first matching hypothesis so that a study with several
                        // matches is added only once.
                        break;
                    }
                }
            }
            //Puis on remplie la liste de retour avec les éléments récuéré 
            ListeEtudeTriee = new ObservableCollection<Etude>(ListeRes);
        }
        #endregion

        #region ListeEtudeTriee

        /// <summary>
        /// The <see cref="ListeEtudeTriee" /> property's name.
        /// </summary>
        public const string ListeEtudeTrieePropertyName = "ListeEtudeTriee";

        private ObservableCollection<Etude> _listeEtudeTriee;

        /// <summary>
        /// Sets and gets the ListeEtudeTriee property.
        /// </summary>
        public ObservableCollection<Etude> ListeEtudeTriee
        {
            get
            {
                return _listeEtudeTriee;
            }

            set
            {
                // This is a reference check, so changing the contents in place goes unnoticed
                // here; callers assign a new collection to make the view refresh.
                if (_listeEtudeTriee == value)
                {
                    return;
                }

                _listeEtudeTriee = value;
                RaisePropertyChanged(ListeEtudeTrieePropertyName);
            }
        }
        #endregion

        #region AfficherEtudes
        public const string AfficherEtudesPropertyName = "AfficherEtudes";
        private bool _afficherEtudes = true;

        public bool AfficherEtudes
        {
            get
            {
                return _afficherEtudes;
            }
            set
            {
                if (_afficherEtudes == value)
                {
                    return;
                }

                _afficherEtudes = value;
                RaisePropertyChanged(AfficherEtudesPropertyName);
            }
        }
        #endregion // AfficherEtudes

        #region ListActionsToolBarEtude
        /// <summary>
        /// The <see cref="ListActionsToolBarEtude" /> property's name.
        /// </summary>
        public const string ListActionsToolBarEtudePropertyName = "ListActionsToolBarEtude";

        /// <summary>
        /// SetToolBarEtudeListActions replaces the whole list rather than editing it, so the setter
        /// raises the change.
        /// </summary>
        private List<ActionBaseType> _listActionsToolBarEtude = new List<ActionBaseType>();

        /// <summary>
        /// Sets and gets the ListActionsToolBarEtude property.
        /// </summary>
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
        #endregion

        #region ModifierCommand
        public const string ModifierCommandPropertyName = "ModifierCommand";
        private RelayCommand<ContentItem> _modifierCommand;

        public RelayCommand<ContentItem> ModifierCommand
        {
            // Created lazily and then reused, so the "Modifier" toolbar button and any other
            // binding share the same instance.
            get { return _modifierCommand ?? (_modifierCommand = new RelayCommand<ContentItem>(ExecuteModifierCommand)); }
        }

        /// <summary>
        /// Ouverture d'une étude pour sa modification
        /// </summary>
        private async void ExecuteModifierCommand(ContentItem contentItem)
        {
            try
            {
                // Shows the main window's busy overlay while the study loads. Each path below
                // clears it again.
                ViewModelLocator.MainWindowVM.IsBusy = true;
                ViewModelLocator.MainWindowVM.SpinnerText = "Chargement de l'étude...";

                if (contentItem is not null)
                {
                    // Each list row carries its Etude in AttachedObject.
                    Etude curEtude = (Etude)contentItem.AttachedObject;

                    // Access rule: the study opens only if the current user's Logiciel list has an
                    // entry whose CodeLogiciel equals the mission id cast to int. Otherwise no
                    // page opens, but the opacity is still reset and the busy flag cleared.
                    if (curEtude is not null && NavigationService.Instance.GetUser().Logiciel.Any(obj => obj.CodeLogiciel == (int)curEtude.MissionId))
                    {
                        Stopwatch sw = Stopwatch.StartNew();
                        // Results path when there is at least one hypothesis and every hypothesis
                        // has at least one ResultatHypothese. For example, two hypotheses with one
                        // lacking results goes to the else path. A null Hypothese makes ?.Count
                        // null, the comparison false, and the else path is taken.
                        if (curEtude.Hypothese?.Count > 0 && curEtude.Hypothese.All(hyp => hyp.ResultatHypothese.Any()))
                        {
                            // afin d'avoir l'hypotese du bon type nous recuperons l'hypothese à jour sur le serveur
                            curEtude.HypotheseEnCours = curEtude.Hypothese.OrderByDescending(obj => obj.DateDernierCalcul).LastOrDefault();
                            // HypotheseEnCours is chosen just above by sorting descending on
                            // DateDernierCalcul and taking the last element, which gives the
                            // hypothesis with the earliest DateDernierCalcul. The missions are
                            // tested separately: Retraite opens ResultatEtude, Prevoyance opens
                            // AuditPrevoyance.
                            if (curEtude.MissionId == EMission.SR)
                            {
                                NavigationService.Instance.Navigate(typeof(ResultatEtude), curEtude, true, false);
                            }
                            if (curEtude.MissionId == EMission.AP)
                            {
                                NavigationService.Instance.Navigate(typeof(AuditPrevoyance), curEtude, true, false);
                            }
                            if (curEtude.MissionId == EMission.SREM)
                            {
                                // A StatutRem study needs its report table loaded by study id
                                // before it is converted to EtudeSrem. TypeHelper then maps the
                                // mission to the page type.
                                curEtude.TableauRapports = _dataService.GetTableauRapportByIdEtude(curEtude.Id);
                                EtudeSrem _currentEtude = new EtudeSrem().ConvertiEtudeEnEtudeSREM(curEtude);
                                // navigation vers le formulaire de création de l'étude STATUT REM
                                NavigationService.Instance.Navigate(TypeHelper.GetTypeEtude(curEtude.MissionId), _currentEtude, true, false);
                            }

                            //Fermerture de la PupopVnext
                            if (Context == ETypeContext.MainApp)
                            {
                                // Walks all application windows and closes each one whose exact
                                // runtime type is PopupVNext.
                                foreach (var win in Application.Current.Windows)
                                {
                                    if (win.GetType() == typeof(PopupVNext))
                                    {
                                        ((Window)win).Close();
                                    }
                                }
                            }

                            // The busy flag is cleared here, after navigation, before the timing
                            // is recorded.
                            ViewModelLocator.MainWindowVM.IsBusy = false;
                            // Fin du chronomètre
                            sw.Stop();
                            // Sent as the event "ListeEtudeViewModel/ModifierCommand" with the
                            // elapsed seconds as its value.
                            App.InsightHelper.TrackEvent(new EventTelemetry($"{nameof(ListeEtudeViewModel)}/{nameof(ModifierCommand)}"), sw.Elapsed.TotalSeconds);
                        }
                        else
                        {
                            // Uses the same selection as the results path: a descending sort on
                            // DateDernierCalcul followed by LastOrDefault yields the
                            // earliest-calculated hypothesis.
                            if (curEtude.Hypothese?.Count > 0)
                            {
                                // afin d'avoir l'hypotese du bon type nous recuperons l'hypothese à jour sur le serveur
                                curEtude.HypotheseEnCours = curEtude.Hypothese.OrderByDescending(obj => obj.DateDernierCalcul).LastOrDefault();
                                //et on ne lui redirige pas vers le choix des hypothèse puisqu'elle en a deja créé une
                            }
                            // On this editing path the busy flag is cleared before navigation
                            // rather than after it.
                            ViewModelLocator.MainWindowVM.IsBusy = false;

                            // A mission with no case here opens no page, but popups are still
                            // closed and the timing is still recorded.
                            switch (curEtude.MissionId)
                            {
                                case EMission.SR:
                                    NavigationService.Instance.Navigate(typeof(BilanRetraite), curEtude, true, false);
                                    break;
                                case EMission.SREM:
                                    // Same conversion as the results path: load the report table,
                                    // convert to EtudeSrem, then navigate to the page type from
                                    // TypeHelper.
                                    curEtude.TableauRapports = _dataService.GetTableauRapportByIdEtude(curEtude.Id);
                                    EtudeSrem currentEtude = new EtudeSrem().ConvertiEtudeEnEtudeSREM(curEtude);
                                    NavigationService.Instance.Navigate(TypeHelper.GetTypeEtude(curEtude.MissionId), currentEtude, true, false);
                                    break;
                                case EMission.AP:
                                    // Prevoyance sets HypotheseEnCours again with the same rule,
                                    // whatever the check above decided.
                                    curEtude.HypotheseEnCours = curEtude.Hypothese.OrderByDescending(obj => obj.DateDernierCalcul).LastOrDefault();
                                    NavigationService.Instance.Navigate(TypeHelper.GetTypeEtude(curEtude.MissionId), curEtude, true, false);
                                    break;
                            }

                            //Fermerture de la PupopVnext
                            if (Context == ETypeContext.MainApp)
                            {
                                foreach (var win in Application.Current.Windows)
                                {
                                    if (win.GetType() == typeof(PopupVNext))
                                    {
                                        ((Window)win).Close();
                                    }
                                }
                            }

                            // Fin du chronomètre
                            sw.Stop();
                            App.InsightHelper.TrackEvent(new EventTelemetry($"{nameof(ListeEtudeViewModel)}/{nameof(ModifierCommand)}"), sw.Elapsed.TotalSeconds);
                        }
                    }

                    // Runs whenever a content item was passed, even if the access check failed.
                    ViewModelLocator.MainWindowVM.ResetWindowOpacity();
                }

                // Indicateur de fin de chargement
                ViewModelLocator.MainWindowVM.IsBusy = false;

            }
            catch (Exception ex)
            {
                // Any exception from loading or navigating is logged through LogHelper and goes no
                // further than this handler.
                LogHelper.MessageError(ex);
                ViewModelLocator.MainWindowVM.IsBusy = false;
            }
        }
        #endregion

        #region TypeMission

        /// <summary>
        /// The <see cref="TypeMission" /> property's name.
        /// </summary>
        public const string TypeMissionPropertyName = "TypeMission";

        private string _typeMission;

        /// <summary>
        /// Sets and gets the TypeMission property.
        /// </summary>
        public string TypeMission
        {
            get
            {
                return _typeMission;
            }

            set
            {
                if (_typeMission == value)
                {
                    return;
                }

                _typeMission = value;
                RaisePropertyChanged(TypeMissionPropertyName);
            }
        }

        #endregion

        #region SupprimerCommand
        public const string SupprimerCommandPropertyName = "SupprimerCommand";
        private RelayCommand<ContentItem> _supprimerCommand;

        public RelayCommand<ContentItem> SupprimerCommand
        {
            // Lazily created and reused by the "Supprimer" toolbar button.
            get { return _supprimerCommand ?? (_supprimerCommand = new RelayCommand<ContentItem>(ExecuteSupprimerCommand)); }
        }

        private void ExecuteSupprimerCommand(ContentItem item)
        {
            // Démarrage du chronomètre
            Stopwatch sw = Stopwatch.StartNew();

            // The row's AttachedObject is cast before the question is asked. The stopwatch has
            // already started, so the recorded time includes the time the user spends on the
            // confirmation box.
            Etude currentEtude = (Etude)item.AttachedObject;
            // Only a Yes answer continues. No, or closing the box, leaves the list unchanged and
            // records no telemetry.
            if (_dialogService.ShowMessageBox(this, "Souhaitez-vous supprimer cette étude ?", "Suppression", MessageBoxButton.YesNo, MessageBoxImage.Exclamation, MessageBoxResult.None) == MessageBoxResult.Yes)
            {
                //envoie a l'API l'étude a supprimer
                _dataService.SupprimerEtude(currentEtude);

                //Suppresion de l'étude de la liste
                Etude MyRow = ListeEtudeTriee.First(obj => obj.Id == currentEtude.Id);
                // The row is found by Id rather than by reference. Until a search runs,
                // ListeEtudeTriee is the same instance as _listeEtude, so the removal also reaches
                // the full list. The copy that follows gives the setter a new reference, so
                // PropertyChanged fires.
                ListeEtudeTriee.Remove(MyRow);
                _listeEtude.Remove(_listeEtude.FirstOrDefault(obj => obj.Id == currentEtude.Id));
                // Nécessaire pour déclencher la mise à jour du composant graphique
                ListeEtudeTriee = new ObservableCollection<Etude>(ListeEtudeTriee);

                // Called only after a deletion, so the count in the title reflects the list after
                // the removal.
                UpdateTitle();

                // Fin du chronomètre
                sw.Stop();
                App.InsightHelper.TrackEvent(new EventTelemetry($"{nameof(ListeEtudeViewModel)}/{nameof(SupprimerCommand)}"), sw.Elapsed.TotalSeconds);
            }
        }

        /// <summary>
        /// Counts the displayed list. For example, four studies shown with one deleted gives
        /// "Etudes du client (3)".
        /// </summary>
        private void UpdateTitle()
        {
            StepName = "Etudes du client (" + ListeEtudeTriee.Count.ToString() + ")";
        }
        #endregion // SupprimerCommand

        #region Methods        

        private void SetToolBarEtudeListActions()
        {
            // Reading ModifierCommand and SupprimerCommand here creates them if needed, so each
            // button gets the same instance the view model uses. Assigning a new list makes the
            // setter notify the toolbar.
            ListActionsToolBarEtude = new List<ActionBaseType>()
            {
                new EmbeddedActionButtonType()
                {
                    ButtonText = "Modifier",
                    ButtonIcon = FontWelvovoIconEnum.Edit,
                    ButtonCommand = ModifierCommand
                },
                new EmbeddedActionButtonType()
                {
                    ButtonText = "Supprimer",
                    ButtonIcon = FontWelvovoIconEnum.Delete,
                    ButtonCommand = SupprimerCommand
                }
            };
        }
        #endregion

        #region Navigation
        public override void NavigateLoaded()
        {
            // The page view is recorded under the name of the ListeEtudeClient page.
            App.InsightHelper.TrackPageView(new PageViewTelemetry("ListeEtudeClient"));

            base.NavigateLoaded();
            // Replaces the shared toolbar contents with the search box before the list is loaded.
            AddSearchText();

            // Studies are read from the data service's cache keyed by the client's Id. A client
            // with no entry gets an empty set, and the list shows nothing.
            ICollection<Etude> listeEtudeClient = _dataService.ListeClientsWithEtudes.Keys.Contains(Item.Id) ? _dataService.ListeClientsWithEtudes[Item.Id].Etude : new HashSet<Etude>();
            foreach (Etude item in listeEtudeClient)
            {
                // BigTitre shows the mission's description in the list.
                item.BigTitre = item.MissionId.GetDescription();
            }

            // ListeEtudeTriee starts as the very instance held in _listeEtude, not a copy of it.
            _listeEtude = new ObservableCollection<Etude>(listeEtudeClient);
            ListeEtudeTriee = _listeEtude;

            // Builds the row buttons last, after the list is in place.
            SetToolBarEtudeListActions();
        }
        #endregion // Navigation

        #region Méthode privée
        /// <summary>
        /// Ajouter le champ de texte dans l'entête de la page
        /// </summary>
        private void AddSearchText()
        {
            // Binds to this view model's SearchText two-way, so text typed in the toolbar box
            // writes back into SearchText and triggers filtering.
            Binding curBind = new Binding(SearchTextPropertyName);
            curBind.Source = this;
            curBind.Mode = BindingMode.TwoWay;

            SearchToolBarType res = new SearchToolBarType();
            res.Width = 300;
            BindingOperations.SetBinding(res, SearchToolBarType.SearchTextProperty, curBind);

            // Any toolbar actions set by earlier pages are dropped; the toolbar now holds only
            // this search box.
            NavigationService.Instance.ToolBarActions = new List<ActionBaseType> { res };
        }
        #endregion // Méthode privée
    }
}
