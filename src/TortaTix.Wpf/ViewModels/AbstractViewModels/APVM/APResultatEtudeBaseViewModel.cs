/*
 * Builds the results screen of a protection study and saves its charts as images for the report.
 * On each navigation it reads the client's answers and the latest computed result of the current
 * hypothesis, and renders five stacked-column charts off screen as PNG files. It then fills the
 * summary tiles and the on-screen chart for the category the user picks. Every amount is looked up
 * by numeric id, either in the study's or hypothesis's answers or in the result's rubrics, and
 * each lookup has one id set for salaried clients and another for the rest, chosen by EstSalarie.
 * SelectedHypothese, EstSalarie, NombreEnfants and SituationMatrimoniale must be set, as
 * NavigateLoaded does, before any tile or series is built. The saved images and the screen share
 * the GetSeries* builders, except the two death-annuity charts, which the screen builds again in
 * GetGraphRenteConjoint and GetGraphRenteOrphelin.
 */
using Welvovo.Controls.Base.Extensions;
using Welvovo.Model.Entity;

using GalaSoft.MvvmLight.Command;


using MvvmDialogs;

using Syncfusion.UI.Xaml.Charts;

using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.IO;
using System.Linq;
using System.Windows;
using System.Windows.Media;

namespace TortaTix.Wpf.ViewModels.AbstractViewModels.APVM
{
    /// <summary>
    /// Subclasses choose their chart tooltip template through their runtime type name, as
    /// CreateStackingColumnSeries shows. The study exposed as Item supplies the Reponses, IdClient,
    /// Id and HypotheseEnCours that every lookup and saved file name depends on.
    /// </summary>
    public abstract class APResultatEtudeBaseViewModel : NavigationFrameViewModel<Etude>
    {
        /// <summary>
        /// These titles serve three purposes: command parameters sent by the view to
        /// SelectedContentCommand, keys of SauvegarderGraphique and keys of GetSeries. The two
        /// annuity charts use the literals "Décès en rente" and "Rente orphelin" instead, so a
        /// change of text must be made at every switch that matches it or the branch silently stops
        /// being taken.
        /// </summary>
        public const string IJTitre = "Indemnités journalières";
        public const string InvalTitre = "Invalidité";
        public const string RenteConjointTitre = "Rente conjoint";
        public const string CapitalDecesTitre = "Capital décès";

        #region Properties public

        /// <summary>
        /// Returns the result with the highest Id among the selected hypothesis's results,
        /// recomputed on every read. SelectedHypothese must be set and must hold at least one
        /// result, because Last throws on an empty sequence; e.g. results with ids 3, 9 and 5 yield
        /// the one with id 9.
        /// </summary>
        public ResultatHypothese ResultatHypothese
        {
            get
            {
                return SelectedHypothese
                  .ResultatHypothese
                  .OrderBy(resH => resH.Id)
                  .Last();
            }
        }

        /// <summary>
        /// Holds the description text of the client's marital status. Tiles and visibility compare
        /// it with the exact literal "Célibataire", so only that text hides the spouse content.
        /// </summary>
        public string SituationMatrimoniale { get; set; }
        /// <summary>
        /// Child count taken from answer 476 and truncated to int; a missing answer counts as "0",
        /// which collapses the orphan chart and drops the orphan tile.
        /// </summary>
        public int? NombreEnfants { get; set; }
        /// <summary>
        /// True only when answer 145 has the value "1"; a missing answer makes it false. Every
        /// series, tile and ideal-cover method picks its id set from this flag.
        /// </summary>
        public bool EstSalarie { get; set; }
        /// <summary>
        /// Raw tile amounts written by SetTitleTuile on every LoadTuiles; they raise no change
        /// notification, so the view only sees them through the tile lists rebuilt from them.
        /// </summary>
        public double TitleTuileIJCouvertureExistante { get; set; }
        public double TitleTuileIJManquantes { get; set; }
        public double TitleTuileInvalTotaleManquantes { get; set; }
        public double TitleTuileInvalPartielleManquantes { get; set; }
        public double TitleTuileRenteConjointManquante { get; set; }
        public double TitleTuileRenteOphelinManquante { get; set; }
        public double TitleTuileCapitalDCManquant { get; set; }

        /// <summary>
        /// Ideal-cover amounts written by SetCouvertureIdeale. GetTauxRemplacement divides by
        /// CouvertureIdealeIJ, and the GetGraph* methods round these values into CouvertureIdeale
        /// and CouvertureIdeale2.
        /// </summary>
        public double CouvertureIdealeCapitalDC { get; set; }
        public double CouvertureIdealeIJ { get; set; }
        public double CouvertureIdealeInval { get; set; }
        public double CouvertureIdealeRenteConjoint { get; set; }
        public double CouvertureIdealeRenteOrphelin { get; set; }

        /// <summary>
        /// Assigned once in NavigateLoaded from the child count; as a plain auto-property it raises
        /// no PropertyChanged, so later assignments reach the view only through a fresh binding
        /// evaluation.
        /// </summary>
        public Visibility VisibilityRenteOrphan { get; set; }
        
        /// <summary>
        /// Starts collapsed, and no method of this class changes it.
        /// </summary>
        private Visibility _visisibilityButtonHypothese = Visibility.Collapsed;
        public Visibility VisisibilityButtonHypothese
        {
            get
            {
                return _visisibilityButtonHypothese;
            }
            set
            {
                // A same-value assignment returns early, so bindings are notified only on a real
                // change; every notifying property below follows this pattern.
                if (_visisibilityButtonHypothese == value)
                {
                    return;
                }
                _visisibilityButtonHypothese = value;
                RaisePropertyChanged(VisisibilityButtonHypothesePropertyName);
            }
        }

        public const string VisisibilityButtonHypothesePropertyName = "VisisibilityButtonHypothese";

        /// <summary>
        /// ExecuteSelectedContentCommand collapses this for every category except "Décès en rente",
        /// where GetVisibilityRenteConjoint decides from the marital status.
        /// </summary>
        private Visibility _visibilityRenteConjoint;
        /// <summary>
        /// Sets and gets the VisibilityRenteConjoint property.
        /// Changes to that property's value raise the PropertyChanged event. 
        /// </summary>
        public Visibility VisibilityRenteConjoint
        {
            get
            {
                return _visibilityRenteConjoint;
            }

            set
            {
                if (_visibilityRenteConjoint == value)
                {
                    return;
                }

                _visibilityRenteConjoint = value;
                RaisePropertyChanged(VisibilityRenteConjointPropertyName);
            }
        }

        /// <summary>
        /// The <see cref="VisibilityRenteConjoint" /> property's name.
        /// </summary>
        public const string VisibilityRenteConjointPropertyName = "VisibilityRenteConjoint";

        /// <summary>
        /// Visible for IJ, invalidity and death capital. For "Décès en rente" it follows the child
        /// count, so a client with no children gets no ideal-cover reference on the annuity screen.
        /// </summary>
        private Visibility _visibilityCouvertureIdeale;
        /// <summary>
        /// Sets and gets the VisibilityCouvertureIdeale property.
        /// Changes to that property's value raise the PropertyChanged event. 
        /// </summary>
        public Visibility VisibilityCouvertureIdeale
        {
            get
            {
                return _visibilityCouvertureIdeale;
            }

            set
            {
                if (_visibilityCouvertureIdeale == value)
                {
                    return;
                }

                _visibilityCouvertureIdeale = value;
                RaisePropertyChanged(VisibilityCouvertureIdealePropertyName);
            }
        }

        /// <summary>
        /// The <see cref="VisibilityCouvertureIdeale" /> property's name.
        /// </summary>
        public const string VisibilityCouvertureIdealePropertyName = "VisibilityCouvertureIdeale";

        private double _widthWindow;
        /// <summary>
        /// Sets and gets the WidthWindow property.
        /// Changes to that property's value raise the PropertyChanged event. 
        /// </summary>
        public double WidthWindow
        {
            get
            {
                return _widthWindow;
            }

            set
            {
                if (_widthWindow == value)
                {
                    return;
                }

                _widthWindow = value;
                RaisePropertyChanged(WidthWindowPropertyName);
            }
        }

        /// <summary>
        /// The <see cref="WidthWindow" /> property's name.
        /// </summary>
        public const string WidthWindowPropertyName = "WidthWindow";

        private Visibility _visibilityNotrePropositionLegende;

        public Visibility VisibilityNotrePropositionLegende
        {
            get
            {
                return _visibilityNotrePropositionLegende;
            }

            set
            {
                if (_visibilityNotrePropositionLegende == value)
                {
                    return;
                }

                _visibilityNotrePropositionLegende = value;
                RaisePropertyChanged(VisibilityNotrePropositionLegendePropertyName);
            }
        }

        public const string VisibilityNotrePropositionLegendePropertyName = "VisibilityNotrePropositionLegende";

        #endregion Properties public


        #region Services
        /// <summary>
        /// _dataService supplies the client record read in NavigateLoaded; _moteurHtmlService
        /// supplies the type prefixes that start each saved chart's file name.
        /// </summary>
        private readonly TortaTix.Wpf.Services.Interfaces.IDataService _dataService;
        private readonly IDialogService _dialogService;
        private readonly TortaTix.Wpf.Services.Interfaces.IMoteurHtmlService _moteurHtmlService;
        #endregion

        #region Ctor
        /// <summary>
        /// Initializes a new instance of the APResultatEtudeBaseViewModel class.
        /// </summary>
        protected APResultatEtudeBaseViewModel(TortaTix.Wpf.Services.Interfaces.IDataService dataService, IDialogService dialogService, TortaTix.Wpf.Services.Interfaces.IMoteurHtmlService moteurHtmlService)
        {
            _dataService = dataService;
            _dialogService = dialogService;
            _moteurHtmlService = moteurHtmlService;
        }
        #endregion

       
        #region Relay Commands
        /// <summary>
        /// Created on first read and cached. The false argument is MVVM Light's keepTargetAlive
        /// flag, so the command keeps only a weak reference to the method it runs.
        /// </summary>
        private RelayCommand _documentsCommand;
        public RelayCommand DocumentsCommand
        {
            get
            {
                return _documentsCommand ??
                    (_documentsCommand = new RelayCommand(ExecuteDocumentsCommand, false));
            }
        }

        /// <summary>
        /// Hands the current study Item to the shared navigation service, which opens the report
        /// generation page; the two flags are passed unchanged.
        /// </summary>
        private async void ExecuteDocumentsCommand()
        {
            Navigation.NavigationService.Instance.NavigateRapportAP(typeof(Views.Pages.GenerationRapportVNext), Item, true, false);
        }

        private RelayCommand _nextCommand;
        public RelayCommand NextCommand
        {
            get
            {
                return _nextCommand ??
                    (_nextCommand = new RelayCommand(
                        async () =>
                        {
                            // The flag is set before the audit view model advances, so it is
                            // already true when the next step runs.
                            EstValidee = true;
                            ViewModelLocator.AuditPrevoyanceVM.MoveNextCommand.Execute(null);
                        },
                        false));

            }
        }

        /// <summary>
        /// MethodeSauvegarderGraphique assigns this from Item.HypotheseEnCours. ResultatHypothese
        /// and every proposal amount read from it, so it must be set before any tile or series is
        /// built.
        /// </summary>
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

        public const string SelectedHypothesePropertyName = "SelectedHypothese";

        /// <summary>
        /// Text of the rounded ideal cover for the chart being shown. Each GetGraph* method writes
        /// it except the spouse chart, which writes CouvertureIdeale2; on the annuity screen it
        /// therefore holds the orphan value.
        /// </summary>
        private string _couvertureIdeale = string.Empty;

        public string CouvertureIdeale
        {
            get
            {
                return _couvertureIdeale;
            }

            set
            {
                if (_couvertureIdeale == value)
                {
                    return;
                }

                _couvertureIdeale = value;
                RaisePropertyChanged(CouvertureIdealePropertyName);
            }
        }

        public const string CouvertureIdealePropertyName = "CouvertureIdeale";

