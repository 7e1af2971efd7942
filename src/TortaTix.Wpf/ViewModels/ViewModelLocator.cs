/*
 * Builds the application's SimpleIoc container and hands out the objects the screens bind to.
 * Constructing the locator points ServiceLocator at SimpleIoc.Default, registers the services and
 * then registers every view model class. Apart from the three services registered with true,
 * nothing is built at that point. Each static property later resolves its view model from the same
 * container: SimpleIoc builds it on the first request, fills its constructor parameters with
 * registered services, and returns that same instance on every later call. The properties are
 * static but the registrations happen in the instance constructor, so a locator must be
 * constructed before any property is read; the CRM service comes from a factory that blocks on an
 * asynchronous connection and can be rebuilt with ReRegisterCrmService.
 */
using System;
using System.Threading.Tasks;
using CommonServiceLocator;
using TortaTix.Wpf.Datas.Core;
using TortaTix.Wpf.Helpers;
using TortaTix.Wpf.Services;
using TortaTix.Wpf.Services.Implementations;
using TortaTix.Wpf.Services.Interfaces;
using TortaTix.Wpf.ViewModels.APVM;
using TortaTix.Wpf.ViewModels.STATUTREMVM;
using TortaTix.Wpf.Views;
using GalaSoft.MvvmLight.Ioc;
using MvvmDialogs;
using DialogService = TortaTix.Wpf.Services.Implementations.DialogService;

namespace TortaTix.Wpf.ViewModels
{
    /// <summary>
    /// Cette classe contient toutes les fonctions statiques nécessaires pour créer , interagir avec le ViewModelLocator
    /// dans le XAML 
    /// </summary>
    public class ViewModelLocator
    {
        

