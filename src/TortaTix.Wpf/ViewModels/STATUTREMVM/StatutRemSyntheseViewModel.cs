/*
 * Builds the summary step of a study. Every time the step loads, it rebuilds Pages: a summary
 * page, a reports page and one chart page per GRAPHIQUES_SYNTHESE value. For each chart page it
 * computes the axis bounds, saves every chart that has data as a PNG under App.PathRapports, and
 * then shows the summary page. Commands switch the displayed page or chart and keep each chart
 * page's EstGraphiqueCourant flag in step. Popups open modally over a dimmed main window and are
 * timed. EstBoutonPrecedent is shared with the view's event handler so the rating popup is
 * suppressed while the back action deletes stored results and navigates away.
 */
using TortaTix.Wpf.Model.STATUTREM;
using TortaTix.Wpf.Model.STATUTREM.EcranSynthese;
using TortaTix.Wpf.Model.STATUTREM.EcranSynthese.Graphiques;
using Welvovo.Model.Entity;
using Welvovo.Model.STATUTREM;
using GalaSoft.MvvmLight.Messaging;
using Microsoft.ApplicationInsights.DataContracts;
using Syncfusion.UI.Xaml.Charts;
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Diagnostics;
using System.Linq;
using System.Threading.Tasks;
using System.Windows.Input;
using System.Windows.Interop;
using System.Windows.Media;
using EcranSynthese = TortaTix.Wpf.Model.STATUTREM.EcranSynthese;

namespace TortaTix.Wpf.ViewModels.STATUTREMVM
{
    /// <summary>
    /// Item, the EtudeSrem handled by the base frame, supplies all chart data, identifiers and
    /// hypotheses used below.
    /// </summary>
    public class StatutRemSyntheseViewModel : NavigationFrameViewModel<EtudeSrem>
    {
        #region Attributes                  

        private readonly Services.Interfaces.IDataService _dataService;
        /// <summary>
        /// Set to true by the back command and reset to false by NavigateLoaded, so the view event
        /// cannot open the rating popup during the back action.
        /// </summary>
        private bool EstBoutonPrecedent;
        private readonly Services.Interfaces.INotificationService _notificationService;
        public const string IsSavedAsPngPropertyName = "IsSavedAsPng";
        /// <summary>
        /// Set to false by LoadedCommand and to true once GenereGraphicsInImage has run over every
        /// chart page.
        /// </summary>
        private bool _isSavedAsPng = false;
        #endregion

        #region Constructor

        /// <summary>
        /// Subscribes to a static event of the user control, so that event keeps a reference to
        /// this instance for as long as the subscription lasts.
        /// </summary>
        public StatutRemSyntheseViewModel(Services.Interfaces.IDataService dataService, Services.IWebDataService webDataService, Services.Interfaces.INotificationService notificationService, Services.Interfaces.IDataWebApiService dataWebApiService)
        {
            _dataService = dataService;
            _notificationService = notificationService;
            Messenger.Default.Send(Item);
            Views.UserControls.ucStatutRem.ucStatutRemSynthese.CommandExecuteEvent += ResultatEtude_CommandExecuteEvent;
        }

        /// <summary>
        /// Raised by the view; opens the rating popup for the current study unless the back command
        /// has set EstBoutonPrecedent.
        /// </summary>
        private void ResultatEtude_CommandExecuteEvent()
        {
            if (!EstBoutonPrecedent)
            {
                Helpers.NotationHelper.OpenPopUpNotation(Item);
            }
        }
        #endregion

        #region Commands
        /// <summary>
        /// Raises PropertyChanged only when the value actually changes, so repeated sets with the
        /// same value are silent.
        /// </summary>
        public bool IsSavedAsPng
        {
            get
            {
                return _isSavedAsPng;
            }
            set
            {
                if (_isSavedAsPng == value)
                {
                    return;
                }

                _isSavedAsPng = value;
                RaisePropertyChanged(IsSavedAsPngPropertyName);
            }
        }

        private GalaSoft.MvvmLight.Command.RelayCommand _loadedCommand;