        /// <summary>
        /// Written only by GetGraphRenteConjoint, so the spouse reference has its own field and
        /// does not overwrite the orphan reference in CouvertureIdeale.
        /// </summary>
        private string _couvertureIdeale2 = string.Empty;

        public string CouvertureIdeale2
        {
            get
            {
                return _couvertureIdeale2;
            }

            set
            {
                if (_couvertureIdeale2 == value)
                {
                    return;
                }

                _couvertureIdeale2 = value;
                RaisePropertyChanged(CouvertureIdeale2PropertyName);
            }
        }

        public const string CouvertureIdeale2PropertyName = "CouvertureIdeale2";

        private Views.UserControls.ucAP.ucAPPopupIJ _graph;

        public Views.UserControls.ucAP.ucAPPopupIJ Graph
        {
            get
            {
                return _graph;
            }

            set
            {
                if (_graph == value)
                {
                    return;
                }

                _graph = value;
                RaisePropertyChanged(GraphPropertyName);
            }
        }

        public const string GraphPropertyName = "Graph";

        /// <summary>
        /// Series of the main chart. GetGraphIJ, GetGraphInval and GetGraphDC replace the whole
        /// collection rather than changing it, so the setter's notification is what tells the bound
        /// chart to redraw.
        /// </summary>
        private ChartSeriesCollection _stackColumnSeries = new ChartSeriesCollection();

        public ChartSeriesCollection StackColumnSeries
        {
            get
            {
                return _stackColumnSeries;
            }

            set
            {
                if (_stackColumnSeries == value)
                {
                    return;
                }

                _stackColumnSeries = value;
                RaisePropertyChanged(StackColumnSeriesPropertyName);
            }
        }

        public const string StackColumnSeriesPropertyName = "StackColumnSeries";

        /// <summary>
        /// Starts null and is set only on the "Décès en rente" screen, by GetGraphRenteConjoint.
        /// </summary>
        private ChartSeriesCollection _stackSeriesColumnConjoint;

        public ChartSeriesCollection StackColumnSeriesConjoint
        {
            get
            {
                return _stackSeriesColumnConjoint;
            }

            set
            {
                if (_stackSeriesColumnConjoint == value)
                {
                    return;
                }

                _stackSeriesColumnConjoint = value;
                RaisePropertyChanged(StackColumnSeriesConjointPropertyName);
            }
        }

        public const string StackColumnSeriesConjointPropertyName = "StackColumnSeriesConjoint";

        /// <summary>
        /// Holds the orphan-annuity chart; starts null and is set only by GetGraphRenteOrphelin.
        /// </summary>
        private ChartSeriesCollection _stackColumnSerires2;

        public ChartSeriesCollection StackColumnSeries2
        {
            get
            {
                return _stackColumnSerires2;
            }

            set
            {
                if (_stackColumnSerires2 == value)
                {
                    return;
                }

                _stackColumnSerires2 = value;
                RaisePropertyChanged(StackColumnSeries2PropertyName);
            }
        }

        public const string StackColumnSeries2PropertyName = "StackColumnSeries2";

        private List<object> _datas;

        public List<object> Datas
        {
            get
            {
                return _datas;
            }

            set
            {
                if (_datas == value)
                {
                    return;
                }

                _datas = value;
                RaisePropertyChanged(DatasPropertyName);
            }
        }

        public const string DatasPropertyName = "Datas";

        /// <summary>
        /// Heading of the results area; each SetContent* method writes its category's text before
        /// the chart is built.
        /// </summary>
        private string _titreResultat = string.Empty;

        public string TitreResultat
        {
            get
            {
                return _titreResultat;
            }

            set
            {
                if (_titreResultat == value)
                {
                    return;
                }

                _titreResultat = value;
                RaisePropertyChanged(TitreResultatPropertyName);
            }
        }

        public const string TitreResultatPropertyName = "TitreResultat";

        /// <summary>
        /// LoadTuiles replaces all tile lists on every category change. The new tiles start without
        /// the highlight background, so the previous selection's highlight disappears.
        /// </summary>
        private List<Welvovo.Controls.VNext.ControlesUtilisateur.Models.TuileResultat> listTuileIJ = new List<Welvovo.Controls.VNext.ControlesUtilisateur.Models.TuileResultat>();

        public List<Welvovo.Controls.VNext.ControlesUtilisateur.Models.TuileResultat> ListTuilesIJ
        {
            get
            {
                return listTuileIJ;
            }

            set
            {
                if (listTuileIJ == value)
                {
                    return;
                }

                listTuileIJ = value;
                RaisePropertyChanged(ListTuilesIJPropertyName);
            }
        }

        public const string ListTuilesIJPropertyName = "ListTuilesIJ";

        private List<Welvovo.Controls.VNext.ControlesUtilisateur.Models.TuileResultat> _listTuilesInval = new List<Welvovo.Controls.VNext.ControlesUtilisateur.Models.TuileResultat>();

        public List<Welvovo.Controls.VNext.ControlesUtilisateur.Models.TuileResultat> ListTuilesInval
        {
            get
            {
                return _listTuilesInval;
            }

            set
            {
                if (_listTuilesInval == value)
                {
                    return;
                }

                _listTuilesInval = value;
                RaisePropertyChanged(ListTuilesInvalPropertyName);
            }
        }

        public const string ListTuilesInvalPropertyName = "ListTuilesInval";

        private List<Welvovo.Controls.VNext.ControlesUtilisateur.Models.TuileResultat> _listTuilesDC = new List<Welvovo.Controls.VNext.ControlesUtilisateur.Models.TuileResultat>();

        public List<Welvovo.Controls.VNext.ControlesUtilisateur.Models.TuileResultat> ListTuilesDC
        {
            get
            {
                return _listTuilesDC;
            }

            set
            {
                if (_listTuilesDC == value)
                {
                    return;
                }

                _listTuilesDC = value;
                RaisePropertyChanged(ListTuilesDCPropertyName);
            }
        }

        public const string ListTuilesDCPropertyName = "ListTuilesDC";

        private Visibility _visibilityBandeauResultatConjoint;

        public Visibility VisibilityBandeauResultatConjoint
        {
            get
            {
                return _visibilityBandeauResultatConjoint;
            }

            set
            {
                if (_visibilityBandeauResultatConjoint == value)
                {
                    return;
                }

                _visibilityBandeauResultatConjoint = value;
                RaisePropertyChanged(VisibilityBandeauResultatConjointPropertyName);
            }
        }

        public const string VisibilityBandeauResultatConjointPropertyName = "VisibilityBandeauResultatConjoint";

        private List<Welvovo.Controls.VNext.ControlesUtilisateur.Models.TuileResultat> _listTuilesConjoint = new List<Welvovo.Controls.VNext.ControlesUtilisateur.Models.TuileResultat>();

        public List<Welvovo.Controls.VNext.ControlesUtilisateur.Models.TuileResultat> ListTuilesConjoint
        {
            get
            {
                return _listTuilesConjoint;
            }

            set
            {
                if (_listTuilesConjoint == value)
                {
                    return;
                }

                _listTuilesConjoint = value;
                // The spouse/orphan banner is visible only when at least one tile exists. For
                // example, a client whose status is "Célibataire" and who has no children gets an
                // empty list, and the banner collapses. Visibility is assigned before the list's
                // notification, so both values are current when the view reacts.
                VisibilityBandeauResultatConjoint = ((value.Count > 0) ? Visibility.Visible : Visibility.Collapsed);
                RaisePropertyChanged(ListTuilesConjointPropertyName);
            }
        }

        public const string ListTuilesConjointPropertyName = "ListTuilesConjoint";
        #endregion Properties public

        #region Converetrs
        /// <summary>
        /// One converter instance formats every tile amount; it receives the rounded value as text,
        /// and its result is followed by a euro sign.
        /// </summary>
        private readonly Converters.ThousandSeparatorConverter _thousandSeparatorConverter = new Converters.ThousandSeparatorConverter();
        #endregion Converetrs

        #region Couleurs Graph
        /// <summary>
        /// These brushes are read from the application resources when the instance is built, so the
        /// resources must already be loaded. The same four brushes colour the matching stack in
        /// every chart.
        /// </summary>
        public Brush CouleurRegimeObligatoire { get; set; } = (Brush)Application.Current.Resources["ColorBrushTorverenBleuVert"];

        public Brush CouleurContratsSouscrits { get; set; } = (Brush)Application.Current.Resources["ColorBrushTorverenJaune400"];

        public Brush CouleurNotreProposition { get; set; } = (Brush)Application.Current.Resources["ColorBrushTorverenBleuVertClair"];

        public Brush CouleurRestantAGarantir { get; set; } = (Brush)Application.Current.Resources["ColorBrushTorverenGrisMoyen"];
        #endregion

        #region Brush Label
        /// <summary>
        /// CouleurLabelTuilePositif marks a tile whose amount rounds to zero, or a replacement rate
        /// of 100 % or more; every other tile, including negative amounts, gets
        /// CouleurLabelTuileNegatif.
        /// </summary>
        public Brush CouleurLabelRestantAGarantir { get; set; } = Brushes.White;

        public Brush CouleurLabelTuileNegatif { get; set; } = (Brush)Application.Current.Resources["ColorBrushTorverenOrange500"];

        public Brush CouleurLabelTuilePositif { get; set; } = (Brush)Application.Current.Resources["ColorBrushCouleurDominante"];
        #endregion

        #region Libelle Graph
        /// <summary>
        /// Legend texts for the invalidity and death-capital charts only; the IJ and annuity charts
        /// pass their own literal legend texts such as "Regime obligatoire".
        /// </summary>
        public string LabelRegimeObligatoire { get; set; } = "Régime obligatoire";

        public string LabelContratsSouscrits { get; set; } = "Contrats déjà souscrits";

        public string LabelNotreProposition { get; set; } = "Nouveaux contrats";

        public string LabelRestantAGarantir { get; set; } = "Besoins à garantir";

        #endregion

        #region Content selected & events
        /// <summary>
        /// The string parameter must equal one of the title constants or "Décès en rente";
        /// ExecuteSelectedContentCommand ignores any other text.
        /// </summary>
        private RelayCommand<string> _selectedContentCommand;

        public RelayCommand<string> SelectedContentCommand
        {
            get
            {
                return _selectedContentCommand ?? (_selectedContentCommand = new RelayCommand<string>(ExecuteSelectedContentCommand, false));
            }
        }

        /// <summary>
        /// Rebuilds every tile list first, which drops the highlight of the previous category. It
        /// then sets the visibilities, highlights the chosen tiles and fills the chosen chart. An
        /// unknown title still rebuilds the tiles but leaves the headings and charts unchanged.
        /// </summary>
        private void ExecuteSelectedContentCommand(string titre)
        {
            LoadTuiles();
            switch (titre)
            {
                case IJTitre:
                    {
                        VisibilityCouvertureIdeale = Visibility.Visible;
                        VisibilityRenteConjoint = Visibility.Collapsed;
                        SetContentForIJ();
                        return;
                    }

                case InvalTitre:
                    {
                        VisibilityCouvertureIdeale = Visibility.Visible;
                        VisibilityRenteConjoint = Visibility.Collapsed;
                        SetContentForInval();
                        return;
                    }

                case CapitalDecesTitre:
                    {
                        VisibilityCouvertureIdeale = Visibility.Visible;
                        VisibilityRenteConjoint = Visibility.Collapsed;
                        SetContentCapitalDC();
                        return;
                    }

                // On the annuity screen the ideal-cover reference follows the child count and the
                // spouse chart follows the marital status. Both annuity charts are rebuilt even
                // when one of them is hidden.
                case "Décès en rente":
                    {
                        VisibilityCouvertureIdeale = GetVisibilityRenteOrphan();
                        VisibilityRenteConjoint = GetVisibilityRenteConjoint();
                        SetContentRenteConjoint();
                        return;
                    }
            }
        }

