/*
 * Join row that pairs one legal form with one specificity by id, carrying both navigations and no
 * separate Id.
 */
namespace Welvovo.Model.Entity
{
    public class SpecificitesParFormeJuridique
    {
        
        public int IdFormeJuridique { get; set; }
        public int IdSpecificite { get; set; }

        public virtual FormeJuridique IdFormeJuridiqueNavigation { get; set; }
        public virtual Specificite IdSpecificiteNavigation { get; set; }
    }
}
