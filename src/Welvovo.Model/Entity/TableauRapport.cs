/*
 * One report table of a study, typed and labelled for a given situation, whose lines start as an
 * empty list ready to be filled.
 */
using System.Collections.Generic;
using System.ComponentModel.DataAnnotations.Schema;

namespace Welvovo.Model.Entity
{
    public class TableauRapport
    {
        public int Id { get; set; }
        public long IdEtude { get; set; }
        public TypeTableau TypeTableau { get; set; }
        public string LibelleTableau { get; set; }

        public ResultatStatutRem.ETypesSituation TypeSituation { get; set; }
        public virtual Etude Etude { get; set; }
        public virtual List<ElementLigne> ElementLignes { get; set; } = new List<ElementLigne>();
    }
}
