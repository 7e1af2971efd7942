/*
 * Drives the summary page of one study (Item): each load reloads the current hypothesis, loads its
 * missing rubriques, rebuilds the career years and flags the best ones, then turns the first
 * result's rubrique values into display strings, one grid row per result and up to three chart
 * entries. Commands switch, edit, create or delete hypotheses, open detail pop-ups and modal
 * graphs fed with Item and SelectedHypothese, navigate to sub-pages, start external optimiser apps
 * and write HTML editions to a temp folder. RechargerHypotheseSelectionnee keeps
 * Item.HypotheseEnCours equal to SelectedHypothese and must run before RefreshDatas. Three click
 * flags, cleared on each load, decide whether a result-page event opens the notation pop-up.
 */
using TortaTix.Wpf.Helpers;
using TortaTix.Wpf.Model;
using TortaTix.Wpf.Model.DataGridSynthese;
using TortaTix.Wpf.Navigation;
using TortaTix.Wpf.Services;
using TortaTix.Wpf.Services.Implementations;
using TortaTix.Wpf.Services.Interfaces;
using TortaTix.Wpf.Views.Pages;
using TortaTix.Wpf.Views.UserControls;
using TortaTix.Wpf.Views.Windows;
using Welvovo.Controls.Base;
using Welvovo.Controls.Base.Extensions;
using Welvovo.Model.DocumentModels;
using Welvovo.Model.Entity;
using Welvovo.Shared.Utils.RIS;
using Welvovo.Windows8AppUtils;
using GalaSoft.MvvmLight.CommandWpf;
using Microsoft.ApplicationInsights.DataContracts;
using Microsoft.VisualBasic.Devices;
using MvvmDialogs;
using DialogService = TortaTix.Wpf.Services.Implementations.DialogService;
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Text;
using System.Threading.Tasks;
using System.Windows;
using System.Windows.Input;
using System.Windows.Media;

namespace TortaTix.Wpf.ViewModels
{
    /// <summary>
    /// The page's model is the study held in Item, supplied through the navigation base class. Most
    /// commands read or change Item.HypotheseEnCours, so that property and SelectedHypothese are
    /// meant to point at the same hypothesis once a load or a switch has finished. Every command
    /// times itself with a Stopwatch and sends the elapsed seconds as a telemetry event named after
    /// the command.
    /// </summary>
    public class SyntheseViewModel : NavigationFrameViewModel<Etude>
    {

        #region Variables

        /// <summary>
        /// Supplies clients, rubriques, career periods and the persistence calls used here. It also
        /// holds ListeClientsWithEtudes, the in-memory set of clients and studies that the career
        /// years are read from.
        /// </summary>
        private readonly IDataService _dataService;
        private readonly IDialogService _dialogService;
        private readonly IDocumentService _documentService;
        /// <summary>
        /// These flags record whether the user has started a new hypothesis, opened the optimisers
        /// or begun an edit since the last load. NavigateLoaded clears all three, the matching
        /// commands set one, and ResultatEtude_CommandExecuteEvent opens the notation pop-up only
        /// while all three are still false.
        /// </summary>
        private bool IsClickNewHypothese = false, IsClickOpenOptimiseur = false, IsClickModifierHyp = false;

        #endregion

        #region Properties Binding
        /// <summary>
        /// Every bindable property in this region follows one pattern: the setter returns early
        /// when the new value equals the old one, so PropertyChanged is raised only on a real
        /// change. The public constant holds the name passed to RaisePropertyChanged.
        /// SpinnerVisibility is switched on and off around the new-hypothesis work together with
        /// IsBusy.
        /// </summary>
        public const string SpinnerVisibilityPropertyName = "SpinnerVisibility";
        private bool _spinnerVisibility;
        public bool SpinnerVisibility
        {
            get
            {
                return _spinnerVisibility;
            }
            set
            {
                if (_spinnerVisibility == value)
                    return;
                _spinnerVisibility = value;
                RaisePropertyChanged(SpinnerVisibilityPropertyName);
            }
        }
        public const string IsDarkModePropertyName = "IsDarkMode";
        private bool _IsDarkMode;
        public bool IsDarkMode
        {
            get
            {
                return _IsDarkMode;
            }

            set
            {
                if (_IsDarkMode == value)
                    return;
                _IsDarkMode = value;
                RaisePropertyChanged(IsDarkModePropertyName);
            }
        }


        /// <summary>
        /// Text shown beside the spinner. Each long command sets it before IsBusy goes true, so the
        /// message matches the work in progress.
        /// </summary>
        public const string SpinnerTxtPropertyName = "SpinnerTxt";
        private string _spinnerTxt = string.Empty;
        public string SpinnerTxt
        {
            get
            {
                return _spinnerTxt;
            }
            set
            {
                if (_spinnerTxt == value)
                    return;
                _spinnerTxt = value;
                RaisePropertyChanged(SpinnerTxtPropertyName);
            }
        }

        /// <summary>
        /// Entries for the purchasing-power chart, rebuilt by
        /// GenererGraphiqueDecrochagePouvoirAchat. Because that method clears and refills this same
        /// collection, the bound chart normally sees item changes and not a new collection. The
        /// notification name passed here is the constant's value as written, not the property's own
        /// name.
        /// </summary>
        public const string DecrochagePouvoirAchatPropertyName = "DecrochagePouvoirAchatCollection";
        private ObservableCollection<DecrochagePouvoirAchatModel> decrochagePouvoirAchatCollection = new ObservableCollection<DecrochagePouvoirAchatModel>();
        public ObservableCollection<DecrochagePouvoirAchatModel> DecrochagePouvoirAchatCollection
        {
            get
            {
                return decrochagePouvoirAchatCollection;
            }
            set
            {
                if (decrochagePouvoirAchatCollection == value)
                    return;

                decrochagePouvoirAchatCollection = value;
                RaisePropertyChanged(DecrochagePouvoirAchatPropertyName);
            }
        }

        /// <summary>
        /// One row per ResultatHypothese of the selected hypothesis. The setter is private and
        /// RefreshDatas never replaces the collection: it clears it and adds rows, so the grid
        /// binding stays attached to one instance.
        /// </summary>
        public const string ListDataGridItemsPropertyName = "ListDataGridItems";
        private ObservableCollection<DataGridSyntheseModel> _ListDataGridItems = new ObservableCollection<DataGridSyntheseModel>();
        public ObservableCollection<DataGridSyntheseModel> ListDataGridItems
        {
            get { return _ListDataGridItems; }
            private set
            {
                if (_ListDataGridItems == value)
                    return;

                _ListDataGridItems = value;

                RaisePropertyChanged(ListDataGridItemsPropertyName);
            }
        }

        /// <summary>
        /// Current hypothesis chosen in the view. RechargerHypotheseSelectionnee copies it into
        /// Item.HypotheseEnCours, and the pop-up and graph commands pass it to their view models.
        /// The early return uses the == operator on Hypothese.
        /// </summary>
        public const string SelectedHypothesePropertyName = "SelectedHypothese";
        private Hypothese _selectedHypothese;
        public Hypothese SelectedHypothese
        {
            get
            {
                return _selectedHypothese;
            }
            set
            {
                if (_selectedHypothese == value)
                {
                    return;
                }
                _selectedHypothese = value;
                RaisePropertyChanged(SelectedHypothesePropertyName);
            }
        }

        /// <summary>
        /// Runs when the user picks another hypothesis. RechargerHypotheseSelectionnee sets
        /// SelectedHypothese before it can throw, so the previous selection is saved first and put
        /// back when loading or refreshing fails. That keeps the view on a hypothesis that
        /// displays.
        /// </summary>
        private RelayCommand<Hypothese> _ChangeHypotheseCommand;
        public RelayCommand<Hypothese> ChangeHypotheseCommand
        {
            get
            {
                return _ChangeHypotheseCommand
                    ?? (_ChangeHypotheseCommand = new RelayCommand<Hypothese>((selectedHypothese) =>
                    {
                        var hypotheseErreur = SelectedHypothese;
                        try
                        {
                            RechargerHypotheseSelectionnee(selectedHypothese);
                            RefreshDatas();
                        }
                        catch (Exception)
                        {
                            // Any exception from loading or refreshing lands here. The user is
                            // offered the edit flow for the faulty hypothesis: OK calls
                            // ExecuteEditHypotheseCommand, Cancel keeps the restored selection.
                            SelectedHypothese = hypotheseErreur;

                            if (_dialogService.ShowMessageBox(this, $"L'hypothèse {selectedHypothese.Nom} contient des erreurs, souhaitez-vous la modifier ?", "Erreurs detectées", MessageBoxButton.OKCancel) == MessageBoxResult.OK)
                            {
                                ExecuteEditHypotheseCommand(selectedHypothese);
                            }
                        }
                    }));
            }
        }


        /// <summary>
        /// The string properties from here down to MontantTotalNetPensionsReversion hold text
        /// already formatted by RefreshDatas, mostly currency with no decimals in the current
        /// culture. When the first result has no rubrique list they keep the text from the previous
        /// refresh, which starts as an empty string.
        /// </summary>
        public const string AgeRetraitePropertyName = "AgeRetraite";
        private string _AgeRetraite = string.Empty;
        public string AgeRetraite
        {
            get
            {
                return _AgeRetraite;
            }
            set
            {
                if (_AgeRetraite == value)
                {
                    return;
                }
                _AgeRetraite = value;
                RaisePropertyChanged(AgeRetraitePropertyName);
            }
        }

        public const string AgeMoisRetraitePropertyName = "AgeMoisRetraite";
        private string _AgeMoisRetraite = string.Empty;
        public string AgeMoisRetraite
        {
            get
            {
                return _AgeMoisRetraite;
            }
            set
            {
                if (_AgeMoisRetraite == value)
                {
                    return;
                }
                _AgeMoisRetraite = value;
                RaisePropertyChanged(AgeMoisRetraitePropertyName);
            }
        }


        public const string MontantMensuelNetPensionPropertyName = "MontantMensuelNetPension";
        private string _MontantMensuelNetPension = string.Empty;
        public string MontantMensuelNetPension
        {
            get
            {
                return _MontantMensuelNetPension;
            }
            set
            {
                if (_MontantMensuelNetPension == value)
                {
                    return;
                }
                _MontantMensuelNetPension = value;
                RaisePropertyChanged(MontantMensuelNetPensionPropertyName);
            }
        }

        public const string MontantTotalNetDroitsRetraitePropertyName = "MontantTotalNetDroitsRetraite";
        private string _MontantTotalNetDroitsRetraite = string.Empty;
        public string MontantTotalNetDroitsRetraite
        {
            get
            {
                return _MontantTotalNetDroitsRetraite;
            }
            set
            {
                if (_MontantTotalNetDroitsRetraite == value)
                {
                    return;
                }
                _MontantTotalNetDroitsRetraite = value;
                RaisePropertyChanged(MontantTotalNetDroitsRetraitePropertyName);
            }
        }

        public const string TauxDeLiquidationPropertyName = "TauxDeLiquidation";
        private string _tauxDeLiquidation = string.Empty;
        public string TauxDeLiquidation
        {
            get
            {
                return _tauxDeLiquidation;
            }
            set
            {
                if (_tauxDeLiquidation == value)
                {
                    return;
                }
                _tauxDeLiquidation = value;
                RaisePropertyChanged(TauxDeLiquidationPropertyName);
            }
        }

