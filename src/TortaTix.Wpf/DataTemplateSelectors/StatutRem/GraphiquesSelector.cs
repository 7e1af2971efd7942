/*
 * Picks the template for the chart currently set on a GraphiqueSynthese item.
 */
using TortaTix.Wpf.Model.STATUTREM;
using TortaTix.Wpf.Model.STATUTREM.EcranSynthese.Graphiques;

namespace TortaTix.Wpf.DataTemplateSelectors.StatutRem
{
    using System.Windows;
    using System.Windows.Controls;

    public class GraphiquesSelector : DataTemplateSelector
    {
        public DataTemplate TemplateGraphAnalyseStrat { get; set; }

        public DataTemplate TemplateAutres { get; set; }

        public DataTemplate TemplateAucunGraphique { get; set; }

        public override DataTemplate SelectTemplate(object item, DependencyObject container)
        {
            // The strategic-analysis charts, every chart outside the five listed below, take
            // TemplateGraphAnalyseStrat. A null item (no chart) takes TemplateAucunGraphique.
            var template = TemplateGraphAnalyseStrat;

            if (item is null)
                return TemplateAucunGraphique;

            // The cast throws InvalidCastException if the item is not a GraphiqueSynthese.
            var graphiqueEnCours = ((GraphiqueSynthese)item).GraphiqueEnCours;

            // These five chart identifiers all share TemplateAutres.
            if (graphiqueEnCours == GRAPHIQUES_SYNTHESE.NB_CREDITS_INVEST ||
                graphiqueEnCours == GRAPHIQUES_SYNTHESE.ENCOURS ||
                graphiqueEnCours == GRAPHIQUES_SYNTHESE.TAUX_REMPLACEMENT ||
                graphiqueEnCours == GRAPHIQUES_SYNTHESE.TAUX_SURCOMPLEMENTATION ||
                graphiqueEnCours == GRAPHIQUES_SYNTHESE.AIDE_RACHAT)
                return TemplateAutres;

            return template;
        }
    }
}
