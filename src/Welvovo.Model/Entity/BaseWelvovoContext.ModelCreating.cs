/*
 * Builds the Entity Framework Core model that maps the program's entities onto the SQLite schema.
 * One list of value converters is declared at the start of OnModelCreating and reused below: dates
 * are stored as tick counts, flags as 0/1 integers and enums as their integer values, so every
 * read and write of those columns passes through them. Each entity block then sets keys, column
 * types, defaults and foreign keys. Clients, studies (Etude) and hypotheses are the centre, and
 * career years, answers, documents, results, contracts, report tables and optimisation points hang
 * off them. EF Core builds this model once per context type and caches it, so any change here
 * changes the schema that queries and migrations expect.
 */
using Microsoft.EntityFrameworkCore;
using Microsoft.EntityFrameworkCore.Storage.ValueConversion;
using System;

namespace Welvovo.Model.Entity
{
    public partial class BaseWelvovoContext : DbContext
    {
        /// <summary>
        /// EF Core calls this once while building the model. The converter instances made first are
        /// shared by every entity block below, so one converter defines the storage format for
        /// every column that uses it.
        /// </summary>
        protected override void OnModelCreating(ModelBuilder modelBuilder)
        {
            // Only records model metadata. It changes no table or column, but EF tooling writes it
            // into migration snapshots.
            modelBuilder.HasAnnotation("ProductVersion", "2.2.0-rtm-35687");
            // Stores a DateTime as its Ticks count in an integer column. Example: midnight of 1
            // January in year 1 is 0, and each further day adds 864,000,000,000, so ordering on
            // the column matches ordering on the dates.
            var converterDateTimeToTicks = new DateTimeToTicksConverter();

            // Maps true to 1 and false to 0 in an int column. The columns that use it are integers
            // in the database while the C# properties are bool.
            var boolConverter = new BoolToZeroOneConverter<int>();

            // Writes the enum's underlying integer and reads it back by turning the integer into
            // text and parsing it. Example: a stored 3 becomes "3" and Enum.Parse returns the
            // member whose value is 3. A numeric string parses even if no named member has that
            // value, so unknown numbers load without an error.
            var monnaieConverter = new ValueConverter<Monnaies, int>(
                 v => (int)v,
                 v => (Monnaies)Enum.Parse(typeof(Monnaies), v.ToString()));

            // Same integer round trip as the currency converter, used only for
            // Rubrique.TypeResultat.
            var TypeResultatConverter = new ValueConverter<ETypeResultat, int>(
                 v => (int)v,
                 v => (ETypeResultat)Enum.Parse(typeof(ETypeResultat), v.ToString()));
            // Shared by ContratSupp.Type and ContratSuppResultats.Type, so both tables store
            // contract types with the same integer numbering. Renumbering the enum changes the
            // meaning of rows already in both tables.
            var TypeContratSuppConverter = new ValueConverter<ContratSupp.ETypeContrat, int>(
                 v => (int)v,
                 v => (ContratSupp.ETypeContrat)Enum.Parse(typeof(ContratSupp.ETypeContrat), v.ToString()));

            // Used only for ContratSupp.TypeSortie and works the same way as the other enum
            // converters.
            var TypeSortieContratSuppConverter = new ValueConverter<ContratSupp.ETypeSortie, int>(
                 v => (int)v,
                 v => (ContratSupp.ETypeSortie)Enum.Parse(typeof(ContratSupp.ETypeSortie), v.ToString()));

            // Turns OptionSimulation.TextDecoration into an int column. Stored values stay valid
            // only while the enum's numeric values stay the same.
            var intToTextDecorationConverter = new ValueConverter<OptionSimulation.ETextDecoration, int>(
                 v => (int)v,
                 v => (OptionSimulation.ETextDecoration)Enum.Parse(typeof(OptionSimulation.ETextDecoration), v.ToString()));

            // Used for PointRemarquable.TypeRemuneration, which is also marked required below.
            var intToETypeRemunerationConverter = new ValueConverter<ResultatStatutRem.ETYPE_REMUNERATION, int>(
                 v => (int)v,
                 v => (ResultatStatutRem.ETYPE_REMUNERATION)Enum.Parse(typeof(ResultatStatutRem.ETYPE_REMUNERATION), v.ToString()));

            // An address row points to one client and to one town. Each side keeps its own
            // AdresseClient collection, so a client or a town can have many addresses.
            modelBuilder.Entity<AdresseClient>(entity =>
            {
                // The database assigns the key on insert, and EF reads the new value back into the
                // entity after SaveChanges.
                entity.Property(e => e.Id).ValueGeneratedOnAdd();

                // In SQLite a declared type containing "CHAR" gets TEXT affinity, so this column
                // stores text with no length limit.
                entity.Property(e => e.Champ1).HasColumnType("varchar");

                // CodeInseeVille refers to the town's primary key, so its value must equal an
                // existing town code for the foreign key to hold.
                entity.HasOne(d => d.Ville)
                    .WithMany(p => p.AdresseClient)
                    .HasForeignKey(d => d.CodeInseeVille)
                    .HasConstraintName("ForeignKey_AdresseClient_Ville");

                entity.HasOne(d => d.Client)
                    .WithMany(p => p.AdresseClient)
                    .HasForeignKey(d => d.ClientId)
                    .HasConstraintName("ForeignKey_AdresseClient_Client");
            });

            // A document can be linked to a study, a hypothesis and a client at the same time
            // through three separate foreign keys. Each parent lists its documents in its own
            // Document collection.
            modelBuilder.Entity<Document>(entity =>
            {
                entity.Property(e => e.Id).ValueGeneratedOnAdd();
                entity.HasKey(obj => obj.Id);
                // Creation dates are stored as ticks, like every other date in this model.
                entity.Property(e => e.DateCreation).HasConversion(converterDateTimeToTicks);

                entity.HasOne(d => d.IdEtudeNavigation)
                    .WithMany(e => e.Document)
                    .HasForeignKey(d => d.IdEtude);

                entity.HasOne(d => d.IdHypotheseNavigation)
                      .WithMany(e => e.Document)
                      .HasForeignKey(d => d.IdHypothese);

                entity.HasOne(d => d.IdClientNavigation)
                    .WithMany(e => e.Document)
                    .HasForeignKey(d => d.IdClient)
                    .HasConstraintName("ForeignKey_Document_Client");
            });

            // Tree-view items for document generation get a database-generated integer key. Their
            // per-user state lives in ItemsUser.
            modelBuilder.Entity<Welvovo.Model.DocumentModels.ItemTreeViewGenerationDocument> (entity =>
            {
                entity.Property(e => e.Id).ValueGeneratedOnAdd();
                entity.HasKey(obj => obj.Id);
            });

            // Holds the state of one tree-view item for one user within one hypothesis.
            modelBuilder.Entity<Welvovo.Model.DocumentModels.ItemsUser>(entity =>
            {
                // Because the key is the triple of user, item and hypothesis, each combination has
                // exactly one row. Adding the same triple twice fails, either in the change
                // tracker or at the primary key constraint.
                entity.HasKey(obj => new { obj.IdUser, obj.IdItemTreeView, obj.IdHypothese });

                entity.HasOne(d => d.IdUserNavigation)
                    .WithMany(u => u.ItemsUser)
                    .HasForeignKey(d => d.IdUser)
                    .HasConstraintName("ForeignKey_ItemsUser_User");

                entity.HasOne(d => d.IdItemTreeViewNavigation)
                    .WithMany(idTreeView => idTreeView.ItemsUser)
                    .HasForeignKey(d => d.IdItemTreeView)
                    .HasConstraintName("ForeignKey_ItemsUser_ItemTreeViewGenerationDocument");
            });

            // A career year is tied to a client, a study, a hypothesis and up to two regimes. It
            // holds point counts and incomes stored as REAL columns.
            modelBuilder.Entity<AnneeCarriere>(entity =>
            {
                entity.Property(e => e.Id).ValueGeneratedOnAdd();
                // The Regime property is not mapped, and anything assigned to it is never saved.
                // The stored link is IdRegime with IdRegimeNavigation.
                entity.Ignore(c => c.Regime);
                entity.Property(e => e.DateDebut).HasConversion(converterDateTimeToTicks);
                entity.Property(e => e.DateFin).HasConversion(converterDateTimeToTicks);
                entity.Property(e => e.EstCadre).HasConversion(boolConverter);
                // HasDefaultValue makes EF omit the column on insert when the property holds its
                // CLR default, meaning numeric 0. The database default Monnaies.Inconnue then
                // applies, so a member with value 0 cannot be saved explicitly on insert unless it
                // is Inconnue.
                entity.Property(e => e.Monnaie).HasDefaultValue(Monnaies.Inconnue).HasConversion(monnaieConverter);
                entity.Property(e => e.Employeur).HasColumnType("varchar");

                entity.Property(e => e.PointsAgircTB).HasColumnName("PointsAgircTB");

                entity.Property(e => e.PointsAgircTC).HasColumnName("PointsAgircTC");

                // "float" gives the column REAL affinity in SQLite, so point counts are stored as
                // 8-byte floating values.
                entity.Property(e => e.PointsArrco).HasColumnType("float");

                entity.Property(e => e.PointsAgircArrco).HasColumnType("float");

                entity.Property(e => e.PointsIrcantec).HasColumnType("float");

                entity.Property(e => e.RevenuRevalorise).HasColumnType("float");

                entity.Property(e => e.RevenusAnnuel).HasColumnType("float");

                // IdClient, IdEtude and IdHypothese are independent foreign keys. A year can
                // belong to a client directly as well as to a given study or hypothesis.
                entity.HasOne(d => d.IdClientNavigation)
                    .WithMany(p => p.AnneeCarriere)
                    .HasForeignKey(d => d.IdClient)
                    .HasConstraintName("ForeignKey_AnneeCarriere_Client");

                entity.HasOne(d => d.IdEtudeNavigation)
                    .WithMany(p => p.AnneeCarrieres)
                    .HasForeignKey(d => d.IdEtude)
                    .HasConstraintName("ForeignKey_AnneeCarriere_Etude");

                entity.HasOne(d => d.IdHypotheseNavigation)
                    .WithMany(p => p.AnneeCarrieres)
                    .HasForeignKey(d => d.IdHypothese)
                    .HasConstraintName("ForeignKey_AnneeCarriere_Hypothese");

                // Two relationships lead to the same regime type. Each is paired with its own
                // inverse collection, because EF cannot pair several navigations between the same
                // two types by convention.
                entity.HasOne(d => d.IdRegimeNavigation)
                    .WithMany(p => p.AnneeCarriere)
                    .HasForeignKey(f => f.IdRegime)
                    .HasConstraintName("ForeignKey_AnneeCarriere_Regime");

                // Second regime link, for the regime of another situation. Its rows appear in
                // AnneeCarriereAutresSituations, apart from the main regime's AnneeCarriere list.
                entity.HasOne(d => d.IdRegimeRattachementAutreSituationNavigation)
                    .WithMany(p => p.AnneeCarriereAutresSituations)
                    .HasForeignKey(f => f.IdRegimeRattachementAutreSituation)
                    .HasConstraintName("ForeignKey_AnneeCarriere_RegimeRattachementAutreSituation");
            });

            modelBuilder.Entity<CategorieQuestion>(entity =>
            {
                entity.Property(e => e.Id).ValueGeneratedOnAdd();

                entity.HasOne(d => d.IdParentNavigation)
                    .WithMany(p => p.CategorieQuestions)
                    .HasForeignKey(d => d.IdParent)
                    .HasConstraintName("ForeignKey_ConditionValidationQuestion_Question");
            });

            // A client row holds identity, contact and family data. DateModification and
            // IdUtilisateurModification record the last change.
            modelBuilder.Entity<Client>(entity =>
            {
                entity.Property(e => e.Id).ValueGeneratedOnAdd();
                // IsRequired makes the column NOT NULL, so a client cannot be saved without a
                // birth date.
                entity.Property(e => e.DateDeNaissance).HasConversion(converterDateTimeToTicks).IsRequired(true);
                entity.Property(e => e.DateModification).HasConversion(converterDateTimeToTicks);
                // The spouse's birth date uses the same tick storage but is not marked required.
                entity.Property(e => e.DateDeNaissanceConjoint).HasConversion(converterDateTimeToTicks);
                entity.Property(e => e.Mail).HasColumnType("varchar");
                // Nom is both text and NOT NULL, so saving a client with a null name fails.
                entity.Property(e => e.Nom).HasColumnType("varchar").IsRequired(true);
                entity.Property(e => e.Prenom).HasColumnType("varchar");
                entity.Property(e => e.RaisonSociale).HasColumnType("varchar");
                // HasEnfants is stored as 0/1 through the shared bool converter.
                entity.Property(e => e.HasEnfants).HasConversion(boolConverter);
                entity.Property(e => e.Telephone).HasColumnType("varchar");
                // Titre and SituationMatrimoniale must be set before saving. A null in either
                // makes SaveChanges fail.
                entity.Property(e => e.Titre).IsRequired(true);
                entity.Property(e => e.SituationMatrimoniale).IsRequired(true);       

                // Points to the user who last modified the client. Each user's Client collection
                // lists the clients they last edited.
                entity.HasOne(d => d.IdUtilisateurModificationNavigation)
                    .WithMany(p => p.Client)
                    .HasForeignKey(d => d.IdUtilisateurModification);
            });

            modelBuilder.Entity<ConditionValidationQuestion>(entity =>
            {
                // Validation conditions hang off a question through CodeQuestion, and screen
                // questions refer back to them.
                entity.Property(e => e.Id).ValueGeneratedOnAdd();

                entity.HasOne(d => d.CodeQuestionNavigation)
                    .WithMany(p => p.ConditionValidationQuestion)
                    .HasForeignKey(d => d.CodeQuestion)
                    .HasConstraintName("ForeignKey_ConditionValidationQuestion_Question");
            });
            
            modelBuilder.Entity<EcranQuestions>(entity =>
            {
                // Screen questions use Code as their primary key instead of Id, and the database
                // generates it on insert.
                entity.HasKey(e => e.Code);
                entity.Property(e => e.Code).ValueGeneratedOnAdd();
                // CodeEcran is NOT NULL, so every screen question must name its screen.
                entity.Property(e => e.CodeEcran).IsRequired(true);

                entity.HasOne(d => d.CodeCategorieNavigation)
                    .WithMany(prop => prop.EcranQuestions)
                    .HasForeignKey(d => d.CodeCategorie)
                    .HasConstraintName("ForeignKey_EcranQuestions_SousCategorieQuestion");

                entity.HasOne(d => d.CodeCategorieNavigation)
                    .WithMany(p => p.EcranQuestions)
                    .HasForeignKey(d => d.CodeCategorie)
                    .HasConstraintName("ForeignKey_EcranQuestions_CategorieQuestion");

                // Optional link to a validation condition. Its inverse EcranQuestions collection
                // lists every screen question that uses the condition.
                entity.HasOne(d => d.CodeConditionValidationNavigation)
                    .WithMany(p => p.EcranQuestions)
                    .HasForeignKey(d => d.CodeConditionValidation)
                    .HasConstraintName("ForeignKey_EcranQuestions_ConditionValidationQuestion");

                // Each screen question refers to one Question by code, and the question keeps the
                // list of screens it appears on.
                entity.HasOne(d => d.CodeQuestionNavigation)
                    .WithMany(p => p.EcranQuestions)
                    .HasForeignKey(d => d.CodeQuestion)
                    .HasConstraintName("ForeignKey_EcranQuestions_Question");
            });

            // A study belongs to one client and carries two separate user links: the owning user
            // and the user who last modified it.
            modelBuilder.Entity<Etude>(entity =>
            {
                entity.Property(e => e.Id).ValueGeneratedOnAdd();

                // The generic argument names the provider type, long, and must match the
                // converter's output type.
                entity.Property(e => e.DateModification).HasConversion<long>(converterDateTimeToTicks);

                entity.HasOne(d => d.IdClientNavigation)
                    .WithMany(p => p.Etude)
                    .HasForeignKey(d => d.IdClient)
                    .HasConstraintName("ForeignKey_Etude_Client");

                // ClientSetNull means that when a user tracked in the context is deleted, EF sets
                // IdUtilisateur to null on the tracked studies. The database gets no cascade rule
                // for this link.
                entity.HasOne(d => d.IdUtilisateurNavigation)
                    .WithMany(p => p.EtudeIdUtilisateurNavigation)
                    .HasForeignKey(d => d.IdUtilisateur)
                    .OnDelete(DeleteBehavior.ClientSetNull)
                    .HasConstraintName("ForeignKey_Etude_Utilisateur");

                // Second relationship to the same user type, kept apart by its own inverse
                // collection so the owner and the modifier are not confused.
                entity.HasOne(d => d.IdUtilisateurModificationNavigation)
                    .WithMany(p => p.EtudeIdUtilisateurModificationNavigation)
                    .HasForeignKey(d => d.IdUtilisateurModification)
                    .HasConstraintName("ForeignKey_Etude_UtilisateurModification");
            });

            // A hypothesis belongs to a client and a study. Its dates, including TauxPlein, are
            // stored as ticks, and results, answers, points and contract results hang off it.
            modelBuilder.Entity<Hypothese>(entity =>
            {
                entity.Property(e => e.Id).ValueGeneratedOnAdd();
                entity.HasKey(obj => obj.Id);
                entity.Property(e => e.DateDebutHypothese).HasConversion<long>(converterDateTimeToTicks);

                entity.Property(e => e.DateDepartAnticipeMinimale).HasConversion<long>(converterDateTimeToTicks);

                entity.Property(e => e.DateDepartRetraiteLegale).HasConversion<long>(converterDateTimeToTicks);

                entity.Property(e => e.DateDernierCalcul).HasConversion<long>(converterDateTimeToTicks);

                entity.Property(e => e.DateFinHypothese).HasConversion<long>(converterDateTimeToTicks);

                // TauxPlein is a DateTime property and uses the same tick storage as the other
                // hypothesis dates.
                entity.Property(e => e.TauxPlein).HasConversion<long>(converterDateTimeToTicks);

                entity.HasOne(d => d.IdClientNavigation)
                    .WithMany(p => p.Hypothese)
                    .HasForeignKey(d => d.IdClient)
                    .HasConstraintName("ForeignKey_Hypothese_Client");

                entity.HasOne(d => d.IdEtudeNavigation)
                    .WithMany(p => p.Hypothese)
                    .HasForeignKey(d => d.IdEtude)
                    .HasConstraintName("ForeignKey_Hypothese_Etude");

                // Tracks the user who last modified the hypothesis, through the user's Hypothese
                // collection.
                entity.HasOne(d => d.IdUtilisateurModificationNavigation)
                    .WithMany(p => p.Hypothese)
                    .HasForeignKey(d => d.IdUtilisateurModification)
                    .HasConstraintName("ForeignKey_Hypothese_Utilisateur");
            });

            // Logiciel rows belong to a user through IdUtilisateur, and each user lists them in
            // its Logiciel collection.
            modelBuilder.Entity<Logiciel>(entity =>
            {
                entity.HasKey(log => log.Id);
                entity.Property(log => log.Id).ValueGeneratedOnAdd();

                entity.HasOne(log => log.IdUtilisateurNavigation)
                    .WithMany(user => user.Logiciel)
                    .HasForeignKey(d => d.IdUtilisateur)
                    .HasConstraintName("ForeignKey_Logiciel_Utilisateur");
            });

            modelBuilder.Entity<Parametres>(entity =>
            {
                // The key is never generated, so the caller must set Id before inserting a
                // Parametres row.
                entity.Property(e => e.Id).ValueGeneratedNever();
                // ImportedDatas is a bool stored as 0/1.
                entity.Property(e => e.ImportedDatas).HasConversion(boolConverter);
            });

            modelBuilder.Entity<Question>(entity =>
            {
                // Questions are keyed by Code, which the caller supplies. Screens, answers,
                // choices and options all refer to a question by this code.
                entity.HasKey(e => e.Code);

                entity.Property(e => e.Code).ValueGeneratedNever();
            });

            // Header row of a lookup table keyed by a text code. It has ten optional reference
            // columns (RE_ref1 to RE_ref10), each with a matching type column.
            modelBuilder.Entity<RechercheEntete>(entity =>
            {
                entity.HasKey(e => e.ReCode);

                entity.HasIndex(e => e.ReCode)
                    .HasName("RechercheEntete_UQ__RechercheEntete__11158940")
                    .IsUnique();

                // SQLite does not enforce the length in "varchar ( 50 )", so longer codes are
                // stored in full.
                entity.Property(e => e.ReCode)
                    .HasColumnName("RE_Code")
                    .HasColumnType("varchar ( 50 )")
                    .ValueGeneratedNever();

                entity.Property(e => e.ReLibelle)
                    .HasColumnName("RE_Libelle")
                    .HasColumnType("varchar ( 150 )");

                entity.Property(e => e.ReRef1)
                    .HasColumnName("RE_ref1")
                    .HasColumnType("varchar ( 50 )");

                entity.Property(e => e.ReRef10)
                    .HasColumnName("RE_ref10")
                    .HasColumnType("varchar ( 50 )");

                entity.Property(e => e.ReRef2)
                    .HasColumnName("RE_ref2")
                    .HasColumnType("varchar ( 50 )");

                entity.Property(e => e.ReRef3)
                    .HasColumnName("RE_ref3")
                    .HasColumnType("varchar ( 50 )");

                entity.Property(e => e.ReRef4)
                    .HasColumnName("RE_ref4")
                    .HasColumnType("varchar ( 50 )");

                entity.Property(e => e.ReRef5)
                    .HasColumnName("RE_ref5")
                    .HasColumnType("varchar ( 50 )");

                entity.Property(e => e.ReRef6)
                    .HasColumnName("RE_ref6")
                    .HasColumnType("varchar ( 50 )");

                entity.Property(e => e.ReRef7)
                    .HasColumnName("RE_ref7")
                    .HasColumnType("varchar ( 50 )");

                entity.Property(e => e.ReRef8)
                    .HasColumnName("RE_ref8")
                    .HasColumnType("varchar ( 50 )");

                entity.Property(e => e.ReRef9)
                    .HasColumnName("RE_ref9")
                    .HasColumnType("varchar ( 50 )");

                // The type columns get no explicit column type, so their storage type follows the
                // CLR type of each property.
                entity.Property(e => e.ReTypeValeur)
                    .HasColumnName("RE_typeValeur");

                entity.Property(e => e.ReTyperef1)
                    .HasColumnName("RE_typeref1");

                entity.Property(e => e.ReTyperef10)
                    .HasColumnName("RE_typeref10");

                entity.Property(e => e.ReTyperef2)
                    .HasColumnName("RE_typeref2");

                entity.Property(e => e.ReTyperef3)
                    .HasColumnName("RE_typeref3");

                entity.Property(e => e.ReTyperef4)
                    .HasColumnName("RE_typeref4");

                entity.Property(e => e.ReTyperef5)
                    .HasColumnName("RE_typeref5");

                entity.Property(e => e.ReTyperef6)
                    .HasColumnName("RE_typeref6");

                entity.Property(e => e.ReTyperef7)
                    .HasColumnName("RE_typeref7");

                entity.Property(e => e.ReTyperef8)
                    .HasColumnName("RE_typeref8");

                entity.Property(e => e.ReTyperef9)
                    .HasColumnName("RE_typeref9");
            });

            // Lookup values: each row is identified by its code plus all ten value columns. This
            // makes the whole combination unique.
            modelBuilder.Entity<RechercheValeurs>(entity =>
            {
                // Every part of a primary key must be non-null in EF Core, so all ten value
                // columns must be set, even when a lookup uses fewer criteria.
                entity.HasKey(e => new { e.RvCode, e.RvValeur1, e.RvValeur2, e.RvValeur3, e.RvValeur4, e.RvValeur5, e.RvValeur6, e.RvValeur7, e.RvValeur8, e.RvValeur9, e.RvValeur10 });

                entity.Property(e => e.RvCode)
                    .HasColumnName("RV_Code")
                    .HasColumnType("varchar ( 50 )");

                entity.Property(e => e.RvValeur1)
                    .HasColumnName("RV_Valeur1")
                    .HasColumnType("varchar ( 10 )");

                entity.Property(e => e.RvValeur2)
                    .HasColumnName("RV_Valeur2")
                    .HasColumnType("varchar ( 10 )");

                entity.Property(e => e.RvValeur3)
                    .HasColumnName("RV_Valeur3")
                    .HasColumnType("varchar ( 10 )");

                entity.Property(e => e.RvValeur4)
                    .HasColumnName("RV_Valeur4")
                    .HasColumnType("varchar ( 10 )");

                entity.Property(e => e.RvValeur5)
                    .HasColumnName("RV_Valeur5")
                    .HasColumnType("varchar ( 10 )");

                entity.Property(e => e.RvValeur6)
                    .HasColumnName("RV_Valeur6")
                    .HasColumnType("varchar ( 10 )");

                entity.Property(e => e.RvValeur7)
                    .HasColumnName("RV_Valeur7")
                    .HasColumnType("varchar ( 10 )");

                entity.Property(e => e.RvValeur8)
                    .HasColumnName("RV_Valeur8")
                    .HasColumnType("varchar ( 10 )");

                entity.Property(e => e.RvValeur9)
                    .HasColumnName("RV_Valeur9")
                    .HasColumnType("varchar ( 10 )");

                entity.Property(e => e.RvValeur10)
                    .HasColumnName("RV_Valeur10")
                    .HasColumnType("varchar ( 10 )");

                entity.Property(e => e.RvLibelle)
                    .HasColumnName("RV_Libelle")
                    .HasColumnType("varchar ( 150 )");

                // RvValeur and RvLibelle are outside the key, so they can be changed without
                // changing which row is addressed.
                entity.Property(e => e.RvValeur)
                    .HasColumnName("RV_Valeur")
                    .HasColumnType("varchar ( 50 )");
            });

            // Regime ids are supplied by the caller, not generated. Each regime refers to up to
            // five questions through separate foreign keys.
            modelBuilder.Entity<Regime> (entity =>
            {
                entity.Property(e => e.Id).ValueGeneratedNever();

                // Each of the five question links has its own inverse collection on the question
                // side. Without these explicit pairs EF could not tell the links apart.
                entity.HasOne(d => d.QuestionRegLiquideNavigation)
                    .WithMany(p => p.QuestionRegLiquideNavigationRegimes)
                    .HasForeignKey(d => d.QuestionRegLiquide)
                    .HasConstraintName("ForeignKey_Regime_QuestionRegLiquideNavigationRegimes");

                entity.HasOne(d => d.QuestionRegComplLiquide1Navigation)
                    .WithMany(p => p.QuestionRegComplLiquide1NavigationRegimes)
                    .HasForeignKey(d => d.QuestionRegComplLiquide1)
                    .HasConstraintName("ForeignKey_Regime_QuestionRegComplLiquide1NavigationRegimes");

                entity.HasOne(d => d.QuestionRegComplLiquide2Navigation)
                    .WithMany(p => p.QuestionRegComplLiquide2NavigationRegimes)
                    .HasForeignKey(d => d.QuestionRegComplLiquide2)
                    .HasConstraintName("ForeignKey_Regime_QuestionRegComplLiquide2Navigation");

                entity.HasOne(d => d.QuestionAutreEmployeurNavigation)
                    .WithMany(p => p.QuestionAutreEmployeurNavigationRegimes)
                    .HasForeignKey(d => d.QuestionAutreEmployeur)
                    .HasConstraintName("ForeignKey_Regime_QuestionAutreEmployeurNavigationRegimes");

                entity.HasOne(d => d.QuestionMemeEmployeurNavigation)
                    .WithMany(p => p.QuestionMemeEmployeurNavigationRegimes)
                    .HasForeignKey(d => d.QuestionMemeEmployeur)
                    .HasConstraintName("ForeignKey_Regime_QuestionMemeEmployeurNavigationRegimes");
            });

            // Relations of a client are kept as separate rows linked through IdClient.
            modelBuilder.Entity<RelationClient>(entity =>
            {
                entity.Property(e => e.Id).ValueGeneratedOnAdd();

                entity.HasOne(d => d.IdClientNavigation)
                    .WithMany(p => p.RelationClient)
                    .HasForeignKey(d => d.IdClient)
                    .HasConstraintName("ForeignKey_RelationClient_Client");
            });

            // Study answers and hypothesis answers share one table, and the TypeReponse column
            // decides which class each row becomes.
            modelBuilder.Entity<Reponse>(entity =>
            {
                entity.Property(e => e.Id).ValueGeneratedOnAdd();

                // Example: a row stored with ETypeReponse.Hypothese loads as ReponseHypothese, and
                // one stored with ETypeReponse.Etude loads as a plain Reponse. EF writes this
                // value itself on insert, based on the object's class.
                entity.HasDiscriminator<ETypeReponse>("TypeReponse")
                    .HasValue<Reponse>(ETypeReponse.Etude)
                    .HasValue<ReponseHypothese>(ETypeReponse.Hypothese);

                // Every answer refers to its question by code and may also be linked to a client
                // and a study.
                entity.HasOne(d => d.CodeQuestionNavigation)
                    .WithMany(p => p.Reponse)
                    .HasForeignKey(d => d.CodeQuestion)
                    .HasConstraintName("ForeignKey_Reponse_Question");

                entity.HasOne(d => d.IdClientNavigation)
                    .WithMany(p => p.Reponse)
                    .HasForeignKey(d => d.IdClient)
                    .HasConstraintName("ForeignKey_Reponse_Client");

                entity.HasOne(d => d.IdEtudeNavigation)
                    .WithMany(p => p.Reponses)
                    .HasForeignKey(d => d.IdEtude)
                    .HasConstraintName("ForeignKey_Reponse_Etude");
            });

            // The hypothesis link exists only on the derived type. Its IdHypothese column is
            // shared in the same table and stays empty for plain study answers.
            modelBuilder.Entity<ReponseHypothese>(entity =>
            {
                entity.HasOne(d => d.IdHypotheseNavigation)
                    .WithMany(p => p.Reponses)
                    .HasForeignKey(d => d.IdHypothese)
                    .HasConstraintName("ForeignKey_Reponse_Hypothese");
            });

            // A hypothesis result belongs to one hypothesis, records the user who last modified
            // it, and holds the Rubrique rows.
            modelBuilder.Entity<ResultatHypothese>(entity =>
            {
                entity.Property(e => e.Id).ValueGeneratedOnAdd();

                entity.HasOne(d => d.IdHypotheseNavigation)
                    .WithMany(p => p.ResultatHypothese)
                    .HasForeignKey(d => d.IdHypothese)
                    .HasConstraintName("ForeignKey_ResultatHypothese_Hypothese");

                entity.HasOne(d => d.IdUtilisateurModificationNavigation)
                    .WithMany(p => p.ResultatHypothese)
                    .HasForeignKey(d => d.IdUtilisateurModification)
                    .HasConstraintName("ForeignKey_ResultatHypothese_Utilisateur");
            });
            // A result heading with text fields stored as varchar, which SQLite treats as TEXT.
            modelBuilder.Entity<Rubrique>(entity =>
            {
                // When TypeResultat holds its CLR default on insert, EF omits it and the database
                // default ETypeResultat.Rien applies.
                entity.Property(e => e.TypeResultat).HasDefaultValue(ETypeResultat.Rien).HasConversion(TypeResultatConverter);

                // The key pairs Id with IdResultatHypothese, so the same Id can repeat under
                // different results but only once within one result.
                entity.HasKey(e => new { e.Id, e.IdResultatHypothese });

                entity.Property(e => e.CodeRubriqueWelvovo).HasColumnType("varchar");

                entity.Property(e => e.Libelle).HasColumnType("varchar");

                entity.Property(e => e.Valeur).HasColumnType("varchar");

                // Because of the default, a new heading whose Type is left at 0 is inserted as 2.
                // An explicit 0 is also replaced by 2, since EF cannot tell it from an unset
                // value.
                entity.Property(e => e.Type).HasDefaultValue(2);

                entity.HasOne(d => d.IdResultatHypotheseNavigation)
                    .WithMany(p => p.Rubrique)
                    .HasForeignKey(d => d.IdResultatHypothese)
                    .HasConstraintName("ForeignKey_Rubrique_ResultatHypothese");
            });

            modelBuilder.Entity<TypeReponseListes>(entity =>
            {
                // List entries are identified by list id plus position id. Other tables that refer
                // to an entry must supply both values.
                entity.HasKey(e => new { e.IdListe, e.IdDansLaListe });

                // The SQL default "0" applies only when EF omits the column on insert, that is,
                // when Annulation holds its CLR default.
                entity.Property(e => e.Annulation).HasDefaultValueSql("0");
            });

            // Users are keyed by a generated Id, and Login must be unique across all rows.
            modelBuilder.Entity<User>(entity =>
            {
                // The unique index makes SaveChanges fail when a second user is saved with an
                // existing Login.
                entity.HasIndex(e => e.Login)
                    .IsUnique();

                entity.HasKey(e => e.Id);

                entity.Property(e => e.Id).ValueGeneratedOnAdd();

                // Login, Mdp and Nom are NOT NULL, so a user cannot be inserted without all three.
                entity.Property(e => e.Login).IsRequired(true);

                entity.Property(e => e.Mdp).IsRequired(true);

                entity.Property(e => e.Nom).IsRequired(true);

                // The last-connection date is stored as ticks, like the other dates.
                entity.Property(e => e.DateDerniereConnexion).HasConversion(converterDateTimeToTicks);
            });

            // Towns are keyed by their INSEE code, which the caller supplies. Addresses refer to a
            // town by this code.
            modelBuilder.Entity<Villes>(entity =>
            {
                entity.HasKey(e => e.ViCodeinsee);

                entity.Property(e => e.ViCodeinsee)
                    .HasColumnName("vi_codeinsee")
                    .ValueGeneratedNever();

                entity.Property(e => e.ViCodepostal)
                    .HasColumnName("vi_codepostal");

                entity.Property(e => e.ViCommune)
                    .HasColumnName("vi_commune");

                entity.Property(e => e.ViDepartement)
                    .HasColumnName("vi_departement");
            });
            // A questionnaire has a generated key and a title. Its questions are listed through
            // QuestionQuestionnaire.
            modelBuilder.Entity<Welvovo.Model.Entity.Questionnaire>(entity =>
            {
                entity.Property(e => e.Id).ValueGeneratedOnAdd();
                entity.HasKey(obj => obj.Id);
                entity.Property(e => e.Titre);
            });
            // Places a screen question inside a questionnaire, with a step label, an order and an
            // optional parent screen question for nested entries.
            modelBuilder.Entity<Welvovo.Model.Entity.QuestionQuestionnaire>(entity =>
            {
                entity.Property(e => e.Id).ValueGeneratedOnAdd();
                entity.HasKey(obj => obj.Id);
                entity.HasOne(e => e.IdQuestionnaireNavigation)
                    .WithMany(p => p.Question_Questionnaires)
                    .HasForeignKey(d => d.IdQuestionnaire);
                // Two relationships lead to EcranQuestions. Each uses its own foreign key and
                // inverse collection, so EF keeps the item link apart from the parent link.
                entity.HasOne(e => e.IdEcranQuestionsNavigation)
                    .WithMany(p => p.EcranQuestion_Questionnaires)
                    .HasForeignKey(d => d.IdEcranQuestion);
                // The parent link fills EcranQuestionParent_Questionnaires on the parent screen
                // question. This lets nested items be found from their parent.
                entity.HasOne(e => e.IdEcranQuestionsParentNavigation)
                    .WithMany(p => p.EcranQuestionParent_Questionnaires)
                    .HasForeignKey(d => d.IdEcranQuestionParent);
                // These Property calls only confirm the columns are mapped and add no further
                // settings.
                entity.Property(e => e.LibelleEtape);
                entity.Property(e => e.Ordre);
                entity.Property(e => e.IsNested);
            });

            // Answer choices have a generated key and are attached to questions through
            // QuestionChoice.
            modelBuilder.Entity<Welvovo.Model.Entity.Choice>(entity =>
            {
                entity.Property(e => e.Id).ValueGeneratedOnAdd();
                entity.HasKey(obj => obj.Id);
            });

            modelBuilder.Entity<Welvovo.Model.Entity.QuestionChoice>(entity =>
            {
                // Join table between questions and choices. The pair of question code and choice
                // id is the key, so a choice is attached to a question at most once.
                entity.HasKey(obj => new { obj.CodeQuestion, obj.IdChoice });
                entity.HasOne(e => e.CodeQuestionNavigation)
                    .WithMany(p => p.QuestionChoices)
                    .HasForeignKey(d => d.CodeQuestion);
                entity.HasOne(e => e.IdChoiceNavigation)
                    .WithMany(p => p.QuestionChoices)
                    .HasForeignKey(d => d.IdChoice);
            });

            // Contract type and exit type both have database defaults (AUCUN, AUCUNE) that apply
            // when the property holds its CLR default at insert time.
            modelBuilder.Entity<ContratSupp>(entity => {
                entity.Property(e => e.Id).ValueGeneratedOnAdd();
                entity.Property(e => e.Type).HasDefaultValue(Welvovo.Model.Entity.ContratSupp.ETypeContrat.AUCUN).HasConversion(TypeContratSuppConverter);
                entity.Property(e => e.TypeSortie).HasDefaultValue(Welvovo.Model.Entity.ContratSupp.ETypeSortie.AUCUNE).HasConversion(TypeSortieContratSuppConverter);
            });

            // Contract results belong to a hypothesis and store their contract type with the same
            // converter and default as ContratSupp.
            modelBuilder.Entity<ContratSuppResultats>(entity => {
                entity.Property(e => e.Id).ValueGeneratedOnAdd();
                entity.Property(e => e.Type).HasDefaultValue(Welvovo.Model.Entity.ContratSupp.ETypeContrat.AUCUN).HasConversion(TypeContratSuppConverter);
                entity.HasOne(d => d.IdHypotheseNavigation)
                    .WithMany(h => h.ResultatsContratSupp)
                    .HasForeignKey(d => d.IdHypothese)
                    .HasConstraintName("ForeignKey_ContratSuppResultats_Hypothese");
            });

            // One rating per user and per mission, because the pair is the primary key.
            modelBuilder.Entity<Notation>(entity =>
            {
                entity.HasKey(obj => new { obj.IdUser, obj.Mission });
                // DateQuestionnement is stored as ticks through the shared converter.
                entity.Property(e => e.DateQuestionnement).HasConversion<long>(converterDateTimeToTicks);

                entity.HasOne(d => d.IdUserNavigation)
                    .WithMany(p => p.Notation)
                    .HasForeignKey(d => d.IdUser)
                    .HasConstraintName("ForeignKey_Notation_User");
            });

            // Legal forms have a generated key. Their acronym column is declared as varchar (30),
            // but SQLite does not enforce that length.
            modelBuilder.Entity<FormeJuridique>(entity =>
            {
                entity.HasKey(obj => obj.Id);
                entity.Property(e => e.Id).ValueGeneratedOnAdd();
                entity.Property(e => e.Acronyme).HasColumnType("varchar (30)");
            });

            // Links a legal form to one entry of a legal-form answer list and one entry of a
            // tax-regime answer list. All five ids form the key.
            modelBuilder.Entity<FormeJuridiqueTypeReponsesList>(entity =>
            {
                // Because all five ids are in the key, none of them may be null, and each distinct
                // combination is stored once.
                entity.HasKey(f => 
                    new {
                        f.IdFormeJuridique,
                        f.IdListeFormeJuridique,
                        f.IdDansLaListeFormeJuridique,
                        f.IdListeRegimeFiscal,
                        f.IdDansLaListeRegimeFiscal
                    }    
                );
                entity.HasOne(f => f.ObjFormeJuridique)
                      .WithMany(obj => obj.FormeJuridiqueTypeReponsesLists)
                      .HasForeignKey(f => f.IdFormeJuridique);
                // These composite foreign keys must match the two-part key of the principal entry,
                // so list id and position id must be given together.
                entity.HasOne(f => f.ObjFormeJuridiqueTypeReponsesList)
                      .WithMany(obj => obj.FormeJuridiqueTypeReponsesLists)
                      .HasForeignKey(f => new { f.IdListeFormeJuridique, f.IdDansLaListeFormeJuridique });
                // Second link to the same entry type, paired with its own inverse collection so EF
                // keeps it apart from the legal-form entry link.
                entity.HasOne(f => f.ObjRegimeFiscalTypeReponsesList)
                      .WithMany(obj => obj.RegimeFiscalTypeReponsesLists)
                      .HasForeignKey(f => new { f.IdListeRegimeFiscal , f.IdDansLaListeRegimeFiscal});
            });

            modelBuilder.Entity<Specificite>(entity =>
            {
                entity.HasKey(obj => new { obj.Id });
                entity.Property(e => e.Id).ValueGeneratedOnAdd();
            });

            modelBuilder.Entity<SpecificitesParFormeJuridique>(entity =>
            {
                // Join table between legal forms and their specific features. The pair is the key,
                // so each feature is attached to a form at most once.
                entity.HasKey(obj => new { obj.IdFormeJuridique, obj.IdSpecificite });

                entity.HasOne(e => e.IdFormeJuridiqueNavigation)
                      .WithMany(p => p.SpecificitesParFormeJuridique)
                      .HasForeignKey(d => d.IdFormeJuridique)
                      .HasConstraintName("ForeignKey_SpecificitesParFormeJuridique_FormeJuridique");

                entity.HasOne(d => d.IdSpecificiteNavigation)
                      .WithMany(p => p.SpecificitesParFormeJuridique)
                      .HasForeignKey(d => d.IdSpecificite)
                      .HasConstraintName("ForeignKey_SpecificitesParFormeJuridique_Specificite");
            });

            modelBuilder.Entity<ChoixAffichageUser>(entity =>
            {
                // Stores one checkbox state per user and per screen name, because the pair is the
                // key.
                entity.HasKey(obj => new { obj.IdUser, obj.NomEcran });

                // EstCoche is a bool stored as 0/1.
                entity.Property(e => e.EstCoche).HasConversion(boolConverter);

                entity.HasOne(d => d.IdUserNavigation)
                    .WithMany(u => u.ChoixAffichageUser)
                    .HasForeignKey(d => d.IdUser)
                    .HasConstraintName("ForeignKey_ChoixAffichageUser_User");
            });

            // A simulation option tied to a question through IdCodeQuestion. Its text decoration
            // is stored as an int.
            modelBuilder.Entity<OptionSimulation>(entity =>
            {
                entity.HasKey(obj => new { obj.Id });

                entity.Property(e => e.TextDecoration).HasConversion(intToTextDecorationConverter);

                entity.HasOne(d => d.QuestionNavigation)
                      .WithMany(o => o.OptionSimulations)
                      .HasForeignKey(d => d.IdCodeQuestion)
                      .HasConstraintName("ForeignKey_CodeQuestion_OptionSimulation");
            });

            modelBuilder.Entity<OptionSimulationEtude>(entity =>
            {
                // Join table recording which options are selected for which study. Each option
                // appears at most once per study.
                entity.HasKey(obj => new { obj.IdOptionSimulation, obj.IdEtude });

                entity.HasOne(d => d.Etude)
                      .WithMany(e => e.OptionSimulationEtudes)
                      .HasForeignKey(d => d.IdEtude)
                      .HasConstraintName("ForeignKey_IdEtude_OptionSimulationEtude");

                entity.HasOne(d => d.OptionSimulation)
                      .WithMany(o => o.OptionSimulationEtudes)
                      .HasForeignKey(d => d.IdOptionSimulation)
                      .HasConstraintName("ForeignKey_IdOptionSimulation_OptionSimulationEtude");
            });

            // Report values: ValeurLigne belongs to ElementLigne, which belongs to TableauRapport,
            // which belongs to an Etude. Loading a study's report tables therefore follows this
            // chain of foreign keys.
            modelBuilder.Entity<ValeurLigne>(entity => {
                entity.HasKey(p => p.Id);
                // Add the configuration for the one-to-many relationship.
                entity.HasOne(p => p.ElementLigne)
                      .WithMany(b => b.ValeurLignes)
                      .HasForeignKey(p => p.IdElementLigne)
                      .HasConstraintName("ForeignKey_IdElementLigne_ValeurLigne");
            });

            // A row element of a report table, holding its list of values.
            modelBuilder.Entity<ElementLigne>(entity => {
                entity.HasKey(p => p.Id);
                // Add the configuration for the one-to-many relationship.
                entity.HasOne(p => p.TableauRapport)
                      .WithMany(b => b.ElementLignes)
                      .HasForeignKey(p => p.IdTableauRapport)
                      .HasConstraintName("ForeignKey_IdTableauRapport_ElementLignes");
            });

            // Top of the report chain: a report table belongs to one study through IdEtude.
            modelBuilder.Entity<TableauRapport>(entity => {
                entity.HasKey(p => p.Id);
                // Add the configuration for the one-to-many relationship.
                entity.HasOne(p => p.Etude)
                      .WithMany(b => b.TableauRapports)
                      .HasForeignKey(p => p.IdEtude)
                      .HasConstraintName("ForeignKey_IdEtude_TableauRapports");
            });

            // Each checked step item belongs to one study and is listed in the study's
            // StepItemCoches.
            modelBuilder.Entity<StepItemCoche>(entity =>
            {
                entity.HasKey(obj => new { obj.Id });
 
                entity.HasOne(d => d.Etude)
                      .WithMany(e => e.StepItemCoches)
                      .HasForeignKey(d => d.IdEtude)
                      .HasConstraintName("ForeignKey_IdEtude_StepItemCoches");
            });

            // An optimum point holding remuneration, disposable income and dividends. Remarkable
            // points and disposable-income points refer to it.
            modelBuilder.Entity<PointOptimum>(entity => {
                entity.HasKey(e => e.Id);
                entity.Property(e => e.Remuneration);
                entity.Property(e => e.RevenuDisponible);
                entity.Property(e => e.Dividendes);
            });

            // A remarkable point belongs to both an optimum point and a hypothesis.
            modelBuilder.Entity<PointRemarquable>(entity => {
                entity.HasKey(e => e.Id);
                // The type is stored as an int through its converter and must be set, since the
                // column is NOT NULL.
                entity.Property(e => e.TypeRemuneration).HasConversion(intToETypeRemunerationConverter).IsRequired(true);
                entity.HasOne(e => e.PointOptimum)
                    .WithMany(p => p.PointsRemarquables)
                    .HasForeignKey(e => e.PointOptimumId);
                entity.HasOne(e => e.Hypothese)
                    .WithMany(h => h.PointsRemarquables)
                    .HasForeignKey(e => e.IdHypothese);
            });

            // Disposable-income points have the same two parents as remarkable points: an optimum
            // point through PointOptimumId and a hypothesis through IdHypothese.
            modelBuilder.Entity<PointRevenuDisponible>(entity => {
                entity.HasKey(e => e.Id);
                entity.HasOne(e => e.PointOptimum)
                    .WithMany(p => p.PointsRevenuDisponible)
                    .HasForeignKey(e => e.PointOptimumId);
                entity.HasOne(e => e.Hypothese)
                    .WithMany(h => h.PointsRevenuDisponible)
                    .HasForeignKey(e => e.IdHypothese);
            });
        }
    }
}
