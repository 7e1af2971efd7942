/*
 * Base class for list screens that keeps paging labels, a filtered collection of T and the current
 * search text as bindable properties. Assigning a new SearchText raises the change notification
 * and then hands the new text to the subclass's TriListe. Each command is created on first access
 * and forwards its parameter to an abstract handler, so every subclass decides what edit, delete,
 * create and export do. RemplirListe is declared but never called here.
 */
using System.Collections.Generic;
using System.Collections.ObjectModel;
using TortaTix.Wpf.Services.Interfaces;
using Welvovo.Model.CustomListView;
using Welvovo.Model.Entity;
using GalaSoft.MvvmLight.Command;
using MvvmDialogs;

namespace TortaTix.Wpf.ViewModels.AbstractViewModels
{
    public abstract class CustomListeViewModel<T> : NavigationFrameViewModel<T>
    {
        /// <summary>
        /// Nothing in this class assigns the two services, so a subclass or its creator must set
        /// them before a handler uses them.
        /// </summary>
        public IDialogService _dialogService { get; set; }
        public IDataService _dataService { get; set; }

        #region Properties

        public List<string> PagingItems
        {
            get { return _pagingItems; }
            set
            {
                // List<string> compares by reference, so assigning the same list instance after
                // changing it in place raises no notification.
                if (_pagingItems == value)
                {
                    return;
                }

                _pagingItems = value;
                RaisePropertyChanged(PagingItemsPropertyName);
            }
        }

        public ObservableCollection<T> ListeTriee
        {
            get { return _listeTriee; }
            set
            {
                if (_listeTriee == value)
                {
                    return;
                }

                _listeTriee = value;
                RaisePropertyChanged(ListeTrieePropertyName);
            }
        }

        public string SearchText
        {
            get { return _searchText; }
            set
            {
                // Strings compare by value, so setting the same text again skips both the
                // notification and the refilter.
                if (_searchText == value)
                {
                    return;
                }

                _searchText = value;
                RaisePropertyChanged(SearchTextPropertyName);
                
                // Runs after the field is updated, so TriListe sees the new SearchText whether it
                // reads the parameter or the property.
                TriListe(SearchText);
            }
        }

        /// <summary>
        /// These strings must match the property names exactly, or bound views will not refresh.
        /// </summary>
        public const string PagingItemsPropertyName = "PagingItems";
        public const string ListeTrieePropertyName = "ListeTriee";
        public const string SearchTextPropertyName = "SearchText";

        #endregion

        #region Fields

        private RelayCommand<Etude> _modifierEtudeCommand;
        private RelayCommand<ContentItem> _modifierCommand;
        private RelayCommand<ContentItem> _supprimerCommand;
        private RelayCommand<Etude> _supprimerEtudeCommand;
        private RelayCommand _creerCommand;
        private RelayCommand<ContentItem> _exporterCommand;

        #endregion

        #region Commands

        public RelayCommand<Etude> ModifierEtudeCommand
        {
            // The command is built once and cached, so every later get returns the same instance;
            // no CanExecute predicate is given, so it is always enabled.
            get { return _modifierEtudeCommand ?? (_modifierEtudeCommand = new RelayCommand<Etude>(ExecuteModifierEtudeCommand)); }
        }

        public RelayCommand<ContentItem> ModifierCommand
        {
            get { return _modifierCommand ?? (_modifierCommand = new RelayCommand<ContentItem>(ExecuteModifierCommand)); }
        }

        public RelayCommand<ContentItem> SupprimerCommand
        {
            get { return _supprimerCommand ?? (_supprimerCommand = new RelayCommand<ContentItem>(ExecuteSupprimerCommand)); }
        }

        public RelayCommand<Etude> SupprimerEtudeCommand
        {
            get { return _supprimerEtudeCommand ?? (_supprimerEtudeCommand = new RelayCommand<Etude>(ExecuteSupprimerEtudeCommand)); }
        }

        public RelayCommand CreerCommand
        {
            get { return _creerCommand ?? (_creerCommand = new RelayCommand(ExecuteCreerCommand)); }
        }

        public RelayCommand<ContentItem> ExporterCommand
        {
            get { return _exporterCommand ?? (_exporterCommand = new RelayCommand<ContentItem>(ExecuteExporterCommand)); }
        }
        #endregion

        #region Functions

        public abstract void ExecuteModifierEtudeCommand(Etude etude);

        public abstract void ExecuteModifierCommand(ContentItem contentItem);

        public abstract void ExecuteSupprimerCommand(ContentItem contentItem);

        public abstract void ExecuteSupprimerEtudeCommand(Etude etude);

        public abstract void ExecuteCreerCommand();

        public abstract void ExecuteExporterCommand(ContentItem contentItem);

        public abstract void RemplirListe();

        public abstract void TriListe(string searchText);

        #endregion


        #region Variables

        /// <summary>
        /// These initial values are non-null, so bindings start with empty collections and an empty
        /// search string rather than null.
        /// </summary>
        private List<string> _pagingItems = new List<string>();

        private ObservableCollection<T> _listeTriee = new ObservableCollection<T>();

        private string _searchText = "";

        #endregion
    }
}
