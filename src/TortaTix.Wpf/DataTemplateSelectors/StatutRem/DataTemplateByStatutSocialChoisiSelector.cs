/*
 * Picks the contribution view for a ModelEcran3CotDir item by the social status chosen in its
 * current situation, with SALARIE and TNS each having their own template.
 */
using TortaTix.Wpf.Model.STATUTREM.Ecran3Cotisations;
using Welvovo.Model.STATUTREM;

namespace TortaTix.Wpf.DataTemplateSelectors.StatutRem
{
    using System.Windows;
    using System.Windows.Controls;

    public class DataTemplateByStatutSocialChoisiSelector : DataTemplateSelector
    {
        public DataTemplate TemplateSalarie { get; set; }

        public DataTemplate TemplateTNS { get; set; }

        public override DataTemplate SelectTemplate(object item, DependencyObject container)
        {
            if (item is null)
                return base.SelectTemplate(item, container);

            ModelEcran3CotDir m = (ModelEcran3CotDir)item;
            // When there is no current situation, the base default is used, as it is for a null
            // item.
            if (m.SituationEnCours is null)
                return base.SelectTemplate(item, container);

            if (m.SituationEnCours.StatutSocialChoisi == StatutSocial.Salarie)
                return TemplateSalarie;

            if (m.SituationEnCours.StatutSocialChoisi == StatutSocial.TNS)
                return TemplateTNS;

            // Any other status value also falls back to the base default.
            return base.SelectTemplate(item, container);
        }
    }
}
