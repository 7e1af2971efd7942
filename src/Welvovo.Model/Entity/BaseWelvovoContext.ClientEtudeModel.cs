/*
 * Builds the Entity Framework Core model for the context. It first creates shared value
 * converters, then lets OnModelCreatingPartial contribute, then configures each entity's keys,
 * required columns, column types, defaults and foreign keys. Dates are stored as long ticks,
 * booleans as 0/1 integers and enums as their int values, and the same converter instances are
 * reused wherever those types appear. Relations are declared from the dependent side with explicit
 * inverse collections, which lets EF tell apart several links between the same pair of entity
 * types.
 */
using System;
using Welvovo.Model;
using Microsoft.EntityFrameworkCore;
using Microsoft.EntityFrameworkCore.ChangeTracking;
using Microsoft.EntityFrameworkCore.Storage.ValueConversion;

namespace Welvovo.Model.Entity
{
    public partial class BaseWelvovoContext : DbContext
    {
        protected override void OnModelCreating(ModelBuilder modelBuilder)
        {
            // Stores each DateTime as its Ticks count, in 100-nanosecond units, so one day adds
            // 864000000000 to the column value and sorting by the column matches sorting by date.
            var converterDateTimeToTicks = new DateTimeToTicksConverter();
            // Writes true as 1 and false as 0 in an integer column.
            var boolConverter = new BoolToZeroOneConverter<int>();
            // Enum converters write the member's underlying int, so changing the numeric value of
            // an existing member changes how rows already on disk are read back.
            var monnaieConverter = new ValueConverter<Monnaies, int>(v => (int)v, v => (Monnaies)v);
            var TypeResultatConverter = new ValueConverter<ETypeResultat, int>(v => (int)v, v => (ETypeResultat)v);
            var TypeContratSuppConverter = new ValueConverter<ContratSupp.ETypeContrat, int>(v => (int)v, v => (ContratSupp.ETypeContrat)v);
            var TypeSortieContratSuppConverter = new ValueConverter<ContratSupp.ETypeSortie, int>(v => (int)v, v => (ContratSupp.ETypeSortie)v);
            var intToTextDecorationConverter = new ValueConverter<OptionSimulation.ETextDecoration, int>(v => (int)v, v => (OptionSimulation.ETextDecoration)v);

            // Runs before the configuration below, so for any facet set in both places, the later
            // fluent calls made here are the ones that take effect.
            OnModelCreatingPartial(modelBuilder);

            modelBuilder.Entity<Document>(entity =>
            {
                // The database generates Ids on insert, so a new entity keeps its default Id until
                // SaveChanges completes.
                entity.Property(e => e.Id).ValueGeneratedOnAdd();

                entity.HasKey(k => k.Id);

                entity.Property(e => e.DateCreation).HasConversion(converterDateTimeToTicks);

                // A document can reference a study, a hypothesis and a client at once. Only the
                // client link gets an explicit constraint name; the other two use names that EF
                // generates.
                entity.HasOne(d => d.IdEtudeNavigation)
                    .WithMany(p => p.Document)
                    .HasForeignKey(d => d.IdEtude);

                entity.HasOne(d => d.IdHypotheseNavigation)
                    .WithMany(p => p.Document)
                    .HasForeignKey(d => d.IdHypothese);

                entity.HasOne(d => d.IdClientNavigation)
                    .WithMany(p => p.Document)
                    .HasForeignKey(d => d.IdClient)
                    .HasConstraintName("ForeignKey_Document_Client");
            });

            modelBuilder.Entity<AnneeCarriere>(entity =>
            {
                entity.Property(e => e.Id).ValueGeneratedOnAdd();

                // Regime is not mapped, so it is never saved or loaded. The persisted link goes
                // through IdRegime and IdRegimeNavigation below.
                entity.Ignore(c => c.Regime);

                entity.Property(e => e.DateDebut).HasConversion(converterDateTimeToTicks);

                entity.Property(e => e.DateFin).HasConversion(converterDateTimeToTicks);

                entity.Property(e => e.EstCadre).HasConversion(boolConverter);

                // On insert, EF Core leaves out a property that still holds its CLR default, so
                // the column default Inconnue applies. Values set explicitly are written through
                // monnaieConverter.
                entity.Property(e => e.Monnaie).HasDefaultValue(Monnaies.Inconnue).HasConversion(monnaieConverter);

                // Under SQLite, varchar and float are resolved by type affinity, as text and real
                // respectively, rather than enforcing a length or precision.
                entity.Property(e => e.Employeur).HasColumnType("varchar");

                entity.Property(e => e.PointsAgircTB).HasColumnName("PointsAgircTB");

                entity.Property(e => e.PointsAgircTC).HasColumnName("PointsAgircTC");

                entity.Property(e => e.PointsArrco).HasColumnType("float");

                entity.Property(e => e.PointsAgircArrco).HasColumnType("float");

                entity.Property(e => e.PointsIrcantec).HasColumnType("float");

                entity.Property(e => e.RevenuRevalorise).HasColumnType("float");

                entity.Property(e => e.RevenusAnnuel).HasColumnType("float");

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

                // Two separate links from a career year, each paired with its own inverse
                // collection so that EF keeps them as distinct relationships instead of merging
                // them into one.
                entity.HasOne(d => d.IdRegimeNavigation)
                    .WithMany(p => p.AnneeCarriere)
                    .HasForeignKey(f => f.IdRegime)
                    .HasConstraintName("ForeignKey_AnneeCarriere_Regime");

                entity.HasOne(d => d.IdRegimeRattachementAutreSituationNavigation)
                    .WithMany(p => p.AnneeCarriereAutresSituations)
                    .HasForeignKey(f => f.IdRegimeRattachementAutreSituation)
                    .HasConstraintName("ForeignKey_AnneeCarriere_RegimeRattachementAutreSituation");
            });

            modelBuilder.Entity<Client>(entity =>
            {
                entity.Property(e => e.Id).ValueGeneratedOnAdd();

                // The birth date is stored as ticks and marked required. Together with Nom, Titre
                // and SituationMatrimoniale below, it is one of the columns a client row cannot be
                // saved without.
                entity.Property(e => e.DateDeNaissance).HasConversion(converterDateTimeToTicks).IsRequired();

                entity.Property(e => e.DateModification).HasConversion(converterDateTimeToTicks);

                entity.Property(e => e.DateDeNaissanceConjoint).HasConversion(converterDateTimeToTicks);

                entity.Property(e => e.Mail).HasColumnType("varchar");

                entity.Property(e => e.Nom).HasColumnType("varchar").IsRequired();

                entity.Property(e => e.Prenom).HasColumnType("varchar");

                entity.Property(e => e.RaisonSociale).HasColumnType("varchar");

                entity.Property(e => e.HasEnfants).HasConversion(boolConverter);

                entity.Property(e => e.Telephone).HasColumnType("varchar");

                entity.Property(e => e.Titre).IsRequired();

                entity.Property(e => e.SituationMatrimoniale).IsRequired();

                entity.HasOne(d => d.IdUtilisateurModificationNavigation)
                    .WithMany(p => p.Client)
                    .HasForeignKey(d => d.IdUtilisateurModification);
            });

            modelBuilder.Entity<Etude>(entity =>
            {
                entity.Property(e => e.Id).ValueGeneratedOnAdd();

                entity.Property(e => e.DateModification).HasConversion(converterDateTimeToTicks);

                entity.HasOne(d => d.IdClientNavigation)
                    .WithMany(p => p.Etude)
                    .HasForeignKey(d => d.IdClient)
                    .HasConstraintName("ForeignKey_Etude_Client");

                // With ClientSetNull, deleting the referenced user makes EF null IdUtilisateur
                // only on the studies it is tracking. The database-side rule takes no action, so
                // untracked studies still pointing at that user make the delete fail.
                entity.HasOne(d => d.IdUtilisateurNavigation)
                    .WithMany(p => p.EtudeIdUtilisateurNavigation)
                    .HasForeignKey(d => d.IdUtilisateur)
                    .HasConstraintName("ForeignKey_Etude_Utilisateur")
                    .OnDelete(DeleteBehavior.ClientSetNull);

                // A second relation to the same user type, kept apart from the owner link by its
                // own inverse collection.
                entity.HasOne(d => d.IdUtilisateurModificationNavigation)
                    .WithMany(p => p.EtudeIdUtilisateurModificationNavigation)
                    .HasForeignKey(d => d.IdUtilisateurModification)
                    .HasConstraintName("ForeignKey_Etude_UtilisateurModification");
            });

            modelBuilder.Entity<Hypothese>(entity =>
            {
                entity.Property(e => e.Id).ValueGeneratedOnAdd();

                entity.HasKey(k => k.Id);

                entity.Property(e => e.DateDebutHypothese).HasConversion(converterDateTimeToTicks);

                entity.Property(e => e.DateDepartAnticipeMinimale).HasConversion(converterDateTimeToTicks);

                entity.Property(e => e.DateDepartRetraiteLegale).HasConversion(converterDateTimeToTicks);

                entity.Property(e => e.DateDernierCalcul).HasConversion(converterDateTimeToTicks);

                entity.Property(e => e.DateFinHypothese).HasConversion(converterDateTimeToTicks);

                // TauxPlein is a DateTime property and is converted to ticks like the other dates
                // of the hypothesis.
                entity.Property(e => e.TauxPlein).HasConversion(converterDateTimeToTicks);

                entity.HasOne(d => d.IdClientNavigation)
                    .WithMany(p => p.Hypothese)
                    .HasForeignKey(d => d.IdClient)
                    .HasConstraintName("ForeignKey_Hypothese_Client");

                entity.HasOne(d => d.IdEtudeNavigation)
                    .WithMany(p => p.Hypothese)
                    .HasForeignKey(d => d.IdEtude)
                    .HasConstraintName("ForeignKey_Hypothese_Etude");

                entity.HasOne(d => d.IdUtilisateurModificationNavigation)
                    .WithMany(p => p.Hypothese)
                    .HasForeignKey(d => d.IdUtilisateurModification)
                    .HasConstraintName("ForeignKey_Hypothese_Utilisateur");
            });

            modelBuilder.Entity<Parametres>(entity =>
            {
                // Never generated, so callers must set Id themselves, and saving two Parametres
                // with the same Id violates the primary key.
                entity.Property(e => e.Id).ValueGeneratedNever();

                entity.Property(e => e.ImportedDatas).HasConversion(boolConverter);
            });

            modelBuilder.Entity<Rubrique>(entity =>
            {
                // As with Monnaie, a TypeResultat left at its CLR default is omitted on insert, so
                // the stored value becomes Rien.
                entity.Property(e => e.TypeResultat)
                .HasConversion(TypeResultatConverter)
                .HasDefaultValue(ETypeResultat.Rien);

                // Composite key, so a Rubrique Id only has to be unique within one
                // ResultatHypothese; for example, (1, 10) and (1, 11) can both exist.
                entity.HasKey(e => new { e.Id, e.IdResultatHypothese });

                entity.Property(e => e.CodeRubriqueWelvovo).HasColumnType("varchar");

                entity.Property(e => e.Libelle).HasColumnType("varchar");

                entity.Property(e => e.Valeur).HasColumnType("varchar");

                // A Type left at its CLR default is omitted on insert, and the column default is
                // stored instead.
                entity.Property(e => e.Type).HasDefaultValue(2);

                entity.HasOne(d => d.IdResultatHypotheseNavigation)
                    .WithMany(p => p.Rubrique)
                    .HasForeignKey(d => d.IdResultatHypothese)
                    .HasConstraintName("ForeignKey_Rubrique_ResultatHypothese");
            });

            modelBuilder.Entity<User>(entity =>
            {
                // Saving a second user with an existing Login fails at SaveChanges with a database
                // update error.
                entity.HasIndex(e => e.Login).IsUnique();

                entity.HasKey(e => e.Id);

                entity.Property(e => e.Id).ValueGeneratedOnAdd();

                entity.Property(e => e.Login).IsRequired();

                entity.Property(e => e.Mdp).IsRequired();

                entity.Property(e => e.Nom).IsRequired();

                entity.Property(e => e.DateDerniereConnexion).HasConversion(converterDateTimeToTicks);
            });

            modelBuilder.Entity<ContratSupp>(entity =>
            {
                entity.Property(e => e.Id).ValueGeneratedOnAdd();

                // TypeContratSuppConverter is shared with ContratSuppResultats below, so both
                // tables store the same int codes for ETypeContrat.
                entity.Property(e => e.Type)
                    .HasConversion(TypeContratSuppConverter)
                    .HasDefaultValue(ContratSupp.ETypeContrat.AUCUN);

                entity.Property(e => e.TypeSortie)
                    .HasConversion(TypeSortieContratSuppConverter)
                    .HasDefaultValue(ContratSupp.ETypeSortie.AUCUNE);
            });

            modelBuilder.Entity<ContratSuppResultats>(entity =>
            {
                entity.Property(e => e.Id).ValueGeneratedOnAdd();
                
                entity.Property(e => e.Type)
                    .HasConversion(TypeContratSuppConverter)
                    .HasDefaultValue(ContratSupp.ETypeContrat.AUCUN);

                // Contract results hang from a hypothesis through its ResultatsContratSupp
                // collection.
                entity.HasOne(d => d.IdHypotheseNavigation)
                    .WithMany(p => p.ResultatsContratSupp)
                    .HasForeignKey(d => d.IdHypothese)
                    .HasConstraintName("ForeignKey_ContratSuppResultats_Hypothese");
            });

            modelBuilder.Entity<Notation>(entity =>
            {
                // One Notation per user and Mission. Tracking a second entity with the same pair
                // in one context throws before anything is saved.
                entity.HasKey(obj => new { obj.IdUser, obj.Mission});

                entity.Property(e => e.DateQuestionnement).HasConversion(converterDateTimeToTicks);

                entity.HasOne(e => e.IdUserNavigation)
                    .WithMany(p => p.Notation)
                    .HasForeignKey(d => d.IdUser)
                    .HasConstraintName("ForeignKey_Notation_User");
            });

            modelBuilder.Entity<ChoixAffichageUser>(entity =>
            {
                // One display choice per user and screen name; EstCoche is stored as 0 or 1.
                entity.HasKey(obj => new { obj.IdUser, obj.NomEcran });

                entity.Property(e => e.EstCoche).HasConversion(boolConverter);

                entity.HasOne(e => e.IdUserNavigation)
                    .WithMany(p => p.ChoixAffichageUser)
                    .HasForeignKey(d => d.IdUser)
                    .HasConstraintName("ForeignKey_ChoixAffichageUser_User");
            });

            modelBuilder.Entity<OptionSimulation>(entity =>
            {
                // A single-property key written as an anonymous type, equivalent to keying on Id
                // alone.
                entity.HasKey(obj => new { obj.Id });

                entity.Property(e => e.TextDecoration).HasConversion(intToTextDecorationConverter);
                    
                // Each option points to its question through IdCodeQuestion, and the question
                // exposes them as OptionSimulations.
                entity.HasOne(e => e.QuestionNavigation)
                    .WithMany(p => p.OptionSimulations)
                    .HasForeignKey(d => d.IdCodeQuestion)
                    .HasConstraintName("ForeignKey_CodeQuestion_OptionSimulation");
            });
        }
    }
}
