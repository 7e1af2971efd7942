/*
 * Defines the display contract shared by list rows, with every member declared read-write;
 * InfosCollectionInfo implements it by computing members from its XML fields.
 */
using Welvovo.FontWelvovo;
using System.ComponentModel.Design;
using System.Windows;

namespace Welvovo.Model
{
    public interface IItemForList
    {
        string BigTitre { get; set; }
        string SousTitre1 { get; set; }
        string SousTitre2 { get; set; }
        string ToolTipSousTitre2 { get; set; }
        string ToolTipIcone { get; set; }
        Visibility VisibilityIcone { get; set; }

        object AttachedItem { get; set; }

        FontWelvovoIconEnum FontWelvovoIcon { get; set; }

        string GroupByProperty { get; set; }

        bool EnableClickableEffect { get; set; }
    }


}
