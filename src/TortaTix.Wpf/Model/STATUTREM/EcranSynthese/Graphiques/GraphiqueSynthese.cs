/*
 * Builds the data behind one synthesis chart: one point per scenario of a study, each carrying up
 * to two values read from that scenario's results. GenererDatas walks the study's hypotheses,
 * labels each point from its situation's FormeJuridiqueEtFiscalText and calls GetDatasByGraphique.
 * That method picks the result rubrics for the requested chart and also sets the chart-wide labels
 * and legend visibility on this object. The points reach Datas only while Datas is empty, sorted
 * by descending situation code. Axis bounds, series flags, remarkable points and legend items are
 * bound properties this class only stores.
 */
using TortaTix.Wpf.Helpers;
using Welvovo.Model.Entity;
using static Welvovo.Model.Entity.ResultatStatutRem;
using Welvovo.Model.STATUTREM;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Linq;

namespace TortaTix.Wpf.Model.STATUTREM.EcranSynthese.Graphiques
{
    /// <summary>
    /// Inherits the page numbers and popup commands from PageContenu, so a chart is itself a
    /// synthesis page.
    /// </summary>
    public class GraphiqueSynthese : PageContenu
    {

        #region Proprietes

        /// <summary>
        /// Sets and gets the GraphiqueEnCours property.
        /// </summary>
        public const string GraphiqueEnCoursPropertyName = "GraphiqueEnCours";

        /// <summary>
        /// Defaults to REVENU_DISPONIBLE; GenererDatas takes its chart as a parameter and does not
        /// read this property.
        /// </summary>
        private GRAPHIQUES_SYNTHESE _GraphiqueEnCours = GRAPHIQUES_SYNTHESE.REVENU_DISPONIBLE;

        /// <summary>
        /// Sets and gets the GraphiqueEnCours property.
        /// </summary>
        public GRAPHIQUES_SYNTHESE GraphiqueEnCours
        {
            get
            {
                return _GraphiqueEnCours;
            }

            set
            {
                if (_GraphiqueEnCours == value)
                {
                    return;
                }

                _GraphiqueEnCours = value;
                RaisePropertyChanged(GraphiqueEnCoursPropertyName);
            }
        }

        /// <summary>
        /// Sets and gets the EstGraphiqueCourant property.
        /// </summary>
        public const string EstGraphiqueCourantPropertyName = "EstGraphiqueCourant";

        private bool _estGraphiqueCourant = false;

        /// <summary>
        /// Sets and gets the EstGraphiqueCourant property.
        /// Changes to that property's value raise the PropertyChanged event.
        /// </summary>
        public bool EstGraphiqueCourant
        {
            get
            {
                return _estGraphiqueCourant;
            }

            set
            {
                // Only an actual change of the flag notifies.
                if (_estGraphiqueCourant != value)
                {
                    _estGraphiqueCourant = value;
                    RaisePropertyChanged(EstGraphiqueCourantPropertyName);
                }
            }
        }

        public const string GraphiqueNamePropertyName = "GraphiqueName";

        private string _GraphiqueName = string.Empty;

        /// <summary>
        /// Sets and gets the GraphiqueName property.
        /// </summary>
        public string GraphiqueName
        {
            get
            {
                return _GraphiqueName;
            }

            set
            {
                if (_GraphiqueName == value)
                {
                    return;
                }

                _GraphiqueName = value;
                RaisePropertyChanged(GraphiqueNamePropertyName);
            }
        }
        /// <summary>
        /// Sets and gets the Label1 property.
        /// </summary>
        public const string Label1PropertyName = "Label1";

        private string _Label1 = string.Empty;

        /// <summary>
        /// Sets and gets the Label1 property.
        /// </summary>
        public string Label1
        {
            get
            {
                return _Label1;
            }

            set
            {
                if (_Label1 == value)
                {
                    return;
                }

                _Label1 = value;
                RaisePropertyChanged(Label1PropertyName);
            }
        }

        /// <summary>
        /// Sets and gets the Label2 property.
        /// </summary>
        public const string Label2PropertyName = "Label2";

