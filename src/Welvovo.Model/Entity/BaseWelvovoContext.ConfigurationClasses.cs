/*
 * Builds the EF Core model for the local database. OnModelCreating applies one configuration
 * object per entity type, covering career data and the departure-age tables, and then sets up
 * PointRemarquable by hand: its key, an enum stored as an integer, and its links to an optimum
 * point and to a hypothesis. OnConfiguring only defers to the base, so the database provider and
 * connection are not chosen in this method.
 */
using Welvovo.Model.Entity.Configuration;
using Microsoft.EntityFrameworkCore;
using Microsoft.EntityFrameworkCore.Storage.ValueConversion;

namespace Welvovo.Model.Entity
{
    /// <summary>
    /// Contexte EF Core pour Welvovo
    /// </summary>
    /// <seealso cref="Microsoft.EntityFrameworkCore.DbContext" />
    public partial class BaseWelvovoContext:DbContext
    {
        #region Méthodes protégées

        /// <summary>
        /// Override this method to configure the database (and other options) to be used for this context.
        /// This method is called for each instance of the context that is created.
        /// </summary>
        /// <param name="optionsBuilder">A builder used to create or modify options for this context.</param>
        protected override void OnConfiguring(DbContextOptionsBuilder optionsBuilder)
        {
            // No options are added here, so the context relies on whatever options builder it was
            // given.
            base.OnConfiguring(optionsBuilder);
        }

        /// <summary>
        /// Override this method to further configure the model that was discovered by convention from the entity types
        /// exposed in <see cref="T:Microsoft.EntityFrameworkCore.DbSet`1" /> properties on your derived context. The resulting model may be cached
        /// and re-used for subsequent instances of your derived context.
        /// </summary>
        /// <param name="modelBuilder">The builder being used to construct the model for this context. Databases (and other extensions) typically
        /// define extension methods on this object that allow you to configure aspects of the model that are specific
        /// to a given database.</param>
        protected override void OnModelCreating(ModelBuilder modelBuilder)
        {
            // Each ApplyConfiguration call runs that configuration's Configure method against the
            // builder for its own entity type.
            modelBuilder.ApplyConfiguration(new AemConfiguration());
            modelBuilder.ApplyConfiguration(new AnneeCarriereConfiguration());
            modelBuilder.ApplyConfiguration(new CarriereEfficienceConfiguration());

            // One configuration per departure-age table; a new table type needs its own line here
            // to get its explicit mapping.
            modelBuilder.ApplyConfiguration(new DepartAgeAgirc114QConfiguration());
            modelBuilder.ApplyConfiguration(new DepartAgeAgircConfiguration());
            modelBuilder.ApplyConfiguration(new DepartAgeCMQReg200QConfiguration());
            modelBuilder.ApplyConfiguration(new DepartAgeCMQRegConfiguration());
            modelBuilder.ApplyConfiguration(new DepartAgeCnav200QConfiguration());
            modelBuilder.ApplyConfiguration(new DepartAgeCnavConfiguration());
            modelBuilder.ApplyConfiguration(new DepartAgeCramAtseConfiguration());
            modelBuilder.ApplyConfiguration(new DepartAgeCramConfiguration());
            modelBuilder.ApplyConfiguration(new DepartAgeCramGenConfiguration());
            modelBuilder.ApplyConfiguration(new DepartAgeCramIpaconfiguration());
            modelBuilder.ApplyConfiguration(new DepartAgeCramMinesConfiguration());
            modelBuilder.ApplyConfiguration(new DepartAgeGenConfiguration());
            modelBuilder.ApplyConfiguration(new DepartAgeIrcantecGenConfiguration());
            modelBuilder.ApplyConfiguration(new DepartAgeIrcantecRsiConfiguration());
            modelBuilder.ApplyConfiguration(new DepartAgeNcConfiguration());
            modelBuilder.ApplyConfiguration(new DepartAgeUrssafPlafondConfiguration());
            modelBuilder.ApplyConfiguration(new DepartAgeUrssafPlafondQConfiguration());

            // Converts ETYPE_REMUNERATION to its int value and back, so a member with value 2 is
            // stored as 2 and 2 reads back as that member; an int with no matching member still
            // casts without error.
            var intToETypeRemunerationConverter = new ValueConverter<ResultatStatutRem.ETYPE_REMUNERATION, int>(
                type => (int)type,
                value => (ResultatStatutRem.ETYPE_REMUNERATION)value);

            // PointRemarquable is configured inline instead of through a configuration class.
            modelBuilder.Entity<PointRemarquable>(entity =>
            {
                entity.HasKey(e => e.Id);

                // IsRequired makes the column non-nullable, so every notable point must carry a
                // remuneration type.
                entity.Property(e => e.TypeRemuneration)
                    .HasConversion(intToETypeRemunerationConverter)
                    .IsRequired();

                // Each notable point belongs to one optimum through PointOptimumId, and the
                // optimum lists its points in PointsRemarquables.
                entity.HasOne(e => e.PointOptimum)
                    .WithMany(p => p.PointsRemarquables)
                    .HasForeignKey(e => e.PointOptimumId);

                // The key is named explicitly because IdHypothese does not follow EF Core's naming
                // convention for foreign keys, which would not find it.
                entity.HasOne(e => e.Hypothese)
                    .WithMany(h => h.PointsRemarquables)
                    .HasForeignKey(e => e.IdHypothese);
            });

            // Called after the custom setup; the base DbContext implementation adds no mappings of
            // its own.
            base.OnModelCreating(modelBuilder);
        }
        #endregion
    }
}