        /// <summary>
        /// Created once on first read and cached; running it resets IsSavedAsPng to false, so
        /// bindings see the images as pending until GenereGraphicsInImage finishes.
        /// </summary>
        public GalaSoft.MvvmLight.Command.RelayCommand LoadedCommand
        {
            get
            {
                return _loadedCommand
                    ?? (_loadedCommand = new GalaSoft.MvvmLight.Command.RelayCommand(
                    async () =>
                    {
                        try
                        {
                            IsSavedAsPng = false;
                        }
                        catch (Exception)
                        {
                            IsSavedAsPng = true;
                        }
                    }));
            }
        }

        /// <summary>
        /// Selects pages whose runtime type is exactly GraphiqueSynthese, so a subclass would not
        /// be picked. It walks them in reverse Pages order and builds a fresh GraphiqueBar control
        /// for each chart that has at least one data point. Charts with empty Datas get no file,
        /// and IsSavedAsPng still becomes true at the end, even when no chart was saved.
        /// </summary>
        public async Task GenereGraphicsInImage()
        {
            var graphiquesSynthese = Pages.Where(page => page.GetType() == typeof(Model.STATUTREM.EcranSynthese.Graphiques.GraphiqueSynthese)).Reverse().ToList();

            foreach (var graphique in graphiquesSynthese)
            {
                var graphiqueSynthese = graphique as Model.STATUTREM.EcranSynthese.Graphiques.GraphiqueSynthese;
                if (graphiqueSynthese != null && graphiqueSynthese.Datas.Any())
                {
                    await this.GenerateGraphique(new Views.UserControls.ucStatutRem.Synthese.Pages.Graphiques.GraphiqueBar(graphiqueSynthese).Graphique, graphiqueSynthese);
                }
            }
            IsSavedAsPng = true;
        }


        /// <summary>
        /// Message hook for the HwndSource below; it returns zero and never sets handled, so every
        /// message continues to default processing.
        /// </summary>
        IntPtr ApplicationMessageFilter(IntPtr hwnd, int message, IntPtr wParam, IntPtr lParam, ref bool handled)
        {
            return IntPtr.Zero;
        }

        /// <summary>
        /// Contains no await, so it runs synchronously on the caller's thread and returns an
        /// already completed task.
        /// </summary>
        async private Task GenerateGraphique(SfChart chart, Model.STATUTREM.EcranSynthese.Graphiques.GraphiqueSynthese graphique)
        {
            // Contournement afin de corriger l'erreur : System.ArgumentNullException: L'argument Valeur ne peut pas être Nothing (Provoqué par Graphique.Save())
            HwndSource src = new HwndSource(new HwndSourceParameters()
            {
                HwndSourceHook = ApplicationMessageFilter
            });
            // Makes the chart the root visual of a window source, which gives it a presentation
            // source before Save renders it.
            src.RootVisual = chart;

            // For example, GraphiqueName "G", IdClient 12, Id 34 and a first hypothesis with Id 5
            // give the file App.PathRapports + "G.12.34.5.png". Item.Hypothese must contain at
            // least one element, otherwise First throws.
            try
            {
                chart.Save($"{App.PathRapports}{graphique.GraphiqueName}.{Item.IdClient}.{Item.Id}.{Item.Hypothese.First().Id}.png");
            }
            finally
            {
                src.Dispose();
            }
        }

        private GalaSoft.MvvmLight.Command.RelayCommand<string> _UpdateContenuCommand;
        public GalaSoft.MvvmLight.Command.RelayCommand<string> UpdateContenuCommand
        {
            get
            {
                return _UpdateContenuCommand
                    ?? (_UpdateContenuCommand = new GalaSoft.MvvmLight.Command.RelayCommand<string>(ExecuteUpdateContenuCommand));
            }
        }

