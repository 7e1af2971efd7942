/*
 * Licence record tied to a client through IdClient; unlike Client, its expiry date is never null.
 */
using System;

namespace TortaTix.Wpf.Model.Authentification
{
    public class Licence
    {
        public int Id { get; set; }

        public int IdClient { get; set; }

        public ETypeLicence TypeLicence { get; set; }

        public DateTime DateExpiration { get; set; }

        public DateTime DateCreation { get; set; }

        public DateTime DateModification { get; set; }
    }
}
