/*
 * Base for tile view models that list client studies and drive their context menu. ListeItems
 * holds the full list, and RefreshFilteredListItems rebuilds FilteredListeItems from it in a fixed
 * order: the remembered sort, then the remembered retirement-window filter, then a cut to
 * SelectedNbItemsDisplayed items, and finally a title from the count. The internal flags record
 * the last sort and window chosen, so every refresh replays them. Menu sort commands reorder the
 * current filtered list directly, while window commands trigger a full refresh. Derived classes
 * supply Init and item-click handling, and set the services and the retirement-age table.
 */
using TortaTix.Wpf.Views.Windows;
using TortaTix.Wpf.Services;
using GalaSoft.MvvmLight;
using TortaTix.Wpf.Services.Interfaces;
using Welvovo.Controls.Base;
using Welvovo.Controls.Main;
using Welvovo.Model;
using Welvovo.Model.Entity;
using GalaSoft.MvvmLight.Command;
using MvvmDialogs;
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Linq;
using System.Windows;

namespace TortaTix.Wpf.ViewModels.AbstractViewModels
{
    public abstract class TuileContextMenuViewModel : ViewModelBase
    {
        #region Properties

        /// <summary>
        /// Retirement-window choice; the window commands keep at most one of the three set, and
        /// with none set no date filter is applied.
        /// </summary>
        internal bool IsChecked6Mois;
        internal bool IsChecked1An;
        internal bool IsChecked2Ans;
        /// <summary>
        /// Sort choice, replayed by TrierParParametres; with none set, the list keeps the order of
        /// ListeItems.
        /// </summary>
        internal bool IsCheckedAge;
        internal bool IsCheckedOrdreAlpha;
        internal bool IsCheckedDateModif;

        public const string TitlePropertyName = "Title";
        private string _title = string.Empty;

        private RelayCommand _trierParAgeCommand;
        private RelayCommand _trierParOrdreAlphaCommand;
        private RelayCommand _trierParDateModifCommand;
        private RelayCommand<IItemForList> _clickItemCommand;
        private RelayCommand<int> _TrierAutresCommand;
        private RelayCommand<object> _nbreElementAAfficherCommand;

        public const string FilteredListeItemsPropertyName = "FilteredListeItems";
        private ObservableCollection<Client> _filteredListeItems;

        public const string SelectedNbItemsDisplayedPropertyName = "SelectedNbItemsDisplayed";
        /// <summary>
        /// Starts at 0, and a refresh keeps only this many items, so until a count is chosen a
        /// refresh yields an empty list titled "Aucune étude".
        /// </summary>
        private int _SelectedNbItemsDisplayed = 0;

        public const string ListeItemsPropertyName = "ListeItems";
        private ObservableCollection<Client> _listeItems;

        private RelayCommand _trierDans6MoisCommand;
        private RelayCommand _trierDans1AnCommand;
        private RelayCommand _trierDans2AnsCommand;
        #endregion Properties

        #region Services

        /// <summary>
        /// DialogService
        /// </summary>
        protected IDialogService DialogService
        {
            get;
            set;
        }
        protected IDataService DataService { get; set; }
        protected IWebDataService WebdataService { get; set; }

        /// <summary>
        /// Keys are triples whose first two items are matched against the client's birth year and
        /// month, with the third ignored. The value is a legal retirement age in months, and a null
        /// table falls back to the default age.
        /// </summary>
        public Dictionary<Tuple<int, int, int>, int> NombresMoisDepartRetraiteLegale { get; set; }
        #endregion Services

        #region Ctor
        protected TuileContextMenuViewModel()
        {
        }
        #endregion Ctor

        #region Getters/Setters

        public string Title
        {
            get { return _title; }
            set
            {
                if (_title == value)
                {
                    return;
                }

                _title = value;
                RaisePropertyChanged(TitlePropertyName);
            }
        }

        public RelayCommand TrierParAgeCommand
        {
            get
            {
                // Sorts the current filtered list, not ListeItems, by birth date descending, so
                // the youngest clients come first and clients without a birth date go last. A
                // direct run keeps any active window filter and count cut. FilteredListeItems must
                // not be null here.
                return _trierParAgeCommand ?? (_trierParAgeCommand = new RelayCommand(() =>
                {
                    IsCheckedAge = true;
                    IsCheckedOrdreAlpha = false;
                    IsCheckedDateModif = false;

                    FilteredListeItems = new ObservableCollection<Client>(FilteredListeItems.OrderByDescending(obj => obj.DateDeNaissance));
                }));
            }
        }