        /// <summary>
        /// Clears both selection flags and every chart's current flag, then sets the flag that
        /// matches the string and displays the first page with the parsed identifier.
        /// FirstOrDefault yields null when no page matches, which leaves nothing displayed.
        /// </summary>
        private async void ExecuteUpdateContenuCommand(string identifiantPage)
        {
            EstResumeSelectionne = false;
            EstRapportSelectionne = false;

            // DicoGraphiquesSynthese is rebuilt on every read, but its values are the same page
            // objects held in Pages, so these flag changes reach them.
            foreach (var gs in DicoGraphiquesSynthese.Values)
            {
                gs.EstGraphiqueCourant = false;
            }

            switch (identifiantPage)
            {
                case "RESUME":
                    EstResumeSelectionne = true;
                    break;
                case "RAPPORTS":
                    EstRapportSelectionne = true;
                    break;
                default:
                    break;
            }
            // Enum.Parse is case-sensitive and throws ArgumentException for a name that is not in
            // PAGES_SYNTHESE. For example, "GRAPHIQUES" falls to the default case, parses, and
            // then selects the first chart page in Pages order.
            PAGES_SYNTHESE identifiant = (PAGES_SYNTHESE)Enum.Parse(typeof(PAGES_SYNTHESE), identifiantPage);
            PageContenu pageAAfficher = Pages.FirstOrDefault(p => p.IdentifiantPage == identifiant);
            PageAAfficher = pageAAfficher;
        }

        public const string PageAAfficherPropertyName = "PageAAfficher";
        private EcranSynthese.PageContenu _pageAAfficher;
        /// <summary>
        /// Compares references, so assigning the page already shown raises no notification.
        /// </summary>
        public EcranSynthese.PageContenu PageAAfficher
        {
            get
            {
                return _pageAAfficher;
            }
            set
            {
                if (_pageAAfficher == value)
                {
                    return;
                }

                _pageAAfficher = value;
                RaisePropertyChanged(PageAAfficherPropertyName);
            }
        }

        public const string PagesPropertyName = "Pages";
        /// <summary>
        /// After NavigateLoaded, holds the summary page, then the reports page, then the chart
        /// pages in enum order; replacing the whole collection notifies, while Add and Clear notify
        /// through the collection itself.
        /// </summary>
        private ObservableCollection<EcranSynthese.PageContenu> _pages = new ObservableCollection<EcranSynthese.PageContenu>();
        public ObservableCollection<EcranSynthese.PageContenu> Pages
        {
            get
            {
                return _pages;
            }
            set
            {
                if (_pages == value)
                {
                    return;
                }

                _pages = value;
                RaisePropertyChanged(PagesPropertyName);
            }
        }

        /// <summary>
        /// Builds a new snapshot on every read and raises no change notification of its own, so a
        /// binding sees later chart pages only when it reads the property again.
        /// </summary>
        public ObservableCollection<EcranSynthese.Graphiques.GraphiqueSynthese> GraphiquesSynthese
        {
            get
            {
                var graphiquesSynthese = new ObservableCollection<EcranSynthese.Graphiques.GraphiqueSynthese>();
                if (Pages != null && Pages.Any())
                {
                    graphiquesSynthese = new ObservableCollection<EcranSynthese.Graphiques.GraphiqueSynthese>(Pages.Where(p => typeof(EcranSynthese.Graphiques.GraphiqueSynthese) == p.GetType()).Cast<EcranSynthese.Graphiques.GraphiqueSynthese>().ToList());
                }
                return graphiquesSynthese;
            }
        }

        /// <summary>
        /// Keyed by GraphiqueEnCours and rebuilt on every read; ToDictionary throws
        /// ArgumentException if two chart pages share a key, which NavigateLoaded prevents by
        /// adding at most one page per key.
        /// </summary>
        public Dictionary<GRAPHIQUES_SYNTHESE, EcranSynthese.Graphiques.GraphiqueSynthese> DicoGraphiquesSynthese
        {
            get
            {
                var dicoGraphiquesSynthese = new Dictionary<GRAPHIQUES_SYNTHESE, EcranSynthese.Graphiques.GraphiqueSynthese>();
                if (Pages != null && Pages.Any())
                {
                    dicoGraphiquesSynthese = Pages.Where(p => typeof(EcranSynthese.Graphiques.GraphiqueSynthese) == p.GetType()).Cast<EcranSynthese.Graphiques.GraphiqueSynthese>().ToDictionary(x => x.GraphiqueEnCours, y => y);
                }
                return dicoGraphiquesSynthese;
            }
        }

        /// <summary>
        /// Series colors come from the legend palette at positions 1 and 2, so the charts and their
        /// legend use the same brushes.
        /// </summary>
        public Color BarSeries1Color
        {
            get { return EcranSynthese.Graphiques.LegendColors.GetBrush(1).Color; }
        }

