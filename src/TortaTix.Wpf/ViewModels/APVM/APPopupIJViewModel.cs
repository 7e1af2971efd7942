/*
 * Builds the rows and series for a stacked column chart of daily allowance amounts per absence
 * period, and saves the rendered chart as a PNG. Init reads answers from the study (Item) and from
 * the selected hypothesis, plus rubriques from the hypothesis' first result. It fills DataIJ with
 * six period rows, then creates four StackingColumnSeries that all bind to that DataIJ instance.
 * The view hands the chart visual back through GetGraphIJAPCommand, which stores it in GraphIJAP
 * and saves it at once. SaveCommand later saves whatever visual was last received.
 */
using Welvovo.Model.Entity;
using Microsoft.ApplicationInsights.DataContracts;
using GalaSoft.MvvmLight.Command;
using TortaTix.Wpf.Helpers;
using TortaTix.Wpf.Model.APModel;
using System.Collections.ObjectModel;
using System.IO;
using System.Linq;
using System.Windows;
using System.Windows.Media;
using Syncfusion.UI.Xaml.Charts;

namespace TortaTix.Wpf.ViewModels.APVM
{
    public class APPopupIJViewModel : NavigationFrameViewModel<Etude>
    {
        #region Variables
        /// <summary>
        /// Each PropertyName constant is the name passed to RaisePropertyChanged by the matching
        /// setter, so it must stay equal to the property's name for bindings to refresh.
        /// </summary>
        public const string ListColumnSeriesPropertyName = "ListColumnSeries";
        /// <summary>
        /// Starts as an empty collection, so the chart binds to something valid before Init runs or
        /// when Init's guard skips the build.
        /// </summary>
        private ChartSeriesCollection _listColumnSeries = new ChartSeriesCollection();

        public const string GraphIJAPPropertyName = "GraphIJAP";
        /// <summary>
        /// Holds the chart visual received from the view through GetGraphIJAPCommand; it stays null
        /// until that command has run, and SaveCommand reuses it.
        /// </summary>
        private Visual _graphIJAP;

        public const string DataIJPropertyName = "DataIJ";
        /// <summary>
        /// Replaced as a whole by Init rather than filled in place; the series built afterwards
        /// hold this exact instance as their ItemsSource.
        /// </summary>
        private ObservableCollection<APGraphDatasModel> _dataIJ = new ObservableCollection<APGraphDatasModel>();

        private RelayCommand<Visual> _getGraphIJAPCommand;
        private RelayCommand _closeCommand;
        private RelayCommand _saveCommand;
        #endregion

        #region Properties

        /// <summary>
        /// The setter compares references, so assigning the same collection instance again raises
        /// no change notification; only a new instance refreshes the chart binding.
        /// </summary>
        public ChartSeriesCollection ListColumnSeries
        {
            get
            {
                return _listColumnSeries;
            }

            set
            {
                if (_listColumnSeries == value)
                {
                    return;
                }

                _listColumnSeries = value;
                RaisePropertyChanged(ListColumnSeriesPropertyName);
            }
        }

        public Visual GraphIJAP
        {
            get
            {
                return _graphIJAP;
            }

            set
            {
                if (_graphIJAP == value)
                {
                    return;
                }

                _graphIJAP = value;
                RaisePropertyChanged(GraphIJAPPropertyName);
            }
        }

        public ObservableCollection<APGraphDatasModel> DataIJ
        {
            get
            {
                return _dataIJ;
            }

            set
            {
                if (_dataIJ == value)
                {
                    return;
                }

                _dataIJ = value;
                RaisePropertyChanged(DataIJPropertyName);
            }
        }

        /// <summary>
        /// Created once on first access; the same RelayCommand instance is returned afterwards.
        /// </summary>
        public RelayCommand<Visual> GetGraphIJAPCommand
        {
            get
            {
                return _getGraphIJAPCommand
                       ?? (_getGraphIJAPCommand = new RelayCommand<Visual>(
                           visual =>
                           {
                               // The visual is stored before saving because ExecuteSaveCommand
                               // reads GraphIJAP rather than taking the parameter.
                               GraphIJAP = visual;
                               ExecuteSaveCommand();
                           }));
            }
        }