        public RelayCommand TrierParOrdreAlphaCommand
        {
            get
            {
                return _trierParOrdreAlphaCommand ?? (_trierParOrdreAlphaCommand = new RelayCommand(() =>
                {
                    IsCheckedAge = false;
                    IsCheckedOrdreAlpha = true;
                    IsCheckedDateModif = false;

                    // Uses the default string comparer, which follows the current culture.
                    FilteredListeItems = new ObservableCollection<Client>(FilteredListeItems.OrderBy(obj => obj.Nom));
                }));
            }
        }

        public RelayCommand TrierParDateModifCommand
        {
            get
            {
                return _trierParDateModifCommand ?? (_trierParDateModifCommand = new RelayCommand(() =>
                {
                    IsCheckedAge = false;
                    IsCheckedOrdreAlpha = false;
                    IsCheckedDateModif = true;

                    // Most recently modified studies come first.
                    FilteredListeItems = new ObservableCollection<Client>(FilteredListeItems.OrderByDescending(obj => obj.DateModification));
                }));
            }
        }
        /// <summary>
        /// Command des clients de la Listbox
        /// </summary>
        public RelayCommand<IItemForList> ClickItemCommand
        {
            get
            {
                // Delegates to the abstract ExecuteClickItemCommand, so each derived tile decides
                // what a click on an item does.
                return _clickItemCommand ?? (_clickItemCommand = new RelayCommand<IItemForList>(ExecuteClickItemCommand));
            }
        }

        /// <summary>
        /// Commande pour le Tri d'Autres lors de l'affichage des X dernières études
        /// </summary>
        public RelayCommand<int> TrierAutresCommand
        {
            get
            {
                // Stores the count picked in the dialog and closes the shared modal. No refresh
                // happens here, so the list changes only when RefreshFilteredListItems runs or an
                // override of SelectedNbItemsDisplayed reacts.
                return _TrierAutresCommand ?? (_TrierAutresCommand = new RelayCommand<int>(
                                                 param =>
                                                 {
                                                     SelectedNbItemsDisplayed = param;
                                                     ViewModelLocator.ModalVM.CloseModal();
                                                 }));
            }

        }

        public RelayCommand<object> NbreElementAAfficherCommand
        {
            get
            {
                return _nbreElementAAfficherCommand ?? (_nbreElementAAfficherCommand = new RelayCommand<object>(ExecuteNbreElementAAfficherCommand));
            }
        }

        private void ExecuteNbreElementAAfficherCommand(object param)
        {
            // Si le paramètre est passé en chaine
            if (param is string paramString)
            {
                // Text such as "10" sets the count to 10; non-numeric text makes Convert.ToInt32
                // throw, and nothing here catches it. Parameters that are not strings are ignored.
                SelectedNbItemsDisplayed = Convert.ToInt32(paramString);
            }
        }
        /// <summary>
        /// Liste des clients filtrés
        /// </summary>
        public ObservableCollection<Client> FilteredListeItems
        {
            get { return _filteredListeItems; }
            // Reference comparison: every sort or filter assigns a new collection, so each step
            // notifies the view.
            set
            {
                if (_filteredListeItems == value)
                {
                    return;
                }
                _filteredListeItems = value;
                RaisePropertyChanged(FilteredListeItemsPropertyName);
            }
        }


        /// <summary>
        /// Nb Item to display
        /// </summary>
        public virtual int SelectedNbItemsDisplayed
        {
            get { return _SelectedNbItemsDisplayed; }
            // Virtual, so derived tiles can react when a new count is set.
            set
            {
                if (_SelectedNbItemsDisplayed == value)
                {
                    return;
                }

                _SelectedNbItemsDisplayed = value;
                RaisePropertyChanged(SelectedNbItemsDisplayedPropertyName);

            }
        }
        /// <summary>
        /// Liste des clients
        /// </summary>
        public ObservableCollection<Client> ListeItems
        {
            get { return _listeItems; }
            set
            {
                if (_listeItems == value)
                {
                    return;
                }
                _listeItems = value;
                RaisePropertyChanged(ListeItemsPropertyName);
            }
        }
        #endregion Getters/Setters

