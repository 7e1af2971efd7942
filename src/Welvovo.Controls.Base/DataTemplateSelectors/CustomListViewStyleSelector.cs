/*
 * Chooses a list's style from the KindOfList of the bound item: hierarchical grouping, groups only
 * or detail, with any other kind using ListeStyle. Every item must implement IListGeneric, or the
 * cast throws InvalidCastException.
 */
using Welvovo.Model.CustomListView;
using System.Windows;
using System.Windows.Controls;

namespace Welvovo.Controls.Base.DataTemplateSelectors
{
    public class CustomListViewStyleSelector : StyleSelector
    {
        public Style ListeStyle { get; set; }

        public Style ListeGroupeHierarchiqueStyle { get; set; }

        public Style ListeGroupeStyle { get; set; }

        /// <summary>
        /// A style property left unset makes this method return null.
        /// </summary>
        public override Style SelectStyle(object item, DependencyObject container)
        {
            switch (((IListGeneric)item).KindOfList)
            {
                case KindOfGroupBy.ListeGroupeHierarchique:
                    return ListeGroupeHierarchiqueStyle;
                case KindOfGroupBy.Liste:
                    return ListeStyle;
                case KindOfGroupBy.ListeGroupe:
                    return ListeGroupeStyle;
                default:
                    return ListeStyle;
            }       
        }
    }
}