        public RelayCommand CloseCommand
        {
            get
            {
                return _closeCommand
                       ?? (_closeCommand = new RelayCommand(ExecuteCloseCommand));
            }
        }

        public void ExecuteCloseCommand()
        {
            // Closing is delegated to the shared modal view model from ViewModelLocator; this view
            // model keeps no open or closed state of its own.
            ViewModelLocator.ModalVM.CloseModal();
        }

        public RelayCommand SaveCommand
        {
            get
            {
                return _saveCommand
                       ?? (_saveCommand = new RelayCommand(ExecuteSaveCommand));
            }
        }
        /// <summary>
        /// Overrides the base save so that both SaveCommand and GetGraphIJAPCommand write the chart
        /// image, using the property name as the first part of the file name.
        /// </summary>
        public override void ExecuteSaveCommand()
        {
            SaveGraphics(GraphIJAP, GraphIJAPPropertyName);
        }

        #endregion

        #region Constructor


        #endregion

        #region Methods




        #endregion

        #region Other Methods


        #endregion

        #region Init
        /// <summary>
        /// Item is set before base.Init runs, so the study is already in place during the base
        /// initialisation.
        /// </summary>
        public override void Init(Welvovo.Model.Entity.Hypothese selectedHypothese, Etude etude)
        {
            App.InsightHelper.TrackPageView(new PageViewTelemetry("APPopUpIJ"));
            Item = etude;
            base.Init(selectedHypothese, etude);
            // Rows are collected in a local collection and published to DataIJ in one assignment
            // at the end, so bindings see the full set at once.
            ObservableCollection<APGraphDatasModel> def = new ObservableCollection<APGraphDatasModel>();

            // The guard needs at least one answer on the study and rubriques on the first
            // ResultatHypothese of the selected hypothesis, whose Rubrique list serves every
            // lookup below. If the guard fails, DataIJ and ListColumnSeries keep their previous
            // values.
            if(Item.Reponses.Any() && selectedHypothese.ResultatHypothese.FirstOrDefault()?.Rubrique.Any() == true)
            {
                // True only when question 145 has an answer whose Valeur is exactly "1"; a missing
                // answer gives null, which compares unequal, so it falls to the first branch.
                bool is3jours = Item.Reponses.FirstOrDefault(rep => rep.CodeQuestion == 145)?.Valeur == "1";
                
                // This first period row is added in both branches with every amount at zero, so
                // the chart always has six categories and this one stacks to nothing.
                // MontantCouvertureIdeale is left at its default here.
                def.Add(new APGraphIJModel()
                {
                    Delais = "3 premiers jours",
                    MontantContratSouscrits = 0,
                    MontantRegimeObligatoire = 0,
                    MontantBesoinAGarantir = 0,
                    MontantProposition = 0
                });

                // Both branches build the same five period labels in the same order. Only the
                // question codes and rubrique ids that feed them differ: 595 to 599 and 1369 to
                // 1373 here, and 528 to 532 and 1342 to 1346 in the else branch.
                if (!is3jours)
                {
                    // Each amount is looked up by code or id, and a missing answer or rubrique
                    // yields the string "0", which goes through ConvertStringToDouble like any
                    // stored value. For example, an absent answer to question 595 still produces a
                    // row, with MontantContratSouscrits taken from "0".
                    def.Add(new APGraphIJModel()
                    {
                        Delais = "4 à 30 jours",
                        MontantContratSouscrits = ConversionHelper.ConvertStringToDouble(Item.Reponses.FirstOrDefault(rep => rep.CodeQuestion == 595)?.Valeur ?? "0"),
                        MontantRegimeObligatoire = ConversionHelper.ConvertStringToDouble(selectedHypothese.ResultatHypothese.FirstOrDefault().Rubrique.FirstOrDefault(rub => rub.Id == 276911)?.Valeur ?? "0"),
                        MontantBesoinAGarantir = ConversionHelper.ConvertStringToDouble(selectedHypothese.ResultatHypothese.FirstOrDefault().Rubrique.FirstOrDefault(rub => rub.Id == 277128)?.Valeur ?? "0"),
                        MontantProposition = ConversionHelper.ConvertStringToDouble(selectedHypothese.Reponses.FirstOrDefault(rep => rep.CodeQuestion == 1369)?.Valeur ?? "0"),
                        MontantCouvertureIdeale = ConversionHelper.ConvertStringToDouble(selectedHypothese.ResultatHypothese.FirstOrDefault().Rubrique.FirstOrDefault(rub=>rub.Id==277125)?.Valeur ?? "0")
                    });
                    // MontantCouvertureIdeale reads the same rubrique 277125 in every row of this
                    // branch, so it holds one value repeated across periods.
                    def.Add(new APGraphIJModel()
                    {
                        Delais = "31 à 60 jours",
                        MontantContratSouscrits = ConversionHelper.ConvertStringToDouble(Item.Reponses.FirstOrDefault(rep => rep.CodeQuestion == 596)?.Valeur ?? "0"),
                        MontantRegimeObligatoire = ConversionHelper.ConvertStringToDouble(selectedHypothese.ResultatHypothese.FirstOrDefault().Rubrique.FirstOrDefault(rub => rub.Id == 276957)?.Valeur ?? "0"),
                        MontantBesoinAGarantir = ConversionHelper.ConvertStringToDouble(selectedHypothese.ResultatHypothese.FirstOrDefault().Rubrique.FirstOrDefault(rub => rub.Id == 277136)?.Valeur ?? "0"),
                        MontantProposition = ConversionHelper.ConvertStringToDouble(selectedHypothese.Reponses.FirstOrDefault(rep => rep.CodeQuestion == 1370)?.Valeur ?? "0"),
                        MontantCouvertureIdeale = ConversionHelper.ConvertStringToDouble(selectedHypothese.ResultatHypothese.FirstOrDefault().Rubrique.FirstOrDefault(rub => rub.Id == 277125)?.Valeur ?? "0")
                    });
                    def.Add(new APGraphIJModel()
                    {
                        Delais = "61 à 90 jours",
                        MontantContratSouscrits = ConversionHelper.ConvertStringToDouble(Item.Reponses.FirstOrDefault(rep => rep.CodeQuestion == 597)?.Valeur ?? "0"),
                        MontantRegimeObligatoire = ConversionHelper.ConvertStringToDouble(selectedHypothese.ResultatHypothese.FirstOrDefault().Rubrique.FirstOrDefault(rub => rub.Id == 277022)?.Valeur ?? "0"),
                        MontantBesoinAGarantir = ConversionHelper.ConvertStringToDouble(selectedHypothese.ResultatHypothese.FirstOrDefault().Rubrique.FirstOrDefault(rub => rub.Id == 277144)?.Valeur ?? "0"),
                        MontantProposition = ConversionHelper.ConvertStringToDouble(selectedHypothese.Reponses.FirstOrDefault(rep => rep.CodeQuestion == 1371)?.Valeur ?? "0"),
                        MontantCouvertureIdeale = ConversionHelper.ConvertStringToDouble(selectedHypothese.ResultatHypothese.FirstOrDefault().Rubrique.FirstOrDefault(rub => rub.Id == 277125)?.Valeur ?? "0")
                    });
                    def.Add(new APGraphIJModel()
                    {
                        Delais = "3 à 12 mois",
                        MontantContratSouscrits = ConversionHelper.ConvertStringToDouble(Item.Reponses.FirstOrDefault(rep => rep.CodeQuestion == 598)?.Valeur ?? "0"),
                        MontantRegimeObligatoire = ConversionHelper.ConvertStringToDouble(selectedHypothese.ResultatHypothese.FirstOrDefault().Rubrique.FirstOrDefault(rub => rub.Id == 277050)?.Valeur ?? "0"),
                        MontantBesoinAGarantir = ConversionHelper.ConvertStringToDouble(selectedHypothese.ResultatHypothese.FirstOrDefault().Rubrique.FirstOrDefault(rub => rub.Id == 277152)?.Valeur ?? "0"),
                        MontantProposition = ConversionHelper.ConvertStringToDouble(selectedHypothese.Reponses.FirstOrDefault(rep => rep.CodeQuestion == 1372)?.Valeur ?? "0"),
                        MontantCouvertureIdeale = ConversionHelper.ConvertStringToDouble(selectedHypothese.ResultatHypothese.FirstOrDefault().Rubrique.FirstOrDefault(rub => rub.Id == 277125)?.Valeur ?? "0")
                    });
                    def.Add(new APGraphIJModel()
                    {
                        Delais = "12 à 36 mois",
                        MontantContratSouscrits = ConversionHelper.ConvertStringToDouble(Item.Reponses.FirstOrDefault(rep => rep.CodeQuestion == 599)?.Valeur ?? "0"),
                        MontantRegimeObligatoire = ConversionHelper.ConvertStringToDouble(selectedHypothese.ResultatHypothese.FirstOrDefault().Rubrique.FirstOrDefault(rub => rub.Id == 277097)?.Valeur ?? "0"),
                        MontantBesoinAGarantir = ConversionHelper.ConvertStringToDouble(selectedHypothese.ResultatHypothese.FirstOrDefault().Rubrique.FirstOrDefault(rub => rub.Id == 277160)?.Valeur ?? "0"),
                        MontantProposition = ConversionHelper.ConvertStringToDouble(selectedHypothese.Reponses.FirstOrDefault(rep => rep.CodeQuestion == 1373)?.Valeur ?? "0"),
                        MontantCouvertureIdeale = ConversionHelper.ConvertStringToDouble(selectedHypothese.ResultatHypothese.FirstOrDefault().Rubrique.FirstOrDefault(rub => rub.Id == 277125)?.Valeur ?? "0")
                    });
                }
                else
                {
                    // In this branch the MontantCouvertureIdeale rubrique is 277184, again shared
                    // by all five rows.
                    def.Add(new APGraphIJModel()
                    {
                        Delais = "4 à 30 jours",
                        MontantContratSouscrits = ConversionHelper.ConvertStringToDouble(Item.Reponses.FirstOrDefault(rep => rep.CodeQuestion == 528)?.Valeur ?? "0"),
                        MontantRegimeObligatoire = ConversionHelper.ConvertStringToDouble(selectedHypothese.ResultatHypothese.FirstOrDefault().Rubrique.FirstOrDefault(rub => rub.Id == 275192)?.Valeur ?? "0"),
                        MontantBesoinAGarantir = ConversionHelper.ConvertStringToDouble(selectedHypothese.ResultatHypothese.FirstOrDefault().Rubrique.FirstOrDefault(rub => rub.Id == 275270)?.Valeur ?? "0"),
                        MontantProposition = ConversionHelper.ConvertStringToDouble(selectedHypothese.Reponses.FirstOrDefault(rep => rep.CodeQuestion == 1342)?.Valeur ?? "0"),
                        MontantCouvertureIdeale = ConversionHelper.ConvertStringToDouble(selectedHypothese.ResultatHypothese.FirstOrDefault().Rubrique.FirstOrDefault(rub => rub.Id == 277184)?.Valeur ?? "0")
                    });
                    def.Add(new APGraphIJModel()
                    {
                        Delais = "31 à 60 jours",
                        MontantContratSouscrits = ConversionHelper.ConvertStringToDouble(Item.Reponses.FirstOrDefault(rep => rep.CodeQuestion == 529)?.Valeur ?? "0"),
                        MontantRegimeObligatoire = ConversionHelper.ConvertStringToDouble(selectedHypothese.ResultatHypothese.FirstOrDefault().Rubrique.FirstOrDefault(rub => rub.Id == 275253)?.Valeur ?? "0"),
                        MontantBesoinAGarantir = ConversionHelper.ConvertStringToDouble(selectedHypothese.ResultatHypothese.FirstOrDefault().Rubrique.FirstOrDefault(rub => rub.Id == 275278)?.Valeur ?? "0"),
                        MontantProposition = ConversionHelper.ConvertStringToDouble(selectedHypothese.Reponses.FirstOrDefault(rep => rep.CodeQuestion == 1343)?.Valeur ?? "0"),
                        MontantCouvertureIdeale = ConversionHelper.ConvertStringToDouble(selectedHypothese.ResultatHypothese.FirstOrDefault().Rubrique.FirstOrDefault(rub => rub.Id == 277184)?.Valeur ?? "0")
                    });
                    // This row reads MontantRegimeObligatoire from rubrique 275253, the same id
                    // used by the 31 to 60 days row and the two rows after it, so those four
                    // periods show the same mandatory scheme amount.
                    def.Add(new APGraphIJModel()
                    {
                        Delais = "61 à 90 jours",
                        MontantContratSouscrits = ConversionHelper.ConvertStringToDouble(Item.Reponses.FirstOrDefault(rep => rep.CodeQuestion == 530)?.Valeur ?? "0"),
                        MontantRegimeObligatoire = ConversionHelper.ConvertStringToDouble(selectedHypothese.ResultatHypothese.FirstOrDefault().Rubrique.FirstOrDefault(rub => rub.Id == 275253)?.Valeur ?? "0"),
                        MontantBesoinAGarantir = ConversionHelper.ConvertStringToDouble(selectedHypothese.ResultatHypothese.FirstOrDefault().Rubrique.FirstOrDefault(rub => rub.Id == 275279)?.Valeur ?? "0"),
                        MontantProposition = ConversionHelper.ConvertStringToDouble(selectedHypothese.Reponses.FirstOrDefault(rep => rep.CodeQuestion == 1344)?.Valeur ?? "0"),
                        MontantCouvertureIdeale = ConversionHelper.ConvertStringToDouble(selectedHypothese.ResultatHypothese.FirstOrDefault().Rubrique.FirstOrDefault(rub => rub.Id == 277184)?.Valeur ?? "0")
                    });
                    def.Add(new APGraphIJModel()
                    {
                        Delais = "3 à 12 mois",
                        MontantContratSouscrits = ConversionHelper.ConvertStringToDouble(Item.Reponses.FirstOrDefault(rep => rep.CodeQuestion == 531)?.Valeur ?? "0"),
                        MontantRegimeObligatoire = ConversionHelper.ConvertStringToDouble(selectedHypothese.ResultatHypothese.FirstOrDefault().Rubrique.FirstOrDefault(rub => rub.Id == 275253)?.Valeur ?? "0"),
                        MontantBesoinAGarantir = ConversionHelper.ConvertStringToDouble(selectedHypothese.ResultatHypothese.FirstOrDefault().Rubrique.FirstOrDefault(rub => rub.Id == 275280)?.Valeur ?? "0"),
                        MontantProposition = ConversionHelper.ConvertStringToDouble(selectedHypothese.Reponses.FirstOrDefault(rep => rep.CodeQuestion == 1345)?.Valeur ?? "0"),
                        MontantCouvertureIdeale = ConversionHelper.ConvertStringToDouble(selectedHypothese.ResultatHypothese.FirstOrDefault().Rubrique.FirstOrDefault(rub => rub.Id == 277184)?.Valeur ?? "0")
                    });
                    def.Add(new APGraphIJModel()
                    {
                        Delais = "12 à 36 mois",
                        MontantContratSouscrits = ConversionHelper.ConvertStringToDouble(Item.Reponses.FirstOrDefault(rep => rep.CodeQuestion == 532)?.Valeur ?? "0"),
                        MontantRegimeObligatoire = ConversionHelper.ConvertStringToDouble(selectedHypothese.ResultatHypothese.FirstOrDefault().Rubrique.FirstOrDefault(rub => rub.Id == 275253)?.Valeur ?? "0"),
                        MontantBesoinAGarantir = ConversionHelper.ConvertStringToDouble(selectedHypothese.ResultatHypothese.FirstOrDefault().Rubrique.FirstOrDefault(rub => rub.Id == 275281)?.Valeur ?? "0"),
                        MontantProposition = ConversionHelper.ConvertStringToDouble(selectedHypothese.Reponses.FirstOrDefault(rep => rep.CodeQuestion == 1346)?.Valeur ?? "0"),
                        MontantCouvertureIdeale = ConversionHelper.ConvertStringToDouble(selectedHypothese.ResultatHypothese.FirstOrDefault().Rubrique.FirstOrDefault(rub => rub.Id == 277184)?.Valeur ?? "0")
                    });
                }
                
                // DataIJ must be assigned before the series are created, because
                // CreateStackingColumnSeries captures DataIJ as ItemsSource. Swapping the order
                // would bind the series to the previous collection.
                DataIJ = def;
                // The series are stacked in the order they are added. Mandatory scheme sits
                // lowest, then existing contracts, the proposal, and the remaining need on top;
                // all four read their X value from Delais.
                ChartSeriesCollection colSeriesTemp = new ChartSeriesCollection();
                colSeriesTemp.Add(CreateStackingColumnSeries("Delais", "Regime obligatoire", "MontantRegimeObligatoire"));
                colSeriesTemp.Add(CreateStackingColumnSeries("Delais", "Contrats Souscrits", "MontantContratSouscrits"));
                colSeriesTemp.Add(CreateStackingColumnSeries("Delais", "Notre proposition", "MontantProposition"));
                colSeriesTemp.Add(CreateStackingColumnSeries("Delais", "Restant à garantir", "MontantBesoinAGarantir"));

                // Publishing a new collection raises one change notification, so the chart swaps
                // all four series together.
                ListColumnSeries = colSeriesTemp;
            }
        }