        #region Commandes

        /// <summary>
        /// Ouverture de la dialog de nb étude X dernières études
        /// </summary>
        /// <param name="inputBoxVM"></param>
        public void OpenAutresDialog(InputBoxAutresViewModel inputBoxVM)
        {
            // Dims the main window while the modal is shown; ShowDialog blocks until the dialog
            // closes, so the opacity is reset only afterwards.
            ViewModelLocator.MainWindowVM.ChangeWindowOpacity();

            ModalViewModel modalVM = ViewModelLocator.ModalVM;
            modalVM.Title = "TortaTix";
            // The shared modal hosts the given input-box view model, and TrierAutresCommand closes
            // this same modal once a count is picked.
            modalVM.ViewModelControl = inputBoxVM;

            // Passing this view model as owner lets MvvmDialogs find the window that owns the
            // dialog.
            DialogService.ShowDialog<ModalWindow>(this, modalVM);

            ViewModelLocator.MainWindowVM.ResetWindowOpacity();
        }
        #endregion Commandes

        #region Methodes
        /// <summary>
        /// Derived tiles load their items here.
        /// </summary>
        public abstract void Init();

        public RelayCommand TrierDans6MoisCommand
        {
            get
            {
                return _trierDans6MoisCommand ?? (_trierDans6MoisCommand = new RelayCommand(ExecuteTrierDans6MoisCommand));
            }
        }

        /// <summary>
        /// Sets the six-month window and rebuilds from the full list, so the new window replaces
        /// any earlier one rather than stacking on it.
        /// </summary>
        private void ExecuteTrierDans6MoisCommand()
        {
            IsChecked6Mois = true;
            IsChecked1An = false;
            IsChecked2Ans = false;

            RefreshFilteredListItems();
        }

        public RelayCommand TrierDans1AnCommand
        {
            get
            {
                return _trierDans1AnCommand ?? (_trierDans1AnCommand = new RelayCommand(ExecuteTrierDans1AnCommand));
            }
        }

        private void ExecuteTrierDans1AnCommand()
        {

            IsChecked6Mois = false;
            IsChecked2Ans = false;
            IsChecked1An = true;

            RefreshFilteredListItems();
        }

        public RelayCommand TrierDans2AnsCommand
        {
            get
            {
                return _trierDans2AnsCommand ?? (_trierDans2AnsCommand = new RelayCommand(ExecuteTrierDans2AnsCommand));
            }
        }

        private void ExecuteTrierDans2AnsCommand()
        {
            IsChecked2Ans = true;
            IsChecked1An = false;
            IsChecked6Mois = false;

            RefreshFilteredListItems();
        }

        public abstract void ExecuteClickItemCommand(IItemForList itemForList);

        /// <summary>
        /// Order matters here. Starting from ListeItems discards earlier filtering, and sorting
        /// before Take makes the kept items the first in the chosen order. The window filter keeps
        /// that order because it walks the sorted list. Example: with 30 clients, an age sort, a
        /// one-year window matching 8 and a count of 5, the steps give 30 sorted, 8 filtered and 5
        /// kept, titled "Les 5 dernières études".
        /// </summary>
        public void RefreshFilteredListItems()
        {
            // Assigns the same reference; the sort and filter steps build new collections, so
            // ListeItems itself is never reordered.
            FilteredListeItems = ListeItems;

            TrierParParametres();

            TrierParDateDepartRetraite();

            // A count larger than the list keeps every item, while a count of 0 or less keeps
            // none.
            FilteredListeItems = new ObservableCollection<Client>(FilteredListeItems.Take(SelectedNbItemsDisplayed));

            UpdateTitle(FilteredListeItems);
        }

        /// <summary>
        /// The windows are 6, 12 and 24 months. Only the first set flag applies, and with none set
        /// the list passes through unchanged.
        /// </summary>
        private void TrierParDateDepartRetraite()
        {
            if (IsChecked6Mois)
            {
                FilteredListeItems = new ObservableCollection<Client>(GetClientForDepart(6));
            }
            else if (IsChecked1An)
            {
                FilteredListeItems = new ObservableCollection<Client>(GetClientForDepart(12));
            }
            else if (IsChecked2Ans)
            {
                FilteredListeItems = new ObservableCollection<Client>(GetClientForDepart(24));
            }
        }

