/*
 * Opens one BaseWelvovoContext on the application database, using App.DbPath and App.PWord, and
 * gives that same context to every repository it exposes, so entities read or changed through any
 * of them are tracked together. Nothing reaches the database until Complete or CompleteAsync calls
 * SaveChanges, which writes the pending changes from all repositories in one call. LoadAllData
 * preloads clients, parameters and users into the shared context. Dispose closes the context, and
 * no repository may be used after that.
 */
using System.Threading.Tasks;
using TortaTix.Wpf.Datas.Interfaces;
using Welvovo.Model.Entity;

namespace TortaTix.Wpf.Datas.Core
{
    /// <summary>
    /// Une unité de travail : un BaseWelvovoContext sur la base de l'application et ses dépôts.
    /// </summary>
    public class UnitOfWork : IUnitOfWork
    {
        /// <summary>
        /// The one context shared by all repositories; its change tracker holds every pending
        /// change until Complete runs.
        /// </summary>
        private readonly BaseWelvovoContext _context;

        public UnitOfWork()
        {
            // Each new UnitOfWork opens its own context, so entities from two instances are
            // tracked apart and one instance's Complete does not save the other's changes.
            _context = new BaseWelvovoContext(App.DbPath, App.PWord);
            // Every repository gets this same instance, which lets a single Complete save work
            // done through several repositories.
            Adresse = new AdresseRepository(_context);
            AnneeCarriere = new AnneeCarriereRepository(_context);
            CategorieQuestion = new CategorieQuestionRepository(_context);
            Client = new ClientRepository(_context);
            ConditionValidationQuestion = new ConditionValidationQuestionRepository(_context);
            EcranQuestions = new EcranQuestionsRepository(_context);
            Etude = new EtudeRepository(_context);
            Hypothese = new HypotheseRepository(_context);
            Parametres = new ParametresRepository(_context);
            Question = new QuestionRepository(_context);
            Regime = new RegimeRepository(_context);
            Reponse = new ReponseRepository(_context);
            ResultatHypothese = new ResultatHypotheseRepository(_context);
            Rubrique = new RubriqueRepository(_context);
            TypeReponseListe = new TypeReponseListeRepository(_context);
            User = new UserRepository(_context);
            Document = new DocumentRepository(_context);
            ItemTreeViewGenerationDocument = new ItemTreeViewGenerationDocumentRepository(_context);
            ItemsUser = new ItemsUserRepository(_context);
            Choice = new ChoiceRepository(_context);
            QuestionChoice = new QuestionChoiceRepository(_context);
            Notation = new NotationRepository(_context);
            FormeJuridique = new FormeJuridiqueRepository(_context);
            ChoixAffichageUser = new ChoixAffichageUserRepository(_context);
            FormeJuridiqueTypeReponseList = new FormeJuridiqueTypeReponseListRepository(_context);
            Specificite = new SpecificiteRepository(_context);
            SpecificitesParFormeJuridique = new SpecificitesParFormeJuridiqueRepository(_context);
            PointOptimum = new PointOptimumRepository(_context);
            PointRemarquable = new PointRemarquableRepository(_context);
            PointRevenuDisponible = new PointRevenuDisponibleRepository(_context);
            TableauRapport = new TableauRapportRepository(_context);
            ContratSupp = new ContratSuppRepository(_context);
            ContratSuppResultats = new ContratSuppResultatsRepository(_context);
            ElementLigne = new ElementLigneRepository(_context);
            ValeurLigne = new ValeurLigneRepository(_context);
            Villes = new VillesRepository(_context);
            Logiciel = new LogicielRepository(_context);
            RelationClient = new RelationClientRepository(_context);
            StepItemCocheRepository = new StepItemCocheRepository(_context);
            QuestionQuestionnaireRepository = new QuestionQuestionnaireRepository(_context);
        }

        /// <summary>
        /// Get-only properties set once in the constructor, so the set of repositories and their
        /// context stay fixed for the unit's lifetime.
        /// </summary>
        public IAdresseRepository Adresse { get; }
        public IAnneeCarriereRepository AnneeCarriere { get; }
        public ICategorieQuestionRepository CategorieQuestion { get; }
        public IClientRepository Client { get; }
        public IConditionValidationQuestionRepository ConditionValidationQuestion { get; }
        public IEcranQuestionsRepository EcranQuestions { get; }
        public IEtudeRepository Etude { get; }
        public IHypotheseRepository Hypothese { get; }
        public IParametresRepository Parametres { get; }
        public IQuestionRepository Question { get; }
        public IRegimeRepository Regime { get; }
        public IReponseRepository Reponse { get; }
        public IResultatHypotheseRepository ResultatHypothese { get; }
        public IRubriqueRepository Rubrique { get; }
        public ITypeReponseListeRepository TypeReponseListe { get; }
        public IUserRepository User { get; }
        public IDocumentRepository Document { get; }
        public IItemTreeViewGenerationDocumentRepository ItemTreeViewGenerationDocument { get; }
        public IItemsUserRepository ItemsUser { get; }
        public IChoiceRepository Choice { get; }
        public IQuestionChoiceRepository QuestionChoice { get; }
        public INotationRepository Notation { get; }
        public IFormeJuridiqueRepository FormeJuridique { get; }
        public IChoixAffichageUserRepository ChoixAffichageUser { get; }
        public IFormeJuridiqueTypeReponseListRepository FormeJuridiqueTypeReponseList { get; }
        public ISpecificiteRepository Specificite { get; }
        public ISpecificitesParFormeJuridiqueRepository SpecificitesParFormeJuridique { get; }
        public IPointOptimumRepository PointOptimum { get; }
        public IPointRemarquableRepository PointRemarquable { get; }
        public IPointRevenuDisponibleRepository PointRevenuDisponible { get; }
        public ITableauRapportRepository TableauRapport { get; }
        public IContratSuppRepository ContratSupp { get; }
        public IContratSuppResultatsRepository ContratSuppResultats { get; }
        public IElementLigneRepository ElementLigne { get; }
        public IValeurLigneRepository ValeurLigne { get; }
        public IVillesRepository Villes { get; }
        public ILogicielRepository Logiciel { get; }
        public IRelationClientRepository RelationClient { get; }
        public IStepItemCocheRepository StepItemCocheRepository { get; }
        public IQuestionQuestionnaireRepository QuestionQuestionnaireRepository { get; }

        /// <summary>
        /// Charge dans le contexte les clients avec leurs données, les paramètres et les utilisateurs.
        /// </summary>
        public void LoadAllData()
        {
            // The return values are dropped; these calls matter only for what they leave tracked
            // in the shared context, where later queries and navigations through any repository
            // find it.
            Client.GetAllClients();
            Parametres.GetAll();
            User.GetAll();
        }

        public int Complete()
        {
            // Saves the changes pending across all repositories with one SaveChanges call and
            // returns the number of state entries written; if the save fails, the call throws.
            return _context.SaveChanges();
        }

        public Task<int> CompleteAsync()
        {
            // Returns the save task without awaiting it; the context must not start another
            // operation until that task ends, because an EF Core context does not support
            // concurrent operations.
            return _context.SaveChangesAsync();
        }

        public void Dispose()
        {
            // Disposes only the context; the repositories keep a reference to it and fail if used
            // afterwards.
            _context.Dispose();
        }
    }
}