        public const string TotalTrimestresRetenusPropertyName = "TotalTrimestresRetenus";
        private string _TotalTrimestresRetenus = string.Empty;
        public string TotalTrimestresRetenus
        {
            get
            {
                return _TotalTrimestresRetenus;
            }
            set
            {
                if (_TotalTrimestresRetenus == value)
                {
                    return;
                }
                _TotalTrimestresRetenus = value;
                RaisePropertyChanged(TotalTrimestresRetenusPropertyName);
            }
        }

        public const string MontantsRetraiteBasePropertyName = "MontantsRetraiteBase";
        private string _MontantsRetraiteBase = string.Empty;
        public string MontantsRetraiteBase
        {
            get
            {
                return _MontantsRetraiteBase;
            }
            set
            {
                if (_MontantsRetraiteBase == value)
                {
                    return;
                }
                _MontantsRetraiteBase = value;
                RaisePropertyChanged(MontantsRetraiteBasePropertyName);
            }
        }

        public const string MontantsRetraiteComplementairePropertyName = "MontantsRetraiteComplementaire";
        private string _MontantsRetraiteComplementaire = string.Empty;
        public string MontantsRetraiteComplementaire
        {
            get
            {
                return _MontantsRetraiteComplementaire;
            }
            set
            {
                if (_MontantsRetraiteComplementaire == value)
                {
                    return;
                }
                _MontantsRetraiteComplementaire = value;
                RaisePropertyChanged(MontantsRetraiteComplementairePropertyName);
            }
        }

        public const string MontantRetraitesSupplementairesPropertyName = "MontantRetraitesSupplementaires";
        private string _MontantRetraitesSupplementaires = string.Empty;
        public string MontantRetraitesSupplementaires
        {
            get
            {
                return _MontantRetraitesSupplementaires;
            }
            set
            {
                if (_MontantRetraitesSupplementaires == value)
                {
                    return;
                }
                _MontantRetraitesSupplementaires = value;
                RaisePropertyChanged(MontantRetraitesSupplementairesPropertyName);
            }
        }

        public const string MontantCotisationsFuturesPropertyName = "MontantCotisationsFutures";
        private string _MontantCotisationsFutures = string.Empty;
        public string MontantCotisationsFutures
        {
            get
            {
                return _MontantCotisationsFutures;
            }
            set
            {
                if (_MontantCotisationsFutures == value)
                {
                    return;
                }
                _MontantCotisationsFutures = value;
                RaisePropertyChanged(MontantCotisationsFuturesPropertyName);
            }
        }

        public const string RevenusDeclaresPropertyName = "RevenusDeclares";
        private string _RevenusDeclares = string.Empty;
        public string RevenusDeclares
        {
            get
            {
                return _RevenusDeclares;
            }
            set
            {
                if (_RevenusDeclares == value)
                {
                    return;
                }
                _RevenusDeclares = value;
                RaisePropertyChanged(RevenusDeclaresPropertyName);
            }
        }

        public const string MontantRegimesObligatoiresPropertyName = "MontantRegimesObligatoires";
        private string _MontantRegimesObligatoires = string.Empty;
        public string MontantRegimesObligatoires
        {
            get
            {
                return _MontantRegimesObligatoires;
            }
            set
            {
                if (_MontantRegimesObligatoires == value)
                {
                    return;
                }
                _MontantRegimesObligatoires = value;
                RaisePropertyChanged(MontantRegimesObligatoiresPropertyName);
            }
        }

        public const string ManqueAGagnerPropertyName = "ManqueAGagner";
        private string _ManqueAGagner = string.Empty;
        public string ManqueAGagner
        {
            get
            {
                return _ManqueAGagner;
            }
            set
            {
                if (_ManqueAGagner == value)
                {
                    return;
                }
                _ManqueAGagner = value;
                RaisePropertyChanged(ManqueAGagnerPropertyName);
            }
        }

        public const string MontantTotalNetPensionsReversionPropertyName = "MontantTotalNetPensionsReversion";
        private string _montantTotalNetPensionsReversion = string.Empty;
        public string MontantTotalNetPensionsReversion
        {
            get
            {
                return _montantTotalNetPensionsReversion;
            }
            set
            {
                if (_montantTotalNetPensionsReversion == value)
                {
                    return;
                }
                _montantTotalNetPensionsReversion = value;
                RaisePropertyChanged(MontantTotalNetPensionsReversionPropertyName);
            }
        }

        /// <summary>
        /// VisibilityPensionAnnuelle and VisibilityReversion are always set as a pair by
        /// TraiterAffichagePensionReversion: one is Visible and the other Collapsed. Both start
        /// Collapsed until the first refresh.
        /// </summary>
        public const string VisibilityPensionAnnuellePropertyName = "VisibilityPensionAnnuelle";
        private Visibility _visibilityPensionAnnuelle = Visibility.Collapsed;
        public Visibility VisibilityPensionAnnuelle
        {
            get
            {
                return _visibilityPensionAnnuelle;
            }
            set
            {
                if (_visibilityPensionAnnuelle == value)
                    return;
                _visibilityPensionAnnuelle = value;
                RaisePropertyChanged(VisibilityPensionAnnuellePropertyName);
            }
        }

        public const string VisibilityReversionPropertyName = "VisibilityReversion";
        private Visibility _visibilityReversion = Visibility.Collapsed;
        public Visibility VisibilityReversion
        {
            get
            {
                return _visibilityReversion;
            }
            set
            {
                if (_visibilityReversion == value)
                    return;
                _visibilityReversion = value;
                RaisePropertyChanged(VisibilityReversionPropertyName);
            }
        }

        /// <summary>
        /// Visibility of the button bound to DeleguerLiquidationCommand. NavigateLoaded takes it
        /// from the data service on every load.
        /// </summary>
        public const string VisibilityBoutonDelegationPropertyName = "VisibilityBoutonDelegation";
        private Visibility _visibilityBoutonDelegation = Visibility.Collapsed;
        public Visibility VisibilityBoutonDelegation
        {
            get
            {
                return _visibilityBoutonDelegation;
            }
            set
            {
                if (_visibilityBoutonDelegation == value)
                    return;
                _visibilityBoutonDelegation = value;
                RaisePropertyChanged(VisibilityBoutonDelegationPropertyName);
            }
        }

        #endregion

        #region Public Constructor
        /// <summary>
        /// Only the dialog, data and document services are kept. The subscription to
        /// ResultatEtude.CommandExecuteEvent is made once per instance and never removed in this
        /// class, so the handler runs for every event raised after construction.
        /// </summary>
        public SyntheseViewModel(IDataService dataService, IDialogService dialogService, IWebDataService webDataService, IDocumentService documentService, IDataWebApiService dataWebApiService, IMoteurHtmlService moteurHtmlService)
        {
            _dialogService = dialogService;
            _dataService = dataService;
            _documentService = documentService;
            ResultatEtude.CommandExecuteEvent += ResultatEtude_CommandExecuteEvent;
        }

        #endregion        

        #region Commands
        #region OpenOptimiseursCommand
        private RelayCommand _openOptimiseursCommand;
        public RelayCommand OpenOptimiseursCommand
        {
            get
            {
                return _openOptimiseursCommand ?? (_openOptimiseursCommand = new RelayCommand(ExecuteOpenOptimiseurs));
            }
        }

        /// <summary>
        /// Sets the optimiser flag so the notation pop-up is not triggered, then dims the main
        /// window while the modal optimiser window is open. ShowDialog blocks until that window
        /// closes, so the opacity reset always follows it.
        /// </summary>
        private void ExecuteOpenOptimiseurs()
        {
            IsClickOpenOptimiseur = true;
            ViewModelLocator.MainWindowVM.ChangeWindowOpacity();
            var optimiseurs = new Optimiseurs();
            // Reads the rubrique with Id 482971 from the first result of the current hypothesis.
            // The value "0" means eligible. Any other value, or a missing rubrique (null), means
            // not eligible. Both the label and the boolean come from this single test.
            string ageMois = Item.HypotheseEnCours.ResultatHypothese.FirstOrDefault().Rubrique.FirstOrDefault(r => r.Id == 482971)?.Valeur;
            string eligibilite = ageMois == "0" ? "(éligible)" : "(non éligible)";
            string coloredLabel = $"Retraite\nProgressive\n{eligibilite}";
            bool isEligible = ageMois == "0" ? true : false;
            // The optimiser window's view model receives four of this class's navigation commands,
            // so a choice made in the optimiser window runs the same code as the buttons on this
            // page.
            ViewModelLocator.OptimiseursVM.Init(optimiseurs, OpenSaisieRenteViagere, OpenRachat, OpenCumulEmploiRetraite, OpenRetraiteProgressiveCommand, coloredLabel, isEligible);
            optimiseurs.ShowDialog();
            ViewModelLocator.MainWindowVM.ResetWindowOpacity();
        }

        #endregion

        #region SupprimerHypotheseCommand
        private RelayCommand<Hypothese> _supprimerHypotheseCommand;
        public RelayCommand<Hypothese> SupprimerHypotheseCommand
        {
            get
            {
                return _supprimerHypotheseCommand ?? (_supprimerHypotheseCommand = new RelayCommand<Hypothese>(ExecuteSupprimerHypothese));
            }
        }
        #endregion

