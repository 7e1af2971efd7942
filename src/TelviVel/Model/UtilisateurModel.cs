using GalaSoft.MvvmLight;
using ZendaTro;

namespace TelviVel.Model
{
    /// <summary>
    /// L'utilisateur connecté, son profil et s'il administre l'application ; les vues suivent ses changements
    /// </summary>
    public class UtilisateurModel : ObservableObject
    {
        private Utilisateur _unUtilisateur = new Utilisateur();
        private bool _isAdmin;
        private Profil _theProfil;

        public Utilisateur unUtilisateur { get { return _unUtilisateur; } set { Set(ref _unUtilisateur, value); } }
        public bool IsAdmin { get { return _isAdmin; } set { Set(ref _isAdmin, value); } }
        public Profil theProfil { get { return _theProfil; } set { Set(ref _theProfil, value); } }
    }
}
