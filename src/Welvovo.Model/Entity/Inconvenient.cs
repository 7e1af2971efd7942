/*
 * Holds one drawback of a legal form, linked by the IdFormeJuridique value and the FormeJuridique
 * navigation property.
 */
#nullable disable

namespace Welvovo.Model.Entity
{
    public class Inconvenient
    {
        public int Id { get; set; }
        public string Designation { get; set; }
        public int IdFormeJuridique { get; set; }

        public virtual FormeJuridique IdFormeJuridiqueNavigation { get; set; }
    }
}
