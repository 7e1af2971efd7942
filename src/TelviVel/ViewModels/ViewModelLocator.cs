/*
 * Registers the data service and one shared instance of each screen's view model in MVVM Light's
 * SimpleIoc container, and exposes them as static properties that views bind to. The static
 * constructor runs once, before the first property is read. It points the common service locator
 * at SimpleIoc.Default, so every getter below resolves through that same container. Cleanup wipes
 * the container at shutdown.
 */
using CommonServiceLocator;
using GalaSoft.MvvmLight.Ioc;
using TelviVel.Services;

namespace TelviVel.ViewModels
{
    /// <summary>
    /// Crée les view models (un par écran, partagé) et le service de données qu'ils reçoivent.
    /// Les vues lisent ses propriétés statiques (x:Static) : l'enregistrement se fait au premier accès.
    /// </summary>
    public class ViewModelLocator
    {
        /// <summary>
        /// Runs once per application domain. Reading any static property triggers it, so
        /// registration is done before the first GetInstance call.
        /// </summary>
        static ViewModelLocator()
        {
            // Must come before any getter runs, because ServiceLocator.Current goes through this
            // provider.
            ServiceLocator.SetLocatorProvider(() => SimpleIoc.Default);

            // Unlike the view models, the data service is registered only when absent, so a
            // registration made earlier is kept rather than replaced.
            if (!SimpleIoc.Default.IsRegistered<IDataService>())
                SimpleIoc.Default.Register<IDataService, DataService>();

            // Each view model is registered without a key. When the container builds one, it
            // passes in the registered dependencies, such as the data service.
            SimpleIoc.Default.Register<SplashScreenViewModel>();
            SimpleIoc.Default.Register<MainViewModel>();
            SimpleIoc.Default.Register<IdentificationViewModel>();
            SimpleIoc.Default.Register<AdminPageViewModel>();
            SimpleIoc.Default.Register<AdminGeneralViewModel>();
            SimpleIoc.Default.Register<AlerteActusViewModel>();
            SimpleIoc.Default.Register<ClubViewModel>();
            SimpleIoc.Default.Register<GestionRolesViewModel>();
            SimpleIoc.Default.Register<GestionUtilisateurViewModel>();
            SimpleIoc.Default.Register<ImportClientsViewModel>();
            SimpleIoc.Default.Register<MsgBoxLinkViewModel>();
            SimpleIoc.Default.Register<PersonnalisationRapportsViewModel>();
            SimpleIoc.Default.Register<SauvegardeDonneesViewModel>();
            SimpleIoc.Default.Register<TransfertClientViewModel>();
        }

        /// <summary>
        /// Each getter asks for the default instance, so repeated reads return the same object
        /// rather than a new view model.
        /// </summary>
        public static SplashScreenViewModel SplashScreenVM => ServiceLocator.Current.GetInstance<SplashScreenViewModel>();
        public static MainViewModel MainVM => ServiceLocator.Current.GetInstance<MainViewModel>();
        public static IdentificationViewModel IdentificationVM => ServiceLocator.Current.GetInstance<IdentificationViewModel>();
        public static AdminPageViewModel AdminPageVM => ServiceLocator.Current.GetInstance<AdminPageViewModel>();
        public static AdminGeneralViewModel AdminGeneralVM => ServiceLocator.Current.GetInstance<AdminGeneralViewModel>();
        public static AlerteActusViewModel AlerteActusVM => ServiceLocator.Current.GetInstance<AlerteActusViewModel>();
        public static ClubViewModel ClubVM => ServiceLocator.Current.GetInstance<ClubViewModel>();
        public static GestionRolesViewModel GestionRolesVM => ServiceLocator.Current.GetInstance<GestionRolesViewModel>();
        public static GestionUtilisateurViewModel GestionUtilisateurVM => ServiceLocator.Current.GetInstance<GestionUtilisateurViewModel>();
        public static ImportClientsViewModel ImportClientsVM => ServiceLocator.Current.GetInstance<ImportClientsViewModel>();
        public static MsgBoxLinkViewModel MsgBoxLinkVM => ServiceLocator.Current.GetInstance<MsgBoxLinkViewModel>();
        public static PersonnalisationRapportsViewModel PersonnalisationRapportVM => ServiceLocator.Current.GetInstance<PersonnalisationRapportsViewModel>();
        public static SauvegardeDonneesViewModel SauvegardeDonneesVM => ServiceLocator.Current.GetInstance<SauvegardeDonneesViewModel>();
        public static TransfertClientViewModel TransfertClientVM => ServiceLocator.Current.GetInstance<TransfertClientViewModel>();

        /// <summary>
        /// Libère les view models à la fermeture de l'application.
        /// </summary>
        public static void Cleanup()
        {
            // Reset removes all registrations. The static constructor does not run again, so the
            // properties must not be read after this call.
            SimpleIoc.Default.Reset();
        }
    }
}
