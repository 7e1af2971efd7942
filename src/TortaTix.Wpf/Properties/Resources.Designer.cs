using System.Globalization;
using System.Resources;

namespace TortaTix.Wpf.Properties
{
    // Accès typé aux fichiers Resources.resx (routes de l'API d'authentification), ResourcesMigration.resx
    // (scripts de migration de la base, clés = version) et ResourcesDataTest.resx (jeux d'essai).
    internal class Resources
    {
        private static ResourceManager _resourceManager;

        internal static ResourceManager ResourceManager => _resourceManager ?? (_resourceManager = new ResourceManager("TortaTix.Wpf.Properties.Resources", typeof(Resources).Assembly));

        internal static CultureInfo Culture { get; set; }

        internal static string ApiAuthentificationProd => ResourceManager.GetString("ApiAuthentificationProd", Culture);

        internal static string UriCreerUtilisateur => ResourceManager.GetString("UriCreerUtilisateur", Culture);

        internal static string UriModifierUtilisateur => ResourceManager.GetString("UriModifierUtilisateur", Culture);

        internal static string UriSupprimerUtilisateur => ResourceManager.GetString("UriSupprimerUtilisateur", Culture);

        internal static string UriObtenirUtilisateur => ResourceManager.GetString("UriObtenirUtilisateur", Culture);

        internal static string UriObtenirUtilisateurs => ResourceManager.GetString("UriObtenirUtilisateurs", Culture);

        internal static string UriObtenirLicencesUtilisateur => ResourceManager.GetString("UriObtenirLicencesUtilisateur", Culture);

        internal static string UriModifierLicencesUtilisateur => ResourceManager.GetString("UriModifierLicencesUtilisateur", Culture);

        internal static string UriSupprimerLicencesUtilisateur => ResourceManager.GetString("UriSupprimerLicencesUtilisateur", Culture);

        internal static string UriObtenirLicencesRestantes => ResourceManager.GetString("UriObtenirLicencesRestantes", Culture);

        internal static string UriObtenirOutilsParAcronyme => ResourceManager.GetString("UriObtenirOutilsParAcronyme", Culture);

        internal static string UriObtenirOutilsParId => ResourceManager.GetString("UriObtenirOutilsParId", Culture);

        internal static string _96_prod_95 => ResourceManager.GetString("_96_prod_95", Culture);
    }

    internal class ResourcesMigration
    {
        private static ResourceManager _resourceManager;

        internal static ResourceManager ResourceManager => _resourceManager ?? (_resourceManager = new ResourceManager("TortaTix.Wpf.Properties.ResourcesMigration", typeof(ResourcesMigration).Assembly));

        internal static CultureInfo Culture { get; set; }

        internal static string _95 => ResourceManager.GetString("_95", Culture);
    }

    internal class ResourcesDataTest
    {
        private static ResourceManager _resourceManager;

        internal static ResourceManager ResourceManager => _resourceManager ?? (_resourceManager = new ResourceManager("TortaTix.Wpf.Properties.ResourcesDataTest", typeof(ResourcesDataTest).Assembly));

        internal static CultureInfo Culture { get; set; }
    }
}
