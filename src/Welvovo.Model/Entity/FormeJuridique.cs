/*
 * Describes a legal form with its label, acronym and display order. It also lists its form and tax
 * regime pairings and its per form specifics; the constructor creates both collections empty
 * rather than null.
 */
using System.Collections.Generic;

namespace Welvovo.Model.Entity
{
    public class FormeJuridique
    {
        public FormeJuridique()
        {
            FormeJuridiqueTypeReponsesLists = new HashSet<FormeJuridiqueTypeReponsesList>();
            SpecificitesParFormeJuridique = new List<SpecificitesParFormeJuridique>();
        }

        public int Id { get; set; }
        public string Libelle { get; set; }
        public string Acronyme { get; set; }
        public int OrdreAffichage { get; set; }

        public virtual ICollection<FormeJuridiqueTypeReponsesList> FormeJuridiqueTypeReponsesLists { get; set; }
        public virtual List<SpecificitesParFormeJuridique> SpecificitesParFormeJuridique { get; set; }
    }
}