        public Color BarSeries2Color
        {
            get { return EcranSynthese.Graphiques.LegendColors.GetBrush(2).Color; }
        }

        public const string GraphiqueSyntheseAAfficherPropertyName = "GraphiqueSyntheseAAfficher";
        private EcranSynthese.Graphiques.GraphiqueSynthese _graphiqueSyntheseAAfficher;
        /// <summary>
        /// After notifying, marks as current only the chart page whose GraphiqueEnCours equals the
        /// new value's. A null value makes the lifted comparison false for every page, which clears
        /// all the flags.
        /// </summary>
        public EcranSynthese.Graphiques.GraphiqueSynthese GraphiqueSyntheseAAfficher
        {
            get
            {
                return _graphiqueSyntheseAAfficher;
            }
            set
            {
                if (_graphiqueSyntheseAAfficher == value)
                {
                    return;
                }

                _graphiqueSyntheseAAfficher = value;
                RaisePropertyChanged(GraphiqueSyntheseAAfficherPropertyName);
                foreach (var gs in DicoGraphiquesSynthese.Values)
                {
                    gs.EstGraphiqueCourant = gs.GraphiqueEnCours == _graphiqueSyntheseAAfficher?.GraphiqueEnCours;
                }
            }
        }

        public const string BoutonSyntheseActifPropertyName = "BoutonSyntheseActif";
        private string _boutonSyntheseActif;
        /// <summary>
        /// A change clears every chart's current flag but leaves GraphiqueSyntheseAAfficher as it
        /// is.
        /// </summary>
        public string BoutonSyntheseActif
        {
            get
            {
                return _boutonSyntheseActif;
            }
            set
            {
                if (_boutonSyntheseActif != value)
                {
                    _boutonSyntheseActif = value;
                    foreach (var gs in DicoGraphiquesSynthese.Values)
                    {
                        gs.EstGraphiqueCourant = false;
                    }
                    RaisePropertyChanged(BoutonSyntheseActifPropertyName);
                }
            }
        }

        private bool _estResumeSelectionne;
        /// <summary>
        /// Raises PropertyChanged on every set, even when the value does not change; the same holds
        /// for EstRapportSelectionne.
        /// </summary>
        public bool EstResumeSelectionne
        {
            get
            {
                return _estResumeSelectionne;
            }
            set
            {
                this._estResumeSelectionne = value;
                RaisePropertyChanged("EstResumeSelectionne");
            }
        }

        private bool _estRapportSelectionne;
        public bool EstRapportSelectionne
        {
            get
            {
                return _estRapportSelectionne;
            }
            set
            {
                this._estRapportSelectionne = value;
                RaisePropertyChanged("EstRapportSelectionne");
            }
        }