        #region Lien vers l'application d'estimation de la procuration en ligne
        private RelayCommand _deleguerLiquidationCommand;
        /// <summary>
        /// Opens a fixed web form outside the application. UseShellExecute = true makes Windows
        /// hand the address to the default browser instead of trying to run it as an executable.
        /// The telemetry time covers only the process start.
        /// </summary>
        public RelayCommand DeleguerLiquidationCommand
        {
            get
            {
                return _deleguerLiquidationCommand ?? (_deleguerLiquidationCommand = new RelayCommand(() =>
                {
                    Stopwatch sw = Stopwatch.StartNew();

                    /*Lien vers le formulaire*/
                    string url = "https://form.example/externaliser-missions-retraite";
                    ProcessStartInfo sInfo = new ProcessStartInfo(url)
                    {
                        UseShellExecute = true
                    };

                    Process.Start(sInfo);
                    sw.Stop();
                    App.InsightHelper.TrackEvent(new EventTelemetry("SyntheseViewModel/DeleguerLiquidationCommand"), sw.Elapsed.TotalSeconds);
                }));
            }
        }
        #endregion
        /// <summary>
        /// async void because it serves as a command handler, so exceptions never reach the caller:
        /// they are logged and tracked in the catch. The deletion runs only after a Yes. The code
        /// after the if runs for both answers and reselects the first remaining hypothesis.
        /// </summary>
        private async void ExecuteSupprimerHypothese(Hypothese hypotheseASupprimer)
        {
            Stopwatch sw = Stopwatch.StartNew();
            try
            {
                var showMessageBox = _dialogService.ShowMessageBox(this, "Êtes-vous sûr de vouloir supprimer cette hypothese ?", "Espace Welvovo", MessageBoxButton.YesNo, MessageBoxImage.Question);
                if (showMessageBox == MessageBoxResult.Yes)
                {
                    /*Cursor d'attente*/
                    System.Windows.Input.Mouse.OverrideCursor = Cursors.Wait;
                    ViewModelLocator.MainWindowVM.ChangeWindowOpacity();

                    SpinnerTxt = "Suppression de l'hypothèse en cours...";
                    IsBusy = true;
                    // The screenshot removal and the transactional delete run on the thread pool
                    // so the UI stays responsive behind the spinner. After the await, execution
                    // resumes on the UI context, where the in-memory collection can be changed.
                    await Task.Run(() =>
                    {
                        // suppression du screen shot correspondant à l'hypothese
                        ViewModelLocator.CumulEmploiRetraiteVM.SupprimerScreenShotCER(hypotheseASupprimer);
                        //supprimer l'hypothese
                        _dataService.SupprimerHypotheseInTransaction(hypotheseASupprimer);
                    });
                    // The hypothesis leaves Item.Hypothese only after the stored deletion has
                    // finished without an exception. The view and the stored data therefore
                    // disagree only when the delete itself fails.
                    Item?.Hypothese.Remove(hypotheseASupprimer);
                }

                // Selects the first hypothesis left in the study. With none left,
                // SelectedHypothese becomes null and the reload and refresh are skipped, because
                // both read SelectedHypothese.ResultatHypothese.
                SelectedHypothese = Item?.Hypothese?.FirstOrDefault();
                if(SelectedHypothese != null)
                {
                    /*On recharge l'hypothese courrante*/
                    RechargerHypotheseSelectionnee(SelectedHypothese);

                    /*On refresh la vue avec les nouvelles données*/
                    RefreshDatas();
                }

                IsBusy = false;
                ViewModelLocator.MainWindowVM.ResetWindowOpacity();
            }
            catch (Exception e)
            {
                IsBusy = false;
                ViewModelLocator.MainWindowVM.ResetWindowOpacity();
                LogHelper.MessageError(e);
                App.InsightHelper.TrackNonFatalExceptions(e);
            }
            finally
            {
                // The finally block always stops the timer, restores the arrow cursor and sends
                // telemetry, including after a cancelled confirmation or a caught exception.
                sw.Stop();
                /*Remise du curseur par défaut*/
                System.Windows.Input.Mouse.OverrideCursor = Cursors.Arrow;
                App.InsightHelper.TrackEvent(new EventTelemetry("ClientsViewModel/ExecuteSupprHypotheseCommand"), sw.Elapsed.TotalSeconds);
            }
        }
        #region EditHypotheseCommand
        private RelayCommand<Hypothese> _editHypotheseCommand;
        public RelayCommand<Hypothese> EditHypotheseCommand
        {
            get
            {
                return _editHypotheseCommand ?? (_editHypotheseCommand = new RelayCommand<Hypothese>(ExecuteEditHypotheseCommand, CanEditHypothese));
            }
        }

        /// <summary>
        /// Editing uses the same gate as creating a hypothesis, so one flag enables or disables
        /// both commands. MVVM Light's WPF RelayCommand asks this again on the next command
        /// requery.
        /// </summary>
        private bool CanEditHypothese(Hypothese arg)
        {
            return CanExecuteNouvelleHypotheseCommand;
        }

        /// <summary>
        /// Prepares the hypothesis for recalculation. It becomes current, career years are limited
        /// to those before the current calendar year, and navigation goes to the assessment page.
        /// Its stored purchase answers, results with rubriques and CER screenshot are then deleted.
        /// A null argument does nothing but flip the cursor. Errors are logged and tracked, and the
        /// cursor is restored in every case.
        /// </summary>
        private void ExecuteEditHypotheseCommand(Hypothese obj)
        {
            IsClickModifierHyp = true;
            try
            {
                Stopwatch sw = Stopwatch.StartNew();
                /*Cursor d'attente*/
                System.Windows.Input.Mouse.OverrideCursor = Cursors.Wait;

                if (obj != null)
                {
                    var hypothese = obj;

                    /*Hypothese en cours*/
                    Item.HypotheseEnCours = hypothese;

                    /*Liste des périodes de l'état civil*/
                    Item.AnneeCarrieres = new ObservableCollection<AnneeCarriere>(Item.AnneeCarrieres.Where(ac => ac.Annee < DateTime.Now.Year));

                    /*On déclenche les recalculs*/
                    NavigationService.Instance.Navigate(typeof(BilanRetraite), Item);

                    // Once the stored rachat answers and results are deleted, the results
                    // collection is replaced by an empty set, so nothing in memory still points at
                    // the deleted rows.
                    _dataService.SupprimerReponsesRachat(Item.HypotheseEnCours.Reponses);

                    /*Suppresion résultatHypothese*/
                    _dataService.SupprimerResultatHypotheseAvecRubriques(Item.HypotheseEnCours.ResultatHypothese);
                    Item.HypotheseEnCours.ResultatHypothese = new HashSet<ResultatHypothese>();

                    /*Suppression du screen shot correspondant à l'hypothese*/
                    ViewModelLocator.CumulEmploiRetraiteVM.SupprimerScreenShotCER(hypothese);

                    sw.Stop();
                    App.InsightHelper.TrackEvent(new EventTelemetry("SyntheseViewModel/EditHypotheseCommand"), sw.Elapsed.TotalSeconds);
                }
            }
            catch (Exception e)
            {
                LogHelper.MessageError(e);
                App.InsightHelper.TrackNonFatalExceptions(e);
            }
            finally
            {
                /*Remise du curseur par défaut*/
                System.Windows.Input.Mouse.OverrideCursor = Cursors.Arrow;
            }
        }
        #endregion

        #region NouvelleHypotheseCommand
        private RelayCommand _nouvelleHypotheseCommand;
        public RelayCommand NouvelleHypotheseCommand
        {
            get
            {
                // The handler dims the window and shows the spinner on the UI thread before
                // handing the work to the thread pool. Task.Run with an async lambda returns a
                // task that finishes when ExecuteNouvelleHypotheseCommand finishes, including any
                // dialog, and StopBusy then clears IsBusy and restores opacity.
                return _nouvelleHypotheseCommand ?? (_nouvelleHypotheseCommand = new RelayCommand(async () =>
                {
                    IsClickNewHypothese = true;
                    ViewModelLocator.MainWindowVM.ChangeWindowOpacity();

                    SpinnerVisibility = true;
                    IsBusy = true;
                    SpinnerTxt = "Chargement des données, création nouvelle hypothèse";
                    await Task.Run(() => ExecuteNouvelleHypotheseCommand())
                    .ContinueWith(StopBusy);

                }));
            }
        }

        /// <summary>
        /// Runs on a thread-pool thread. It clears the current hypothesis and loads the
        /// civil-status career periods off the UI thread. Anything that touches the UI (message
        /// box, navigation, busy flags) is marshalled to the dispatcher, and the
        /// DispatcherOperation is awaited so the method does not end before that work has run.
        /// </summary>
        private async Task ExecuteNouvelleHypotheseCommand()
        {
            Stopwatch sw = Stopwatch.StartNew();

            // Clearing HypotheseEnCours before navigating lets the assessment page start from no
            // hypothesis rather than the one shown here.
            var hypotheseEnCoursPrecedente = Item.HypotheseEnCours;
            var anneeCarrieresPrecedentes = Item.AnneeCarrieres;
            Item.HypotheseEnCours = null;

            Item.AnneeCarrieres = _dataService.GetCarriere(Item, ETypeCarriere.PeriodeEtatCivil);
            //On vérifie si l'étude contient déjà une hypothèse
            if (Item.Hypothese.Count == 1)
            {
                // The warning appears only when the study has exactly one hypothesis. With none,
                // or with two or more, the else branch navigates without asking. On No, the return
                // leaves only the delegate and StopBusy still runs after it.
                await Application.Current.Dispatcher.BeginInvoke(System.Windows.Threading.DispatcherPriority.Normal, new System.Threading.SendOrPostCallback(delegate
                {
                    if (_dialogService.ShowMessageBox(this, "Attention, à compter de la seconde hypothèse nous figeons le passé. Si vous souhaitez modifier le passé, vous devez réaliser une nouvelle étude. Souhaitez-vous poursuivre ? ", "Nouvelle hypothèse", MessageBoxButton.YesNo) == MessageBoxResult.Yes)
                    {
                        NavigationService.Instance.Navigate(typeof(BilanRetraite), Item, false, true);

                        IsBusy = false;
                        SpinnerVisibility = false;
                        sw.Stop();
                        App.InsightHelper.TrackEvent(new EventTelemetry("SyntheseViewModel/NouvelleHypotheseCommand"), sw.Elapsed.TotalSeconds);
                    }
                    else
                    {
                        Item.HypotheseEnCours = hypotheseEnCoursPrecedente;
                        Item.AnneeCarrieres = anneeCarrieresPrecedentes;
                        IsBusy = false;
                        SpinnerVisibility = false;
                        sw.Stop();
                        return;
                    }
                }), null);
            }
            else
            {
                await Application.Current.Dispatcher.BeginInvoke(System.Windows.Threading.DispatcherPriority.Normal, new System.Threading.SendOrPostCallback(delegate
                {
                    NavigationService.Instance.Navigate(typeof(BilanRetraite), Item, false, true);

                    IsBusy = false;
                    SpinnerVisibility = false;
                    sw.Stop();
                    App.InsightHelper.TrackEvent(new EventTelemetry("SyntheseViewModel/NouvelleHypotheseCommand"), sw.Elapsed.TotalSeconds);
                }), null);
            }
        }

        /// <summary>
        /// Starts true and gates both NouvelleHypotheseCommand bindings and EditHypotheseCommand
        /// through CanEditHypothese. NouvelleHypotheseCommand is built without a can-execute
        /// predicate, so a view must bind this property to disable that button.
        /// </summary>
        public const string CanExecuteNouvelleHypotheseCommandPropertyName = "CanExecuteNouvelleHypotheseCommand";
        private bool _canExecuteNouvelleHypotheseCommand = true;
        public bool CanExecuteNouvelleHypotheseCommand
        {
            get
            {
                return _canExecuteNouvelleHypotheseCommand;
            }
            set
            {
                if (_canExecuteNouvelleHypotheseCommand == value)
                    return;
                _canExecuteNouvelleHypotheseCommand = value;
                RaisePropertyChanged(CanExecuteNouvelleHypotheseCommandPropertyName);
            }
        }
        #endregion

        #region ComparaisonHypothesesCommand
        private RelayCommand _comparaisonHypothesesCommand;
        public RelayCommand ComparaisonHypothesesCommand
        {
            get
            {
                return _comparaisonHypothesesCommand ?? (_comparaisonHypothesesCommand = new RelayCommand(ExecuteComparaisonHypothesesCommand));
            }
        }

        /// <summary>
        /// Dims the main window and restores it straight away; only the telemetry event remains
        /// from this command.
        /// </summary>
        private void ExecuteComparaisonHypothesesCommand()
        {
            Stopwatch sw = Stopwatch.StartNew();
            ViewModelLocator.MainWindowVM.ChangeWindowOpacity();
            ViewModelLocator.MainWindowVM.ResetWindowOpacity();
            sw.Stop();
            App.InsightHelper.TrackEvent(new EventTelemetry("SyntheseViewModel/ComparaisonHypothesesCommand"), sw.Elapsed.TotalSeconds);
        }
        #endregion

        #region CalculCommand
        private RelayCommand<ResultatHypothese> _calculCommand;
        public RelayCommand<ResultatHypothese> CalculCommand
        {
            get
            {
                return _calculCommand ?? (_calculCommand = new RelayCommand<ResultatHypothese>(ExecuteCalculCommand));
            }
        }