        /// <summary>
        /// Initialise une nouvelle instance de la classe <see cref="ViewModelLocator"/>.
        /// </summary>
        public ViewModelLocator()
        {
            // After this call, ServiceLocator.Current resolves from SimpleIoc.Default. Code that
            // asks ServiceLocator.Current for a type therefore gets the same cached instances as
            // the static properties below and the constructor injection.
            ServiceLocator.SetLocatorProvider(()=>SimpleIoc.Default);

            // The order of the lazy registrations does not matter, because SimpleIoc resolves
            // constructor parameters only when an instance is first requested. What matters is
            // that every service a view model's constructor takes is registered before that view
            // model is first read.
            RegisterServices();

            // SimpleIoc : ensure each ViewModel can be created

            SimpleIoc.Default.Register<MainViewModel>();
            // Register<T>() only records the class. SimpleIoc builds it the first time its
            // property below is read or another constructor asks for it, then returns that same
            // instance for the rest of the run. Screens bound to one property therefore share one
            // view model and its state, and a view model's constructor runs at its first use
            // rather than here.
            SimpleIoc.Default.Register<AccueilViewModel>();
            SimpleIoc.Default.Register<ResultatEtudeViewModel>();
            SimpleIoc.Default.Register<APResultatEtudeViewModel>();
            SimpleIoc.Default.Register<ClientsViewModel>();
            SimpleIoc.Default.Register<EtudesViewModel>();
            SimpleIoc.Default.Register<ComparatifHypothesesViewModel>();

            SimpleIoc.Default.Register<DonneesEtudeViewModel>();
            SimpleIoc.Default.Register<CarriereViewModel>();
            SimpleIoc.Default.Register<DonneesComplementairesViewModel>();
            SimpleIoc.Default.Register<HypothesesViewModel>();
            // CalculViewModel and APCalculViewModel on the next line have no static property
            // below. They can only be reached through constructor injection or through
            // ServiceLocator.Current.
            SimpleIoc.Default.Register<CalculViewModel>();
            SimpleIoc.Default.Register<APCalculViewModel>();
            SimpleIoc.Default.Register<BilanDeRetraiteViewModel>();
            SimpleIoc.Default.Register<EtatCivilViewModel>();
            SimpleIoc.Default.Register<ListeEtudeViewModel>();

            SimpleIoc.Default.Register<SyntheseViewModel>();
            SimpleIoc.Default.Register<APSyntheseViewModel>();

            // Popup view models are cached singletons like the screens. A popup opened a second
            // time gets the same instance and still holds whatever state the previous opening
            // left, unless its own code resets it.
            SimpleIoc.Default.Register<PopupViewModel>();
            SimpleIoc.Default.Register<SaisieExpressRdCViewModel>();
            SimpleIoc.Default.Register<ModalViewModel>();

            SimpleIoc.Default.Register<TuileBientotRetraiteViewModel>();
            SimpleIoc.Default.Register<TuileDernieresEtudesViewModel>();

            SimpleIoc.Default.Register<LoginViewModel>();
            SimpleIoc.Default.Register<SettingsViewModel>();
            SimpleIoc.Default.Register<ParametresUtilisateurViewModel>();
            SimpleIoc.Default.Register<GestionUtilisateurViewModel>();

            SimpleIoc.Default.Register<TableauCarriereRegimesAlignesViewModel>();

            SimpleIoc.Default.Register<PointsRegimesLiberauxViewModel>();
            SimpleIoc.Default.Register<PointsRegimeMsaViewModel>();


            SimpleIoc.Default.Register<PopUpGraphiqueEvolutionPensionRetraiteViewModel>();
            SimpleIoc.Default.Register<PopUpDetailCalculTauxLiquidationViewModel>();
            SimpleIoc.Default.Register<PopUpGraphiqueDecrochagePouvoirDAchatViewModel>();
            SimpleIoc.Default.Register<PopUpDetailCalculNbTrimViewModel>();
            SimpleIoc.Default.Register<PopUpDetailCalculCotisationsFuturesViewModel>();

            SimpleIoc.Default.Register<PopUpFriseDeVieViewModel>();
            SimpleIoc.Default.Register<InputBoxAutresViewModel>();
            SimpleIoc.Default.Register<ConnexionViewModel>();
            SimpleIoc.Default.Register<SupportViewModel>();
            SimpleIoc.Default.Register<DemarrageViewModel>();

            SimpleIoc.Default.Register<PopUpDetailRegimesSupplementairesViewModel>();
            SimpleIoc.Default.Register<RegimesSupplementairesViewModel>();

            SimpleIoc.Default.Register<GenerationDocumentViewModel>();

            SimpleIoc.Default.Register<RenteViagereViewModel>();
            SimpleIoc.Default.Register<MaintenanceViewModel>();

            SimpleIoc.Default.Register<ChoixOptimiseursViewModel>();
            SimpleIoc.Default.Register<CumulEmploiRetraiteViewModel>();
            SimpleIoc.Default.Register<PopUpDetailBonusMalusViewModel>();

            SimpleIoc.Default.Register<TuileBientotRisEigViewModel>();
            SimpleIoc.Default.Register<PopUpChoixArgusCommerciauxViewModel>();
            SimpleIoc.Default.Register<PopUpChoixKitsAnimationViewModel>();
            SimpleIoc.Default.Register<PopUpInfoRISEIGViewModel>();
            SimpleIoc.Default.Register<PopupTransfertUserEtudeViewModel>();
            SimpleIoc.Default.Register<PopUpVerificationPointsAgircArccoViewModel>();

            SimpleIoc.Default.Register<PopUpRenteViagerePrimeMensuelleViewModel>();
            SimpleIoc.Default.Register<PopUpRenteViagerePrimePeriodiqueViewModel>();
            SimpleIoc.Default.Register<PopUpRenteViagerePrimeUniqueViewModel>();

            SimpleIoc.Default.Register<PopupRenteViagereDefinitionsViewModel>();
            SimpleIoc.Default.Register<PopupRenteViagereRecommandationViewModel>();

            SimpleIoc.Default.Register<OutilsViewModel>();
            SimpleIoc.Default.Register<ClientDocumentsViewModel>();

            SimpleIoc.Default.Register<TableauCarriereSyntheseViewModel>();

            SimpleIoc.Default.Register<TuileDocumentsViewModel>();

            SimpleIoc.Default.Register<PopUpListClientPourTransfertViewModel>();

            SimpleIoc.Default.Register<PopupLimitationLogicielViewModel>();

            SimpleIoc.Default.Register<RachatViewModel>();

            SimpleIoc.Default.Register<AuditPrevoyanceViewModel>();
            SimpleIoc.Default.Register<APDonneesComplementairesViewModel>();
            SimpleIoc.Default.Register<PopUpChoixEtudeViewModel>();

            SimpleIoc.Default.Register<APContratsSouscrits1ViewModel>();

            SimpleIoc.Default.Register<RachatCalculViewModel>();
            SimpleIoc.Default.Register<RachatDocumentationViewModel>();
            SimpleIoc.Default.Register<RachatIncidenceRetraiteViewModel>();

            SimpleIoc.Default.Register<APPopupIJViewModel>();
            SimpleIoc.Default.Register<APPopupInvalViewModel>();
            SimpleIoc.Default.Register<APPopupDecesViewModel>();
            SimpleIoc.Default.Register<APNotrePropositionViewModel>();
            SimpleIoc.Default.Register<APGenerationDocumentViewModel>();
            SimpleIoc.Default.Register<APSyntheseNotrePropositionViewModel>();

            SimpleIoc.Default.Register<DetailUtilisateurViewModel>();
            SimpleIoc.Default.Register<OptimiseursViewModel>();
            SimpleIoc.Default.Register<RetraiteProgressiveViewModel>();

            SimpleIoc.Default.Register<PopupZoomRisViewModel>();
            SimpleIoc.Default.Register<PopUpNotationViewModel>();

            SimpleIoc.Default.Register<PopupChargementViewModel>();


            SimpleIoc.Default.Register<StatutRemViewModel>();
            SimpleIoc.Default.Register<StatutRemStatutDirigeantViewModel>();

            SimpleIoc.Default.Register<PopupChoixBrancheViewModel>();

            SimpleIoc.Default.Register<PopupQuestionArbreSimplifieViewModel>();
            SimpleIoc.Default.Register<PopupArbreDeDecisionSimplifieViewModel>();

            SimpleIoc.Default.Register<PanneauStatutActuelouProjeteeViewModel>();

            SimpleIoc.Default.Register<StatutRemRemuDirViewModel>();

            SimpleIoc.Default.Register<StatutRemCotisationDirViewModel>();

            SimpleIoc.Default.Register<PopUpInfoImportRisViewModel>();

            SimpleIoc.Default.Register<QuestionCarriereFutureViewModel>();

            SimpleIoc.Default.Register<PopupChoixTypeSimulationViewModel>();

            SimpleIoc.Default.Register<StatutRemEntrepriseEtFiscaliteViewModel>();
            SimpleIoc.Default.Register<StatutRemFiscaliteDirigeantViewModel>();
            SimpleIoc.Default.Register<StatutRemReconstitutionEnveloppeViewModel>();
            SimpleIoc.Default.Register<PopupReconstitutionEnveloppeViewModel>();
            SimpleIoc.Default.Register<StatutRemSyntheseViewModel>();
            SimpleIoc.Default.Register<PopUpSuggestionsViewModel>();
            SimpleIoc.Default.Register<StatutRemGenerationRapportViewModel>();
            SimpleIoc.Default.Register<PopupDetailCalculCoutEntrepriseViewModel>();

            SimpleIoc.Default.Register<PopupMeteoPrestationsRetraiteViewModel>();
            // A new screen needs both a Register line here and a matching static property below.
            // Reading a property whose class was never registered makes GetInstance throw instead
            // of returning null.
            SimpleIoc.Default.Register<PopupMeteoPrestationsPrevoyanceViewModel>();
        }