        private GalaSoft.MvvmLight.Command.RelayCommand _buttonPrecedentCommand;
        /// <summary>
        /// Dims the window, shows the busy state and sets EstBoutonPrecedent before any awaited
        /// call. When reports exist, it awaits the deletion of results and then of optimization in
        /// turn, records "StatutREM_RecEnv" as the last screen both in Item and through the data
        /// service, and navigates back only if both deletions returned true. Without reports it
        /// restores the UI and navigates back at once.
        /// </summary>
        public GalaSoft.MvvmLight.Command.RelayCommand ButtonPrecedentCommand
        {
            get
            {
                return _buttonPrecedentCommand
                    ?? (_buttonPrecedentCommand = new GalaSoft.MvvmLight.Command.RelayCommand(
                    async () =>
                    {
                        ViewModelLocator.MainWindowVM.ChangeWindowOpacity();

                        TextIsBusy = "Chargement..";
                        IsBusy = true;
                        EstBoutonPrecedent = true;

                        Mouse.OverrideCursor = Cursors.Wait;

                        try
                        {
                            if (this.Item.TableauRapports != null && this.Item.TableauRapports.Count > 0)
                            {
                                bool suppressionResultatOk = await _dataService.SupprimerResultatStatutRem(Item);
                                bool suppressionOptimise = await _dataService.SupprimerOptimisationStatutRem(Item);

                                // The last screen is recorded whatever the two deletions returned,
                                // before their results are checked.
                                Item.DernierEcransSauvegarder = "StatutREM_RecEnv";
                                await _dataService.SauvegarderDernerEcran(Item, "StatutREM_RecEnv");

                                // Both results are already awaited, so the non-short-circuit &
                                // only combines them: navigation needs both to be true.
                                if (suppressionResultatOk & suppressionOptimise)
                                {
                                    ViewModelLocator.MainWindowVM.ResetWindowOpacity();

                                    TextIsBusy = string.Empty;
                                    IsBusy = false;

                                    Mouse.OverrideCursor = Cursors.Arrow;
                                    ViewModelLocator.StatutREMVM.MovePreviousCommand.Execute(null);
                                }
                                else
                                {
                                    ViewModelLocator.MainWindowVM.ResetWindowOpacity();

                                    TextIsBusy = string.Empty;
                                    IsBusy = false;

                                    Mouse.OverrideCursor = Cursors.Arrow;
                                    _notificationService.Show(string.Empty, "Erreur lors de la suppression des résultats de l'étude.", "/TortaTix;component/images/warning.png");
                                }
                            }
                            else
                            {
                                ViewModelLocator.MainWindowVM.ResetWindowOpacity();

                                TextIsBusy = string.Empty;
                                IsBusy = false;

                                Mouse.OverrideCursor = Cursors.Arrow;
                                ViewModelLocator.StatutREMVM.MovePreviousCommand.Execute(null);
                            }
                        }
                        catch (Exception ex)
                        {
                            Helpers.LogHelper.MessageError(ex);

                            ViewModelLocator.MainWindowVM.ResetWindowOpacity();

                            TextIsBusy = string.Empty;
                            IsBusy = false;

                            Mouse.OverrideCursor = Cursors.Arrow;
                        }
                    }));
            }
        }

        private GalaSoft.MvvmLight.Command.RelayCommand<object> _openPopupTableauCommand;
        public GalaSoft.MvvmLight.Command.RelayCommand<object> OpenPopupTableauCommand
        {
            get
            {
                return _openPopupTableauCommand
                    ?? (_openPopupTableauCommand = new GalaSoft.MvvmLight.Command.RelayCommand<object>(
                    objet =>
                    {
                        ViewModelLocator.MainWindowVM.ChangeWindowOpacity();

                        // Unboxing requires a boxed TypeTableau; any other argument, null
                        // included, throws here before the popup opens.
                        TypeTableau type = (TypeTableau)objet;
                        Helpers.STATUTREM.StatutRemTableauSynthese statutRemTableauSynthese = new Helpers.STATUTREM.StatutRemTableauSynthese(_notificationService);
                        // The window opacity is reset only after OpenPopupTableau returns.
                        statutRemTableauSynthese.OpenPopupTableau(type, Item);

                        ViewModelLocator.MainWindowVM.ResetWindowOpacity();
                    }));
            }
        }

        private GalaSoft.MvvmLight.Command.RelayCommand<GRAPHIQUES_SYNTHESE> _openGraphiqueSyntheseCommand;
        public GalaSoft.MvvmLight.Command.RelayCommand<GRAPHIQUES_SYNTHESE> OpenGaphiqueSyntheseCommand
        {
            get
            {
                return _openGraphiqueSyntheseCommand
                    ?? (_openGraphiqueSyntheseCommand = new GalaSoft.MvvmLight.Command.RelayCommand<GRAPHIQUES_SYNTHESE>(ExecuteOpenGaphiqueSyntheseCommand));
            }
        }

        private GalaSoft.MvvmLight.Command.RelayCommand<object> _OpenDetailCoutEntreprise;
        public GalaSoft.MvvmLight.Command.RelayCommand<object> OpenDetailCoutEntreprise
        {
            get
            {
                return _OpenDetailCoutEntreprise
                    ?? (_OpenDetailCoutEntreprise = new GalaSoft.MvvmLight.Command.RelayCommand<object>(
                    objet =>
                    {
                        // The command parameter must be a Hypothese or null; any other type throws
                        // InvalidCastException. The same rule applies to the two weather popup
                        // commands below.
                        Hypothese hypothese = (Hypothese)objet;
                        this.ExecuteOpenPopupDetailCalculCoutEntreprise(hypothese);
                    }));
            }
        }