        /// <summary>
        /// Reuses the sort commands so a refresh orders the list exactly as a menu click would;
        /// running them re-sets the flags to the same values.
        /// </summary>
        private void TrierParParametres()
        {
            if (IsCheckedAge)
            {
                TrierParAgeCommand.Execute(null);
            }
            else if (IsCheckedOrdreAlpha)
            {
                TrierParOrdreAlphaCommand.Execute(null);
            }
            else if (IsCheckedDateModif)
            {
                TrierParDateModifCommand.Execute(null);
            }
        }


        /// <summary>
        /// Null and empty lists both give "Aucune étude", and one item gives the singular title.
        /// Any larger count is spelled out, so 3 gives "Les 3 dernières études".
        /// </summary>
        protected void UpdateTitle(ObservableCollection<Client> listClient)
        {
            if (listClient == null || !listClient.Any())
            {
                Title = "Aucune étude";
            }
            else if (listClient.Count == 1)
            {
                Title = "La dernière étude";
            }
            else if (listClient.Count > 1)
            {
                Title = $"Les {listClient.Count} dernières études";
            }
        }

        /// <summary>
        /// Only audit and mutualisation studies set an icon; for other missions the client's icon
        /// is left unchanged.
        /// </summary>
        internal void AddIconsByMission(Etude etude, Client client)
        {
            switch (etude.MissionId)
            {
                case EMission.Audit:
                    client.FontWelvovoIcon = Welvovo.FontWelvovo.FontWelvovoIconEnum.estimaute;
                    return;

                case EMission.Mutualisation:
                    client.FontWelvovoIcon = Welvovo.FontWelvovo.FontWelvovoIconEnum.calculator;
                    return;
            }
        }

        /// <summary>
        /// Keeps clients whose retirement date lies strictly after now and strictly before now plus
        /// the given months, in the current filtered order. With a 6-month window, a date three
        /// months ahead is kept, one eight months ahead is not, and a date already past never is.
        /// </summary>
        public List<Client> GetClientForDepart(int echeanceDeDepart)
        {
            var clientWithDateLimite = new List<Client>();

            foreach (var client in FilteredListeItems)
            {
                if (!client.DateDeNaissance.HasValue)
                {
                    continue;
                }
                var dateDeDepart = GetDateDeDepart(client);
                if (DateTime.Now < dateDeDepart)
                {
                    if (dateDeDepart < DateTime.Now.AddMonths(echeanceDeDepart))
                    {
                        clientWithDateLimite.Add(client);
                    }
                }

            }

            return clientWithDateLimite.ToList();
        }

        /// <summary>
        /// Adds the legal age in months to the birth date, so 762 months gives 63 years and 6
        /// months. The default 768 gives 64; clients without a birth date are skipped by the caller.
        /// </summary>
        private DateTime GetDateDeDepart(Client client)
        {
            int mois = GetDateDepartLegal(client);

            return client.DateDeNaissance.Value.AddMonths(mois);
        }

        /// <summary>
        /// Retourne l'âge légal de départ à la retraite, en nombre de mois
        /// </summary>
        /// <param name="client"></param>
        /// <returns></returns>
        private int GetDateDepartLegal(Client client)
        {
            // Only the birth year and month are used to match the table.
            var currentUserDropInDate = new Tuple<int, int>(client.DateDeNaissance.Value.Year, client.DateDeNaissance.Value.Month);

            // If several keys share the same year and month, the first one in enumeration order
            // wins.
            if (NombresMoisDepartRetraiteLegale != null && NombresMoisDepartRetraiteLegale.Any(obj => (obj.Key.Item1 == currentUserDropInDate.Item1) && (obj.Key.Item2 == currentUserDropInDate.Item2)))
            {
                return NombresMoisDepartRetraiteLegale.First(obj => (obj.Key.Item1 == currentUserDropInDate.Item1) && (obj.Key.Item2 == currentUserDropInDate.Item2)).Value;
            }

            // Fallback when there is no table or no entry for the birth month.
            return 768;
        }
        #endregion
    }
}