        /// <summary>
        /// Enregistre les services pour permettre l'injection par constructeur
        /// </summary>
        private void RegisterServices()
        {
            // Unregister does nothing when no registration exists yet. Dropping any earlier
            // IDialogService registration lets the factory further down be registered again,
            // because SimpleIoc refuses a second factory for a type that already has one.
            SimpleIoc.Default.Unregister<IDialogService>();

            SimpleIoc.Default.Unregister<IListClientsService>();
            // The factory runs only on the first resolution. The ListClientsService it returns,
            // built together with its new UnitOfWork, is then cached and shared by every consumer
            // of IListClientsService for as long as the container lives.
            SimpleIoc.Default.Register<IListClientsService>(() => new ListClientsService(new UnitOfWork()));

            // Enregistrement des services comme Singleton pour permettre la resolution du constructeur automatiquement
            SimpleIoc.Default.Register<IDataService, DataService>();
            // Passing true makes SimpleIoc construct WebDataService here, inside the locator's
            // constructor, rather than on the first request. The same holds for the next two
            // lines, so an exception from any of those constructors aborts the whole locator and
            // every binding that relies on it.
            SimpleIoc.Default.Register<IWebDataService, WebDataService>(true);
            SimpleIoc.Default.Register<IPassService, PassService>(true);
            SimpleIoc.Default.Register<IDataWebApiService, DataWebApiService>(true);

            // A factory lambda makes SimpleIoc call DialogService's parameterless constructor
            // directly, instead of choosing a constructor and resolving its parameters itself.
            SimpleIoc.Default.Register<IDialogService>(() => new DialogService());

            // This mapping has no true flag, so NotificationService is built on the first request
            // and reused afterwards. The same applies to every interface mapping in this method
            // that omits the flag.
            SimpleIoc.Default.Register<INotificationService, NotificationService>();

            SimpleIoc.Default.Register<IMoteurHtmlService, MoteurHtmlService>();
            SimpleIoc.Default.Register<IDocumentService, DocumentService>();
            
            SimpleIoc.Default.Register<IAuthentificationService, AuthentificationService>();
            // Only the factory delegate is stored here. The CRM connection is not attempted until
            // something first resolves ICrmService, for instance a view model whose constructor
            // takes it.
            RegisterCrmService();

            // ImportDataService is built with a null constructor argument when it is first
            // requested. The result is cached like the other services.
            SimpleIoc.Default.Register<IImportDataService>(() => new ImportDataService(null));
        }

        /// <summary>
        /// Enregistre le service CRM dans le Singleton en checkant si on peut s'authentifier au CRM
        /// </summary>
        private void RegisterCrmService() => SimpleIoc.Default.Register<ICrmService>(CreerCrmService);
        
        