        /// <summary>
        /// Highlights every tile of the freshly built spouse/orphan list, then fills
        /// StackColumnSeriesConjoint and StackColumnSeries2. StackColumnSeries keeps the series of
        /// the previous category.
        /// </summary>
        private void SetContentRenteConjoint()
        {
            TitreResultat = "Décès en rente";
            foreach (var item in ListTuilesConjoint)
            {
                // TryFindResource returns null for an absent key, which leaves the tile with no
                // background instead of throwing.
                item.Background = (Brush)System.Windows.Application.Current.TryFindResource("ColorBrushTuileResultatSelected");
            }
            GetGraphRenteConjoint();
            GetGraphRenteOrphelin();
        }

        /// <summary>
        /// Highlights the single death-capital tile and replaces the main chart with the
        /// death-capital column.
        /// </summary>
        private void SetContentCapitalDC()
        {
            TitreResultat = "Montant du capital décès";
            foreach (var item in ListTuilesDC)
            {
                item.Background = (Brush)System.Windows.Application.Current.TryFindResource("ColorBrushTuileResultatSelected");
            }
            GetGraphDC();
        }

        /// <summary>
        /// Highlights both invalidity tiles and builds the three invalidity bands into the main
        /// chart.
        /// </summary>
        private void SetContentForInval()
        {

            TitreResultat = "Montant de l'invalidité";
            foreach (var item in ListTuilesInval)
            {
                item.Background = (Brush)System.Windows.Application.Current.TryFindResource("ColorBrushTuileResultatSelected");
            }
            GetGraphInval();
        }

        /// <summary>
        /// Highlights both IJ tiles and builds the six delay columns into the main chart;
        /// NavigateLoaded opens the screen on this category.
        /// </summary>
        private void SetContentForIJ()
        {
            TitreResultat = "Montant des indemnités journalières maladie";
            foreach (var item in ListTuilesIJ)
            {
                item.Background = (Brush)System.Windows.Application.Current.TryFindResource("ColorBrushTuileResultatSelected");
            }
            GetGraphIJ();
        }
        #endregion
        #region Methods
        /// <summary>
        /// Runs the full load after the base navigation handling, so the charts are rendered and
        /// saved again on every visit to this page.
        /// </summary>
        public override void OnNavigateTo(Navigation.NavigationEventArgs argument)
        {
            base.OnNavigateTo(argument);
            NavigateLoaded();
        }

        /// <summary>
        /// The steps run in a fixed order. EstSalarie is set first because every builder branches
        /// on it, the client and child count come next because the visibilities use them, and the
        /// charts are saved before the default category is shown because saving assigns
        /// SelectedHypothese.
        /// </summary>
        public override void NavigateLoaded()
        {
            // The null-conditional turns a missing answer 145 into a null comparison, so
            // EstSalarie is false in that case.
            EstSalarie = Item.Reponses.FirstOrDefault(rep => rep.CodeQuestion == 145)?.Valeur == "1";

            base.NavigateLoaded();

            // GetClient is expected to return a client for Item.IdClient, because its status is
            // read straight away to fill SituationMatrimoniale.
            var client = _dataService.GetClient(Item.IdClient);
            SituationMatrimoniale = client.SituationMatrimoniale.GetDescription();
            // An answer of "2" converts to 2.0 and the cast gives 2; the cast truncates toward
            // zero, so a fractional answer loses its decimals.
            NombreEnfants = (int)Helpers.ConversionHelper.ConvertStringToDouble(Item.Reponses.FirstOrDefault(rep => rep.CodeQuestion == 476)?.Valeur ?? "0");

            // Both visibilities depend on NombreEnfants and SituationMatrimoniale, which is why
            // they are computed only after both are set.
            VisibilityRenteOrphan = GetVisibilityRenteOrphan();
            VisibilityRenteConjoint = GetVisibilityRenteConjoint();
            MethodeSauvegarderGraphique();
            // Opens on the IJ category, which runs LoadTuiles; by this point SelectedHypothese is
            // set, so ResultatHypothese can be read.
            ExecuteSelectedContentCommand(IJTitre);
        }

        /// <summary>
        /// Renders and saves five images in a fixed order: IJ, invalidity, spouse annuity, orphan
        /// annuity, death capital. If one save throws, SauvegarderGraphique rethrows, the later
        /// images are not written, and NavigateLoaded stops before showing the IJ category.
        /// </summary>
        public void MethodeSauvegarderGraphique()
        {
            // Fixes the selection to the study's current hypothesis; the same hypothesis id also
            // ends every file name written below.
            SelectedHypothese = Item.HypotheseEnCours;
            SauvegarderGraphique(IJTitre, 912d);
            SauvegarderGraphique(InvalTitre, 912d);
            SauvegarderGraphique("Décès en rente", 441d);
            SauvegarderGraphique("Rente orphelin", 441d);
            SauvegarderGraphique(CapitalDecesTitre, 912d);
        }

        /// <summary>
        /// Builds a detached SfChart from the same series builders as the screen, lays it out at
        /// the given width and a fixed height of 300, and saves it under the reports folder. The
        /// file name is the service's type prefix followed by the client, study and hypothesis ids;
        /// e.g. client 12, study 34 and hypothesis 5 give a name ending in .12.34.5.png.
        /// </summary>
        public void SauvegarderGraphique(string titreGraphique, double widthGraphique)
        {
            var chart = new SfChart();
            chart.FontFamily = (FontFamily)Application.Current.Resources["PoliceDemi"];
            chart.Foreground = (Brush)Application.Current.Resources["ColorBrushCouleurDominante"];
            // The folder path is plain string concatenation, so App.PathRapports must end with a
            // separator. Directory.CreateDirectory also creates any parent folders that do not
            // exist.
            var pathFolder = @"AuditPrevoyance\";
            var pathFolderFinal = App.PathRapports + pathFolder;
            if (!Directory.Exists(pathFolderFinal))
                Directory.CreateDirectory(pathFolderFinal);

            // GetSeries reads the same state as the screen, including EstSalarie and
            // SelectedHypothese, so the saved image matches whatever hypothesis is selected at
            // that moment.
            chart.Series = GetSeries(titreGraphique);

            chart.Width = widthGraphique;
            chart.Height = 300;
            // A chart that is never placed in a window has no layout; Measure and Arrange give it
            // its final size so that Save has something to render.
            chart.Measure(new Size(chart.Width, chart.Height));
            chart.Arrange(new Rect(0, 0, chart.Width, chart.Height));
            try
            {
                // A title that matches no case saves nothing, although the chart has already been
                // built and laid out.
                switch (titreGraphique)
                {
                    case IJTitre: chart.Save(Path.Combine(pathFolderFinal, _moteurHtmlService.TypeGraphAPIJ + "." + Item.IdClient.ToString() + "." + Item.Id.ToString() + "." + Item.HypotheseEnCours.Id.ToString() + ".png")); break;
                    case InvalTitre: chart.Save(Path.Combine(pathFolderFinal, _moteurHtmlService.TypeGraphAPInval + "." + Item.IdClient.ToString() + "." + Item.Id.ToString() + "." + Item.HypotheseEnCours.Id.ToString() + ".png")); break;
                    case "Décès en rente": chart.Save(Path.Combine(pathFolderFinal, _moteurHtmlService.TypeGraphAPRenteConj + "." + Item.IdClient.ToString() + "." + Item.Id.ToString() + "." + Item.HypotheseEnCours.Id.ToString() + ".png")); break;
                    case "Rente orphelin": chart.Save(Path.Combine(pathFolderFinal, _moteurHtmlService.TypeGraphAPRenteOrphan + "." + Item.IdClient.ToString() + "." + Item.Id.ToString() + "." + Item.HypotheseEnCours.Id.ToString() + ".png")); break;
                    case CapitalDecesTitre: chart.Save(Path.Combine(pathFolderFinal, _moteurHtmlService.TypeGraphAPDC + "." + Item.IdClient.ToString() + "." + Item.Id.ToString() + "." + Item.HypotheseEnCours.Id.ToString() + ".png")); break;
                }
            }
            catch (Exception ex)
            {
                // The exception is logged and then rethrown, so it still leaves
                // MethodeSauvegarderGraphique and NavigateLoaded.
                Helpers.LogHelper.MessageError(ex);
                throw;
            }
        }
        /// <summary>
        /// Maps a chart title to its builder; an unknown title yields an empty collection rather
        /// than an error.
        /// </summary>
        ChartSeriesCollection GetSeries(string titre)
        {
            switch (titre)
            {
                case IJTitre: return GetSeriesIJ();
                case InvalTitre: return GetSeriesInval();
                case CapitalDecesTitre: return GetSeriesDC();
                case "Décès en rente": return GetSeriesConjoint();
                case "Rente orphelin": return GetSeriesOrphan();
                default: return new ChartSeriesCollection();
            }
        }

        /// <summary>
        /// Builds the single orphan-annuity column for the saved image. Every amount comes from the
        /// result's rubrics, the proposal included. Salaried clients use their own rubric ids and a
        /// mandatory-scheme amount fixed at 0.
        /// </summary>
        ChartSeriesCollection GetSeriesOrphan()
        {
            ObservableCollection<Wpf.Model.APModel.APGraphDatasModel> listData = new ObservableCollection<Wpf.Model.APModel.APGraphDatasModel>();
            if (!EstSalarie)
            {
                listData.Add(new Wpf.Model.APModel.APGraphDecesModel
                {
                    Besoin = "Besoin en rente éducation",
                    MontantContratSouscrits = Helpers.ConversionHelper.ConvertStringToDouble(ResultatHypothese.Rubrique.FirstOrDefault(rub => rub.Id == 516158)?.Valeur ?? "0"),
                    MontantRegimeObligatoire = Helpers.ConversionHelper.ConvertStringToDouble(ResultatHypothese.Rubrique.FirstOrDefault(rub => rub.Id == 277611)?.Valeur ?? "0"),
                    MontantBesoinAGarantir = Helpers.ConversionHelper.ConvertStringToDouble(ResultatHypothese.Rubrique.FirstOrDefault(rub => rub.Id == 277880)?.Valeur ?? "0"),
                    MontantProposition = Helpers.ConversionHelper.ConvertStringToDouble(ResultatHypothese.Rubrique.FirstOrDefault(rub => rub.Id == 516159)?.Valeur ?? "0"),
                    MontantCouvertureIdeale = Helpers.ConversionHelper.ConvertStringToDouble(ResultatHypothese.Rubrique.FirstOrDefault(rub => rub.Id == 278993)?.Valeur ?? "0"),
                });
            }
            else
            {
                listData.Add(new Wpf.Model.APModel.APGraphDecesModel
                {
                    Besoin = "Besoin en rente éducation",
                    MontantContratSouscrits = Helpers.ConversionHelper.ConvertStringToDouble(ResultatHypothese.Rubrique.FirstOrDefault(rub => rub.Id == 516156)?.Valeur ?? "0"),
                    MontantRegimeObligatoire = 0,
                    MontantBesoinAGarantir = Helpers.ConversionHelper.ConvertStringToDouble(ResultatHypothese.Rubrique.FirstOrDefault(rub => rub.Id == 277450)?.Valeur ?? "0"),
                    MontantProposition = Helpers.ConversionHelper.ConvertStringToDouble(ResultatHypothese.Rubrique.FirstOrDefault(rub => rub.Id == 516157)?.Valeur ?? "0"),
                    MontantCouvertureIdeale = Helpers.ConversionHelper.ConvertStringToDouble(ResultatHypothese.Rubrique.FirstOrDefault(rub => rub.Id == 275638)?.Valeur ?? "0"),
                });
            }
            // The four series stack in the order they are added: mandatory scheme, existing
            // contracts, proposal, remaining need. Black label text is used on the contracts and
            // proposal stacks and white on the other two.
            ChartSeriesCollection chartSeriescoll = new ChartSeriesCollection();
            chartSeriescoll.Add(CreateStackingColumnSeries("Besoin", "Regime obligatoire", "MontantRegimeObligatoire", CouleurRegimeObligatoire, Brushes.White, listData));
            chartSeriescoll.Add(CreateStackingColumnSeries("Besoin", "Contrats Souscrits", "MontantContratSouscrits", CouleurContratsSouscrits, Brushes.Black, listData));
            chartSeriescoll.Add(CreateStackingColumnSeries("Besoin", "Notre proposition", "MontantProposition", CouleurNotreProposition, Brushes.Black, listData));
            chartSeriescoll.Add(CreateStackingColumnSeries("Besoin", "Restant à garantir", "MontantBesoinAGarantir", CouleurRestantAGarantir, Brushes.White, listData));
            return chartSeriescoll;
        }