        /// <summary>
        /// XBindingPath and YBindingPath are property names on the row model, read by the chart
        /// from each DataIJ item; Label names the series in the legend and tooltip.
        /// </summary>
        private StackingColumnSeries CreateStackingColumnSeries(string XBindingPath, string Label, string YBindingPath)
        {
            DataTemplate TooltipTemplate = null;
            // Each pass keeps the keyed template if that merged dictionary defines one, so the last
            // dictionary defining it wins. With no merged dictionary defining it, it stays null.
            foreach (ResourceDictionary s in App.Current.Resources.MergedDictionaries)
            {
                TooltipTemplate = s["TooltipTemplate"] as DataTemplate ?? TooltipTemplate;
            }
            // Every series gets the same black stroke and the same resource brush as fill, so the
            // series differ only by Label. The adornment labels use format "C2", a currency string
            // with two decimals in the current culture.
            StackingColumnSeries stckSeriesTemp = new StackingColumnSeries
            {
                ShowTooltip = true,
                ShowEmptyPoints = false,
                XBindingPath = XBindingPath,
                YBindingPath = YBindingPath,
                Stroke = Brushes.Black,
                StrokeThickness = 3,
                Label = Label,
                Interior = App.Current.TryFindResource("ColorBrushTorverenOrange") as Brush,
                ItemsSource = DataIJ,
                TooltipTemplate = TooltipTemplate,
                AdornmentsInfo = new ChartAdornmentInfo
                {
                    ShowLabel = true,
                    LabelPosition = AdornmentsLabelPosition.Inner,
                    Foreground = Brushes.White,
                    Background = Brushes.Transparent,
                    HorizontalAlignment = HorizontalAlignment.Center,
                    AdornmentsPosition = AdornmentsPosition.Bottom,
                    SegmentLabelFormat = "C2",
                    LabelTemplate = App.Current.TryFindResource("TemplateLabelSF") as DataTemplate
                }
            };
            return stckSeriesTemp;
        }
        #endregion

