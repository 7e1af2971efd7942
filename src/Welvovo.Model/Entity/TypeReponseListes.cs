/*
 * One entry of a drop-down answer list: IdListe names the list and IdDansLaListe the entry within
 * it, with both labels, an optional order and an optional cancellation value.
 */
using System.Collections.Generic;

namespace Welvovo.Model.Entity
{
    /// <summary>
    /// Liste déroulante Client
    /// Oui, No, ...
    /// </summary>
    public class TypeReponseListes
    {
        /// <summary>
        /// Creates both link collections as empty hash sets, so adding the same object twice keeps
        /// a single entry.
        /// </summary>
        public TypeReponseListes()
        {
            FormeJuridiqueTypeReponsesLists = new HashSet<FormeJuridiqueTypeReponsesList>();
            RegimeFiscalTypeReponsesLists = new HashSet<FormeJuridiqueTypeReponsesList>();
        }

        public long IdListe { get; set; }
        public long IdDansLaListe { get; set; }
        public string LibelleListe { get; set; }
        public string Libelle { get; set; }
        public long? Ordre { get; set; }
        public long? Annulation { get; set; }

        public virtual ICollection<FormeJuridiqueTypeReponsesList> FormeJuridiqueTypeReponsesLists { get; set; }
        public virtual ICollection<FormeJuridiqueTypeReponsesList> RegimeFiscalTypeReponsesLists { get; set; }
    }
}