        private GalaSoft.MvvmLight.Command.RelayCommand<object> _openPopupMeteoPrestationsRetraite;
        public GalaSoft.MvvmLight.Command.RelayCommand<object> OpenPopupMeteoPrestationsRetraite
        {
            get
            {
                return _openPopupMeteoPrestationsRetraite
                    ?? (_openPopupMeteoPrestationsRetraite = new GalaSoft.MvvmLight.Command.RelayCommand<object>(
                    objet =>
                    {
                        Hypothese hypothese = (Hypothese)objet;
                        this.ExecuteOpenPopupMeteoPrestationsRetraite(hypothese);
                    }));
            }
        }

        private GalaSoft.MvvmLight.Command.RelayCommand<object> _openPopupMeteoPrestationsPrevoyance;
        public GalaSoft.MvvmLight.Command.RelayCommand<object> OpenPopupMeteoPrestationsPrevoyance
        {
            get
            {
                return _openPopupMeteoPrestationsPrevoyance
                    ?? (_openPopupMeteoPrestationsPrevoyance = new GalaSoft.MvvmLight.Command.RelayCommand<object>(
                    objet =>
                    {
                        Hypothese hypothese = (Hypothese)objet;
                        this.ExecuteOpenPopupMeteoPrestationsPrevoyance(hypothese);
                    }));
            }
        }
        /// <summary>
        /// Picks the first chart page whose GraphiqueEnCours matches, or null when none does, which
        /// clears every current flag. It then displays the first page with the GRAPHIQUES
        /// identifier, so the chosen chart is known to the view through GraphiqueSyntheseAAfficher
        /// rather than through PageAAfficher.
        /// </summary>
        private void ExecuteOpenGaphiqueSyntheseCommand(GRAPHIQUES_SYNTHESE graphiqueAAfficher)
        {
            EcranSynthese.Graphiques.GraphiqueSynthese graphiqueSyntheseAAfficher = null;

            // IsBusy is set and cleared on the same synchronous pass, with no await in between.
            IsBusy = true;

            foreach (var graph in Pages)
            {
                var gs = graph as EcranSynthese.Graphiques.GraphiqueSynthese;
                if (gs != null && gs.GraphiqueEnCours == graphiqueAAfficher)
                {
                    graphiqueSyntheseAAfficher = gs;
                    break;
                }
            }
            GraphiqueSyntheseAAfficher = graphiqueSyntheseAAfficher;

            var page = Pages.FirstOrDefault(p => p.IdentifiantPage == Model.STATUTREM.PAGES_SYNTHESE.GRAPHIQUES);
            PageAAfficher = page;

            IsBusy = false;

        }

        /// <summary>
        /// Init hands the study, the hypothesis and the window to the popup's view model before
        /// ShowDialog. ShowDialog blocks until the popup closes, so the elapsed seconds sent as
        /// "StatutRemSyntheseViewModel/ExecuteOpenPopupDetailCalculCoutEntreprise" measure how long
        /// the popup stayed open.
        /// </summary>
        public void ExecuteOpenPopupDetailCalculCoutEntreprise(Hypothese hypotheseEnCours)
        {
            Stopwatch stopWatch = Stopwatch.StartNew();

            ViewModelLocator.MainWindowVM.ChangeWindowOpacity();

            Views.UserControls.ucStatutRem.ucPopupDetailCalculCoutEntreprise popupDetailCalculCoutEntreprise = new Views.UserControls.ucStatutRem.ucPopupDetailCalculCoutEntreprise();
            ViewModelLocator.PopupDetailCalculCoutEntrepriseVM.Init(Item, hypotheseEnCours, popupDetailCalculCoutEntreprise);
            popupDetailCalculCoutEntreprise.ShowDialog();

            stopWatch.Stop();
            App.InsightHelper.TrackEvent(new EventTelemetry(nameof(StatutRemSyntheseViewModel) + "/" + nameof(ExecuteOpenPopupDetailCalculCoutEntreprise)), stopWatch.Elapsed.TotalSeconds);

            ViewModelLocator.MainWindowVM.ResetWindowOpacity();
        }

