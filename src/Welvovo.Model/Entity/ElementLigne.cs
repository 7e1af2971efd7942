/*
 * One row of a report table. It belongs to a TableauRapport through IdTableauRapport and keeps its
 * cell values in ValeurLignes. It also carries layout flags for bold text, a coloured background
 * and an arrow icon, plus its order, column count and group number.
 */
using System.Collections.Generic;

namespace Welvovo.Model.Entity
{
    public class ElementLigne
    {
        public int Id { get; set; }
        public int IdTableauRapport { get; set; }
        public string LibelleLigne { get; set; }
        public TypeLigneTableau TypeLigne { get; set; }

        public bool EstGras { get; set; }
        
        public bool EstFondColore { get; set; }
        
        public bool IconFleche { get; set; }

        public int Ordre { get; set; }
        
        public int NombreColonne { get; set; }
        
        public int NumeroGroupe { get; set; }

        public virtual List<ValeurLigne> ValeurLignes { get; set; }
        
        public virtual TableauRapport TableauRapport { get; set; }
    }
}