        /// <summary>
        /// SimpleIoc calls this factory the first time ICrmService is resolved, on whichever thread
        /// asks. It blocks that thread until the connection attempt finishes, then returns either a
        /// CrmService wrapping the built client or null.
        /// </summary>
        private static ICrmService CreerCrmService()
        {
            try
            {
                TelviVelRaldavia.RaldaviaWS raldaviaWS = null;
                // Task.Run runs the asynchronous build on the thread pool, so its continuations do
                // not need the caller's synchronization context. Calling Wait() directly on the
                // async call from the WPF UI thread could block forever, waiting for a
                // continuation that is queued to that same blocked thread.
                Task.Run(async () =>
                {
                    // The lambda writes to the captured local. That local is read only after
                    // Wait() returns, so the value assigned here is visible to the check on the
                    // return line.
                    raldaviaWS = await TelviVelRaldavia.RaldaviaWS.BuildRaldaviaWSAsync();

                }).Wait();

                // A null client yields null instead of a CrmService. A consumer that receives
                // ICrmService must therefore cope with a null instance.
                return (raldaviaWS is not null) ? new CrmService(raldaviaWS) : null;
            }
            catch (Exception ex)
            {
                // A failure inside the build reaches this point wrapped in an AggregateException
                // by Wait(). It is logged, and throw; then rethrows it with its original stack, so
                // the resolution that triggered the factory fails and no CRM service is handed
                // out.
                LogHelper.MessageInfo("Exception dans CreerCrmService() ");
                LogHelper.MessageError(ex);
                throw;
            }
        }
        /// <summary>
        /// Forces a fresh CRM connection attempt. Dropping the registration also drops the cached
        /// instance, so the factory registered next runs again on the next resolution. Objects that
        /// already received the previous ICrmService keep that instance and are not updated.
        /// </summary>
        public static void ReRegisterCrmService()
        {
            // This must come before the Register call, because SimpleIoc throws when a factory is
            // registered for a type that already has one.
            SimpleIoc.Default.Unregister<ICrmService>();
            SimpleIoc.Default.Register<ICrmService>( CreerCrmService);
        }

        /// <summary>
        /// Gets the Main property.
        /// </summary>
        public static MainViewModel MainWindowVM => SimpleIoc.Default.GetInstance<MainViewModel>();

        /// <summary>
        /// Gets the Accueil property.
        /// </summary>
        public static AccueilViewModel AccueilVM => SimpleIoc.Default.GetInstance<AccueilViewModel>();

        /// <summary>
        /// Gets the ResultatEtude property.
        /// </summary>
        public static ResultatEtudeViewModel ResultatEtudeVM => SimpleIoc.Default.GetInstance<ResultatEtudeViewModel>();
        /// <summary>
        /// Every read calls GetInstance, which returns the cached singleton, so repeated reads cost
        /// little. The first read is when the view model's constructor runs and its injected
        /// services are resolved, including any factory-built ones such as the CRM service.
        /// </summary>
        public static APResultatEtudeViewModel APResultatEtudeVM => SimpleIoc.Default.GetInstance<APResultatEtudeViewModel>();

        /// <summary>
        /// Gets the Clients property.
        /// </summary>
        public static ClientsViewModel ClientsVM => SimpleIoc.Default.GetInstance<ClientsViewModel>();

        /// <summary>
        /// Gets the Etudes property.
        /// </summary>
        public static EtudesViewModel EtudesVM => SimpleIoc.Default.GetInstance<EtudesViewModel>();

        /// <summary>
        /// Gets the ComparatifHypothesesVM property.
        /// </summary>
        public static ComparatifHypothesesViewModel ComparatifHypothesesVM => SimpleIoc.Default.GetInstance<ComparatifHypothesesViewModel>();

        /// <summary>
        /// Gets the DonneesEtude property.
        /// </summary>
        public static DonneesEtudeViewModel DonneesEtudeVM => SimpleIoc.Default.GetInstance<DonneesEtudeViewModel>();

        /// <summary>
        /// Gets the Carriere property.
        /// </summary>
        public static CarriereViewModel CarriereVM => SimpleIoc.Default.GetInstance<CarriereViewModel>();

        /// <summary>
        /// Gets the TableauCarriereRegimesAlignesVM property.
        /// </summary>
        public static TableauCarriereRegimesAlignesViewModel TableauCarriereRegimesAlignesVM => SimpleIoc.Default.GetInstance<TableauCarriereRegimesAlignesViewModel>();

        /// <summary>
        /// Gets the DonneesComplementaires property.
        /// </summary>
        public static DonneesComplementairesViewModel DonneesComplementairesVM => SimpleIoc.Default.GetInstance<DonneesComplementairesViewModel>();

        /// <summary>
        /// Gets the Hypotheses property.
        /// </summary>
        public static HypothesesViewModel HypothesesVM => SimpleIoc.Default.GetInstance<HypothesesViewModel>();

        /// <summary>
        /// Gets the BilanRetraite property.
        /// </summary>
        public static BilanDeRetraiteViewModel BilanRetraiteVM => SimpleIoc.Default.GetInstance<BilanDeRetraiteViewModel>();