        /// <summary>
        /// Follows the same dim, init, modal show, timing and restore sequence as the cost detail
        /// popup, under its own telemetry event name.
        /// </summary>
        public void ExecuteOpenPopupMeteoPrestationsRetraite(Hypothese hypotheseEnCours)
        {
            Stopwatch stopWatch = Stopwatch.StartNew();

            ViewModelLocator.MainWindowVM.ChangeWindowOpacity();

            Views.UserControls.ucStatutRem.ucPopupMeteoPrestationsRetraite popupMeteoPrestationsRetraite = new Views.UserControls.ucStatutRem.ucPopupMeteoPrestationsRetraite();
            ViewModelLocator.PopupMeteoPrestationsRetraiteVM.Init(Item, hypotheseEnCours, popupMeteoPrestationsRetraite);
            popupMeteoPrestationsRetraite.ShowDialog();

            stopWatch.Stop();
            App.InsightHelper.TrackEvent(new EventTelemetry(nameof(StatutRemSyntheseViewModel) + "/" + nameof(ExecuteOpenPopupMeteoPrestationsRetraite)), stopWatch.Elapsed.TotalSeconds);

            ViewModelLocator.MainWindowVM.ResetWindowOpacity();
        }

        /// <summary>
        /// Same sequence again, for the benefits popup, with its own telemetry event name.
        /// </summary>
        public void ExecuteOpenPopupMeteoPrestationsPrevoyance(Hypothese hypotheseEnCours)
        {
            Stopwatch stopWatch = Stopwatch.StartNew();

            ViewModelLocator.MainWindowVM.ChangeWindowOpacity();

            Views.UserControls.ucStatutRem.ucPopupMeteoPrestationsPrevoyance popupMeteoPrestationsPrevoyance = new Views.UserControls.ucStatutRem.ucPopupMeteoPrestationsPrevoyance();
            ViewModelLocator.PopupMeteoPrestationsPrevoyanceVM.Init(Item, hypotheseEnCours, popupMeteoPrestationsPrevoyance);
            popupMeteoPrestationsPrevoyance.ShowDialog();

            stopWatch.Stop();
            App.InsightHelper.TrackEvent(new EventTelemetry(nameof(StatutRemSyntheseViewModel) + "/" + nameof(ExecuteOpenPopupMeteoPrestationsPrevoyance)), stopWatch.Elapsed.TotalSeconds);

            ViewModelLocator.MainWindowVM.ResetWindowOpacity();
        }

        #endregion

        #region Methodes

