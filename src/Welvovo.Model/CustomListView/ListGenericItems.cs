/*
 * Three shapes of list for the custom grid: a flat list of content items, a group that adds a
 * header, and a hierarchy holding several such groups under one label.
 */
using System.Collections.Generic;
using System.Windows.Media.Animation;

namespace Welvovo.Model.CustomListView
{
    public class ListGenericItems : IListGeneric
    {
        public KindOfGroupBy KindOfList { get; set; }
        public List<ContentItem> ContentItems { get; set; }
        public object AttachedObject { get; set; }
    }

    public class ListGroupItems : ListGenericItems
    {
        public HeaderItem HeaderItems { get; set; }
    }

    public class HierarchicalListGroupItems : ListGenericItems
    {
        public string GroupByLabel { get; set; }
        /// <summary>
        /// Starts empty, while ContentItems in the base starts null.
        /// </summary>
        public List<ListGroupItems> ListGroupItems { get; set; } = new List<ListGroupItems>();
    }
}