        /// <summary>
        /// Gets the EtatCivil property.
        /// </summary>
        public static EtatCivilViewModel EtatCivilVM => SimpleIoc.Default.GetInstance<EtatCivilViewModel>();

        /// <summary>
        /// Gets the ListeEtude property.
        /// </summary>
        public static ListeEtudeViewModel ListeEtudeVM => SimpleIoc.Default.GetInstance<ListeEtudeViewModel>();

        /// <summary>
        /// Gets the Synthese property.
        /// </summary>
        public static SyntheseViewModel SyntheseVM => SimpleIoc.Default.GetInstance<SyntheseViewModel>();
        public static APSyntheseViewModel APSyntheseVM => SimpleIoc.Default.GetInstance<APSyntheseViewModel>();

        /// <summary>
        /// Gets the Popup property.
        /// </summary>
        public static PopupViewModel PopupVM => SimpleIoc.Default.GetInstance<PopupViewModel>();

        /// <summary>
        /// Gets the SaisieExpressRdC property.
        /// </summary>
        public static SaisieExpressRdCViewModel SaisieExpressRdCVM => SimpleIoc.Default.GetInstance<SaisieExpressRdCViewModel>();

        /// <summary>
        /// XAML refers to these properties by name, and bindings written as path strings are
        /// checked only at run time. Renaming a property here can therefore break a screen without
        /// any compile error.
        /// </summary>
        public static LoginViewModel LoginVM => SimpleIoc.Default.GetInstance<LoginViewModel>();

        public static SettingsViewModel SettingsVM => SimpleIoc.Default.GetInstance<SettingsViewModel>();

        public static ParametresUtilisateurViewModel ParametresUtilisateurVM => SimpleIoc.Default.GetInstance<ParametresUtilisateurViewModel>();
        public static GestionUtilisateurViewModel GestionUtilisateurVM => SimpleIoc.Default.GetInstance<GestionUtilisateurViewModel>();

        /// <summary>
        /// Gets the ModalVM property.
        /// </summary>
        public static ModalViewModel ModalVM => SimpleIoc.Default.GetInstance<ModalViewModel>();

        /// <summary>
        /// Gets the TuileDernieresEtudes property.
        /// </summary>
        public static TuileDernieresEtudesViewModel TuileDernieresEtudesVM => SimpleIoc.Default.GetInstance<TuileDernieresEtudesViewModel>();

        /// <summary>
        /// Gets the TuileBientotRetraiteVM property.
        /// </summary>
        public static TuileBientotRetraiteViewModel TuileBientotRetraiteVM => SimpleIoc.Default.GetInstance<TuileBientotRetraiteViewModel>();

        /// <summary>
        /// Gets the PointsRegimesLiberaux property.
        /// </summary>
        public static PointsRegimesLiberauxViewModel PointsRegimesLiberauxVM => SimpleIoc.Default.GetInstance<PointsRegimesLiberauxViewModel>();

        /// <summary>
        /// Gets the PointsRegimeMsa property.
        /// </summary>
        public static PointsRegimeMsaViewModel PointsRegimeMsaVM => SimpleIoc.Default.GetInstance<PointsRegimeMsaViewModel>();

        /// <summary>
        /// Gets the PopupGraphiqueEvolutionPensionRetraite property.
        /// </summary>
        public static PopUpGraphiqueEvolutionPensionRetraiteViewModel PopUpGraphiqueEvolutionPensionRetraiteVM => SimpleIoc.Default.GetInstance<PopUpGraphiqueEvolutionPensionRetraiteViewModel>();

        /// <summary>
        /// Gets the PopUpDetailCalculTauxLiquidation property.
        /// </summary>
        public static PopUpDetailCalculTauxLiquidationViewModel PopUpDetailCalculTauxLiquidationVM => SimpleIoc.Default.GetInstance<PopUpDetailCalculTauxLiquidationViewModel>();

        /// <summary>
        /// Gets the PopUpGraphiqueDecrochagePouvoirDAchat property.
        /// </summary>
        public static PopUpGraphiqueDecrochagePouvoirDAchatViewModel PopUpGraphiqueDecrochagePouvoirDAchatVM => SimpleIoc.Default.GetInstance<PopUpGraphiqueDecrochagePouvoirDAchatViewModel>();

        /// <summary>
        /// Gets the PopUpDetailCalculNbTrim property.
        /// </summary>
        public static PopUpDetailCalculNbTrimViewModel PopUpDetailCalculNbTrimVM => SimpleIoc.Default.GetInstance<PopUpDetailCalculNbTrimViewModel>();

        /// <summary>
        /// Gets the PopUpDetailCalculCotisationsFutures property.
        /// </summary>
        public static PopUpDetailCalculCotisationsFuturesViewModel PopUpDetailCalculCotisationsFuturesVM => SimpleIoc.Default.GetInstance<PopUpDetailCalculCotisationsFuturesViewModel>();