        /// <summary>
        /// Shows a plain message box with the result's age and records the time spent, including
        /// the time the box stays open.
        /// </summary>
        private void ExecuteCalculCommand(ResultatHypothese resultatHypothese)
        {
            Stopwatch sw = Stopwatch.StartNew();
            _dialogService.ShowMessageBox(this, $"CalculCommand {resultatHypothese.Age}", "Calcul");
            sw.Stop();
            App.InsightHelper.TrackEvent(new EventTelemetry("SyntheseViewModel/CalculCommand"), sw.Elapsed.TotalSeconds);
        }
        #endregion

        #region OpenMadelinCommand
        private RelayCommand _openMadelinCommand;
        public RelayCommand OpenMadelinCommand
        {
            get
            {
                return _openMadelinCommand ?? (_openMadelinCommand = new RelayCommand(ExecuteOpenMadelinCommand));
            }
        }

        /// <summary>
        /// Starts the Madelin optimiser. ComputerInfo.OSFullName is searched for "10" and then "8".
        /// When a matching OS has the installed app, that app is launched and the method returns.
        /// Otherwise a target is read from the application settings for that OS, or for the
        /// unknown-OS case after a warning, and passed to Process.Start. Errors are logged and
        /// tracked, never thrown.
        /// </summary>
        private void ExecuteOpenMadelinCommand()
        {
            try
            {
                ComputerInfo ci = new ComputerInfo();
                string replacedMyString;

                // && binds tighter than ||, so this reads as (OS has "10" and the app launched) or
                // (OS has "8" and the app launched). For a name such as "Microsoft Windows 10
                // Pro", the install check runs first, and only when it fails does the code go on
                // to the settings target for "10".
                if (ci.OSFullName.Contains("10") && TestAndLaunchAppOptimiseur("madelin") || ci.OSFullName.Contains("11") && TestAndLaunchAppOptimiseur("madelin") || ci.OSFullName.Contains("8") && TestAndLaunchAppOptimiseur("madelin"))
                {
                    return;
                }
                else if (ci.OSFullName.Contains("10") || ci.OSFullName.Contains("11"))
                {
                    replacedMyString = Properties.Settings.Default.MadelinW10;
                }
                else if (ci.OSFullName.Contains("8"))
                {
                    replacedMyString = Properties.Settings.Default.MadelinW8;
                }
                else
                {
                    System.Windows.Forms.MessageBox.Show($"Nous ne détectons pas correctement la version de votre système d'exploitation.{ Environment.NewLine }Il se peut qu'il soit incompatible avec les optimiseurs.{ Environment.NewLine }Nous vous rappelons que les optimiseurs nécessitent Windows 8.1 au minimum.", "OS incompatible ?", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Asterisk);
                    replacedMyString = Properties.Settings.Default.MadelinW0;
                }

                // Process.Start with a single string uses the shell on .NET Framework, so the
                // setting may be a document, an address or a program path. An empty or invalid
                // setting throws and ends up in the catch.
                Process.Start(replacedMyString);
            }
            catch (Exception e)
            {
                LogHelper.MessageError(e);
                App.InsightHelper.TrackNonFatalExceptions(e);
            }
        }
        #endregion

        #region OpenPerpCommand
        private RelayCommand _openPerpCommand;
        public RelayCommand OpenPerpCommand
        {
            get
            {
                return _openPerpCommand ?? (_openPerpCommand = new RelayCommand(ExecuteOpenPerpCommand));
            }
        }

        /// <summary>
        /// Same detection order as ExecuteOpenMadelinCommand. Windows 8 and 10 share one settings
        /// target here. Any other OS gets the warning and then the fallback target.
        /// </summary>
        private void ExecuteOpenPerpCommand()
        {
            try
            {
                ComputerInfo ci = new ComputerInfo();

                if (ci.OSFullName.Contains("10") && TestAndLaunchAppOptimiseur("perp") || ci.OSFullName.Contains("11") && TestAndLaunchAppOptimiseur("perp") || ci.OSFullName.Contains("8") && TestAndLaunchAppOptimiseur("perp"))
                {
                    return;
                }
                else if (ci.OSFullName.Contains("10") || ci.OSFullName.Contains("11") || ci.OSFullName.Contains("8"))
                {
                    Process.Start(Properties.Settings.Default.PerpW8or10);
                }
                else
                {
                    System.Windows.Forms.MessageBox.Show($"Nous ne détectons pas correctement la version de votre système d'exploitation.{ Environment.NewLine }Il se peut qu'il soit incompatible avec les optimiseurs.{ Environment.NewLine }Nous vous rappelons que les optimiseurs nécessitent Windows 8.1 au minimum.", "OS incompatible ?", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Asterisk);
                    Process.Start(Properties.Settings.Default.PerpW0);
                }
            }
            catch (Exception e)
            {
                LogHelper.MessageError(e);
                App.InsightHelper.TrackNonFatalExceptions(e);
            }
        }
        #endregion

        #region ShowRevenusCommand

        private RelayCommand<ResultatHypothese> _showRevenusCommand;
        public RelayCommand<ResultatHypothese> ShowRevenusCommand
        {
            get
            {
                return _showRevenusCommand ?? (_showRevenusCommand = new RelayCommand<ResultatHypothese>(ExecuteShowRevenusCommand));
            }
        }

        /// <summary>
        /// Shows a message box with the result's pension formatted as whole-unit currency. The
        /// telemetry time includes how long the box stays open.
        /// </summary>
        private void ExecuteShowRevenusCommand(ResultatHypothese resultatHypothese)
        {
            Stopwatch sw = Stopwatch.StartNew();
            _dialogService.ShowMessageBox(this, $"ShowRevenusCommand {resultatHypothese.MontantPension:C0}", "Revenus");
            sw.Stop();
            App.InsightHelper.TrackEvent(new EventTelemetry("SyntheseViewModel/ShowRevenusCommand"), sw.Elapsed.TotalSeconds);
        }

        #endregion

        #region OpenPopUpDetailCalculTauxDeLiquidationCommand
        private RelayCommand<ResultatHypothese> _OpenPopUpDetailCalculTauxLiquidation;
        public RelayCommand<ResultatHypothese> OpenPopUpDetailCalculTauxLiquidation
        {
            get
            {
                // Detail of the liquidation rate for one result row. The grid wires this command
                // and its row into each TauxLiquidation cell, so rh is always the row's own
                // ResultatHypothese.
                return _OpenPopUpDetailCalculTauxLiquidation ?? (_OpenPopUpDetailCalculTauxLiquidation = new RelayCommand<ResultatHypothese>((ResultatHypothese rh) =>
                {
                    Stopwatch sw = Stopwatch.StartNew();

                    ViewModelLocator.MainWindowVM.ChangeWindowOpacity();

                    // The window is created here and handed to the pop-up view model before
                    // ShowDialog, so the view model can reach it. The stopwatch stops after
                    // ShowDialog returns, so this event measures how long the pop-up stayed open.
                    var tauxLiquidation = new TauxLiquidationDetails();

                    ViewModelLocator.PopUpDetailCalculTauxLiquidationVM.Init(Item, rh, tauxLiquidation);
                    tauxLiquidation.ShowDialog();
                    sw.Stop();
                    App.InsightHelper.TrackEvent(new EventTelemetry("SyntheseViewModel/OpenPopUpDetailCalculTauxLiquidation"), sw.Elapsed.TotalSeconds);

                    ViewModelLocator.MainWindowVM.ResetWindowOpacity();
                }));
            }
        }
        #endregion

        #region OpenPopUpTableauRegimesSupplementaires

        private RelayCommand _openPopUpTableauRegimesSupplementaires;
        public RelayCommand OpenPopUpTableauRegimesSupplementaires
        {
            get
            {
                // Opens the supplementary-schemes table inside the generic modal window. Init runs
                // before the modal is shown so the table is filled on display. Telemetry is sent
                // before the dialog, so its time excludes the time the user spends in it.
                return _openPopUpTableauRegimesSupplementaires ?? (_openPopUpTableauRegimesSupplementaires = new RelayCommand(() =>
                {
                    Stopwatch sw = Stopwatch.StartNew();

                    ViewModelLocator.MainWindowVM.ChangeWindowOpacity();

                    PopUpDetailRegimesSupplementairesViewModel popUpTableauRegimesSupplementairesVM = ViewModelLocator.PopUpDetailRegimesSupplementairesVM;
                    popUpTableauRegimesSupplementairesVM.Init(SelectedHypothese, Item);

                    ModalViewModel modal = ViewModelLocator.ModalVM;
                    modal.Title = "Détail des régimes supplémentaires";
                    modal.ViewModelControl = popUpTableauRegimesSupplementairesVM;
                    sw.Stop();
                    App.InsightHelper.TrackEvent(new EventTelemetry("SyntheseViewModel/OpenPopUpTableauRegimesSupplementaires"), sw.Elapsed.TotalSeconds);

                    _dialogService.ShowDialog<ModalWindow>(this, modal);

                    ViewModelLocator.MainWindowVM.ResetWindowOpacity();
                }));
            }
        }
        #endregion

        #region OpenGraphiqueEvolutionPensionRetraite

        private RelayCommand _openGraphiqueEvolutionPensionRetraite;

        public RelayCommand OpenGraphiqueEvolutionPensionRetraite
        {
            get
            {
                return _openGraphiqueEvolutionPensionRetraite ?? (_openGraphiqueEvolutionPensionRetraite = new RelayCommand(ExecuteOpenGraphiqueEvolutionPensionRetraite));
            }
        }

        /// <summary>
        /// Shows the pension-evolution graph in the generic modal for the selected hypothesis.
        /// After the modal closes, the pop-up's ExecuteSaveCommand runs, so the graph is saved on
        /// every close whatever the user did. The window's opacity is restored last.
        /// </summary>
        public void ExecuteOpenGraphiqueEvolutionPensionRetraite()
        {
            Stopwatch sw = Stopwatch.StartNew();

            ViewModelLocator.MainWindowVM.ChangeWindowOpacity();

            PopUpGraphiqueEvolutionPensionRetraiteViewModel popUpGraphiqueEvolutionRetraiteVM = ViewModelLocator.PopUpGraphiqueEvolutionPensionRetraiteVM;
            popUpGraphiqueEvolutionRetraiteVM.Init(SelectedHypothese, Item);

            ModalViewModel modal = ViewModelLocator.ModalVM;
            modal.Title = "Graphique";
            modal.ViewModelControl = popUpGraphiqueEvolutionRetraiteVM;

            sw.Stop();
            App.InsightHelper.TrackEvent(new EventTelemetry("SyntheseViewModel/OpenGraphiqueEvolutionPensionRetraite"), sw.Elapsed.TotalSeconds);

            _dialogService.ShowDialog<ModalWindow>(this, modal);
            popUpGraphiqueEvolutionRetraiteVM.ExecuteSaveCommand();
            ViewModelLocator.MainWindowVM.ResetWindowOpacity();
        }

        /// <summary>
        /// Builds any study page view model into the modal and shows it without blocking. It saves
        /// straight away and closes the modal, so a graph can be rendered and saved without the
        /// user's input. When _dialogService is not the concrete DialogService, the as cast gives
        /// null and nothing happens, not even the save.
        /// </summary>
        public void ExecuteSaveGraphique(NavigationFrameViewModel<Etude> navigationFrameViewModel)
        {
            navigationFrameViewModel.Init(SelectedHypothese, Item);
            ModalViewModel modal = ViewModelLocator.ModalVM;
            modal.ViewModelControl = navigationFrameViewModel;

            DialogService dialogBox = _dialogService as DialogService;

            if (dialogBox != null)
            {
                dialogBox.Show<ModalWindow>(this, modal);
                navigationFrameViewModel.ExecuteSaveCommand();
                modal.CloseModal();
            }
        }
        #endregion

