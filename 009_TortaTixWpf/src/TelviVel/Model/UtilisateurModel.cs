using ZendaTro;

namespace TelviVel.Model
{
    /// <summary>
    /// L'utilisateur connecté, son profil et s'il administre l'application
    /// </summary>
    public class UtilisateurModel
    {
        public Utilisateur unUtilisateur { get; set; } = new Utilisateur();
        public bool IsAdmin { get; set; }
        public Profil theProfil { get; set; }
    }
}