        private string _Label2 = string.Empty;

        /// <summary>
        /// Sets and gets the Label2 property.
        /// </summary>
        public string Label2
        {
            get
            {
                return _Label2;
            }

            set
            {
                if (_Label2 == value)
                {
                    return;
                }

                _Label2 = value;
                RaisePropertyChanged(Label2PropertyName);
            }
        }
        /// <summary>
        /// Sets and gets the MinimumValue1 property.
        /// </summary>
        public const string MinimumValue1PropertyName = "MinimumValue1";

        /// <summary>
        /// All four axis bounds start at 0 and nothing in this class computes them, so they stay 0
        /// until the owner assigns them, for example from CalculerMaximum.
        /// </summary>
        private double _MinimumValue1 = 0;

        /// <summary>
        /// Sets and gets the MinimumValue1 property.
        /// </summary>
        public double MinimumValue1
        {
            get
            {
                return _MinimumValue1;
            }

            set
            {
                if (_MinimumValue1 == value)
                {
                    return;
                }

                _MinimumValue1 = value;
                RaisePropertyChanged(MinimumValue1PropertyName);
            }
        }

        /// <summary>
        /// Sets and gets the MaximumValue1 property.
        /// </summary>
        public const string MaximumValue1PropertyName = "MaximumValue1";

        private double _MaximumValue1 = 0;

        /// <summary>
        /// Sets and gets the MaximumValue1 property.
        /// </summary>
        public double MaximumValue1
        {
            get
            {
                return _MaximumValue1;
            }

            set
            {
                if (_MaximumValue1 == value)
                {
                    return;
                }

                _MaximumValue1 = value;
                RaisePropertyChanged(MaximumValue1PropertyName);
            }
        }

        public const string Intervalle2PropertyName = "Intervalle2";

        private int _Intervalle2 = 1;

        /// <summary>
        /// Sets and gets the Intervalle2 property.
        /// </summary>
        public int Intervalle2
        {
            get
            {
                return _Intervalle2;
            }

            set
            {
                if (_Intervalle2 == value)
                {
                    return;
                }

                _Intervalle2 = value;
                RaisePropertyChanged(Intervalle2PropertyName);
            }
        }

        /// <summary>
        /// Sets and gets the MinimumValue2 property.
        /// </summary>
        public const string MinimumValue2PropertyName = "MinimumValue2";

        private double _MinimumValue2 = 0;

        /// <summary>
        /// Sets and gets the MinimumValue2 property.
        /// </summary>
        public double MinimumValue2
        {
            get
            {
                return _MinimumValue2;
            }

            set
            {
                if (_MinimumValue2 == value)
                {
                    return;
                }

                _MinimumValue2 = value;
                RaisePropertyChanged(MinimumValue2PropertyName);
            }
        }

        /// <summary>
        /// Sets and gets the MaximumValue2 property.
        /// </summary>
        public const string MaximumValue2PropertyName = "MaximumValue2";

        private double _MaximumValue2 = 0;

        /// <summary>
        /// Sets and gets the MaximumValue2 property.
        /// </summary>
        public double MaximumValue2
        {
            get
            {
                return _MaximumValue2;
            }

            set
            {
                if (_MaximumValue2 == value)
                {
                    return;
                }

                _MaximumValue2 = value;
                RaisePropertyChanged(MaximumValue2PropertyName);
            }
        }
        /// <summary>
        /// Sets and gets the IsSerie2Visible property.
        /// </summary>
        public const string IsSerie2VisiblePropertyName = "IsSerie2Visible";

        /// <summary>
        /// Starts false; this setter and the two below have no equality guard and raise
        /// PropertyChanged on every assignment.
        /// </summary>
        private bool _IsSerie2Visible = false;

        /// <summary>
        /// Sets and gets the IsSerie2Visible property.
        /// </summary>
        public bool IsSerie2Visible
        {
            get
            {
                return _IsSerie2Visible;
            }

            set
            {
                _IsSerie2Visible = value;
                RaisePropertyChanged(IsSerie2VisiblePropertyName);
            }
        }




