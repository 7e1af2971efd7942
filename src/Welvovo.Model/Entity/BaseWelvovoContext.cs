/*
 * Opens the application's SQLite database through Entity Framework Core and exposes one queryable
 * set per stored entity type. A caller either passes a file path and password, which are joined
 * into a connection string kept for the context's lifetime, or supplies prebuilt options. When EF
 * Core configures the context, OnConfiguring turns on sensitive-data logging and applies UseSqlite
 * with the stored connection string. After that, every DbSet property reads and writes its table
 * through the context's shared change tracker, and changes are written when SaveChanges is called.
 */
using Welvovo.Model.DocumentModels;
using Welvovo.Model.Entity;
using Microsoft.EntityFrameworkCore;
using System;

namespace Welvovo.Model.Entity
{
    public partial class BaseWelvovoContext : DbContext
    {
        /// <summary>
        /// Readonly, so only a constructor can set it; OnConfiguring reads it when the provider is
        /// chosen.
        /// </summary>
        private readonly String ConnectionString = string.Empty;

        /// <summary>
        /// Builds the connection string by plain concatenation: for example, path "data.db" and
        /// password "pw" give "Data Source=data.db;Password=pw;".
        /// </summary>
        public BaseWelvovoContext(string dbPath, String PWord)
        {
            try
            {
                ConnectionString = "Data Source=" + dbPath + ";Password=" + PWord + ";";
            }
            catch (Exception e)
            {
                // Writes the message to the console, then the bare throw rethrows the same
                // exception with its original stack trace, so construction still fails for the
                // caller.
                Console.WriteLine(e.Message);
                throw;
            }
        }

        /// <summary>
        /// For callers that build options themselves; EF Core still calls OnConfiguring afterwards,
        /// which keeps the provider already set in these options.
        /// </summary>
        public BaseWelvovoContext(DbContextOptions<BaseWelvovoContext> options)
            : base(options)
        {
            
        }
        /// <summary>
        /// Sensitive-data logging lets EF Core's log messages include entity and parameter values,
        /// not just SQL shapes.
        /// </summary>
        protected override void OnConfiguring(DbContextOptionsBuilder optionsBuilder)
        {
            //Pour affiche les colonnes modifié des tables
            optionsBuilder.EnableSensitiveDataLogging(true);

            if (!optionsBuilder.IsConfigured)
            {
                optionsBuilder.UseSqlite(ConnectionString);
            }

            // Base call comes last, after the SQLite provider has been set on the builder.
            base.OnConfiguring(optionsBuilder);
        }

        /// <summary>
        /// Sets are virtual so test doubles can override them; each is queried with LINQ and
        /// persisted through SaveChanges on this context.
        /// </summary>
        public virtual DbSet<AdresseClient> AdresseClient { get; set; }
        public virtual DbSet<AnneeCarriere> AnneeCarriere { get; set; }
        public virtual DbSet<CategorieQuestion> CategorieQuestion { get; set; }
        public virtual DbSet<Client> Client { get; set; }
        public virtual DbSet<ConditionValidationQuestion> ConditionValidationQuestion { get; set; }
        public virtual DbSet<EcranQuestions> EcranQuestions { get; set; }
        public virtual DbSet<Etude> Etude { get; set; }
        public virtual DbSet<Hypothese> Hypothese { get; set; }
        public virtual DbSet<Logiciel> Logiciel { get; set; }
        public virtual DbSet<Parametres> Parametres { get; set; }
        public virtual DbSet<Question> Question { get; set; }
        public virtual DbSet<RechercheEntete> RechercheEntete { get; set; }
        public virtual DbSet<RechercheValeurs> RechercheValeurs { get; set; }
        public virtual DbSet<Regime> Regime { get; set; }
        public virtual DbSet<RelationClient> RelationClient { get; set; }
        public virtual DbSet<Reponse> Reponse { get; set; }
        public virtual DbSet<ResultatHypothese> ResultatHypothese { get; set; }
        public virtual DbSet<Rubrique> Rubrique { get; set; }
        public virtual DbSet<TypeReponseListes> TypeReponseListes { get; set; }
        public virtual DbSet<User> User { get; set; }
        public virtual DbSet<Villes> Villes { get; set; }
        public virtual DbSet<Document> Document { get; set; }
        public virtual DbSet<ItemTreeViewGenerationDocument> ItemTreeViewGenerationDocument { get; set; }
        public virtual DbSet<ItemsUser> ItemsUser { get; set; }
        public virtual DbSet<ContratSupp> ContratSupp { get; set; }
        public virtual DbSet<ContratSuppResultats> ContratSuppResultats { get; set; }
        public virtual DbSet<Notation> Notation { get; set; }
        public virtual DbSet<FormeJuridique> FormeJuridique { get; set; }
        public virtual DbSet<FormeJuridiqueTypeReponsesList> FormeJuridiqueTypeReponsesList { get; set; }
        public virtual DbSet<ChoixAffichageUser> ChoixAffichageUser { get; set; }
        public virtual DbSet<Specificite> Specificite { get; set; }
        public virtual DbSet<SpecificitesParFormeJuridique> SpecificitesParFormeJuridique { get; set; }
        public virtual DbSet<OptionSimulation> OptionSimulation { get; set; }
        public virtual DbSet<OptionSimulationEtude> OptionSimulationEtude { get; set; }
        public virtual DbSet<TableauRapport> TableauRapport { get; set; }
        public virtual DbSet<ElementLigne> ElementLigne { get; set; }
        public virtual DbSet<ValeurLigne> ValeurLigne { get; set; }
        public virtual DbSet<StepItemCoche> StepItemCoche { get; set; }
        public virtual DbSet<PointOptimum> PointOptimum { get; set; }
        public virtual DbSet<PointRemarquable> PointRemarquable { get; set; }
        public virtual DbSet<PointRevenuDisponible> PointRevenuDisponible { get; set; }
    }
}
