/*
 * Client account record used at sign-in. Only the licence expiry is nullable, so a client may have
 * none, while unset non-nullable dates hold DateTime.MinValue.
 */
using System;

namespace TortaTix.Wpf.Model.Authentification
{
    public class Client
    {
        public int Id { get; set; }

        public string CodeClientTorveren { get; set; }

        public string ApiKey { get; set; }

        public string IdCRM { get; set; }

        public string Nom { get; set; }

        public string Mdp { get; set; }

        public DateTime? DateExpirationLicence { get; set; }

        public DateTime DateCreation { get; set; }

        public DateTime DateModification { get; set; }
    }
}