        /// <summary>
        /// Sets and gets the IsLegendVisible property.
        /// </summary>
        public const string IsLegendVisiblePropertyName = "IsLegendVisible";

        /// <summary>
        /// Starts Visible; GetDatasByGraphique collapses it for the single-value charts and nothing
        /// in this class sets it back, so after such a chart it stays Collapsed until assigned
        /// again.
        /// </summary>
        private System.Windows.Visibility _IsLegendVisible = System.Windows.Visibility.Visible;

        /// <summary>
        /// Sets and gets the IsLegendVisible property.
        /// </summary>
        public System.Windows.Visibility IsLegendVisible
        {
            get
            {
                return _IsLegendVisible;
            }

            set
            {
                _IsLegendVisible = value;
                RaisePropertyChanged(IsLegendVisiblePropertyName);
            }
        }



        /// <summary>
        /// Sets and gets the IsSecondAxisVisible property.
        /// </summary>
        public const string IsSecondAxisVisiblePropertyName = "IsSecondAxisVisible";

        private bool _isSecondAxisVisible = false;

        /// <summary>
        /// Sets and gets the IsSecondAxisVisible property.
        /// </summary>
        public bool IsSecondAxisVisible
        {
            get
            {
                return _isSecondAxisVisible;
            }

            set
            {
                _isSecondAxisVisible = value;
                RaisePropertyChanged(IsSecondAxisVisiblePropertyName);
            }
        }

        /// <summary>
        /// Sets and gets the Datas property.
        /// </summary>
        public const string DatasPropertyName = "Datas";

        /// <summary>
        /// Starts empty; GenererDatas fills it only while it is empty, so the first generated
        /// series stays until the collection is cleared or replaced by an empty one.
        /// </summary>
        private ObservableCollection<GraphiqueData> _datas = new ObservableCollection<GraphiqueData>();

        /// <summary>
        /// Sets and gets the Datas property.
        /// </summary>
        public ObservableCollection<GraphiqueData> Datas
        {
            get
            {
                return _datas;
            }

            set
            {
                // Reference comparison; GenererDatas always assigns a new collection, so its
                // assignment always notifies.
                if (_datas == value)
                {
                    return;
                }

                _datas = value;
                RaisePropertyChanged(DatasPropertyName);
            }
        }

        /// <summary>
        /// Sets and gets the PointsRemarquables property.
        /// </summary>
        public const string PointsRemarquablesPropertyName = "PointsRemarquables";

        private ObservableCollection<PointRemarquable> _pointsRemarquables = new ObservableCollection<PointRemarquable>();

        /// <summary>
        /// Sets and gets the PointsRemarquables property.
        /// </summary>
        public ObservableCollection<PointRemarquable> PointsRemarquables
        {
            get
            {
                return _pointsRemarquables;
            }

            set
            {
                if (_pointsRemarquables == value)
                {
                    return;
                }

                _pointsRemarquables = value;
                RaisePropertyChanged(PointsRemarquablesPropertyName);
            }
        }

        public const string LegendesPropertyName = "Legendes";
        /// <summary>
        /// Each legend entry takes its colour from its Id through LegendItem.SolidColor.
        /// </summary>
        private ObservableCollection<LegendItem> _legendes = new ObservableCollection<LegendItem>();
        
        /// <summary>
        /// Sets and gets the Legendes property.
        /// </summary>
        public ObservableCollection<LegendItem> Legendes
        {
            get
            {
                return _legendes;
            }

            set
            {
                if (_legendes == value)
                {
                    return;
                }

                _legendes = value;
                RaisePropertyChanged(LegendesPropertyName);
            }
        }

        #endregion
        #region Methodes