        #region OpenGraphiqueDecrochagePouvoirAchat

        private RelayCommand _OpenGraphiqueDecrochagePouvoirAchat;
        public RelayCommand OpenGraphiqueDecrochagePouvoirAchat
        {
            get
            {
                return _OpenGraphiqueDecrochagePouvoirAchat ?? (_OpenGraphiqueDecrochagePouvoirAchat = new RelayCommand(ExecuteOpenGraphiqueDecrochagePouvoirAchat));
            }
        }

        /// <summary>
        /// Same sequence as the pension-evolution graph: Init with the selected hypothesis and the
        /// study, a blocking modal, then ExecuteSaveCommand once it closes.
        /// </summary>
        public void ExecuteOpenGraphiqueDecrochagePouvoirAchat()
        {
            Stopwatch sw = Stopwatch.StartNew();
            ViewModelLocator.MainWindowVM.ChangeWindowOpacity();

            PopUpGraphiqueDecrochagePouvoirDAchatViewModel popUpGraphiqueDecrochagePouvoirDAchatVM = ViewModelLocator.PopUpGraphiqueDecrochagePouvoirDAchatVM;
            popUpGraphiqueDecrochagePouvoirDAchatVM.Init(SelectedHypothese, Item);

            ModalViewModel modal = ViewModelLocator.ModalVM;
            modal.Title = "Décrochage du pouvoir d'achat";
            modal.ViewModelControl = popUpGraphiqueDecrochagePouvoirDAchatVM;

            sw.Stop();
            App.InsightHelper.TrackEvent(new EventTelemetry("SyntheseViewModel/OpenGraphiqueDecrochagePouvoirAchat"), sw.Elapsed.TotalSeconds);

            _dialogService.ShowDialog<ModalWindow>(this, modal);
            popUpGraphiqueDecrochagePouvoirDAchatVM.ExecuteSaveCommand();
            ViewModelLocator.MainWindowVM.ResetWindowOpacity();
        }

        #endregion OpenGraphiqueDecrochagePouvoirAchat

        #region OpenGraphiqueFriseDeVie

        private RelayCommand _OpenGraphiqueFriseDeVie;

        public RelayCommand OpenGraphiqueFriseDeVie
        {
            get
            {
                return _OpenGraphiqueFriseDeVie ?? (_OpenGraphiqueFriseDeVie = new RelayCommand(ExecuteOpenGraphiqueFriseDeVie));
            }
        }

        /// <summary>
        /// Same modal-then-save sequence, applied to the life-timeline pop-up.
        /// </summary>
        public void ExecuteOpenGraphiqueFriseDeVie()
        {
            Stopwatch sw = Stopwatch.StartNew();

            ViewModelLocator.MainWindowVM.ChangeWindowOpacity();

            PopUpFriseDeVieViewModel popUpFriseDeVieVM = ViewModelLocator.PopUpFriseDeVieVM;
            popUpFriseDeVieVM.Init(SelectedHypothese, Item);

            ModalViewModel modal = ViewModelLocator.ModalVM;
            modal.Title = "Frise De Vie";
            modal.ViewModelControl = popUpFriseDeVieVM;

            sw.Stop();
            App.InsightHelper.TrackEvent(new EventTelemetry("SyntheseViewModel/OpenGraphiqueFriseDeVie"), sw.Elapsed.TotalSeconds);

            _dialogService.ShowDialog<ModalWindow>(this, modal);
            popUpFriseDeVieVM.ExecuteSaveCommand();
            ViewModelLocator.MainWindowVM.ResetWindowOpacity();
        }
        #endregion

        #region OpenPopUpDetailCalculNbTrimCommand

        private RelayCommand<ResultatHypothese> _OpenPopUpDetailCalculNbTrim;
        public RelayCommand<ResultatHypothese> OpenPopUpDetailCalculNbTrim
        {
            get
            {
                // Detail of the retained quarters for one result row. The dedicated window blocks
                // until closed, and the recorded time includes the time it stayed open.
                return _OpenPopUpDetailCalculNbTrim ?? (_OpenPopUpDetailCalculNbTrim = new RelayCommand<ResultatHypothese>((ResultatHypothese rh) =>
                {
                    Stopwatch sw = Stopwatch.StartNew();

                    ViewModelLocator.MainWindowVM.ChangeWindowOpacity();

                    var tNRetenus = new TrimestresRetenusDetails();

                    ViewModelLocator.PopUpDetailCalculNbTrimVM.Init(Item, rh, tNRetenus);
                    tNRetenus.ShowDialog();
                    sw.Stop();
                    App.InsightHelper.TrackEvent(new EventTelemetry("SyntheseViewModel/OpenPopUpDetailCalculNbTrim"), sw.Elapsed.TotalSeconds);

                    ViewModelLocator.MainWindowVM.ResetWindowOpacity();
                }));
            }
        }

        #endregion OpenPopUpDetailCalculNbTrimCommand

        #region OpenPopUpDetailCalculCotisationsFuturesCommand
        private RelayCommand<ResultatHypothese> _openPopUpDetailCalculCotisationsFutures;

        public RelayCommand<ResultatHypothese> OpenPopUpDetailCalculCotisationsFutures
        {
            get
            {
                // Detail of future contributions for one result row, following the same create,
                // Init, ShowDialog and reset-opacity sequence as the other detail pop-ups.
                return _openPopUpDetailCalculCotisationsFutures ?? (_openPopUpDetailCalculCotisationsFutures = new RelayCommand<ResultatHypothese>((ResultatHypothese rh) =>
                {
                    Stopwatch sw = Stopwatch.StartNew();
                    ViewModelLocator.MainWindowVM.ChangeWindowOpacity();

                    var cotisationsFutures = new CotisationsFuturesDetails();

                    ViewModelLocator.PopUpDetailCalculCotisationsFuturesVM.Init(Item, rh, cotisationsFutures);
                    cotisationsFutures.ShowDialog();

                    sw.Stop();
                    App.InsightHelper.TrackEvent(new EventTelemetry("SyntheseViewModel/OpenPopUpDetailCalculCotisationsFutures"), sw.Elapsed.TotalSeconds);

                    ViewModelLocator.MainWindowVM.ResetWindowOpacity();
                }));
            }
        }
        #endregion

        #region ShowDetailRegimesObligatoiresCommand

        private RelayCommand<ResultatHypothese> _showDetailRegimesObligatoiresCommand;

        public RelayCommand<ResultatHypothese> ShowDetailRegimesObligatoiresCommand
        {
            get
            {
                // Builds the mandatory-schemes edition for a single result row and opens it. The
                // view is dimmed and marked busy first. The HTML is generated on the thread pool,
                // and the file is opened with the default handler once it has been written. The
                // rethrow in the catch leaves an async void lambda, so the exception is raised
                // again on the UI context after the user has seen the message boxes.
                return _showDetailRegimesObligatoiresCommand ?? (_showDetailRegimesObligatoiresCommand = new RelayCommand<ResultatHypothese>(async (ResultatHypothese rhSelectionne) =>
                {
                    SpinnerTxt = "Chargement de l'édition...";
                    IsBusy = true;

                    ViewModelLocator.MainWindowVM.ChangeWindowOpacity();
                    string outputFileName = String.Empty;
                    Stopwatch sw = Stopwatch.StartNew();
                    List<ResultatHypothese> resultatHypothesesSave = null;
                    try
                    {
                        /*On supprime les résultatHypothèses non nécessaires*/
                        resultatHypothesesSave = Item.HypotheseEnCours.ResultatHypothese.ToList();
                        // The document generator reads Item, so every result except the clicked
                        // one (matched by Id) is removed for the duration of the generation. The
                        // edition then covers only that departure age. A copy of the full list was
                        // taken just above so the results can be put back afterwards.
                        foreach (ResultatHypothese rh in Item.HypotheseEnCours.ResultatHypothese.ToList())
                        {
                            if (rh.Id != rhSelectionne.Id)
                            {
                                Item.HypotheseEnCours.ResultatHypothese.Remove(rh);
                            }
                        }
                        await Task.Run(() =>
                        {
                            string modeleName = "TortaTix.Wpf.Rapports.SR.editionDetailRegimesObligatoires.html";
                            outputFileName = System.IO.Path.Combine(App.PathRapports, "Temp", "EditionRegimesObligatoires.html");

                            GenererEditionIntermediaireHtml(modeleName, outputFileName, ETypesDeDocument.Rapport);
                        });
                        // Puts back the full result list once generation has succeeded. Without
                        // this step, the summary would keep only the clicked row after the edition
                        // opens.
                        Item.HypotheseEnCours.ResultatHypothese = resultatHypothesesSave;
                    }
                    catch (Exception ex)
                    {
                        sw.Stop();
                        IsBusy = false;
                        ViewModelLocator.MainWindowVM.ResetWindowOpacity();
                        if (resultatHypothesesSave != null)
                        {
                            Item.HypotheseEnCours.ResultatHypothese = resultatHypothesesSave;
                        }

                        _dialogService.ShowMessageBox(this, ex.Message, "");
                        _dialogService.ShowMessageBox(this, $"Impossible de trouver : TortaTix.Wpf.Rapports.SR.editionRegimesObligatoires.html", "");
                        LogHelper.MessageError(ex);
                        throw;
                    }
                    // Process.Start opens the generated HTML with the shell's default handler for
                    // .html files, usually the browser. On failure the catch has already rethrown,
                    // so this line is never reached with an empty file name.
                    Process.Start(outputFileName);
                    IsBusy = false;
                    ViewModelLocator.MainWindowVM.ResetWindowOpacity();
                    sw.Stop();
                    App.InsightHelper.TrackEvent(new EventTelemetry("SyntheseViewModel/ShowDetailRegimesObligatoiresCommand"), sw.Elapsed.TotalSeconds);
                }));
            }
        }

        #endregion

        #region CreerEditionDroitsReversionCommand

        private RelayCommand<ResultatHypothese> _CreerEditionDroitsReversionCommand;

        public RelayCommand<ResultatHypothese> CreerEditionDroitsReversionCommand
        {
            get
            {
                // Builds the survivor-rights edition for the whole study, with no result
                // filtering, and opens it. The flow matches the mandatory-schemes edition: busy
                // and dim, background generation, rethrow on error, then shell open.
                return _CreerEditionDroitsReversionCommand ?? (_CreerEditionDroitsReversionCommand = new RelayCommand<ResultatHypothese>(async (ResultatHypothese rh) =>
                {
                    SpinnerTxt = "Chargement de l'édition...";
                    IsBusy = true;

                    ViewModelLocator.MainWindowVM.ChangeWindowOpacity();
                    string outputFileName = String.Empty;
                    Stopwatch sw = Stopwatch.StartNew();

                    try
                    {
                        await Task.Run(() =>
                        {
                            string modeleName = "TortaTix.Wpf.Rapports.SR.editionReversion.html";
                            outputFileName = System.IO.Path.Combine(App.PathRapports, "Temp", "EditionDroitsdeReversion.html");
                            GenererEditionIntermediaireHtml(modeleName, outputFileName, ETypesDeDocument.Rapport);
                        });
                    }
                    catch (Exception ex)
                    {
                        sw.Stop();
                        IsBusy = false;
                        ViewModelLocator.MainWindowVM.ResetWindowOpacity();
                        _dialogService.ShowMessageBox(this, $"Impossible de trouver : TortaTix.Wpf.Rapports.SR.editionReversion.html", "");
                        LogHelper.MessageError(ex);
                        App.InsightHelper.TrackNonFatalExceptions(ex);
                        throw;
                    }

                    Process.Start(outputFileName);
                    IsBusy = false;
                    ViewModelLocator.MainWindowVM.ResetWindowOpacity();
                    sw.Stop();
                    App.InsightHelper.TrackEvent(new EventTelemetry("SyntheseViewModel/CreerEditionDroitsReversionCommand"), sw.Elapsed.TotalSeconds);
                }));
            }
        }

