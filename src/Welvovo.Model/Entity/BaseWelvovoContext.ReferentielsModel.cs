/*
 * Describes the relational model Entity Framework Core builds for this context: keys, foreign-key
 * relationships with fixed constraint names, column names and types, and one table that stores two
 * answer types. Everything runs inside OnModelCreating, so configuration order has no effect on
 * the result. The report chain goes study to report table to line element to line value, and each
 * child holds its parent's id. Answers hang off questions, clients, studies and hypotheses.
 * Optimum points collect available-income points that also belong to a hypothesis.
 */
using Welvovo.Model.Entity;
using Microsoft.EntityFrameworkCore;
using Microsoft.EntityFrameworkCore.Metadata;
using Microsoft.EntityFrameworkCore.Storage.ValueConversion;

namespace Welvovo.Model.Entity
{
    public partial class BaseWelvovoContext : DbContext
    {
        /// <summary>
        /// EF Core calls this once per context type when it first builds the model, then caches
        /// that model. Edits here take effect in a new process or a new migration, not in a context
        /// that is already running.
        /// </summary>
        protected override void OnModelCreating(ModelBuilder modelBuilder)
        {
            // The five relationships below all point Regime at question rows. Each one pairs its
            // own foreign key with its own inverse collection, so EF Core keeps them as five
            // distinct relationships instead of merging them into one.
            modelBuilder.Entity<Regime>(entity =>
            {
                // Ids here are never generated, so code that inserts a Regime must set Id itself.
                // An insert that reuses an existing Id fails on the primary key.
                entity.Property(e => e.Id).ValueGeneratedNever();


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

            modelBuilder.Entity<RelationClient>(entity =>
            {
                // Unlike Regime, the id is produced on insert, so new rows should leave Id at its
                // default value.
                entity.Property(e => e.Id).ValueGeneratedOnAdd();

                entity.HasOne(d => d.IdClientNavigation)
                    .WithMany(p => p.RelationClient)
                    .HasForeignKey(d => d.IdClient)
                    .HasConstraintName("ForeignKey_RelationClient_Client");
            });

            modelBuilder.Entity<Reponse>(entity =>
            {
                entity.Property(e => e.Id).ValueGeneratedOnAdd();

                // Both answer kinds share one table, and the TypeReponse column records which one
                // a row is. Rows holding ETypeReponse.Etude load as Reponse, and rows holding
                // Hypothese load as ReponseHypothese. Queries on Reponse therefore return both
                // kinds unless they filter by type.
                entity.HasDiscriminator<ETypeReponse>("TypeReponse")
                    .HasValue<Reponse>(ETypeReponse.Etude)
                    .HasValue<ReponseHypothese>(ETypeReponse.Hypothese);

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

            // This relationship belongs only to the derived type, so only hypothesis answers carry
            // a hypothesis link. The relationships configured on Reponse above still apply to
            // these rows.
            modelBuilder.Entity<ReponseHypothese>(entity =>
            {
                entity.HasOne(d => d.IdHypotheseNavigation)
                    .WithMany(p => p.Reponses)
                    .HasForeignKey(d => d.IdHypothese)
                    .HasConstraintName("ForeignKey_Reponse_Hypothese");
            });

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

            modelBuilder.Entity<TypeReponseListes>(entity =>
            {
                // The key is the pair (IdListe, IdDansLaListe), so the same position number can
                // repeat across different lists but not within one list. Other entities must
                // reference a row by both values in this order.
                entity.HasKey(e => new { e.IdListe, e.IdDansLaListe });

                // The default is applied by the database in SQL, so it only takes effect when the
                // insert statement leaves the Annulation column out.
                entity.Property(e => e.Annulation).HasDefaultValueSql("0");
            });

            #region Convertisseurs

            // Stores a DateTime as a long count of 100-nanosecond ticks. For example, one second
            // after midnight on 1 January of year 1 is stored as 10,000,000.
            DateTimeToTicksConverter converterDateTimeToTicks = new DateTimeToTicksConverter();


            // Maps true to 1 and false to 0 in an int column.
            BoolToZeroOneConverter<int> boolConverter = new BoolToZeroOneConverter<int>();

            // Each enum converter below casts the enum to its underlying int and back. Renumbering
            // enum members therefore changes the meaning of rows already stored. An int with no
            // matching member is still cast back without error, so a stored 7 becomes (Monnaies)7.
            ValueConverter<Monnaies, int> monnaieConverter = new ValueConverter<Monnaies, int>(
                v => (int)v,
                v => (Monnaies)v);

            ValueConverter<ETypeResultat, int> TypeResultatConverter = new ValueConverter<ETypeResultat, int>(
                v => (int)v,
                v => (ETypeResultat)v);

            ValueConverter<ContratSupp.ETypeContrat, int> TypeContratSuppConverter = new ValueConverter<ContratSupp.ETypeContrat, int>(
                v => (int)v,
                v => (ContratSupp.ETypeContrat)v);

            ValueConverter<ContratSupp.ETypeSortie, int> TypeSortieContratSuppConverter = new ValueConverter<ContratSupp.ETypeSortie, int>(
                v => (int)v,
                v => (ContratSupp.ETypeSortie)v);

            // This one and the next follow the same cast in both directions as the converters
            // above, only with different lambda parameter names.
            ValueConverter<OptionSimulation.ETextDecoration, int> intToTextDecorationConverter = new ValueConverter<OptionSimulation.ETextDecoration, int>(
                etd => (int)etd,
                i => (OptionSimulation.ETextDecoration)i);

            ValueConverter<ResultatStatutRem.ETYPE_REMUNERATION, int> intToETypeRemunerationConverter = new ValueConverter<ResultatStatutRem.ETYPE_REMUNERATION, int>(
                rmw => (int)rmw,
                i => (ResultatStatutRem.ETYPE_REMUNERATION)i);
            #endregion

            #region Referentiels

            // The key is the INSEE code column, which is never generated, so callers supply it.
            // The explicit HasColumnName calls bind these properties to lower-case, prefixed
            // column names instead of the property names.
            modelBuilder.Entity<Villes>(entity =>
            {
                entity.HasKey(e => e.ViCodeinsee);

                entity.Property(e => e.ViCodeinsee)
                    .HasColumnName("vi_codeinsee")
                    .ValueGeneratedNever();

                entity.Property(e => e.ViCodepostal).HasColumnName("vi_codepostal");

                entity.Property(e => e.ViCommune).HasColumnName("vi_commune");

                entity.Property(e => e.ViDepartement).HasColumnName("vi_departement");
            });


            // Id is both generated on insert and the key. Titre is mapped by convention, with no
            // extra settings.
            modelBuilder.Entity<Questionnaire>(entity =>
            {
                entity.Property(e => e.Id).ValueGeneratedOnAdd();
                entity.HasKey(obj => obj.Id);
                entity.Property(e => e.Titre);
            });

            modelBuilder.Entity<QuestionQuestionnaire>(entity =>
            {
                entity.Property(e => e.Id).ValueGeneratedOnAdd();
                // primary key
                entity.HasKey(obj => obj.Id);
                // foreign keys
                entity.HasOne(e => e.IdQuestionnaireNavigation)
                    .WithMany(p => p.Question_Questionnaires)
                    .HasForeignKey(d => d.IdQuestionnaire);
                // The screen question and its parent each use their own foreign key and their own
                // inverse collection, so the two links stay separate relationships.
                entity.HasOne(e => e.IdEcranQuestionsNavigation)
                    .WithMany(p => p.EcranQuestion_Questionnaires)
                    .HasForeignKey(d => d.IdEcranQuestion);
                entity.HasOne(e => e.IdEcranQuestionsParentNavigation)
                    .WithMany(p => p.EcranQuestionParent_Questionnaires)
                    .HasForeignKey(d => d.IdEcranQuestionParent);

                // attributes
                entity.Property(e => e.LibelleEtape);
                entity.Property(e => e.Ordre);
                entity.Property(e => e.IsNested);
            });
            modelBuilder.Entity<Choice>(entity =>
            {
                entity.Property(e => e.Id).ValueGeneratedOnAdd();
                // primary key
                entity.HasKey(obj => obj.Id);
            });
            // Because the key is the (CodeQuestion, IdChoice) pair, each choice can be linked to a
            // given question only once, and inserting the same pair twice fails on the key.
            modelBuilder.Entity<QuestionChoice>(entity =>
            {
                // primary keys
                entity.HasKey(obj => new
                {
                    obj.CodeQuestion,
                    obj.IdChoice
                });
                // foreign keys
                entity.HasOne(e => e.CodeQuestionNavigation)
                    .WithMany(p => p.QuestionChoices)
                    .HasForeignKey(d => d.CodeQuestion);
                entity.HasOne(e => e.IdChoiceNavigation)
                    .WithMany(p => p.QuestionChoices)
                    .HasForeignKey(d => d.IdChoice);
            });

            modelBuilder.Entity<FormeJuridique>(entity =>
            {
                entity.HasKey(obj => obj.Id);
                entity.Property(e => e.Id).ValueGeneratedOnAdd();
                // The 30-character limit exists only in the column type, so the database enforces
                // it on save. Nothing in this model checks it earlier.
                entity.Property(e => e.Acronyme)
                    .HasColumnType("varchar (30)");
            });
            modelBuilder.Entity<FormeJuridiqueTypeReponsesList>(entity =>
            {
                // All five ids form the key. For example, the row (3, 1, 2, 4, 1) ties legal form
                // 3 to entry 2 of list 1 for the legal form and entry 1 of list 4 for the tax
                // regime. The same form can therefore appear with any number of such combinations,
                // but each combination only once.
                entity.HasKey(f => new
                {
                    f.IdFormeJuridique,
                    f.IdListeFormeJuridique,
                    f.IdDansLaListeFormeJuridique,
                    f.IdListeRegimeFiscal,
                    f.IdDansLaListeRegimeFiscal
                });
                entity.HasOne(f => f.ObjFormeJuridique)
                    .WithMany(obj => obj.FormeJuridiqueTypeReponsesLists)
                    .HasForeignKey(f => f.IdFormeJuridique);

                // The two-part foreign keys here and below must match, in order, a two-part key on
                // the referenced entity, such as the (IdListe, IdDansLaListe) key configured
                // above. Swapping the members would compare list ids against positions.
                entity.HasOne(f => f.ObjFormeJuridiqueTypeReponsesList)
                    .WithMany(obj => obj.FormeJuridiqueTypeReponsesLists)
                    .HasForeignKey(f => new
                    {
                        f.IdListeFormeJuridique,
                        f.IdDansLaListeFormeJuridique
                    });
                entity.HasOne(f => f.ObjRegimeFiscalTypeReponsesList)
                    .WithMany(obj => obj.RegimeFiscalTypeReponsesLists)
                    .HasForeignKey(f => new
                    {
                        f.IdListeRegimeFiscal,
                        f.IdDansLaListeRegimeFiscal
                    });
            });
            modelBuilder.Entity<Specificite>(entity =>
            {
                // A single-member anonymous key is equivalent to keying on Id alone.
                entity.HasKey(obj => new { obj.Id });
                entity.Property(e => e.Id).ValueGeneratedOnAdd();
            });
            modelBuilder.Entity<SpecificitesParFormeJuridique>(entity =>
            {
                // This is a join table between legal forms and their specificities, and each pair
                // can appear once.
                entity.HasKey(obj => new { obj.IdFormeJuridique, obj.IdSpecificite });

                entity.HasOne(e => e.IdFormeJuridiqueNavigation)
                    .WithMany(p => p.SpecificitesParFormeJuridique)
                    .HasForeignKey(d => d.IdFormeJuridique)
                    .HasConstraintName("ForeignKey_SpecificitesParFormeJuridique_FormeJuridique");

                entity.HasOne(e => e.IdSpecificiteNavigation)
                    .WithMany(p => p.SpecificitesParFormeJuridique)
                    .HasForeignKey(d => d.IdSpecificite)
                    .HasConstraintName("ForeignKey_SpecificitesParFormeJuridique_Specificite");
            });
            modelBuilder.Entity<OptionSimulationEtude>(entity =>
            {
                // There is one row per option-and-study pair, so an option is either attached to a
                // study or not. Setting it again means updating the existing row, not inserting
                // another.
                entity.HasKey(obj => new
                {
                    obj.IdOptionSimulation,
                    obj.IdEtude
                });

                entity.HasOne(e => e.Etude)
                    .WithMany(p => p.OptionSimulationEtudes)
                    .HasForeignKey(d => d.IdEtude)
                    .HasConstraintName("ForeignKey_IdEtude_OptionSimulationEtude");

                entity.HasOne(e => e.OptionSimulation)
                    .WithMany(p => p.OptionSimulationEtudes)
                    .HasForeignKey(d => d.IdOptionSimulation)
                    .HasConstraintName("ForeignKey_IdOptionSimulation_OptionSimulationEtude");
            });

            // A line value belongs to a line element, which belongs to a report table, which
            // belongs to a study. Values are reached from a study by walking that chain.
            modelBuilder.Entity<ValeurLigne>(entity =>
            {
                entity.HasKey(p => p.Id);

                entity.HasOne(p => p.ElementLigne)
                    .WithMany(p => p.ValeurLignes)
                    .HasForeignKey(p => p.IdElementLigne)
                    .HasConstraintName("ForeignKey_IdElementLigne_ValeurLigne");
            });
            modelBuilder.Entity<ElementLigne>(entity =>
            {
                entity.HasKey(p => p.Id);

                entity.HasOne(p => p.TableauRapport)
                    .WithMany(p => p.ElementLignes)
                    .HasForeignKey(p => p.IdTableauRapport)
                    .HasConstraintName("ForeignKey_IdTableauRapport_ElementLignes");
            });
            modelBuilder.Entity<TableauRapport>(entity =>
            {
                entity.HasKey(p => p.Id);

                entity.HasOne(p => p.Etude)
                    .WithMany(p => p.TableauRapports)
                    .HasForeignKey(p => p.IdEtude)
                    .HasConstraintName("ForeignKey_IdEtude_TableauRapports");
            });
            modelBuilder.Entity<StepItemCoche>(entity =>
            {
                entity.HasKey(obj => new { obj.Id });

                entity.HasOne(e => e.Etude)
                    .WithMany(p => p.StepItemCoches)
                    .HasForeignKey(d => d.IdEtude)
                    .HasConstraintName("ForeignKey_IdEtude_StepItemCoches");
            });

            // These properties are mapped by convention. The key and the PointsRevenuDisponible
            // collection are what tie optimum points to the point rows below.
            modelBuilder.Entity<PointOptimum>(entity =>
            {
                entity.HasKey(e => e.Id);

                entity.Property(e => e.Remuneration);
                entity.Property(e => e.RevenuDisponible);
                entity.Property(e => e.Dividendes);
            });
            modelBuilder.Entity<PointRevenuDisponible>(entity =>
            {
                entity.HasKey(e => e.Id);
                // Each available-income point links both to an optimum point and to a hypothesis,
                // so it appears in both parents' PointsRevenuDisponible collections.
                entity.HasOne(e => e.PointOptimum)
                    .WithMany(p => p.PointsRevenuDisponible)
                    .HasForeignKey(e => e.PointOptimumId);


                entity.HasOne(e => e.Hypothese)
                    .WithMany(h => h.PointsRevenuDisponible)
                    .HasForeignKey(e => e.IdHypothese);
            });
            #endregion
        }
    }
}
