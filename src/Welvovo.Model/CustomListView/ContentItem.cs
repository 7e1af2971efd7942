/*
 * A display entry of the custom list grid: two big titles, subtitles, a right-hand subtitle, a
 * note string, an icon with its visibility and tooltip, and the object type. AttachedObject and
 * AttachedObjectChildren carry, untyped, the data the row stands for.
 */
using Welvovo.FontWelvovo;
using System.Collections.Generic;
using System.Windows;

namespace Welvovo.Model.CustomListView
{
    public class ContentItem
    {
        public int IdItem { get; set; }
        public object AttachedObject { get; set; }
        public IList<object> AttachedObjectChildren { get; set; }

        public string BigTitre1 { get; set; }
        public string BigTitre2 { get; set; }

        public List<string> SousTitres { get; set; }
        public string SousTitreDroit { get; set; }

        
        /// <summary>
        /// Liste des codes des Notes sélectionnées
        /// </summary>
        public string Note { get; set; }

        public Visibility VisibilityIcone { get; set; }
        public string ToolTipIcone { get; set; }
        public FontWelvovoIconEnum Icon { get; set; }

        public EtypeObject TypeObject { get; set; }

        public List<string> ListObjectName { get; set; }
    }
}