        #endregion

        #region OpenCumulEmploiRetraite

        private RelayCommand _openCumulEmploiRetraite;
        public RelayCommand OpenCumulEmploiRetraite
        {
            get
            {
                // Before navigating to the cumul emploi retraite page, this works out whether that
                // page should show its comparison banner. The flag goes true only when the current
                // hypothesis belongs to this study and differs from the one the target view model
                // last held.
                return _openCumulEmploiRetraite ?? (_openCumulEmploiRetraite = new RelayCommand(() =>
                {
                    Stopwatch sw = Stopwatch.StartNew();

                    // precalculer le snapshot de cer pour voir si on affiche le bandeau comparaison en arrivant sur la page OU pas
                    ViewModelLocator.CumulEmploiRetraiteVM.AutreHypotheseDUneMemeEtude = false;
                    if (Item.Hypothese.Any(hyp => hyp.Id == Item.HypotheseEnCours.Id))
                    {
                        // Example: the CER view model last held hypothesis 12 and the current one
                        // is 15, so the flag becomes true. If that view model has no Item, the
                        // null-conditional gives null, which also differs, so the flag is true as
                        // well.
                        if (Item.HypotheseEnCours.Id != ViewModelLocator.CumulEmploiRetraiteVM.Item?.HypotheseEnCours.Id)
                        {
                            ViewModelLocator.CumulEmploiRetraiteVM.AutreHypotheseDUneMemeEtude = true;
                        }
                    }

                    NavigationService.Instance.Navigate(typeof(CumulEmploiRetraite), Item, true);
                    sw.Stop();
                    App.InsightHelper.TrackEvent(new EventTelemetry("SyntheseViewModel/OpenCumulEmploiRetraite"), sw.Elapsed.TotalSeconds);
                }));
            }
        }

        #endregion

        #region OpenRegimesSupplementaires

        private RelayCommand _openRegimesSupplementaires;
        public RelayCommand OpenRegimesSupplementaires
        {
            get
            {
                // Opens the supplementary-schemes page for the same study. The third navigation
                // argument is passed as true, as for the other optimiser sub-pages.
                return _openRegimesSupplementaires ?? (_openRegimesSupplementaires = new RelayCommand(() =>
                {
                    Stopwatch sw = Stopwatch.StartNew();
                    NavigationService.Instance.Navigate(typeof(RegimesSupplementaires), Item, true);
                    sw.Stop();
                    App.InsightHelper.TrackEvent(new EventTelemetry("SyntheseViewModel/OpenRegimesSupplementaires"), sw.Elapsed.TotalSeconds);
                }));
            }
        }
        #endregion

        #region OpenSaisieRenteViagere

        private RelayCommand _OpenSaisieRenteViagere;
        public RelayCommand OpenSaisieRenteViagere
        {
            get
            {
                // Opens the life-annuity entry page with isSubNavigation set, the same flag the
                // other sub-page commands pass by position.
                return _OpenSaisieRenteViagere ?? (_OpenSaisieRenteViagere = new RelayCommand(() =>
                {
                    Stopwatch sw = Stopwatch.StartNew();
                    NavigationService.Instance.Navigate(typeof(SaisieRenteViagere), Item, stack: true);
                    sw.Stop();
                    App.InsightHelper.TrackEvent(new EventTelemetry("SyntheseViewModel/OpenSaisieRenteViagere"), sw.Elapsed.TotalSeconds);
                }));
            }
        }

        #endregion

        #region OpenRetraiteProgressiveCommand

        private RelayCommand _openRetraiteProgressiveCommand;
        public RelayCommand OpenRetraiteProgressiveCommand
        {
            get
            {
                // The progressive-retirement page needs the Age_Ret_Prog and Date_Ret_Prog
                // rubriques, so they are built first. When that fails, busy state and opacity are
                // cleared, the user is told to recalculate, and no navigation takes place.
                return _openRetraiteProgressiveCommand ?? (_openRetraiteProgressiveCommand = new RelayCommand(async () =>
                {
                    Stopwatch sw = Stopwatch.StartNew();

                    if (!PreparationRubriquesRetraiteProgressive())
                    {
                        IsBusy = false;
                        ViewModelLocator.MainWindowVM.ResetWindowOpacity();
                        _dialogService.ShowMessageBox(this, "Veuillez recalculer votre hypothèse afin que les résultats s'affichent. Si le problème persiste contactez Welvovo.", "Information");                        
                        return;
                    }

                    NavigationService.Instance.Navigate(typeof(RetraiteProgressive), Item, true);
                    sw.Stop();
                    App.InsightHelper.TrackEvent(new EventTelemetry("SyntheseViewModel/OpenRetraiteProgressiveCommand"), sw.Elapsed.TotalSeconds);
                }));
            }
        }
        /// <summary>
        /// Creates or updates two user rubriques on the first result of the current hypothesis: a
        /// readable age and a date for progressive retirement. Both come from the month count
        /// stored in rubrique 483002 and the client's birth date. Returns false when that value is
        /// not a whole number or when anything throws (the error is logged). Also called from
        /// CanMoveTo, so the rubriques are refreshed when leaving the page.
        /// </summary>
        public bool PreparationRubriquesRetraiteProgressive()
        {
            try
            {
                int ageMois = 0;

                //Pour créer les rubriques et assigner les calculs d'âge tirés des autres rubriques
                string ageMoisRetraiteProgressive = Item.HypotheseEnCours.ResultatHypothese.FirstOrDefault()?.Rubrique.FirstOrDefault(rub => rub.Id == 483002)?.Valeur ?? string.Empty;

                // Needs the client's stored birth date. A client without one makes .Value throw,
                // and the catch turns that into false.
                DateTime dateDeNaissance = _dataService.GetClient(Item.IdClient).DateDeNaissance.Value;
                // Convert.ToInt32 throws on the empty string given by the ?? fallback or on
                // non-numeric text, and the catch then returns false. The later TryParse therefore
                // only sees text this line has already accepted.
                int ageRetraiteEnMois = Convert.ToInt32(ageMoisRetraiteProgressive);
                // Adds the month count to the birth date and then moves to the 1st of that month.
                // Example: 750 months (62 years 6 months) after a birth on the 15th lands on the
                // 15th of that later month, and the result becomes the 1st of the same month.
                DateTime dateRetraiteProgressive = dateDeNaissance.AddMonths(ageRetraiteEnMois);
                //On met Le premier du mois pour correspondre aux calculs SR
                dateRetraiteProgressive = new DateTime(dateRetraiteProgressive.Year, dateRetraiteProgressive.Month, 1);

                if (int.TryParse(ageMoisRetraiteProgressive, out ageMois))
                {
                    Age age = RetraiteHelper.CalculerAge(dateDeNaissance, dateRetraiteProgressive);
                    // Builds the age text: for example 62 years and 0 months gives "62 ans", and
                    // 62 years and 3 months gives "62 ans et 3 mois". The same text goes into both
                    // Valeur and Commentaire.
                    string ageAnMois = age.Mois == 0 ? age.Annee.ToString() + " ans" : age.Annee.ToString() + " ans et " + age.Mois.ToString() + " mois";
                    Rubrique ageRetraiteProgressive = new Rubrique()
                    {
                        CodeRubriqueWelvovo = "Age_Ret_Prog",
                        Valeur = ageAnMois.ToString(),
                        Commentaire = ageAnMois.ToString(),
                        TypeResultat = ETypeResultat.TexteLibre,
                        TypeRubrique = ETypeRubrique.Utilisateur
                    };

                    // Upsert by code: an existing Age_Ret_Prog rubrique is updated in place so
                    // repeated calls never add a duplicate, and a new one is added only when none
                    // exists yet.
                    if (Item.HypotheseEnCours.ResultatHypothese.FirstOrDefault().Rubrique.Any(rub => rub.CodeRubriqueWelvovo == "Age_Ret_Prog"))
                    {
                        Item.HypotheseEnCours.ResultatHypothese.FirstOrDefault().Rubrique.FirstOrDefault(rub => rub.CodeRubriqueWelvovo == "Age_Ret_Prog").Valeur = ageAnMois.ToString();
                        Item.HypotheseEnCours.ResultatHypothese.FirstOrDefault().Rubrique.FirstOrDefault(rub => rub.CodeRubriqueWelvovo == "Age_Ret_Prog").Commentaire = ageAnMois.ToString();
                    }
                    else
                    {
                        Item.HypotheseEnCours.ResultatHypothese.FirstOrDefault().Rubrique.Add(ageRetraiteProgressive);
                    }
                }
                else
                {
                    return false;
                }

                // Same upsert for Date_Ret_Prog. A new rubrique stores the short date in Valeur.
                // An existing one only has its Commentaire set, to the full date-and-time text.
                Rubrique dateRetraiteProgressiveRub = new Rubrique()
                {
                    CodeRubriqueWelvovo = "Date_Ret_Prog",
                    Valeur = dateRetraiteProgressive.ToShortDateString(),
                    TypeResultat = ETypeResultat.Date,
                    TypeRubrique = ETypeRubrique.Utilisateur
                };

                if (Item.HypotheseEnCours.ResultatHypothese.FirstOrDefault().Rubrique.Any(rub => rub.CodeRubriqueWelvovo == "Date_Ret_Prog"))
                {
                    Item.HypotheseEnCours.ResultatHypothese.FirstOrDefault().Rubrique.FirstOrDefault(rub => rub.CodeRubriqueWelvovo == "Date_Ret_Prog").Commentaire = dateRetraiteProgressive.ToString();
                }
                else
                {
                    Item.HypotheseEnCours.ResultatHypothese.FirstOrDefault().Rubrique.Add(dateRetraiteProgressiveRub);
                }

                return true;
            }
            catch (Exception ex)
            {
                LogHelper.MessageError(ex);
                return false;
            }
        }

        #endregion

        #region OpenRachat

        private RelayCommand _openRachat;
        public RelayCommand OpenRachat
        {
            get
            {
                // Buy-back of quarters is refused when the current client's age is above 66: a
                // client aged 67 gets the message and stays on the page, while 66 still navigates.
                // The age comes from ClientHelper.GetAge on the navigation service's current
                // client.
                return _openRachat ?? (_openRachat = new RelayCommand(() =>
                {
                    Stopwatch sw = Stopwatch.StartNew();

                    if (ClientHelper.GetAge(NavigationService.Instance.ClientEnCours.DateDeNaissance.Value) > 66)
                    {
                        _dialogService.ShowMessageBox(this, "Au-delà de 66 ans, le rachat de trimestres n'est pas possible.", "Rachat");
                        return;
                    }

                    NavigationService.Instance.Navigate(typeof(Rachat), Item, true);
                    sw.Stop();
                    App.InsightHelper.TrackEvent(new EventTelemetry("SyntheseViewModel/OpenRachat"), sw.Elapsed.TotalSeconds);
                }));
            }
        }