        /// <summary>
        /// A FrameworkElement with zero ActualWidth or ActualHeight, for example one not yet laid
        /// out, ends the method before the folder is touched. A visual that is not a
        /// FrameworkElement, including null, passes this check.
        /// </summary>
        public void SaveGraphics(Visual ScreenToSave, string graphicName)
        {
            if (ScreenToSave is FrameworkElement based)
            {
                if (based.ActualWidth == 0 || based.ActualHeight == 0)
                {
                    return;
                }
            }
            // The folder sits under App.PathRapports. CreateDirectory also creates any missing
            // parent folders, so a first save works on a fresh reports path.
            string dir = Path.Combine(App.PathRapports, "AuditPrevoyance");
            if (!Directory.Exists(dir))
            {
                Directory.CreateDirectory(dir);
            }

            // Without a study no file is written, but the folder has already been created by then.
            if (Item != null)
            {
                // The name joins graphicName, client id, study id and the study's current
                // hypothesis id, not the hypothesis passed to Init. For example, GraphIJAP, 12, 34
                // and 5 give "GraphIJAP.12.34.5.png" in that folder, and a later save for the same
                // ids targets the same path.
                string fname = string.Format(dir + "\\{0}.{1}.{2}.{3}.png", graphicName, Item.IdClient, Item.Id, Item.HypotheseEnCours.Id);
                ScreenshotHelper.CreateBitmapFromVisual(ScreenToSave, fname);
            }
        }
    }
}