        /// <summary>
        /// Builds the spouse-annuity column for the saved image. Existing contracts come from
        /// answer 592 or 524. The proposal comes from the hypothesis's answer 1381 for non-salaried
        /// clients and 1357 for salaried ones. GetGraphRenteConjoint builds
        /// the same rows for the screen, so the two must change together.
        /// </summary>
        ChartSeriesCollection GetSeriesConjoint()
        {
            ObservableCollection<Wpf.Model.APModel.APGraphDatasModel> listData = new ObservableCollection<Wpf.Model.APModel.APGraphDatasModel>();
            if (!EstSalarie)
            {
                listData.Add(new Wpf.Model.APModel.APGraphDecesModel
                {
                    Besoin = "Besoin en rente conjoint",
                    MontantContratSouscrits = Helpers.ConversionHelper.ConvertStringToDouble(Item.Reponses.FirstOrDefault(rep => rep.CodeQuestion == 592)?.Valeur ?? "0"),
                    MontantRegimeObligatoire = Helpers.ConversionHelper.ConvertStringToDouble(ResultatHypothese.Rubrique.FirstOrDefault(rub => rub.Id == 279011)?.Valeur ?? "0"),
                    MontantBesoinAGarantir = Helpers.ConversionHelper.ConvertStringToDouble(ResultatHypothese.Rubrique.FirstOrDefault(rub => rub.Id == 279010)?.Valeur ?? "0"),
                    MontantProposition = Helpers.ConversionHelper.ConvertStringToDouble(SelectedHypothese.Reponses.FirstOrDefault(rep => rep.CodeQuestion == 1381)?.Valeur ?? "0"),
                    MontantCouvertureIdeale = Helpers.ConversionHelper.ConvertStringToDouble(ResultatHypothese.Rubrique.FirstOrDefault(rub => rub.Id == 278999)?.Valeur ?? "0"),
                });
            }
            else
            {
                listData.Add(new Wpf.Model.APModel.APGraphDecesModel
                {
                    Besoin = "Besoin en rente conjoint",
                    MontantContratSouscrits = Helpers.ConversionHelper.ConvertStringToDouble(Item.Reponses.FirstOrDefault(rep => rep.CodeQuestion == 524)?.Valeur ?? "0"),
                    MontantRegimeObligatoire = 0,
                    MontantBesoinAGarantir = Helpers.ConversionHelper.ConvertStringToDouble(ResultatHypothese.Rubrique.FirstOrDefault(rub => rub.Id == 277433)?.Valeur ?? "0"),
                    MontantProposition = Helpers.ConversionHelper.ConvertStringToDouble(SelectedHypothese.Reponses.FirstOrDefault(rep => rep.CodeQuestion == 1357)?.Valeur ?? "0"),
                    MontantCouvertureIdeale = Helpers.ConversionHelper.ConvertStringToDouble(ResultatHypothese.Rubrique.FirstOrDefault(rub => rub.Id == 275636)?.Valeur ?? "0"),
                });
            }
            ChartSeriesCollection chartSeriescoll = new ChartSeriesCollection();
            chartSeriescoll.Add(CreateStackingColumnSeries("Besoin", "Regime obligatoire", "MontantRegimeObligatoire", CouleurRegimeObligatoire, Brushes.White, listData));
            chartSeriescoll.Add(CreateStackingColumnSeries("Besoin", "Contrats Souscrits", "MontantContratSouscrits", CouleurContratsSouscrits, Brushes.Black, listData));
            chartSeriescoll.Add(CreateStackingColumnSeries("Besoin", "Notre proposition", "MontantProposition", CouleurNotreProposition, Brushes.Black, listData));
            chartSeriescoll.Add(CreateStackingColumnSeries("Besoin", "Restant à garantir", "MontantBesoinAGarantir", CouleurRestantAGarantir, Brushes.White, listData));
            return chartSeriescoll;
        }