        #endregion
        #endregion

        #region Private Methods

        /// <summary>
        /// Handler for CommandExecuteEvent on ResultatEtude. It opens the notation pop-up for the
        /// study unless, since the last load, the user has started a new hypothesis, opened the
        /// optimisers or begun an edit.
        /// </summary>
        private void ResultatEtude_CommandExecuteEvent()
        {
            if (!IsClickNewHypothese && !IsClickOpenOptimiseur && !IsClickModifierHyp)
            {
                NotationHelper.OpenPopUpNotation(Item);
            }
        }

        /// <summary>
        /// Continuation for the new-hypothesis task. It runs whether that task succeeded or failed,
        /// because ContinueWith is used without options, so the busy state and the window opacity
        /// are always cleared.
        /// </summary>
        private void StopBusy(Task param)
        {
            IsBusy = false;
            ViewModelLocator.MainWindowVM.ResetWindowOpacity();
        }

        /// <summary>
        /// Writes one HTML edition to outputFileName. Fonts are copied, the document service builds
        /// the document from an embedded template name and the study, and the report assets in
        /// Rapports\SR under the application base directory are copied into App.PathRapports\Temp.
        /// Only then is the file saved. Both callers put outputFileName in that same Temp folder,
        /// so the saved file sits beside the copied assets.
        /// </summary>
        private void GenererEditionIntermediaireHtml(string modeleNameInAssembly, string outputFileName, ETypesDeDocument typeDocument)
        {
            // An empty recipient list is passed, because these editions are only opened on screen
            // here.
            List<ItemTreeViewGenerationDocument> listEmail = new List<ItemTreeViewGenerationDocument>();

            DocumentsHelpers.CopyFonts();
            var editionHtml = _documentService.CreerDocumentHtml(modeleNameInAssembly, outputFileName, Item, listEmail, typeDocument);
            string locationTemp = System.IO.Path.Combine(App.PathRapports, "Temp");

            // The source path is under the application base directory, whatever the working
            // directory is.
            StringBuilder locationOfSRReports = new StringBuilder();
            locationOfSRReports.Append(AppDomain.CurrentDomain.BaseDirectory);
            locationOfSRReports.Append("\\Rapports\\SR");

            DirectoryInfo SlrDir = new DirectoryInfo(locationOfSRReports.ToString());
            DirectoryInfo TempDir = new DirectoryInfo(locationTemp);

            DocumentsHelpers.CopyDirectory(SlrDir, TempDir);

            editionHtml.Save(outputFileName);
        }

        #endregion

        /// <summary>
        /// Runs each time the page is shown. It clears the three click flags, sets the header for
        /// the client (first name optional, last name required), hides the client-search controls,
        /// then reloads and refreshes the current hypothesis under a wait cursor. A failure during
        /// the reload or refresh is logged and tracked, and the page still finishes loading with
        /// the previous values.
        /// </summary>
        public override void NavigateLoaded()
        {
            VisibilityBoutonDelegation = _dataService.GetCTAVisibility();
            App.InsightHelper.TrackPageView(new PageViewTelemetry("SyntheseSR"));

            IsClickNewHypothese = false;
            IsClickOpenOptimiseur = false;
            IsClickModifierHyp = false;

            Client client = _dataService.GetClient(Item.IdClient);

            // Prenom may be null thanks to ?., which then leaves a leading space. Nom has no null
            // guard and must be present.
            NavigationService.Instance.NomClient = client.Prenom?.FirstCharToUpper() + " " + client.Nom.FirstCharToUpper();
            NavigationService.Instance.ButtonNewClientVisibility = Visibility.Collapsed;
            NavigationService.Instance.ButtonRecupClientVisibility = Visibility.Collapsed;
            NavigationService.Instance.TextBoxSearchVisibility = Visibility.Collapsed;

            try
            {
                //Le mouse over wait et le démarrage des "spinners" rend ce patch peu utile pour la fluidité je le laisse pour le faire tourner la roue du mouse wait...
                System.Windows.Input.Mouse.OverrideCursor = Cursors.Wait;
                // The reload must come before RefreshDatas, because it loads missing rubriques and
                // rebuilds the career years that the refresh and the best-year flags read.
                RechargerHypotheseSelectionnee(Item.HypotheseEnCours);

                RefreshDatas();
            }
            catch (Exception ex)
            {
                LogHelper.MessageError(ex);
                App.InsightHelper.TrackNonFatalExceptions(ex);
            }
            finally
            {
                System.Windows.Input.Mouse.OverrideCursor = Cursors.Arrow;
            }

            base.NavigateLoaded();
            // Raised a second time after base.NavigateLoaded, even when the value has not changed,
            // so the button's visibility is read again once the base load has run.
            RaisePropertyChanged(VisibilityBoutonDelegationPropertyName);
        }


        /// <summary>
        /// Makes the given hypothesis current, loads the rubriques of any result that has a null or
        /// empty list, and rebuilds Item.AnneeCarrieres. It keeps the cached study's years before
        /// the current calendar year and adds, by Union, the career periods of the cached study's
        /// current hypothesis. It ends by flagging the best years. A null hypothesis throws on the
        /// loop.
        /// </summary>
        public void RechargerHypotheseSelectionnee(Hypothese hypothese)
        {
            SelectedHypothese = hypothese;
            foreach (ResultatHypothese rh in SelectedHypothese.ResultatHypothese)
            {
                // Lazy loading: results whose rubriques are already in memory are not queried
                // again, so repeated reloads cost one query only for the first result that lacks
                // them.
                if (rh.Rubrique == null || (rh.Rubrique != null && !rh.Rubrique.Any()))
                {
                    rh.Rubrique = _dataService.GetRubriques((long)rh.Id);
                }
            }

            // HypotheseEnCours has to be set before Get25MeilleuresAnneesLura, which reads its
            // DateDebutHypothese.
            Item.HypotheseEnCours = SelectedHypothese;
            // Career years are read again from the cached study with the same Id, not from Item,
            // so changes made on Item by an earlier reload do not pile up. Years from the current
            // calendar year onward are dropped.
            Item.AnneeCarrieres = new ObservableCollection<AnneeCarriere>(_dataService.ListeClientsWithEtudes.SelectMany(cl => cl.Value.Etude).FirstOrDefault(et => et.Id == Item.Id).AnneeCarrieres.Where(ac => ac.Annee < DateTime.Now.Year));
            // Union removes duplicates using AnneeCarriere's equality (reference equality unless
            // the type overrides it) and keeps first-seen order: the past years first, then the
            // hypothesis periods.
            var carriereDeLetude = _dataService.ListeClientsWithEtudes.SelectMany(cl => cl.Value.Etude).FirstOrDefault(et => et.Id == Item.Id).HypotheseEnCours.AnneeCarrieres;

            // Assignation de la liste des périodes de la carrière et ajout des cumuls et cotisations au SAM et RGPT Calculé pour les régimes concernés
            Item.AnneeCarrieres = new ObservableCollection<AnneeCarriere>(Item.AnneeCarrieres.Union(carriereDeLetude));

            Get25MeilleuresAnneesLura();
        }

        /// <summary>
        /// Marks the periods that fall in the 25 best years by revalued income. A period qualifies
        /// when its year is before the hypothesis start year and it belongs to the RG group flag,
        /// or is MATERNITE from the year threshold in the code onward, or is AVPF. Because
        /// &amp;&amp; binds tighter than ||, the year-before-start test applies to all three cases.
        /// Flags are only ever set to true here.
        /// </summary>
        public void Get25MeilleuresAnneesLura()
        {
            //Filtre des périodes pouvant correspondre aux 25 meilleures années
            IEnumerable<AnneeCarriere> periodeRequises = Item.AnneeCarrieres.Where(ac =>
                ac.Annee < Item.HypotheseEnCours.DateDebutHypothese.Year
                && ((ac.Regime.IdGroupeRegimes.HasValue && ac.Regime.IdGroupeRegimes.Value.HasFlag(EGroupeRegimes.RG))
                || ac.Regime.Acronyme == "MATERNITE" && ac.Annee >= 2012
                || ac.Regime.Acronyme == "AVPF"));

            // The ranking runs only when at least one period qualifies and the client's birth year
            // reaches the threshold in the code. Otherwise no flag is touched.
            DateTime dateNaissanceClient = Item.IdClientNavigation.DateDeNaissance.Value;

            //On teste dans le cas des nouvelle populations nées après 1953
            if (periodeRequises.Any() && dateNaissanceClient.Year >= 1953)
            {
                int nbAnneesRequises = 25;

                // Periods are grouped by year and each year is ranked by the sum of its
                // RevenuRevalorise. Example: two periods in one year at 10 000 and 5 000 rank that
                // year at 15 000. With fewer than 25 distinct years, Take simply returns all of
                // them.
                List<int> listBest = periodeRequises
                    .GroupBy(ac => ac.Annee)
                    .OrderByDescending(ac => ac.Sum(a => a.RevenuRevalorise))
                    .Select(g => g.Key)
                    .Take(nbAnneesRequises)
                    .ToList();

                // Every period of a chosen year is flagged, including periods that did not pass
                // the scheme filter but share that year.
                foreach (int annee in listBest)
                {
                    foreach (AnneeCarriere periode in Item.AnneeCarrieres.Where(ac => ac.Annee == annee))
                    {
                        periode.Est25MeilleureAnneeLura = true;
                    }
                }
            }
        }

