/*
 * User record linked to a Client by IdClient, holding name, first name, login, Mdp and email, plus
 * creation and modification dates.
 */
using System;

namespace TortaTix.Wpf.Model.Authentification
{
    public class Utilisateur
    {
        public int Id { get; set; }

        public int IdClient { get; set; }

        public string Nom { get; set; }

        public string Prenom { get; set; }

        public string Login { get; set; }

        public string Mdp { get; set; }

        public string Email { get; set; }

        public DateTime DateCreation { get; set; }

        public DateTime DateModification { get; set; }
    }
}