        /// <summary>
        /// Builds three columns, one per invalidity band, read from the result's rubrics and the
        /// hypothesis's answers. All three rows share one ideal-cover rubric. For salaried clients
        /// the first band's mandatory-scheme amount is fixed at 0, while the other two bands read
        /// rubrics.
        /// </summary>
        ChartSeriesCollection GetSeriesInval()
        {
            ObservableCollection<Wpf.Model.APModel.APGraphDatasModel> listData = new ObservableCollection<Wpf.Model.APModel.APGraphDatasModel>();
            if (!EstSalarie)
            {
                listData.Add(new Wpf.Model.APModel.APGraphInvalModel
                {
                    TauxInvalidite = "Invalidité de 33% à 66%",
                    MontantContratSouscrits = Helpers.ConversionHelper.ConvertStringToDouble(Item.Reponses.FirstOrDefault(rep => rep.CodeQuestion == 600)?.Valeur ?? "0"),
                    MontantRegimeObligatoire = Helpers.ConversionHelper.ConvertStringToDouble(ResultatHypothese.Rubrique.FirstOrDefault(rub => rub.Id == 277168)?.Valeur ?? "0"),
                    MontantBesoinAGarantir = Helpers.ConversionHelper.ConvertStringToDouble(ResultatHypothese.Rubrique.FirstOrDefault(rub => rub.Id == 277535)?.Valeur ?? "0"),
                    MontantProposition = Helpers.ConversionHelper.ConvertStringToDouble(SelectedHypothese.Reponses.FirstOrDefault(rep => rep.CodeQuestion == 1375)?.Valeur ?? "0"),
                    MontantCouvertureIdeale = Helpers.ConversionHelper.ConvertStringToDouble(ResultatHypothese.Rubrique.FirstOrDefault(rub => rub.Id == 277256)?.Valeur ?? "0"),
                });
                listData.Add(new Wpf.Model.APModel.APGraphInvalModel
                {
                    TauxInvalidite = "Invalidité de 66% à 99%",
                    MontantContratSouscrits = Helpers.ConversionHelper.ConvertStringToDouble(Item.Reponses.FirstOrDefault(rep => rep.CodeQuestion == 601)?.Valeur ?? "0"),
                    MontantRegimeObligatoire = Helpers.ConversionHelper.ConvertStringToDouble(ResultatHypothese.Rubrique.FirstOrDefault(rub => rub.Id == 277198)?.Valeur ?? "0"),
                    MontantBesoinAGarantir = Helpers.ConversionHelper.ConvertStringToDouble(ResultatHypothese.Rubrique.FirstOrDefault(rub => rub.Id == 277550)?.Valeur ?? "0"),
                    MontantProposition = Helpers.ConversionHelper.ConvertStringToDouble(SelectedHypothese.Reponses.FirstOrDefault(rep => rep.CodeQuestion == 1376)?.Valeur ?? "0"),
                    MontantCouvertureIdeale = Helpers.ConversionHelper.ConvertStringToDouble(ResultatHypothese.Rubrique.FirstOrDefault(rub => rub.Id == 277256)?.Valeur ?? "0"),
                });
                listData.Add(new Wpf.Model.APModel.APGraphInvalModel
                {
                    TauxInvalidite = "Invalidité totale",
                    MontantContratSouscrits = Helpers.ConversionHelper.ConvertStringToDouble(Item.Reponses.FirstOrDefault(rep => rep.CodeQuestion == 602)?.Valeur ?? "0"),
                    MontantRegimeObligatoire = Helpers.ConversionHelper.ConvertStringToDouble(ResultatHypothese.Rubrique.FirstOrDefault(rub => rub.Id == 277257)?.Valeur ?? "0"),
                    MontantBesoinAGarantir = Helpers.ConversionHelper.ConvertStringToDouble(ResultatHypothese.Rubrique.FirstOrDefault(rub => rub.Id == 277558)?.Valeur ?? "0"),
                    MontantProposition = Helpers.ConversionHelper.ConvertStringToDouble(SelectedHypothese.Reponses.FirstOrDefault(rep => rep.CodeQuestion == 1377)?.Valeur ?? "0"),
                    MontantCouvertureIdeale = Helpers.ConversionHelper.ConvertStringToDouble(ResultatHypothese.Rubrique.FirstOrDefault(rub => rub.Id == 277256)?.Valeur ?? "0"),
                });
            }
            else
            {
                listData.Add(new Wpf.Model.APModel.APGraphInvalModel
                {
                    TauxInvalidite = "Invalidité de 33% à 66%",
                    MontantContratSouscrits = Helpers.ConversionHelper.ConvertStringToDouble(Item.Reponses.FirstOrDefault(rep => rep.CodeQuestion == 535)?.Valeur ?? "0"),
                    MontantRegimeObligatoire = 0,
                    MontantBesoinAGarantir = Helpers.ConversionHelper.ConvertStringToDouble(ResultatHypothese.Rubrique.FirstOrDefault(rub => rub.Id == 275590)?.Valeur ?? "0"),
                    MontantProposition = Helpers.ConversionHelper.ConvertStringToDouble(SelectedHypothese.Reponses.FirstOrDefault(rep => rep.CodeQuestion == 1350)?.Valeur ?? "0"),
                    MontantCouvertureIdeale = Helpers.ConversionHelper.ConvertStringToDouble(ResultatHypothese.Rubrique.FirstOrDefault(rub => rub.Id == 275589)?.Valeur ?? "0"),
                });
                listData.Add(new Wpf.Model.APModel.APGraphInvalModel
                {
                    TauxInvalidite = "Invalidité de 66% à 99%",
                    MontantContratSouscrits = Helpers.ConversionHelper.ConvertStringToDouble(Item.Reponses.FirstOrDefault(rep => rep.CodeQuestion == 536)?.Valeur ?? "0"),
                    MontantRegimeObligatoire = Helpers.ConversionHelper.ConvertStringToDouble(ResultatHypothese.Rubrique.FirstOrDefault(rub => rub.Id == 275579)?.Valeur ?? "0"),
                    MontantBesoinAGarantir = Helpers.ConversionHelper.ConvertStringToDouble(ResultatHypothese.Rubrique.FirstOrDefault(rub => rub.Id == 275591)?.Valeur ?? "0"),
                    MontantProposition = Helpers.ConversionHelper.ConvertStringToDouble(SelectedHypothese.Reponses.FirstOrDefault(rep => rep.CodeQuestion == 1351)?.Valeur ?? "0"),
                    MontantCouvertureIdeale = Helpers.ConversionHelper.ConvertStringToDouble(ResultatHypothese.Rubrique.FirstOrDefault(rub => rub.Id == 275589)?.Valeur ?? "0"),
                });
                listData.Add(new Wpf.Model.APModel.APGraphInvalModel
                {
                    TauxInvalidite = "Invalidité totale",
                    MontantContratSouscrits = Helpers.ConversionHelper.ConvertStringToDouble(Item.Reponses.FirstOrDefault(rep => rep.CodeQuestion == 537)?.Valeur ?? "0"),
                    MontantRegimeObligatoire = Helpers.ConversionHelper.ConvertStringToDouble(ResultatHypothese.Rubrique.FirstOrDefault(rub => rub.Id == 275580)?.Valeur ?? "0"),
                    MontantBesoinAGarantir = Helpers.ConversionHelper.ConvertStringToDouble(ResultatHypothese.Rubrique.FirstOrDefault(rub => rub.Id == 275592)?.Valeur ?? "0"),
                    MontantProposition = Helpers.ConversionHelper.ConvertStringToDouble(SelectedHypothese.Reponses.FirstOrDefault(rep => rep.CodeQuestion == 1352)?.Valeur ?? "0"),
                    MontantCouvertureIdeale = Helpers.ConversionHelper.ConvertStringToDouble(ResultatHypothese.Rubrique.FirstOrDefault(rub => rub.Id == 275589)?.Valeur ?? "0"),
                });
            }
            
            // Legends here come from the Label* properties, so they read "Régime obligatoire" with
            // its accent, unlike the literal texts in the IJ and annuity charts.
            ChartSeriesCollection chartSeriescoll = new ChartSeriesCollection();
            chartSeriescoll.Add(CreateStackingColumnSeries("TauxInvalidite", LabelRegimeObligatoire, "MontantRegimeObligatoire", CouleurRegimeObligatoire, Brushes.White, listData));
            chartSeriescoll.Add(CreateStackingColumnSeries("TauxInvalidite", LabelContratsSouscrits, "MontantContratSouscrits", CouleurContratsSouscrits, Brushes.Black, listData));
            chartSeriescoll.Add(CreateStackingColumnSeries("TauxInvalidite", LabelNotreProposition, "MontantProposition", CouleurNotreProposition, Brushes.Black, listData));
            chartSeriescoll.Add(CreateStackingColumnSeries("TauxInvalidite", LabelRestantAGarantir, "MontantBesoinAGarantir", CouleurRestantAGarantir, Brushes.White, listData));
            return chartSeriescoll;
        }
        /// <summary>
        /// Builds six columns, one per sick-leave delay. It returns an empty collection unless the
        /// study has answers and the latest result has rubrics.
        /// </summary>
        ChartSeriesCollection GetSeriesIJ()
        {
            ObservableCollection<Wpf.Model.APModel.APGraphDatasModel> listData = new ObservableCollection<Wpf.Model.APModel.APGraphDatasModel>();
            // The `is true` pattern turns the null-propagated bool? into false when
            // ResultatHypothese or its rubrics are null, so that case also falls through to the
            // empty collection.
            if (Item.Reponses.Any() && ResultatHypothese?.Rubrique?.Any() is true && ResultatHypothese.Rubrique.Any())
            {
                // The first three days always appear as an empty column with every amount at 0, so
                // the x-axis keeps the same six categories for every client.
                listData.Add(new Wpf.Model.APModel.APGraphIJModel
                {
                    Delais = "3 premiers jours",
                    MontantContratSouscrits = 0,
                    MontantRegimeObligatoire = 0,
                    MontantLPA = 0,
                    MontantBesoinAGarantir = 0,
                    MontantProposition = 0,
                });
                // Non-salaried rows read answers 595 to 599 for existing contracts and the
                // hypothesis's answers 1369 to 1373 for the proposal. Only the first three paid
                // rows fill MontantLPA, all from one shared rubric, and it is stacked only when
                // IsCNBF holds.
                if (!EstSalarie)
                {
                    listData.Add(new Wpf.Model.APModel.APGraphIJModel
                    {
                        Delais = "4 à 30 jours",
                        MontantContratSouscrits = Helpers.ConversionHelper.ConvertStringToDouble(Item.Reponses.FirstOrDefault(rep => rep.CodeQuestion == 595)?.Valeur ?? "0"),
                        MontantRegimeObligatoire = Helpers.ConversionHelper.ConvertStringToDouble(ResultatHypothese.Rubrique.FirstOrDefault(rub => rub.Id == 276911)?.Valeur ?? "0"),
                        MontantLPA = Helpers.ConversionHelper.ConvertStringToDouble(ResultatHypothese.Rubrique.FirstOrDefault(rub => rub.Id == 511312)?.Valeur ?? "0"),
                        MontantBesoinAGarantir = Helpers.ConversionHelper.ConvertStringToDouble(ResultatHypothese.Rubrique.FirstOrDefault(rub => rub.Id == 277128)?.Valeur ?? "0"),
                        MontantProposition = Helpers.ConversionHelper.ConvertStringToDouble(SelectedHypothese.Reponses.FirstOrDefault(rep => rep.CodeQuestion == 1369)?.Valeur ?? "0"),
                        MontantCouvertureIdeale = Helpers.ConversionHelper.ConvertStringToDouble(ResultatHypothese.Rubrique.FirstOrDefault(rub => rub.Id == 277125)?.Valeur ?? "0"),
                    });
                    listData.Add(new Wpf.Model.APModel.APGraphIJModel
                    {
                        Delais = "31 à 60 jours",
                        MontantContratSouscrits = Helpers.ConversionHelper.ConvertStringToDouble(Item.Reponses.FirstOrDefault(rep => rep.CodeQuestion == 596)?.Valeur ?? "0"),
                        MontantRegimeObligatoire = Helpers.ConversionHelper.ConvertStringToDouble(ResultatHypothese.Rubrique.FirstOrDefault(rub => rub.Id == 276957)?.Valeur ?? "0"),
                        MontantLPA = Helpers.ConversionHelper.ConvertStringToDouble(ResultatHypothese.Rubrique.FirstOrDefault(rub => rub.Id == 511312)?.Valeur ?? "0"),
                        MontantBesoinAGarantir = Helpers.ConversionHelper.ConvertStringToDouble(ResultatHypothese.Rubrique.FirstOrDefault(rub => rub.Id == 277136)?.Valeur ?? "0"),
                        MontantProposition = Helpers.ConversionHelper.ConvertStringToDouble(SelectedHypothese.Reponses.FirstOrDefault(rep => rep.CodeQuestion == 1370)?.Valeur ?? "0"),
                        MontantCouvertureIdeale = Helpers.ConversionHelper.ConvertStringToDouble(ResultatHypothese.Rubrique.FirstOrDefault(rub => rub.Id == 277125)?.Valeur ?? "0"),
                    });
                    listData.Add(new Wpf.Model.APModel.APGraphIJModel
                    {
                        Delais = "61 à 90 jours",
                        MontantContratSouscrits = Helpers.ConversionHelper.ConvertStringToDouble(Item.Reponses.FirstOrDefault(rep => rep.CodeQuestion == 597)?.Valeur ?? "0"),
                        MontantRegimeObligatoire = Helpers.ConversionHelper.ConvertStringToDouble(ResultatHypothese.Rubrique.FirstOrDefault(rub => rub.Id == 277022)?.Valeur ?? "0"),
                        MontantLPA = Helpers.ConversionHelper.ConvertStringToDouble(ResultatHypothese.Rubrique.FirstOrDefault(rub => rub.Id == 511312)?.Valeur ?? "0"),
                        MontantBesoinAGarantir = Helpers.ConversionHelper.ConvertStringToDouble(ResultatHypothese.Rubrique.FirstOrDefault(rub => rub.Id == 277144)?.Valeur ?? "0"),
                        MontantProposition = Helpers.ConversionHelper.ConvertStringToDouble(SelectedHypothese.Reponses.FirstOrDefault(rep => rep.CodeQuestion == 1371)?.Valeur ?? "0"),
                        MontantCouvertureIdeale = Helpers.ConversionHelper.ConvertStringToDouble(ResultatHypothese.Rubrique.FirstOrDefault(rub => rub.Id == 277125)?.Valeur ?? "0"),
                    });
                    listData.Add(new Wpf.Model.APModel.APGraphIJModel
                    {
                        Delais = "3 à 12 mois",
                        MontantContratSouscrits = Helpers.ConversionHelper.ConvertStringToDouble(Item.Reponses.FirstOrDefault(rep => rep.CodeQuestion == 598)?.Valeur ?? "0"),
                        MontantRegimeObligatoire = Helpers.ConversionHelper.ConvertStringToDouble(ResultatHypothese.Rubrique.FirstOrDefault(rub => rub.Id == 277050)?.Valeur ?? "0"),
                        MontantBesoinAGarantir = Helpers.ConversionHelper.ConvertStringToDouble(ResultatHypothese.Rubrique.FirstOrDefault(rub => rub.Id == 277152)?.Valeur ?? "0"),
                        MontantProposition = Helpers.ConversionHelper.ConvertStringToDouble(SelectedHypothese.Reponses.FirstOrDefault(rep => rep.CodeQuestion == 1372)?.Valeur ?? "0"),
                        MontantCouvertureIdeale = Helpers.ConversionHelper.ConvertStringToDouble(ResultatHypothese.Rubrique.FirstOrDefault(rub => rub.Id == 277125)?.Valeur ?? "0"),
                    });
                    listData.Add(new Wpf.Model.APModel.APGraphIJModel
                    {
                        Delais = "12 à 36 mois",
                        MontantContratSouscrits = Helpers.ConversionHelper.ConvertStringToDouble(Item.Reponses.FirstOrDefault(rep => rep.CodeQuestion == 599)?.Valeur ?? "0"),
                        MontantRegimeObligatoire = Helpers.ConversionHelper.ConvertStringToDouble(ResultatHypothese.Rubrique.FirstOrDefault(rub => rub.Id == 277097)?.Valeur ?? "0"),
                        MontantBesoinAGarantir = Helpers.ConversionHelper.ConvertStringToDouble(ResultatHypothese.Rubrique.FirstOrDefault(rub => rub.Id == 277160)?.Valeur ?? "0"),
                        MontantProposition = Helpers.ConversionHelper.ConvertStringToDouble(SelectedHypothese.Reponses.FirstOrDefault(rep => rep.CodeQuestion == 1373)?.Valeur ?? "0"),
                        MontantCouvertureIdeale = Helpers.ConversionHelper.ConvertStringToDouble(ResultatHypothese.Rubrique.FirstOrDefault(rub => rub.Id == 277125)?.Valeur ?? "0"),
                    });
                }
                else
                {
                    // Salaried rows read answers 528 to 532 and proposal answers 1342 to 1346.
                    // Four of the five rows share one mandatory-scheme rubric, and no row sets
                    // MontantLPA.
                    listData.Add(new Wpf.Model.APModel.APGraphIJModel
                    {
                        Delais = "4 à 30 jours",
                        MontantContratSouscrits = Helpers.ConversionHelper.ConvertStringToDouble(Item.Reponses.FirstOrDefault(rep => rep.CodeQuestion == 528)?.Valeur ?? "0"),
                        MontantRegimeObligatoire = Helpers.ConversionHelper.ConvertStringToDouble(ResultatHypothese.Rubrique.FirstOrDefault(rub => rub.Id == 275192)?.Valeur ?? "0"),
                        MontantBesoinAGarantir = Helpers.ConversionHelper.ConvertStringToDouble(ResultatHypothese.Rubrique.FirstOrDefault(rub => rub.Id == 275270)?.Valeur ?? "0"),
                        MontantProposition = Helpers.ConversionHelper.ConvertStringToDouble(SelectedHypothese.Reponses.FirstOrDefault(rep => rep.CodeQuestion == 1342)?.Valeur ?? "0"),
                        MontantCouvertureIdeale = Helpers.ConversionHelper.ConvertStringToDouble(ResultatHypothese.Rubrique.FirstOrDefault(rub => rub.Id == 277184)?.Valeur ?? "0"),
                    });
                    listData.Add(new Wpf.Model.APModel.APGraphIJModel
                    {
                        Delais = "31 à 60 jours",
                        MontantContratSouscrits = Helpers.ConversionHelper.ConvertStringToDouble(Item.Reponses.FirstOrDefault(rep => rep.CodeQuestion == 529)?.Valeur ?? "0"),
                        MontantRegimeObligatoire = Helpers.ConversionHelper.ConvertStringToDouble(ResultatHypothese.Rubrique.FirstOrDefault(rub => rub.Id == 275253)?.Valeur ?? "0"),
                        MontantBesoinAGarantir = Helpers.ConversionHelper.ConvertStringToDouble(ResultatHypothese.Rubrique.FirstOrDefault(rub => rub.Id == 275278)?.Valeur ?? "0"),
                        MontantProposition = Helpers.ConversionHelper.ConvertStringToDouble(SelectedHypothese.Reponses.FirstOrDefault(rep => rep.CodeQuestion == 1343)?.Valeur ?? "0"),
                        MontantCouvertureIdeale = Helpers.ConversionHelper.ConvertStringToDouble(ResultatHypothese.Rubrique.FirstOrDefault(rub => rub.Id == 277184)?.Valeur ?? "0"),
                    });
                    listData.Add(new Wpf.Model.APModel.APGraphIJModel
                    {
                        Delais = "61 à 90 jours",
                        MontantContratSouscrits = Helpers.ConversionHelper.ConvertStringToDouble(Item.Reponses.FirstOrDefault(rep => rep.CodeQuestion == 530)?.Valeur ?? "0"),
                        MontantRegimeObligatoire = Helpers.ConversionHelper.ConvertStringToDouble(ResultatHypothese.Rubrique.FirstOrDefault(rub => rub.Id == 275253)?.Valeur ?? "0"),
                        MontantBesoinAGarantir = Helpers.ConversionHelper.ConvertStringToDouble(ResultatHypothese.Rubrique.FirstOrDefault(rub => rub.Id == 275279)?.Valeur ?? "0"),
                        MontantProposition = Helpers.ConversionHelper.ConvertStringToDouble(SelectedHypothese.Reponses.FirstOrDefault(rep => rep.CodeQuestion == 1344)?.Valeur ?? "0"),
                        MontantCouvertureIdeale = Helpers.ConversionHelper.ConvertStringToDouble(ResultatHypothese.Rubrique.FirstOrDefault(rub => rub.Id == 277184)?.Valeur ?? "0"),
                    });
                    listData.Add(new Wpf.Model.APModel.APGraphIJModel
                    {
                        Delais = "3 à 12 mois",
                        MontantContratSouscrits = Helpers.ConversionHelper.ConvertStringToDouble(Item.Reponses.FirstOrDefault(rep => rep.CodeQuestion == 531)?.Valeur ?? "0"),
                        MontantRegimeObligatoire = Helpers.ConversionHelper.ConvertStringToDouble(ResultatHypothese.Rubrique.FirstOrDefault(rub => rub.Id == 275253)?.Valeur ?? "0"),
                        MontantBesoinAGarantir = Helpers.ConversionHelper.ConvertStringToDouble(ResultatHypothese.Rubrique.FirstOrDefault(rub => rub.Id == 275280)?.Valeur ?? "0"),
                        MontantProposition = Helpers.ConversionHelper.ConvertStringToDouble(SelectedHypothese.Reponses.FirstOrDefault(rep => rep.CodeQuestion == 1345)?.Valeur ?? "0"),
                        MontantCouvertureIdeale = Helpers.ConversionHelper.ConvertStringToDouble(ResultatHypothese.Rubrique.FirstOrDefault(rub => rub.Id == 277184)?.Valeur ?? "0"),
                    });
                    listData.Add(new Wpf.Model.APModel.APGraphIJModel
                    {
                        Delais = "12 à 36 mois",
                        MontantContratSouscrits = Helpers.ConversionHelper.ConvertStringToDouble(Item.Reponses.FirstOrDefault(rep => rep.CodeQuestion == 532)?.Valeur ?? "0"),
                        MontantRegimeObligatoire = Helpers.ConversionHelper.ConvertStringToDouble(ResultatHypothese.Rubrique.FirstOrDefault(rub => rub.Id == 275253)?.Valeur ?? "0"),
                        MontantBesoinAGarantir = Helpers.ConversionHelper.ConvertStringToDouble(ResultatHypothese.Rubrique.FirstOrDefault(rub => rub.Id == 275281)?.Valeur ?? "0"),
                        MontantProposition = Helpers.ConversionHelper.ConvertStringToDouble(SelectedHypothese.Reponses.FirstOrDefault(rep => rep.CodeQuestion == 1346)?.Valeur ?? "0"),
                        MontantCouvertureIdeale = Helpers.ConversionHelper.ConvertStringToDouble(ResultatHypothese.Rubrique.FirstOrDefault(rub => rub.Id == 277184)?.Valeur ?? "0"),
                    });
                }
                
                // When present, the LPA stack sits right above the mandatory scheme in the same
                // colour. IsCNBF needs answer 145 to be "2", which also makes EstSalarie false, so
                // the LPA stack only ever appears with the non-salaried rows that fill MontantLPA.
                ChartSeriesCollection chartSeriescoll = new ChartSeriesCollection();
                chartSeriescoll.Add(CreateStackingColumnSeries("Delais", "Regime obligatoire", "MontantRegimeObligatoire", CouleurRegimeObligatoire, Brushes.White, listData));
                if (IsCNBF())
                {
                    chartSeriescoll.Add(CreateStackingColumnSeries("Delais", "Regime LPA", "MontantLPA", CouleurRegimeObligatoire, Brushes.White, listData));
                }
                chartSeriescoll.Add(CreateStackingColumnSeries("Delais", "Contrats Souscrits", "MontantContratSouscrits", CouleurContratsSouscrits, Brushes.Black, listData));
                chartSeriescoll.Add(CreateStackingColumnSeries("Delais", "Notre proposition", "MontantProposition", CouleurNotreProposition, Brushes.Black, listData));
                chartSeriescoll.Add(CreateStackingColumnSeries("Delais", "Restant à garantir", "MontantBesoinAGarantir", CouleurRestantAGarantir, Brushes.White, listData));
                return chartSeriescoll;
            }
            // Reached when answers or rubrics are absent; GetGraphIJ then binds a chart with no
            // series.
            return new ChartSeriesCollection();

        }

