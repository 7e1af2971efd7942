/*
 * Links a licence to an Outil with a user count.
 */
namespace TortaTix.Wpf.Model.Authentification
{
    public class LicencesClient
    {
        public int IdLicence { get; set; }

        public int IdOutil { get; set; }

        public int NbUsers { get; set; }
    }
}