        public override async void NavigateLoaded()
        {
            // Pages is cleared first, so each load rebuilds every page and recomputes the chart
            // data from the current Item.
            Pages.Clear();
            EstBoutonPrecedent = false;

            // Only the summary page receives the notification service and the popup commands it
            // binds to.
            var RESUME = new EcranSynthese.PageContenu
            {
                Id = 1,

                IdentifiantPage = PAGES_SYNTHESE.RESUME,
                NotificationService = _notificationService,
                OpenPopupTableauCommand = this.OpenPopupTableauCommand,
                OpenDetailCoutEntreprise = this.OpenDetailCoutEntreprise,
                OpenPopupMeteoPrestationsRetraite = this.OpenPopupMeteoPrestationsRetraite,
                OpenPopupMeteoPrestationsPrevoyance = this.OpenPopupMeteoPrestationsPrevoyance
            };

            var RECAPITULATIF = new EcranSynthese.PageContenu()
            {
                Id = 15,
                IdentifiantPage = PAGES_SYNTHESE.RAPPORTS
            };

            Pages.Add(RESUME);
            Pages.Add(RECAPITULATIF);

            // Enum.GetValues returns one entry per name, so two names sharing a value would appear
            // twice; the Any check below keeps a single page per value. The synthesis builds the
            // strategic-analysis charts, up to CAPITAL_DECES: the other charts have no title or data here.
            foreach (var graphique in ((GRAPHIQUES_SYNTHESE[])Enum.GetValues(typeof(GRAPHIQUES_SYNTHESE))).Where(valeur => valeur <= GRAPHIQUES_SYNTHESE.CAPITAL_DECES))
            {
                // On teste si la page est déjà existante (le graphique existe déjà)
                if (!Pages.Any(p =>
                {
                    var gs = p as EcranSynthese.Graphiques.GraphiqueSynthese;
                    return gs != null && gs.GraphiqueEnCours == graphique;
                }))
                {
                    var pageGraphiqueSynthese = new EcranSynthese.Graphiques.GraphiqueSynthese()
                    {
                        Id = 8,
                        IdentifiantPage = PAGES_SYNTHESE.GRAPHIQUES,
                        GraphiqueName = EcranSynthese.Graphiques.GraphiqueItems.GetGraphiqueName(graphique),
                        GraphiqueEnCours = graphique
                    };
                    // Only the retirement benefits chart gives series 2 its own axis; all other
                    // charts can fold series 2 into axis 1.
                    if (pageGraphiqueSynthese.GraphiqueEnCours == GRAPHIQUES_SYNTHESE.PRESTATIONS_RETRAITE)
                    {
                        pageGraphiqueSynthese.IsSecondAxisVisible = true;
                    }

                    // Fills Datas from the study for this chart kind; every bound below is derived
                    // from it.
                    pageGraphiqueSynthese.GenererDatas(this.Item, pageGraphiqueSynthese.GraphiqueEnCours);


                    // With no data, the bounds keep their defaults and the page is still added;
                    // GenereGraphicsInImage then skips it.
                    if (pageGraphiqueSynthese.Datas != null && pageGraphiqueSynthese.Datas.Any())
                    {
                        double valeurMinimale1 = pageGraphiqueSynthese.Datas.Min(d => d.Value1);
                        double valeurMaximale1 = pageGraphiqueSynthese.Datas.Max(d => d.Value1);

                        pageGraphiqueSynthese.MinimumValue1 = pageGraphiqueSynthese.CalculerMinimum(valeurMinimale1);
                        pageGraphiqueSynthese.MaximumValue1 = pageGraphiqueSynthese.CalculerMaximum(valeurMaximale1);

                        var valeurMaximale = pageGraphiqueSynthese.Datas.Max(d => d.YValue);

                        // Series 2 is considered only when every point defines Value2, so a single
                        // UNDEFINED point leaves series 2 hidden and its values unused.
                        var areValue2Defined = pageGraphiqueSynthese.Datas.All(d => d.KIND_GRAPH_VALUE2 != GraphiqueData.KIND_OF_GRAPH_VALUE.AUCUNE);
                        if (areValue2Defined)
                        {
                            double valeurMinimale2 = pageGraphiqueSynthese.Datas.Min(d => d.Value2);

                            double valeurMaximale2 = pageGraphiqueSynthese.Datas.Max(d => d.Value2);
                            if (pageGraphiqueSynthese.IsSecondAxisVisible)
                            {
                                pageGraphiqueSynthese.MinimumValue2 = pageGraphiqueSynthese.CalculerMinimum(valeurMinimale2);
                                pageGraphiqueSynthese.MaximumValue2 = pageGraphiqueSynthese.CalculerMaximum(valeurMaximale2);
                            }
                            else
                            {
                                // Series 2 shares axis 1 here, so the axis must fit both series.
                                // For example, if CalculerMaximum returns 100 for series 1 and 150
                                // for series 2, MaximumValue1 becomes 150.
                                pageGraphiqueSynthese.MaximumValue1 = Math.Max(pageGraphiqueSynthese.MaximumValue1, pageGraphiqueSynthese.CalculerMaximum(valeurMaximale2));
                                pageGraphiqueSynthese.MinimumValue1 = Math.Min(pageGraphiqueSynthese.MinimumValue1, pageGraphiqueSynthese.CalculerMinimum(valeurMinimale2));
                            }

                            pageGraphiqueSynthese.IsSerie2Visible = true;
                        }
                    }

                    Pages.Add(pageGraphiqueSynthese);
                }
            }

            // Awaited before the summary is shown; since GenerateGraphique runs synchronously,
            // every chart image is written on this thread before the next line.
            await this.GenereGraphicsInImage();

            // First cannot fail here because the summary page was added above.
            PageAAfficher = Pages.First(p => p.IdentifiantPage == PAGES_SYNTHESE.RESUME);
        }

        #endregion

    }
}