        /// <summary>
        /// True only when answer 146 has the value "21" and answer 145 has the value "2"; a missing
        /// answer at either step gives false. Each Any check guards the FirstOrDefault after it,
        /// which would otherwise return null and throw on .Valeur.
        /// </summary>
        bool IsCNBF()
        {
            if (Item.Reponses.Any(rep => rep.CodeQuestion == 146))
            {
                if (Item.Reponses.FirstOrDefault(rep => rep.CodeQuestion == 146).Valeur == "21")
                {
                    if (Item.Reponses.Any(rep => rep.CodeQuestion == 145))
                    {
                        return Item.Reponses.FirstOrDefault(rep => rep.CodeQuestion == 145).Valeur == "2";
                    }
                }
            }
            return false;
        }

        /// <summary>
        /// Builds the single death-capital column. Unlike the annuity charts, salaried clients here
        /// read a mandatory-scheme rubric instead of a fixed 0.
        /// </summary>
        ChartSeriesCollection GetSeriesDC()
        {
            ObservableCollection<Wpf.Model.APModel.APGraphDatasModel> listData = new ObservableCollection<Wpf.Model.APModel.APGraphDatasModel>();
            if (!EstSalarie)
            {
                listData.Add(new Wpf.Model.APModel.APGraphDecesModel
                {
                    Besoin = "Besoin en capitaux décès",
                    MontantContratSouscrits = Helpers.ConversionHelper.ConvertStringToDouble(Item.Reponses.FirstOrDefault(rep => rep.CodeQuestion == 589)?.Valeur ?? "0"),
                    MontantRegimeObligatoire = Helpers.ConversionHelper.ConvertStringToDouble(ResultatHypothese.Rubrique.FirstOrDefault(rub => rub.Id == 279028)?.Valeur ?? "0"),
                    MontantBesoinAGarantir = Helpers.ConversionHelper.ConvertStringToDouble(ResultatHypothese.Rubrique.FirstOrDefault(rub => rub.Id == 281631)?.Valeur ?? "0"),
                    MontantProposition = Helpers.ConversionHelper.ConvertStringToDouble(SelectedHypothese.Reponses.FirstOrDefault(rep => rep.CodeQuestion == 1379)?.Valeur ?? "0"),
                    MontantCouvertureIdeale = Helpers.ConversionHelper.ConvertStringToDouble(ResultatHypothese.Rubrique.FirstOrDefault(rub => rub.Id == 277577)?.Valeur ?? "0"),
                });
            }
            else
            {
                listData.Add(new Wpf.Model.APModel.APGraphDecesModel
                {
                    Besoin = "Besoin en capitaux décès",
                    MontantContratSouscrits = Helpers.ConversionHelper.ConvertStringToDouble(Item.Reponses.FirstOrDefault(rep => rep.CodeQuestion == 522)?.Valeur ?? "0"),
                    MontantRegimeObligatoire = Helpers.ConversionHelper.ConvertStringToDouble(ResultatHypothese.Rubrique.FirstOrDefault(rub => rub.Id == 275623)?.Valeur ?? "0"),
                    MontantBesoinAGarantir = Helpers.ConversionHelper.ConvertStringToDouble(ResultatHypothese.Rubrique.FirstOrDefault(rub => rub.Id == 277419)?.Valeur ?? "0"),
                    MontantProposition = Helpers.ConversionHelper.ConvertStringToDouble(SelectedHypothese.Reponses.FirstOrDefault(rep => rep.CodeQuestion == 1355)?.Valeur ?? "0"),
                    MontantCouvertureIdeale = Helpers.ConversionHelper.ConvertStringToDouble(ResultatHypothese.Rubrique.FirstOrDefault(rub => rub.Id == 275628)?.Valeur ?? "0"),
                });
            }
            ChartSeriesCollection chartSeriescoll = new ChartSeriesCollection();
            chartSeriescoll.Add(CreateStackingColumnSeries("Besoin", LabelRegimeObligatoire, "MontantRegimeObligatoire", CouleurRegimeObligatoire, Brushes.White, listData));
            chartSeriescoll.Add(CreateStackingColumnSeries("Besoin", LabelContratsSouscrits, "MontantContratSouscrits", CouleurContratsSouscrits, Brushes.Black, listData));
            chartSeriescoll.Add(CreateStackingColumnSeries("Besoin", LabelNotreProposition, "MontantProposition", CouleurNotreProposition, Brushes.Black, listData));
            chartSeriescoll.Add(CreateStackingColumnSeries("Besoin", LabelRestantAGarantir, "MontantBesoinAGarantir", CouleurRestantAGarantir, Brushes.White, listData));
            return chartSeriescoll;
        }

        /// <summary>
        /// Visible only for a known, positive child count; e.g. null or 0 collapses it and 1 shows
        /// it.
        /// </summary>
        Visibility GetVisibilityRenteOrphan()
        {
            return NombreEnfants is int enfants && enfants > 0 ? Visibility.Visible : Visibility.Collapsed;
        }

        /// <summary>
        /// Any text other than exactly "Célibataire", including null or a differently cased
        /// "célibataire", makes the spouse content visible.
        /// </summary>
        Visibility GetVisibilityRenteConjoint()
        {
            return SituationMatrimoniale == "Célibataire" ? Visibility.Collapsed : Visibility.Visible;
        }