        /// <summary>
        /// GenererDatas en fonction du graphique
        /// </summary>
        public void GenererDatas(EtudeSrem etudeSrem, GRAPHIQUES_SYNTHESE graphique)
        {
            // Points are collected in a separate list and published only at the end, so Datas
            // raises at most one change per call.
            List<GraphiqueData> newDatas = new List<GraphiqueData>();
            foreach (var hypo in etudeSrem.Hypothese)
            {
                // Created before the check below, so a skipped hypothesis simply discards it.
                var data = new GraphiqueData();
                // A hypothesis without a situation type produces no point.
                if (!hypo.TypeSituation.HasValue)
                {
                    continue;
                }

                // A situation type outside the four cases leaves the header empty but still yields
                // a point.
                string motCle = string.Empty;
                switch (hypo.TypeSituation.Value)
                {
                    // Each case reads the matching situation of the study, which must be non-null
                    // when a hypothesis has that type, or the lookup throws.
                    case ETypesSituation.ACTUELLE:
                        // For example, a FormeJuridiqueEtFiscalText of "EURL" gives the header
                        // "EURL/Situation actuelle/non optimisée".
                        motCle = etudeSrem.SituationActuelle.FormeJuridiqueEtFiscalText + "/Situation actuelle/non optimisée";
                        break;
                    case ETypesSituation.OPTIMISEE:
                        motCle = etudeSrem.SituationOptimisee.FormeJuridiqueEtFiscalText + "/Situation actuelle/optimisée";
                        break;
                    case ETypesSituation.COMPAREE:
                        motCle = etudeSrem.SituationComparee.FormeJuridiqueEtFiscalText + "/Situation comparée/non optimisée";
                        break;
                    case ETypesSituation.COMPAREEOPTIMISEE:
                        motCle = etudeSrem.SituationCompareeOptimisee.FormeJuridiqueEtFiscalText + "/Situation comparée/optimisée";
                        break;
                }

                // The enum's integer value becomes the point Id, which the sort below uses.
                data.Id = (int)hypo.TypeSituation.Value;
                data.EnteteData = motCle;
                // Fills the values in place; the same call also updates this chart's Label1,
                // Label2 and IsLegendVisible, with the same text for every hypothesis.
                GetDatasByGraphique(ref data, graphique, hypo);
                if (data != null && data != null)
                {
                    newDatas.Add(data);
                }
            }
            // A call that yields no points, or one made after Datas already holds points, leaves
            // Datas untouched; to regenerate for another chart the collection must first be
            // emptied.
            if (newDatas.Any() && !Datas.Any())
            {
                // Descending Id: points with Ids 1, 3 and 2 are ordered 3, 2, 1.
                newDatas = newDatas.OrderByDescending(d => d.Id).ToList();
                Datas = new ObservableCollection<GraphiqueData>(newDatas);
            }
        }

