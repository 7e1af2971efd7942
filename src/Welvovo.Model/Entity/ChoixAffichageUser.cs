/*
 * Records, for each user and screen name, whether a display option is ticked, linked to the User
 * through IdUser.
 */
namespace Welvovo.Model.Entity
{
    public class ChoixAffichageUser
    {
        public ChoixAffichageUser()
        {
        }
        public int IdUser { get; set; }
        public bool EstCoche { get; set; }
        public string NomEcran { get; set; }

        public virtual User IdUserNavigation { get; set; }
    }
}