        /// <summary>
        /// The amounts are loaded before the lists are built, because the replacement rate divides
        /// by CouvertureIdealeIJ and every tile formats a TitleTuile* value. All four lists are new
        /// instances on each call.
        /// </summary>
        private void LoadTuiles()
        {

            SetTitleTuile();
            SetCouvertureIdeale();

            var tauxRemplacement = GetTauxRemplacement();
            ListTuilesIJ = new List<Welvovo.Controls.VNext.ControlesUtilisateur.Models.TuileResultat>()
            {
                new Welvovo.Controls.VNext.ControlesUtilisateur.Models.TuileResultat
                {
                    // The value -1 is the marker GetTauxRemplacement returns for a zero ideal
                    // cover; it shows as "Sans objet" and, being below 100, still gets the
                    // negative colour. A rate such as 75.5 is formatted with the current culture
                    // and followed by " %".
                    Titre = tauxRemplacement == -1 ? "Sans objet" : $"{tauxRemplacement} %",
                    Libelle = "Taux de remplacement IJ à 90 jours",
                    ForegroundLibelle = tauxRemplacement >= 100 ? CouleurLabelTuilePositif : CouleurLabelTuileNegatif
                },
                new Welvovo.Controls.VNext.ControlesUtilisateur.Models.TuileResultat
                {
                    Titre = $"{_thousandSeparatorConverter.Convert(Math.Round(TitleTuileIJManquantes,2).ToString(), typeof(string),null,System.Globalization.CultureInfo.CurrentCulture)} €",
                    Libelle = "Besoin à garantir à compter du 90ème jour",
                    ForegroundLibelle = Math.Round(TitleTuileIJManquantes, 2) == 0 ? CouleurLabelTuilePositif : CouleurLabelTuileNegatif
                }
            };
            // Partial invalidity comes first and total invalidity second; both follow the same
            // rounding and colour rule as the IJ amount tile.
            ListTuilesInval = new List<Welvovo.Controls.VNext.ControlesUtilisateur.Models.TuileResultat>()
            {
                new Welvovo.Controls.VNext.ControlesUtilisateur.Models.TuileResultat
                {
                    Titre = $"{_thousandSeparatorConverter.Convert(Math.Round(TitleTuileInvalPartielleManquantes,2).ToString(), typeof(string),null, System.Globalization.CultureInfo.CurrentCulture)} €",
                    Libelle = "Besoin annuel à garantir en invalidité partielle",
                    ForegroundLibelle = Math.Round(TitleTuileInvalPartielleManquantes, 2) == 0 ? CouleurLabelTuilePositif : CouleurLabelTuileNegatif
                },
                new Welvovo.Controls.VNext.ControlesUtilisateur.Models.TuileResultat
                {
                    Titre = $"{_thousandSeparatorConverter.Convert(Math.Round(TitleTuileInvalTotaleManquantes,2).ToString(), typeof(string),null, System.Globalization.CultureInfo.CurrentCulture)} €",
                    Libelle = "Besoin annuel à garantir en invalidité totale",
                    ForegroundLibelle = Math.Round(TitleTuileInvalTotaleManquantes, 2) == 0 ? CouleurLabelTuilePositif : CouleurLabelTuileNegatif
                }
            };
           
            // A single tile; its amount comes from the same rubric that GetSeriesDC stacks as the
            // remaining need.
            ListTuilesDC = new List<Welvovo.Controls.VNext.ControlesUtilisateur.Models.TuileResultat>()
            {
                new Welvovo.Controls.VNext.ControlesUtilisateur.Models.TuileResultat
                {
                    Titre = $"{_thousandSeparatorConverter.Convert(Math.Round(TitleTuileCapitalDCManquant,2).ToString(), typeof(string),null, System.Globalization.CultureInfo.CurrentCulture)} €",
                    Libelle = "Besoin à garantir en capital décès",
                    ForegroundLibelle = Math.Round(TitleTuileCapitalDCManquant, 2) == 0 ? CouleurLabelTuilePositif : CouleurLabelTuileNegatif
                }
                
            };
            
            var tuilesConjoint = new List<Welvovo.Controls.VNext.ControlesUtilisateur.Models.TuileResultat>();
            // The orphan tile is added first, and only for a positive child count; the spouse tile
            // follows unless the status is "Célibataire". E.g. a married client with two children
            // gets both tiles in that order.
            if (NombreEnfants is int nombreEnfants && nombreEnfants > 0)
            {
                tuilesConjoint.Add(new Welvovo.Controls.VNext.ControlesUtilisateur.Models.TuileResultat
                {
                    Titre = $"{_thousandSeparatorConverter.Convert(Math.Round(TitleTuileRenteOphelinManquante,2).ToString(), typeof(string),null, System.Globalization.CultureInfo.CurrentCulture)} €",
                    Libelle = "Besoin à garantir en rente orphelin",
                    ForegroundLibelle = Math.Round(TitleTuileRenteOphelinManquante, 2) == 0 ? CouleurLabelTuilePositif : CouleurLabelTuileNegatif
                });
            }
            if (SituationMatrimoniale != "Célibataire")
            {
                tuilesConjoint.Add(new Welvovo.Controls.VNext.ControlesUtilisateur.Models.TuileResultat
                {
                    Titre = $"{_thousandSeparatorConverter.Convert(Math.Round(TitleTuileRenteConjointManquante,2).ToString(), typeof(string),null, System.Globalization.CultureInfo.CurrentCulture)} €",
                    Libelle = "Besoin à garantir en rente conjoint",
                    ForegroundLibelle = Math.Round(TitleTuileRenteConjointManquante, 2) == 0 ? CouleurLabelTuilePositif : CouleurLabelTuileNegatif
                });
            }
            // Assigning through the property, not the field, also updates the banner visibility in
            // the setter.
            ListTuilesConjoint = tuilesConjoint;
        }

        /// <summary>
        /// Adds the LPA, mandatory-scheme and existing-contract amounts and expresses the total as
        /// a percentage of the ideal IJ cover, rounded to two decimals. E.g. 10 + 20 + 30 against
        /// an ideal of 80 gives 75.
        /// </summary>
        private double GetTauxRemplacement()
        {
            double montantLPA = 0;
            double montantRegimeObligatoire = 0;
            double montantContratSouscrit = 0;

            // Two of the three parts come from answers and the LPA part from a rubric, with
            // separate ids for salaried and non-salaried clients.
            if (!EstSalarie)
            {
                montantContratSouscrit = Helpers.ConversionHelper.ConvertStringToDouble(Item.Reponses.FirstOrDefault(rep => rep.CodeQuestion == 1372)?.Valeur ?? "0");
                montantRegimeObligatoire = Helpers.ConversionHelper.ConvertStringToDouble(Item.Reponses.FirstOrDefault(rep => rep.CodeQuestion == 598)?.Valeur ?? "0");
                montantLPA = Helpers.ConversionHelper.ConvertStringToDouble(ResultatHypothese.Rubrique.FirstOrDefault(rub => rub.Id == 277050)?.Valeur ?? "0");
            }
            else
            {
                montantContratSouscrit = Helpers.ConversionHelper.ConvertStringToDouble(Item.Reponses.FirstOrDefault(rep => rep.CodeQuestion == 1345)?.Valeur ?? "0");
                montantRegimeObligatoire = Helpers.ConversionHelper.ConvertStringToDouble(Item.Reponses.FirstOrDefault(rep => rep.CodeQuestion == 531)?.Valeur ?? "0");
                montantLPA = Helpers.ConversionHelper.ConvertStringToDouble(ResultatHypothese.Rubrique.FirstOrDefault(rub => rub.Id == 275253)?.Valeur ?? "0");
            }

            // A zero ideal cover returns the -1 marker, so the tile shows "Sans objet" rather than
            // an infinite or NaN rate from dividing by zero.
            if (string.IsNullOrEmpty(CouvertureIdealeIJ.ToString()) || CouvertureIdealeIJ == 0)
            {
                return -1;
            }
            return (Math.Round(((montantLPA + montantRegimeObligatoire + montantContratSouscrit) / CouvertureIdealeIJ) * 100, 2));
        }

        /// <summary>
        /// Loads the tile amounts from the latest result, using the salaried or non-salaried rubric
        /// ids. A rubric that is absent falls back to the text "0" before conversion.
        /// </summary>
        private void SetTitleTuile()
        {
            if (!EstSalarie)
            {
                // The existing IJ cover adds a rubric to an answer; e.g. 40 and 25 give 65.
                TitleTuileIJCouvertureExistante = Helpers.ConversionHelper.ConvertStringToDouble(ResultatHypothese?.Rubrique?.FirstOrDefault(rub => rub.Id == 277050)?.Valeur ?? "0") + Helpers.ConversionHelper.ConvertStringToDouble(Item.Reponses.FirstOrDefault(rep => rep.CodeQuestion == 598)?.Valeur ?? "0");
                TitleTuileIJManquantes = Helpers.ConversionHelper.ConvertStringToDouble(ResultatHypothese?.Rubrique?.FirstOrDefault(rub => rub.Id == 277152)?.Valeur ?? "0");
                TitleTuileInvalPartielleManquantes = Helpers.ConversionHelper.ConvertStringToDouble(ResultatHypothese?.Rubrique?.FirstOrDefault(rub => rub.Id == 277535)?.Valeur ?? "0");
                TitleTuileInvalTotaleManquantes = Helpers.ConversionHelper.ConvertStringToDouble(ResultatHypothese?.Rubrique?.FirstOrDefault(rub => rub.Id == 277558)?.Valeur ?? "0");
                TitleTuileCapitalDCManquant = Helpers.ConversionHelper.ConvertStringToDouble(ResultatHypothese?.Rubrique?.FirstOrDefault(rub => rub.Id == 281631)?.Valeur ?? "0");
                TitleTuileRenteConjointManquante = Helpers.ConversionHelper.ConvertStringToDouble(ResultatHypothese?.Rubrique?.FirstOrDefault(rub => rub.Id == 279010)?.Valeur ?? "0");
                TitleTuileRenteOphelinManquante = Helpers.ConversionHelper.ConvertStringToDouble(ResultatHypothese.Rubrique.FirstOrDefault(rub => rub.Id == 277880)?.Valeur ?? "0");
            }
            else
            {
                TitleTuileIJCouvertureExistante = Helpers.ConversionHelper.ConvertStringToDouble(ResultatHypothese?.Rubrique?.FirstOrDefault(rub => rub.Id == 275253)?.Valeur ?? "0") + Helpers.ConversionHelper.ConvertStringToDouble(Item.Reponses.FirstOrDefault(rep => rep.CodeQuestion == 530)?.Valeur ?? "0");
                TitleTuileIJManquantes = Helpers.ConversionHelper.ConvertStringToDouble(ResultatHypothese?.Rubrique?.FirstOrDefault(rub => rub.Id == 275280)?.Valeur ?? "0");
                TitleTuileInvalPartielleManquantes = Helpers.ConversionHelper.ConvertStringToDouble(ResultatHypothese?.Rubrique?.FirstOrDefault(rub => rub.Id == 275590)?.Valeur ?? "0");
                TitleTuileInvalTotaleManquantes = Helpers.ConversionHelper.ConvertStringToDouble(ResultatHypothese?.Rubrique?.FirstOrDefault(rub => rub.Id == 275592)?.Valeur ?? "0");
                TitleTuileCapitalDCManquant = Helpers.ConversionHelper.ConvertStringToDouble(ResultatHypothese?.Rubrique?.FirstOrDefault(rub => rub.Id == 277419)?.Valeur ?? "0");
                TitleTuileRenteConjointManquante = Helpers.ConversionHelper.ConvertStringToDouble(ResultatHypothese?.Rubrique?.FirstOrDefault(rub => rub.Id == 277433)?.Valeur ?? "0");
                TitleTuileRenteOphelinManquante = Helpers.ConversionHelper.ConvertStringToDouble(ResultatHypothese.Rubrique.FirstOrDefault(rub => rub.Id == 277450)?.Valeur ?? "0");
            }


        }

        /// <summary>
        /// Loads the five ideal-cover amounts. LoadTuiles calls this before GetTauxRemplacement,
        /// which depends on CouvertureIdealeIJ.
        /// </summary>
        public void SetCouvertureIdeale()
        {
            if (!EstSalarie)
            {
                CouvertureIdealeCapitalDC = Helpers.ConversionHelper.ConvertStringToDouble(ResultatHypothese.Rubrique.FirstOrDefault(rub => rub.Id == 277577)?.Valeur ?? "0");
                CouvertureIdealeIJ = Helpers.ConversionHelper.ConvertStringToDouble(ResultatHypothese.Rubrique.FirstOrDefault(rub => rub.Id == 277125)?.Valeur ?? "0");
                CouvertureIdealeInval = Helpers.ConversionHelper.ConvertStringToDouble(ResultatHypothese.Rubrique.FirstOrDefault(rub => rub.Id == 277256)?.Valeur ?? "0");
                CouvertureIdealeRenteConjoint = Helpers.ConversionHelper.ConvertStringToDouble(ResultatHypothese.Rubrique.FirstOrDefault(rub => rub.Id == 278999)?.Valeur ?? "0");
                CouvertureIdealeRenteOrphelin = Helpers.ConversionHelper.ConvertStringToDouble(ResultatHypothese.Rubrique.FirstOrDefault(rub => rub.Id == 278993)?.Valeur ?? "0");
            }
            else
            {
                CouvertureIdealeCapitalDC = Helpers.ConversionHelper.ConvertStringToDouble(ResultatHypothese?.Rubrique?.FirstOrDefault(rub => rub.Id == 275628)?.Valeur ?? "0");
                CouvertureIdealeIJ = Helpers.ConversionHelper.ConvertStringToDouble(ResultatHypothese?.Rubrique?.FirstOrDefault(rub => rub.Id == 275184)?.Valeur ?? "0");
                CouvertureIdealeInval = Helpers.ConversionHelper.ConvertStringToDouble(ResultatHypothese?.Rubrique?.FirstOrDefault(rub => rub.Id == 275589)?.Valeur ?? "0");
                CouvertureIdealeRenteConjoint = Helpers.ConversionHelper.ConvertStringToDouble(ResultatHypothese?.Rubrique?.FirstOrDefault(rub => rub.Id == 275636)?.Valeur ?? "0");
                CouvertureIdealeRenteOrphelin = Helpers.ConversionHelper.ConvertStringToDouble(ResultatHypothese.Rubrique.FirstOrDefault(rub => rub.Id == 275638)?.Valeur ?? "0");
            }
        }

