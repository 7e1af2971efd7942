/*
 * Declares grouping modes and object kinds for generic lists, and an interface pairing a list's
 * grouping mode with an untyped attached object.
 */
using System.ComponentModel.Design;

namespace Welvovo.Model.CustomListView
{
    public enum EtypeObject
    {
        Rapport = 0,
        Etude = 1,
        Client = 2
    }

    public interface IListGeneric
    {
        KindOfGroupBy KindOfList { get; set; }
        object AttachedObject { get; set; }
    }

    public enum KindOfGroupBy
    {
        ListeGroupeHierarchique = 0,
        Liste = 1,
        ListeGroupe = 2,

    }
}
