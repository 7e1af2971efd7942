/*
 * Chooses the summary screen's template from the page identifier of a PageContenu item, with
 * RESUME, GRAPHIQUES and RAPPORTS each mapped to their own template property.
 */
using TortaTix.Wpf.Model.STATUTREM;
using TortaTix.Wpf.Model.STATUTREM.EcranSynthese;
using TortaTix.Wpf.Model.STATUTREM.EcranSynthese.Graphiques;

namespace TortaTix.Wpf.DataTemplateSelectors.StatutRem
{
    using System.Windows;
    using System.Windows.Controls;

    internal class DataTemplateSelectorSynthese : DataTemplateSelector
    {
        public DataTemplate TemplateResume { get; set; }

        public DataTemplate TemplateGraphiques { get; set; }

        public DataTemplate TemplateRapport { get; set; }


        public override DataTemplate SelectTemplate(object item, DependencyObject container)
        {
            // A null item goes to the base selector, which returns no template.
            if ( item is null)
                return base.SelectTemplate(item, container);

            // Each cast throws InvalidCastException if the item is not a PageContenu.
            if (((PageContenu)item).IdentifiantPage == PAGES_SYNTHESE.RESUME)
                return TemplateResume;

            if (((PageContenu)item).IdentifiantPage == PAGES_SYNTHESE.GRAPHIQUES)
                return TemplateGraphiques;

            if (((PageContenu)item).IdentifiantPage == PAGES_SYNTHESE.RAPPORTS)
                return TemplateRapport;
            // Any other page identifier gets no template, so nothing is rendered for it.
            return null;

        }
    }

}