        /// <summary>
        /// Rebuilds everything on the page from SelectedHypothese. It sets the title area, takes
        /// the summary values from the first result's rubriques, builds one grid row per result and
        /// then the purchasing-power chart. SelectedHypothese must have at least one result, or
        /// First() throws.
        /// </summary>
        private void RefreshDatas()
        {
            //On rafraichit tout
            SolidColorBrush textGreen = (SolidColorBrush)Application.Current.Resources["textPrimaryGreen"];
            NavigationService.Instance.UpdateTitleForeground(textGreen);
            NavigationService.Instance.TuileFicheClientVisibility = Visibility.Visible;
            Title = EMission.SR.GetDescription();
            NavigationService.Instance.VisibilityIconSRem = Visibility.Visible;
            NavigationService.Instance.TitleIcon = "\uF277";
            NavigationService.Instance.TitreMarginLeft = new Thickness(0, -20, 0, 0);

            // The whole-year age comes from the first result; the detailed age text comes from
            // RetraiteHelper working on the whole hypothesis.
            AgeRetraite = string.Format("{0} ans", SelectedHypothese.ResultatHypothese.First().Age);
            AgeMoisRetraite = RetraiteHelper.ObtenirAgeRetraite(SelectedHypothese);

            // Only the first result feeds the summary properties. The other results appear only as
            // grid rows. When this list is null the summary strings keep their previous text and
            // the chart amounts stay at 0.
            List<Rubrique> listRubriqueSelectedHypothese = SelectedHypothese.ResultatHypothese.FirstOrDefault()?.Rubrique;
            double mntTotalBrutRetraite = 0, mntTotalBaseBrutRetraite = 0, mntTotalSupplementaireNetRetraite = 0,
            mntRetraiteCSG = 0,
            mntRetraiteRegAdosuiveNI = 0, manqueAGagner = 0;

            if (listRubriqueSelectedHypothese != null)
            {
                double mntTotalNetRetraite = ConversionHelper.ConvertStringToDouble(listRubriqueSelectedHypothese.FirstOrDefault(obj => obj.Id == 451554)?.Valeur);
                mntTotalBrutRetraite = ConversionHelper.ConvertStringToDouble(listRubriqueSelectedHypothese.FirstOrDefault(obj => obj.Id == 299410)?.Valeur);
                mntTotalBaseBrutRetraite = ConversionHelper.ConvertStringToDouble(listRubriqueSelectedHypothese.FirstOrDefault(obj => obj.Id == 159616)?.Valeur);
                double tauxLiquidation = ConversionHelper.ConvertStringToDouble(listRubriqueSelectedHypothese.FirstOrDefault(obj => obj.Id == 173302)?.Valeur);
                mntTotalSupplementaireNetRetraite = ConversionHelper.ConvertStringToDouble(listRubriqueSelectedHypothese.FirstOrDefault(obj => obj.Id == 269960)?.Valeur);
                mntRetraiteCSG = ConversionHelper.ConvertStringToDouble(listRubriqueSelectedHypothese.FirstOrDefault(obj => obj.Id == 159623)?.Valeur);
                double cotisationsFutures = ConversionHelper.ConvertStringToDouble(listRubriqueSelectedHypothese.FirstOrDefault(obj => obj.Id == 475965)?.Valeur);
                mntRetraiteRegAdosuiveNI = ConversionHelper.ConvertStringToDouble(listRubriqueSelectedHypothese.FirstOrDefault(obj => obj.Id == 177609)?.Valeur);
                // Declared income comes from the study's answers (question code 768), not from the
                // rubriques, so it is shown even when no rubrique supplies it.
                double revenusDeclares = ConversionHelper.ConvertStringToDouble(Item.Reponses.FirstOrDefault(obj => obj.CodeQuestion == 768)?.Valeur);
                manqueAGagner = ConversionHelper.ConvertStringToDouble(listRubriqueSelectedHypothese.FirstOrDefault(obj => obj.Id == 275847)?.Valeur);

                // Amounts are formatted as currency with no decimals in the current culture, so a
                // value of 1234.6 is shown rounded to 1235 with the culture's symbol and grouping.
                MontantMensuelNetPension = $"{mntTotalNetRetraite:C0}";
                MontantTotalNetDroitsRetraite = $"{mntTotalBrutRetraite:C0}";
                // The rate is printed as the raw double followed by " %", for example 50 gives "50
                // %" and 47.5 gives "47.5 %" or "47,5 %" depending on the culture.
                TauxDeLiquidation = $"{tauxLiquidation} %";
                TotalTrimestresRetenus = listRubriqueSelectedHypothese.FirstOrDefault(obj => obj.Id == 119471)?.Valeur;
                MontantsRetraiteBase = $"{mntTotalBaseBrutRetraite:C0}";
                MontantsRetraiteComplementaire = $"{mntRetraiteCSG:C0}";
                MontantRetraitesSupplementaires = $"{mntTotalSupplementaireNetRetraite:C0}";
                MontantCotisationsFutures = $"{cotisationsFutures:C0}";
                MontantRegimesObligatoires = $"{mntRetraiteRegAdosuiveNI:C0}";
                RevenusDeclares = $"{revenusDeclares:C0}";
                ManqueAGagner = $"{manqueAGagner:C0}";


                // The survivor amount decides which of the two panels is visible; see
                // TraiterAffichagePensionReversion.
                double montantReversion = ConversionHelper.ConvertStringToDouble(listRubriqueSelectedHypothese.FirstOrDefault(obj => obj.Id == 276739)?.Valeur);
                TraiterAffichagePensionReversion(montantReversion);
            }

            // The collection is cleared and refilled instead of being replaced, so the grid stays
            // bound to the same instance. Row Ids start at 1 and follow the order of the results.
            ListDataGridItems.Clear();
            int itemGridId = 1;
            foreach (ResultatHypothese rhypo in SelectedHypothese.ResultatHypothese)
            {
                DataGridSyntheseModel itemGrid = new DataGridSyntheseModel();
                itemGrid.Id = itemGridId;
                itemGrid.CurrentHypothese = SelectedHypothese;
                // A row's supplementary amount is its own value of rubrique 299410 minus the first
                // result's value of that rubrique. Example: 2 400 in this row against 2 000 in the
                // first gives 400, and the first row always gives 0. The base amount, by contrast,
                // is the first result's value repeated on every row.
                double mntTotalSupplementaireNetRetraiteGrid = ConversionHelper.ConvertStringToDouble(rhypo.Rubrique.FirstOrDefault(obj => obj.Id == 299410).Valeur) - mntTotalBrutRetraite;
                double tauxDeLiquidation = ConversionHelper.ConvertStringToDouble(rhypo.Rubrique.FirstOrDefault(obj => obj.Id == 173302).Valeur);
                itemGrid.AgeDepart.AgeDepart = $"{rhypo.Age} ans";
                // The months text is set only for a positive AgeMois, so a departure at whole
                // years shows the years alone.
                if (rhypo.AgeMois > 0)
                {
                    itemGrid.AgeDepart.AgeMoisDepart = $"{rhypo.AgeMois} mois";

                }
                itemGrid.DateDepart = rhypo.DateDepartRetraite.ToShortDateString();
                itemGrid.MontantTotalNetRetraite.MontantBase = mntTotalBaseBrutRetraite;
                itemGrid.MontantTotalNetRetraite.MontantSupplementaire = mntTotalSupplementaireNetRetraiteGrid;

                itemGrid.MontantTotalNetRetraite.MontantPension = rhypo.MontantPension.Value;
                itemGrid.TauxLiquidation.Libelle = $"{tauxDeLiquidation} %";
                itemGrid.TauxLiquidation.EyeCommand = OpenPopUpDetailCalculTauxLiquidation;
                itemGrid.TauxLiquidation.EyeCommandParameter = rhypo;
                // Colour by rate: below 50 is orange, exactly 50 is green, and above 50 keeps the
                // cell's default colour. Example: 48.5 gives orange, and 50 parsed from text gives
                // green only when it converts to exactly 50.
                if (tauxDeLiquidation < 50)
                {
                    itemGrid.TauxLiquidation.Item_Color = GridItemWithEyeCommand.ITEM_COLOR.ORANGE;
                }
                else if (tauxDeLiquidation == 50)
                {
                    itemGrid.TauxLiquidation.Item_Color = GridItemWithEyeCommand.ITEM_COLOR.VERT;
                }

                // Each row's report button sends its own result to
                // ShowDetailRegimesObligatoiresCommand, which is how that command knows which
                // result to keep while generating.
                itemGrid.RapportIntermediaire.Command = ShowDetailRegimesObligatoiresCommand;
                itemGrid.RapportIntermediaire.CommandParameter = rhypo;
                ListDataGridItems.Add(itemGrid);

                itemGridId++;
            }

            // Only the first row is marked, so the view can style it apart from the rest.
            if (ListDataGridItems.Any())
            {
                ListDataGridItems[0].IsFirstItem = true;
            }
            // Generation du graphique de décrochage du pouvoir d'achat avec les éléments calculés

            GenererGraphiqueDecrochagePouvoirAchat(mntTotalSupplementaireNetRetraite, mntRetraiteRegAdosuiveNI, manqueAGagner);
        }

        /// <summary>
        /// Rebuilds the chart series. An amount appears only when it is strictly positive, in a
        /// fixed order: loss of income, supplementary schemes, mandatory schemes. The labels reuse
        /// the already formatted string properties, so RefreshDatas must have set them before this
        /// call.
        /// </summary>
        private void GenererGraphiqueDecrochagePouvoirAchat(double montantRetraitesSupplementaires, double montantRegimesObligatoires, double manqueAGagner)
        {
            if (DecrochagePouvoirAchatCollection != null && decrochagePouvoirAchatCollection.Any())
            {
                DecrochagePouvoirAchatCollection?.Clear();
            }

            if (manqueAGagner > 0)
            {
                DecrochagePouvoirAchatCollection.Add(new DecrochagePouvoirAchatModel() { Libelle = "Manque à gagner : " + ManqueAGagner, KindData = ManqueAGagnerPropertyName, Montant = manqueAGagner, Icone = "&#xf865;" });
            }

            if (montantRetraitesSupplementaires > 0)
            {
                DecrochagePouvoirAchatCollection.Add(new DecrochagePouvoirAchatModel() { Libelle = "Régimes supplémentaires : " + MontantRetraitesSupplementaires, KindData = "MontantRegimeSupplementaire", Montant = montantRetraitesSupplementaires, Icone = "&#xf057;" });
            }

            if (montantRegimesObligatoires > 0)
            {
                DecrochagePouvoirAchatCollection.Add(new DecrochagePouvoirAchatModel() { Libelle = "Régimes obligatoires : " + MontantRegimesObligatoires, KindData = "MontantRegimeObligatoire", Montant = montantRegimesObligatoires, Icone = "&#xf51e;" });
            }
        }

        /// <summary>
        /// Survivor rights are shown only for a married, PACS or cohabiting client with a positive
        /// amount. For example, a married client with 0 gets the annual pension panel instead. When
        /// the survivor panel is not shown, MontantTotalNetPensionsReversion is left as it was.
        /// </summary>
        private void TraiterAffichagePensionReversion(double montantReversion)
        {
            if ((Item.IdClientNavigation.SituationMatrimoniale == ESituationMatrimoniale.Marié || Item.IdClientNavigation.SituationMatrimoniale == ESituationMatrimoniale.Pacsé || Item.IdClientNavigation.SituationMatrimoniale == ESituationMatrimoniale.Concubin) && montantReversion > 0)
            {
                MontantTotalNetPensionsReversion = string.Format("{0:C0}", montantReversion);
                VisibilityReversion = Visibility.Visible;
                VisibilityPensionAnnuelle = Visibility.Collapsed;
            }
            else
            {
                VisibilityReversion = Visibility.Collapsed;
                VisibilityPensionAnnuelle = Visibility.Visible;
            }
        }
        /// <summary>
        /// Before leaving the page, the progressive-retirement rubriques are rebuilt so later pages
        /// find them up to date. The boolean result is ignored, and the base class alone decides
        /// whether navigation goes ahead.
        /// </summary>
        public override bool CanMoveTo()
        {
            PreparationRubriquesRetraiteProgressive();
            return base.CanMoveTo();
        }
        /// <summary>
        /// Maps an optimiser key to an installed-app check and a launcher. It returns true only
        /// when the matching app is installed and its launch call has been made. An unknown key or
        /// a missing app returns false, and the callers then fall back to the settings target.
        /// </summary>
        private bool TestAndLaunchAppOptimiseur(string optimiseurType)
        {
            if (optimiseurType == "madelin")
            {
                if (AppUtils.IsAppInstalled("WELVOVO.OptimiseurMadelin"))
                {
                    AppUtils.LaunchAppOptimiseurMadelin();
                    return true;
                }
            }
            else if (optimiseurType == "perp")
            {
                if (AppUtils.IsAppInstalled("WELVOVO.OptimiseurPerp"))
                {
                    AppUtils.DefaultLaunchPerpAsync();
                    return true;
                }
            }
            else if (optimiseurType == "rachat")
            {
                if (AppUtils.IsAppInstalled("WELVOVO.OptimiseurRachat"))
                {
                    AppUtils.LaunchAppOptimiseurRachat();
                    return true;
                }
            }
            return false;
        }
    }
}
