/*
 * A named, typed specificity with its list of legal-form links, which starts empty so links can be
 * added to a new instance.
 */
using System;
using System.Collections.Generic;

namespace Welvovo.Model.Entity
{
    public class Specificite
    {
        public Specificite()
        {
            SpecificitesParFormeJuridique = new List<SpecificitesParFormeJuridique>();
        }

        public int Id { get; set; }
        public string Designation { get; set; }
        public EType Type { get; set; }

        public virtual List<SpecificitesParFormeJuridique> SpecificitesParFormeJuridique { get; set; }


    }
}