        /// <summary>
        /// Obtient les data d'un graphiques.
        /// </summary>
        private void GetDatasByGraphique(ref GraphiqueData data, GRAPHIQUES_SYNTHESE graphique, Hypothese hypothese)
        { 
            // Both stay null for a chart with no case below, which leaves Value1 and Value2 at 0.
            Rubrique rubriqueValue1 = null, rubriqueValue2 = null;

            // Without results, the point keeps zero values and default kinds, and the chart labels
            // are not touched.
            if (hypothese.ResultatHypothese != null &&  hypothese.ResultatHypothese.Any())
            {
                // Only the first result of the hypothesis is read; each rubric is looked up by Id,
                // and a missing one leaves its value at 0.
                switch (graphique)
                {
                    // A single-value chart: only Value1 and its kind are set, and the legend is
                    // collapsed.
                    case GRAPHIQUES_SYNTHESE.REVENU_DISPONIBLE:
                        rubriqueValue1 = hypothese.ResultatHypothese.First().Rubrique.FirstOrDefault(rub => rub.Id == (long)2234);
                        data.KIND_GRAPH_VALUE1 = GraphiqueData.KIND_OF_GRAPH_VALUE.CURRENCY;
                        IsLegendVisible = System.Windows.Visibility.Collapsed;
                        break;
                    // A two-value chart that pairs a currency amount with a plain count, so the
                    // two series carry different kinds.
                    case GRAPHIQUES_SYNTHESE.PRESTATIONS_RETRAITE:
                        rubriqueValue1 = hypothese.ResultatHypothese.First().Rubrique.FirstOrDefault(rub => rub.Id == (long)547543);
                        data.KIND_GRAPH_VALUE1 = GraphiqueData.KIND_OF_GRAPH_VALUE.CURRENCY;
                        rubriqueValue2 = hypothese.ResultatHypothese.First().Rubrique.FirstOrDefault(rub => rub.Id == (long)547539);
                        data.KIND_GRAPH_VALUE2 = GraphiqueData.KIND_OF_GRAPH_VALUE.NOMBRE;
                        Label1 = "Droits virtuels acquis (retraite de base)";
                        Label2 = "Nombre de trimestres validés";
                        break;
                    // Both values here are currency amounts, and each gets its own series label on
                    // the chart; the INVALIDITE case below works the same way.
                    case GRAPHIQUES_SYNTHESE.INDEMNITES_JOURNALIERES:
                        rubriqueValue1 = hypothese.ResultatHypothese.First().Rubrique.FirstOrDefault(rub => rub.Id == (long)547305);
                        data.KIND_GRAPH_VALUE1 = GraphiqueData.KIND_OF_GRAPH_VALUE.CURRENCY;
                        rubriqueValue2 = hypothese.ResultatHypothese.First().Rubrique.FirstOrDefault(rub => rub.Id == (long)547312);
                        data.KIND_GRAPH_VALUE2 = GraphiqueData.KIND_OF_GRAPH_VALUE.CURRENCY;
                        Label1 = "Montant à partir du 3ème jour";
                        Label2 = "Montant à partir du 90ème jour";
                        break;
                    case GRAPHIQUES_SYNTHESE.INVALIDITE:
                        rubriqueValue1 = hypothese.ResultatHypothese.First().Rubrique.FirstOrDefault(rub => rub.Id == (long)547419);
                        data.KIND_GRAPH_VALUE1 = GraphiqueData.KIND_OF_GRAPH_VALUE.CURRENCY;
                        rubriqueValue2 = hypothese.ResultatHypothese.First().Rubrique.FirstOrDefault(rub => rub.Id == (long)547397);
                        data.KIND_GRAPH_VALUE2 = GraphiqueData.KIND_OF_GRAPH_VALUE.CURRENCY;
                        Label1 = "Invalidité partielle";
                        Label2 = "Invalidité totale";
                        break;
                    // Handled like REVENU_DISPONIBLE: a single currency value and a collapsed
                    // legend.
                    case GRAPHIQUES_SYNTHESE.CAPITAL_DECES:
                        rubriqueValue1 = hypothese.ResultatHypothese.First().Rubrique.FirstOrDefault(r => r.Id == (long)547469);
                        data.KIND_GRAPH_VALUE1 = GraphiqueData.KIND_OF_GRAPH_VALUE.CURRENCY;
                        IsLegendVisible = System.Windows.Visibility.Collapsed;
                        break;
                }

                // The rubric value is held as text and converted through ConversionHelper; only
                // rubrics actually found overwrite the default 0.
                if (rubriqueValue1 != null)
                {
                    data.Value1 = ConversionHelper.ConvertStringToDouble(rubriqueValue1.Valeur);
                }

                if (rubriqueValue2 != null)
                {
                    data.Value2 = ConversionHelper.ConvertStringToDouble(rubriqueValue2.Valeur);
                }
            }

        }

        /// <summary>
        /// Calcul de minimum de la serie de donnees
        /// </summary>
        public double CalculerMinimum(double valeurMin)
        {
          
            return 0;
        }

        /// <summary>
        /// Calcul de maximum de la serie de donnees
        /// </summary>
        public double CalculerMaximum(double valeurMax)
        {
            
            // Pads the top of the axis by 20%: a largest value of 1000 gives a maximum of 1200.
            return valeurMax * 1.2;
        }
       

        #endregion
    }

    /// <summary>
    /// A legend entry whose brush comes from LegendColors.GetBrush for its Id on every read; it has
    /// no change notification, so Id and Description should be set before binding.
    /// </summary>
    public class LegendItem
    {
        public int Id { get; set; }      
        public string Description { get; set; }

        public System.Windows.Media.SolidColorBrush SolidColor
        {
            get
            {
                return LegendColors.GetBrush(this.Id);
            }
        }
    }
}