        /// <summary>
        /// Gets the PopUpFriseDeVie property.
        /// </summary>
        public static PopUpFriseDeVieViewModel PopUpFriseDeVieVM => SimpleIoc.Default.GetInstance<PopUpFriseDeVieViewModel>();

        /// <summary>
        /// Gets the InputBoxAutres property.
        /// </summary>
        public static InputBoxAutresViewModel InputBoxAutresVM => SimpleIoc.Default.GetInstance<InputBoxAutresViewModel>();
    
        /// <summary>
        /// Gets the ConnexionVM property.
        /// </summary>
        public static ConnexionViewModel ConnexionVM => SimpleIoc.Default.GetInstance<ConnexionViewModel>();

        /// <summary>
        /// Gets the SupportVM property.
        /// </summary>
        public static SupportViewModel SupportVM => SimpleIoc.Default.GetInstance<SupportViewModel>();

        /// <summary>
        /// Gets the DemarrageVM property.
        /// </summary>
        public static DemarrageViewModel DemarrageVM => SimpleIoc.Default.GetInstance<DemarrageViewModel>();

        /// <summary>
        /// Gets the PopUpDetailRegimesSupplementaires property.
        /// </summary>
        public static PopUpDetailRegimesSupplementairesViewModel PopUpDetailRegimesSupplementairesVM => SimpleIoc.Default.GetInstance<PopUpDetailRegimesSupplementairesViewModel>();

        public static RegimesSupplementairesViewModel RegimesSupplementairesVM => SimpleIoc.Default.GetInstance<RegimesSupplementairesViewModel>();

        /// <summary>
        /// Gets the GenerationDocument property.
        /// </summary>
        public static GenerationDocumentViewModel GenerationDocumentVM => SimpleIoc.Default.GetInstance<GenerationDocumentViewModel>();

        public static RenteViagereViewModel RenteViagereVM => SimpleIoc.Default.GetInstance<RenteViagereViewModel>();
        public static MaintenanceViewModel MaintenanceVM => SimpleIoc.Default.GetInstance<MaintenanceViewModel>();

        /// <summary>
        /// The property name ChoixOptimiseurVM differs from the class name
        /// ChoixOptimiseursViewModel. Bindings use the property name.
        /// </summary>
        public static ChoixOptimiseursViewModel ChoixOptimiseurVM => SimpleIoc.Default.GetInstance<ChoixOptimiseursViewModel>();

        /// <summary>
        /// Gets the PopUpDetailBonusMalus property.
        /// </summary>
        public static PopUpDetailBonusMalusViewModel PopUpDetailBonusMalusVM => SimpleIoc.Default.GetInstance<PopUpDetailBonusMalusViewModel>();


        /// <summary>
        /// Gets the CumulEmploiRetraite property.
        /// </summary>
        public static CumulEmploiRetraiteViewModel CumulEmploiRetraiteVM => SimpleIoc.Default.GetInstance<CumulEmploiRetraiteViewModel>();

        /// <summary>
        /// Gets the TuileBientotRisEigVM property.
        /// </summary>
        public static TuileBientotRisEigViewModel TuileBientotRisEigVM => SimpleIoc.Default.GetInstance<TuileBientotRisEigViewModel>();

        /// <summary>
        /// Gets the PopupChoixArgusCommerciaux property.
        /// </summary>
        public static PopUpChoixArgusCommerciauxViewModel PopUpChoixArgusCommerciauxVM => SimpleIoc.Default.GetInstance<PopUpChoixArgusCommerciauxViewModel>();

        /// <summary>
        /// Gets the PopupChoixKitsAnimation property.
        /// </summary>
        public static PopUpChoixKitsAnimationViewModel PopUpChoixKitsAnimationVM => SimpleIoc.Default.GetInstance<PopUpChoixKitsAnimationViewModel>();

        /// <summary>
        /// Gets the PopUpInfoRISEIG property.
        /// </summary>
        public static PopUpInfoRISEIGViewModel PopUpInfoRISEIGVM => SimpleIoc.Default.GetInstance<PopUpInfoRISEIGViewModel>();

        /// <summary>
        /// Gets the PopupTransfertUserEtude property.
        /// </summary>
        public static PopupTransfertUserEtudeViewModel PopupTransfertUserEtudesVM => SimpleIoc.Default.GetInstance<PopupTransfertUserEtudeViewModel>();

        /// <summary>
        /// Gets the PopUpVerificationPointsAgircArcco property.
        /// </summary>
        public static PopUpVerificationPointsAgircArccoViewModel PopUpVerificationPointsAgircArccoVM => SimpleIoc.Default.GetInstance<PopUpVerificationPointsAgircArccoViewModel>();


