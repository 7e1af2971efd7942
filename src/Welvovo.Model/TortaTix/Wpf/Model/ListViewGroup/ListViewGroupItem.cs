/*
 * Holds a list of ContentItem entries grouped under one character key, IdAlpha.
 */
using Welvovo.Model.CustomListView;
using System.Collections.Generic;

namespace TortaTix.Wpf.Model.ListViewGroup
{
    public class ListViewGroupItem
    {
        public char IdAlpha { get; set; }
        public List<ContentItem> ContentItems { get; set; }
    }
}