        /// <summary>
        /// Publishes the rounded ideal death capital as current-culture text and replaces the main
        /// chart series; e.g. 150000.456 becomes 150000.46.
        /// </summary>
        private void GetGraphDC()
        {
            CouvertureIdeale = Math.Round(CouvertureIdealeCapitalDC, 2).ToString();
            StackColumnSeries = GetSeriesDC();
        }

        /// <summary>
        /// The ideal cover text is updated first, but the series is replaced only when the study
        /// has answers and the result has rubrics.
        /// </summary>
        private void GetGraphInval()
        {
            CouvertureIdeale = Math.Round(CouvertureIdealeInval, 2).ToString();
            if (Item.Reponses.Any() && ResultatHypothese.Rubrique.Any())
            {
                StackColumnSeries = GetSeriesInval();
            }
        }
        /// <summary>
        /// Builds the same spouse-annuity rows and series as GetSeriesConjoint, but binds them to
        /// StackColumnSeriesConjoint. It writes CouvertureIdeale2 so that the orphan chart's
        /// CouvertureIdeale stays separate.
        /// </summary>
        private void GetGraphRenteConjoint()
        {
            CouvertureIdeale2 = Math.Round(CouvertureIdealeRenteConjoint, 2).ToString();
            ObservableCollection<Wpf.Model.APModel.APGraphDatasModel> listData = new ObservableCollection<Wpf.Model.APModel.APGraphDatasModel>();
            if (!EstSalarie)
            {
                listData.Add(new Wpf.Model.APModel.APGraphDecesModel
                {
                    Besoin = "Besoin en rente conjoint",
                    MontantContratSouscrits = Helpers.ConversionHelper.ConvertStringToDouble(Item.Reponses.FirstOrDefault(rep => rep.CodeQuestion == 592)?.Valeur ?? "0"),
                    MontantRegimeObligatoire = Helpers.ConversionHelper.ConvertStringToDouble(ResultatHypothese.Rubrique.FirstOrDefault(rub => rub.Id == 279011)?.Valeur ?? "0"),
                    MontantBesoinAGarantir = Helpers.ConversionHelper.ConvertStringToDouble(ResultatHypothese.Rubrique.FirstOrDefault(rub => rub.Id == 279010)?.Valeur ?? "0"),
                    MontantProposition = Helpers.ConversionHelper.ConvertStringToDouble(SelectedHypothese.Reponses.FirstOrDefault(rep => rep.CodeQuestion == 1381)?.Valeur ?? "0"),
                    MontantCouvertureIdeale = Helpers.ConversionHelper.ConvertStringToDouble(ResultatHypothese.Rubrique.FirstOrDefault(rub => rub.Id == 278999)?.Valeur ?? "0"),
                });
            }
            else
            {
                listData.Add(new Wpf.Model.APModel.APGraphDecesModel
                {
                    Besoin = "Besoin en rente conjoint",
                    MontantContratSouscrits = Helpers.ConversionHelper.ConvertStringToDouble(Item.Reponses.FirstOrDefault(rep => rep.CodeQuestion == 524)?.Valeur ?? "0"),
                    MontantRegimeObligatoire = 0,
                    MontantBesoinAGarantir = Helpers.ConversionHelper.ConvertStringToDouble(ResultatHypothese.Rubrique.FirstOrDefault(rub => rub.Id == 277433)?.Valeur ?? "0"),
                    MontantProposition = Helpers.ConversionHelper.ConvertStringToDouble(SelectedHypothese.Reponses.FirstOrDefault(rep => rep.CodeQuestion == 1357)?.Valeur ?? "0"),
                    MontantCouvertureIdeale = Helpers.ConversionHelper.ConvertStringToDouble(ResultatHypothese.Rubrique.FirstOrDefault(rub => rub.Id == 275636)?.Valeur ?? "0"),
                });
            }
            ChartSeriesCollection chartSeriescoll = new ChartSeriesCollection();
            chartSeriescoll.Add(CreateStackingColumnSeries("Besoin", "Regime obligatoire", "MontantRegimeObligatoire", CouleurRegimeObligatoire, Brushes.White, listData));
            chartSeriescoll.Add(CreateStackingColumnSeries("Besoin", "Contrats Souscrits", "MontantContratSouscrits", CouleurContratsSouscrits, Brushes.Black, listData));
            chartSeriescoll.Add(CreateStackingColumnSeries("Besoin", "Notre proposition", "MontantProposition", CouleurNotreProposition, Brushes.Black, listData));
            chartSeriescoll.Add(CreateStackingColumnSeries("Besoin", "Restant à garantir", "MontantBesoinAGarantir", CouleurRestantAGarantir, Brushes.White, listData));
            StackColumnSeriesConjoint = chartSeriescoll;
        }
        /// <summary>
        /// Builds the orphan-annuity column for the screen into StackColumnSeries2. Existing
        /// contracts come from answer 593 or 526 here but from rubrics in GetSeriesOrphan, so the
        /// screen and the saved image can show different contract amounts.
        /// </summary>
        private void GetGraphRenteOrphelin()
        {
            CouvertureIdeale = Math.Round(CouvertureIdealeRenteOrphelin, 2).ToString();
            ObservableCollection<Wpf.Model.APModel.APGraphDatasModel> listData = new ObservableCollection<Wpf.Model.APModel.APGraphDatasModel>();
            if (!EstSalarie)
            {
                listData.Add(new Wpf.Model.APModel.APGraphDecesModel
                {
                    Besoin = "Besoin en rente éducation",
                    MontantContratSouscrits = Helpers.ConversionHelper.ConvertStringToDouble(Item.Reponses.FirstOrDefault(rep => rep.CodeQuestion == 593)?.Valeur ?? "0"),
                    MontantRegimeObligatoire = Helpers.ConversionHelper.ConvertStringToDouble(ResultatHypothese.Rubrique.FirstOrDefault(rub => rub.Id == 277611)?.Valeur ?? "0"),
                    MontantBesoinAGarantir = Helpers.ConversionHelper.ConvertStringToDouble(ResultatHypothese.Rubrique.FirstOrDefault(rub => rub.Id == 277880)?.Valeur ?? "0"),
                    MontantProposition = Helpers.ConversionHelper.ConvertStringToDouble(ResultatHypothese.Rubrique.FirstOrDefault(rub => rub.Id == 516159)?.Valeur ?? "0"),
                    MontantCouvertureIdeale = Helpers.ConversionHelper.ConvertStringToDouble(ResultatHypothese.Rubrique.FirstOrDefault(rub => rub.Id == 278993)?.Valeur ?? "0"),
                });
            }
            else
            {
                listData.Add(new Wpf.Model.APModel.APGraphDecesModel
                {
                    Besoin = "Besoin en rente éducation",
                    MontantContratSouscrits = Helpers.ConversionHelper.ConvertStringToDouble(Item.Reponses.FirstOrDefault(rep => rep.CodeQuestion == 526)?.Valeur ?? "0"),
                    MontantRegimeObligatoire = 0,
                    MontantBesoinAGarantir = Helpers.ConversionHelper.ConvertStringToDouble(ResultatHypothese.Rubrique.FirstOrDefault(rub => rub.Id == 277450)?.Valeur ?? "0"),
                    MontantProposition = Helpers.ConversionHelper.ConvertStringToDouble(ResultatHypothese.Rubrique.FirstOrDefault(rub => rub.Id == 516157)?.Valeur ?? "0"),
                    MontantCouvertureIdeale = Helpers.ConversionHelper.ConvertStringToDouble(ResultatHypothese.Rubrique.FirstOrDefault(rub => rub.Id == 275638)?.Valeur ?? "0"),
                });
            }
            ChartSeriesCollection chartSeriescoll = new ChartSeriesCollection();
            chartSeriescoll.Add(CreateStackingColumnSeries("Besoin", "Regime obligatoire", "MontantRegimeObligatoire", CouleurRegimeObligatoire, Brushes.White, listData));
            chartSeriescoll.Add(CreateStackingColumnSeries("Besoin", "Contrats Souscrits", "MontantContratSouscrits", CouleurContratsSouscrits, Brushes.Black, listData));
            chartSeriescoll.Add(CreateStackingColumnSeries("Besoin", "Notre proposition", "MontantProposition", CouleurNotreProposition, Brushes.Black, listData));
            chartSeriescoll.Add(CreateStackingColumnSeries("Besoin", "Restant à garantir", "MontantBesoinAGarantir", CouleurRestantAGarantir, Brushes.White, listData));
            StackColumnSeries2 = chartSeriescoll;
        }



        /// <summary>
        /// CouvertureIdeale is updated in every case, but the series is rebuilt only while a
        /// hypothesis is selected.
        /// </summary>
        private void GetGraphIJ()
        {
            CouvertureIdeale = Math.Round(CouvertureIdealeIJ, 2).ToString();

            if (SelectedHypothese != null)
            {
                StackColumnSeries = GetSeriesIJ();
            }

        }

        /// <summary>
        /// Creates one stack level. XBindingPath names the category property of the rows and
        /// YBindingPath the amount property; the chart resolves both on the row objects at runtime,
        /// so the strings must match the model's property names exactly.
        /// </summary>
        private StackingColumnSeries CreateStackingColumnSeries(string XBindingPath, string Label, string YBindingPath, Brush ColorBackground, Brush ColorForeground, ObservableCollection<Wpf.Model.APModel.APGraphDatasModel> listDatas)
        {
            DataTemplate template = null;

            // The tooltip template depends on IsCNBF and on the concrete subclass name. Any other
            // subclass gets a null template, and so does a key missing from the resources, since
            // TryFindResource returns null.
            if (IsCNBF())
            {
                if (GetType().Name == "APSyntheseViewModel")
                {
                    template = System.Windows.Application.Current.TryFindResource("TooltipTemplateGraphAPPrevActuelleWithCNBF") as DataTemplate;
                }
                else if (GetType().Name == "APSyntheseNotrePropositionViewModel")
                {
                    template = System.Windows.Application.Current.TryFindResource("TooltipTemplateGraphAPWithCNBF") as DataTemplate;
                }
            }
            else
            {
                if (GetType().Name == "APSyntheseViewModel")
                {
                    template = System.Windows.Application.Current.TryFindResource("TooltipTemplateGraphAPPrevActuelle") as DataTemplate;
                }
                else if (GetType().Name == "APSyntheseNotrePropositionViewModel")
                {
                    template = System.Windows.Application.Current.TryFindResource("TooltipTemplateGraphAP") as DataTemplate;
                }
            }
            
            // Every series of a chart shares the same row collection and reads a different amount
            // from it. ShowEmptyPoints is off.
            var col = new StackingColumnSeries
            {
                ShowTooltip = true,
                TooltipTemplate = template,
                ShowEmptyPoints = false,
                XBindingPath = XBindingPath,
                YBindingPath = YBindingPath,
                Label = Label,
                Interior = ColorBackground,
                ItemsSource = listDatas
            };
            // Each segment shows an inner label formatted with "C2", i.e. two decimals and the
            // current culture's currency symbol, on a transparent background.
            col.AdornmentsInfo = new ChartAdornmentInfo
            {
                ShowLabel = true,
                LabelPosition = AdornmentsLabelPosition.Inner,
                Foreground = ColorForeground,
                Background = Brushes.Transparent,
                HorizontalAlignment = System.Windows.HorizontalAlignment.Center,
                AdornmentsPosition = AdornmentsPosition.Top,
                SegmentLabelFormat = "C2"

            };
            // Tooltips stay open for 4000 ms, i.e. four seconds, on every series this method
            // creates.
            ChartTooltip.SetShowDuration(col, 4000);

            return col;
        }
        #endregion
    }
}