        public static PopUpRenteViagerePrimeMensuelleViewModel PopUpRenteViagerePrimeMensuelleVM => SimpleIoc.Default.GetInstance<PopUpRenteViagerePrimeMensuelleViewModel>();
        public static PopUpRenteViagerePrimePeriodiqueViewModel PopUpRenteViagerePrimePeriodiqueVM => SimpleIoc.Default.GetInstance<PopUpRenteViagerePrimePeriodiqueViewModel>();
        public static PopUpRenteViagerePrimeUniqueViewModel PopUpRenteViagerePrimeUniqueVM => SimpleIoc.Default.GetInstance<PopUpRenteViagerePrimeUniqueViewModel>();
        /// <summary>
        /// PopUpRenteViagereDefinitionVM returns a PopupRenteViagereDefinitionsViewModel. The
        /// property and class names differ in spelling and case.
        /// </summary>
        public static PopupRenteViagereDefinitionsViewModel PopUpRenteViagereDefinitionVM => SimpleIoc.Default.GetInstance<PopupRenteViagereDefinitionsViewModel>();
        public static PopupRenteViagereRecommandationViewModel PopUpRenteViagereRecommandationVM => SimpleIoc.Default.GetInstance<PopupRenteViagereRecommandationViewModel>();
      


        /// <summary>
        /// Gets the Outils property.
        /// </summary>
        public static OutilsViewModel OutilsVM =>SimpleIoc.Default.GetInstance<OutilsViewModel>();

        /// <summary>
        /// Gets the ClientDocuments property.
        /// </summary>
        public static ClientDocumentsViewModel ClientDocumentsVM =>SimpleIoc.Default.GetInstance<ClientDocumentsViewModel>();

        /// <summary>
        /// Gets the TableauCarriereSynthese property.
        /// </summary>
        public static TableauCarriereSyntheseViewModel TableauCarriereSyntheseVM =>SimpleIoc.Default.GetInstance<TableauCarriereSyntheseViewModel>();

        /// <summary>
        /// Gets the TuileDocuments property.
        /// </summary>
        public static TuileDocumentsViewModel TuileDocumentsVM =>SimpleIoc.Default.GetInstance<TuileDocumentsViewModel>();

        /// <summary>
        /// Gets the PopUpListClientPourTransfert property.
        /// </summary>
        public static PopUpListClientPourTransfertViewModel PopUpListClientPourTransfertVM =>SimpleIoc.Default.GetInstance<PopUpListClientPourTransfertViewModel>();

        public static PopupLimitationLogicielViewModel PopupLimitationLogicielVM => SimpleIoc.Default.GetInstance<PopupLimitationLogicielViewModel>();

        public static RachatViewModel RachatVM => SimpleIoc.Default.GetInstance<RachatViewModel>();
        public static AuditPrevoyanceViewModel AuditPrevoyanceVM => SimpleIoc.Default.GetInstance<AuditPrevoyanceViewModel>();
        public static APDonneesComplementairesViewModel APDonneesComplementairesVM => SimpleIoc.Default.GetInstance<APDonneesComplementairesViewModel>();

        public static PopUpChoixEtudeViewModel PopUpChoixEtudeVM => SimpleIoc.Default.GetInstance<PopUpChoixEtudeViewModel>();

        public static APContratsSouscrits1ViewModel APContratsSouscrits1VM => SimpleIoc.Default.GetInstance<APContratsSouscrits1ViewModel>();
        
        public static RachatCalculViewModel RachatCalculVM => SimpleIoc.Default.GetInstance<RachatCalculViewModel>();
        public static RachatDocumentationViewModel RachatDocumentationVM => SimpleIoc.Default.GetInstance<RachatDocumentationViewModel>();

        public static RachatIncidenceRetraiteViewModel RachatIncidenceRetraiteVM => SimpleIoc.Default.GetInstance<RachatIncidenceRetraiteViewModel>();


        public static APPopupIJViewModel APPopupIJVM => SimpleIoc.Default.GetInstance<APPopupIJViewModel>();
        public static APPopupInvalViewModel APPopupInvalVM => SimpleIoc.Default.GetInstance<APPopupInvalViewModel>();
        public static APPopupDecesViewModel APPopupDecesVM => SimpleIoc.Default.GetInstance<APPopupDecesViewModel>();
        public static APNotrePropositionViewModel APNotrePropositionVM => SimpleIoc.Default.GetInstance<APNotrePropositionViewModel>();
        public static APGenerationDocumentViewModel APGenerationDocumentVM => SimpleIoc.Default.GetInstance<APGenerationDocumentViewModel>();
        public static APSyntheseNotrePropositionViewModel APSyntheseNotrePropositionVM => SimpleIoc.Default.GetInstance<APSyntheseNotrePropositionViewModel>();

        public static DetailUtilisateurViewModel DetailUtilisateurVM => SimpleIoc.Default.GetInstance<DetailUtilisateurViewModel>();

        public static OptimiseursViewModel OptimiseursVM => SimpleIoc.Default.GetInstance<OptimiseursViewModel>();
        public static RetraiteProgressiveViewModel RetraiteProgressiveVM => SimpleIoc.Default.GetInstance<RetraiteProgressiveViewModel>();

        public static PopupZoomRisViewModel PopupZoomRisVM => SimpleIoc.Default.GetInstance<PopupZoomRisViewModel>();
        public static PopUpNotationViewModel PopUpNotationVM => SimpleIoc.Default.GetInstance<PopUpNotationViewModel>();

        /// <summary>
        /// StatutREMVM is the property bound for StatutRemViewModel. The upper-case spelling exists
        /// only in the property name.
        /// </summary>
        public static StatutRemViewModel StatutREMVM => SimpleIoc.Default.GetInstance<StatutRemViewModel>();
        public static StatutRemStatutDirigeantViewModel StatutRemStatutDirigeantVM => SimpleIoc.Default.GetInstance<StatutRemStatutDirigeantViewModel>();

        public static PopupChargementViewModel PopupChargementVM => SimpleIoc.Default.GetInstance<PopupChargementViewModel>();


        public static PopupChoixBrancheViewModel PopupChoixBrancheVM => SimpleIoc.Default.GetInstance<PopupChoixBrancheViewModel>();
        public static PopupQuestionArbreSimplifieViewModel PopupQuestionArbreSimplifieVM => SimpleIoc.Default.GetInstance<PopupQuestionArbreSimplifieViewModel>();
        public static PopupArbreDeDecisionSimplifieViewModel PopupArbreDeDecisionSimplifieVM => SimpleIoc.Default.GetInstance<PopupArbreDeDecisionSimplifieViewModel>();
        public static PanneauStatutActuelouProjeteeViewModel PanneauStatutActuelouProjeteeVM => SimpleIoc.Default.GetInstance<PanneauStatutActuelouProjeteeViewModel>();

        public static StatutRemRemuDirViewModel StatutRemRemuDirVM => SimpleIoc.Default.GetInstance<StatutRemRemuDirViewModel>();
        public static StatutRemCotisationDirViewModel StatutRemCotisationDirVM => SimpleIoc.Default.GetInstance<StatutRemCotisationDirViewModel>();

        public static PopUpInfoImportRisViewModel PopUpInfoImportRisVM => SimpleIoc.Default.GetInstance<PopUpInfoImportRisViewModel>();

        public static QuestionCarriereFutureViewModel QuestionCarriereFutureVM => SimpleIoc.Default.GetInstance<QuestionCarriereFutureViewModel>();

        public static PopupChoixTypeSimulationViewModel PopupChoixTypeSimulationVM => SimpleIoc.Default.GetInstance<PopupChoixTypeSimulationViewModel>();

        public static StatutRemEntrepriseEtFiscaliteViewModel StatutRemEntrepriseEtFiscaliteVM => SimpleIoc.Default.GetInstance<StatutRemEntrepriseEtFiscaliteViewModel>();
        public static StatutRemFiscaliteDirigeantViewModel StatutRemFiscaliteDirigeantVM => SimpleIoc.Default.GetInstance<StatutRemFiscaliteDirigeantViewModel>();
        public static StatutRemReconstitutionEnveloppeViewModel StatutRemReconstitutionEnveloppeVM => SimpleIoc.Default.GetInstance<StatutRemReconstitutionEnveloppeViewModel>();
        /// <summary>
        /// The popup here and the screen on the line above resolve different classes, so each has
        /// its own instance. Any data passed between them goes through their own code, not through
        /// a shared view model.
        /// </summary>
        public static PopupReconstitutionEnveloppeViewModel PopupReconstitutionEnveloppeVM => SimpleIoc.Default.GetInstance<PopupReconstitutionEnveloppeViewModel>();
        public static StatutRemSyntheseViewModel StatutRemSyntheseVM => SimpleIoc.Default.GetInstance<StatutRemSyntheseViewModel>();
        public static PopUpSuggestionsViewModel PopUpSuggestionsVM => SimpleIoc.Default.GetInstance<PopUpSuggestionsViewModel>();
        public static StatutRemGenerationRapportViewModel StatutRemGenerationRapportVM => SimpleIoc.Default.GetInstance<StatutRemGenerationRapportViewModel>();
        public static PopupDetailCalculCoutEntrepriseViewModel PopupDetailCalculCoutEntrepriseVM => SimpleIoc.Default.GetInstance<PopupDetailCalculCoutEntrepriseViewModel>();
        public static PopupMeteoPrestationsRetraiteViewModel PopupMeteoPrestationsRetraiteVM => SimpleIoc.Default.GetInstance<PopupMeteoPrestationsRetraiteViewModel>();
        /// <summary>
        /// The retirement and insurance Meteo popups are distinct classes, so each keeps its own
        /// instance and state.
        /// </summary>
        public static PopupMeteoPrestationsPrevoyanceViewModel PopupMeteoPrestationsPrevoyanceVM => SimpleIoc.Default.GetInstance<PopupMeteoPrestationsPrevoyanceViewModel>();
    }
}
