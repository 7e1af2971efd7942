/*
 * Gives any entity type T the same set of operations on one shared context. Most methods only
 * change tracking state (Added, Modified, Deleted, Detached) and leave saving to the caller;
 * DeleteAsync and DeleteRangeAsync are the only ones that save. The query helpers either return
 * tracked lists built at once or untracked deferred queries that run on each enumeration.
 * DetachAndReset followed by AddEntity turns a loaded record into one marked as new.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Linq.Expressions;
using System.Threading.Tasks;
using TortaTix.Wpf.Datas.Interfaces;

using TortaTix.Wpf.Helpers;

using Welvovo.Model.Entity;
using Microsoft.EntityFrameworkCore;
using Microsoft.EntityFrameworkCore.Metadata;

namespace TortaTix.Wpf.Datas
{
    public class Repository<T> : IRepository<T> where T : class
    {
        /// <summary>
        /// Every call works through this one context, so changes from several calls pile up until
        /// it saves.
        /// </summary>
        protected readonly BaseWelvovoContext Context;

        public Repository(BaseWelvovoContext context)
        {
            Context = context;
        }

        /// <summary>
        /// Runs a query to decide: if no match is found, the entity is marked Added, otherwise
        /// Modified. Any exception goes to LogHelper.MessageError and is not rethrown.
        /// </summary>
        public void AddOrUpdate(T entity)
        {
            try
            {
                if (!Context.Set<T>().Any(obj => obj == entity))//non présent donc à ajouter
                {
                    Context.Set<T>().Add(entity);
                }
                else
                {
                    Context.Entry(entity).State = Microsoft.EntityFrameworkCore.EntityState.Modified;
                    Update(entity);
                }
            }
            catch (Exception e)
            {
                LogHelper.MessageError(e);
            }
        }

        /// <summary>
        /// Same decision without the try/catch, so exceptions surface through the returned task;
        /// the existence check itself runs synchronously.
        /// </summary>
        public async Task AddOrUpdateAsync(T entity)
        {
            if (!Context.Set<T>().Any(obj => obj == entity))//non présent donc à ajouter
            {
                await Context.Set<T>().AddAsync(entity);
            }
            else
            {
                Context.Entry(entity).State = Microsoft.EntityFrameworkCore.EntityState.Modified;
                Update(entity);
            }
        }

        public async Task AddAsync(T entity)
        {
            await Context.AddAsync(entity);
        }

        public void Update(T entity)
        {
            Context.Update(entity);
        }

        /// <summary>
        /// Overwrites current values with the database row, dropping unsaved changes to this
        /// entity.
        /// </summary>
        public void Reload(T entity) => Context.Entry(entity).Reload();

        public void UpdateAll(IEnumerable<T> entities)
        {
            Context.UpdateRange(entities);
        }

        /// <summary>
        /// Splits the input into items found in the set and the rest. For example, three items with
        /// one found give two marked Added and one marked Modified.
        /// </summary>
        public void AddRange(IEnumerable<T> entities)
        {
            IQueryable<T> alreadyInLocalContext = entities.Where(e => Context.Set<T>().Any(obj => obj == e)).ToList().AsQueryable();
            IEnumerable<T> notAlreadyInLocalContext = entities.Except(alreadyInLocalContext);

            Context.AddRange(notAlreadyInLocalContext);
            Context.UpdateRange(alreadyInLocalContext);
        }

        public void AddRangeEntities(IEnumerable<T> entities)
        {
            Context.AddRange(entities);
        }

        public void UpdateRange(IEnumerable<T> entities)
        {
            // Only items found in the set are marked Modified; the others are left untouched.
            IQueryable<T> alreadyInLocalContext = entities.Where(e => Context.Set<T>().Any(obj => obj == e)).ToList().AsQueryable();
            Context.UpdateRange(alreadyInLocalContext);
        }

        public async Task AddRangeAsync(IEnumerable<T> entities)
        {
            await Context.AddRangeAsync(entities);
        }

        public void Delete(T entity)
        {
            Context.Set<T>().Remove(entity);
        }

        /// <summary>
        /// Saving here also writes every other change pending on the context.
        /// </summary>
        public async Task DeleteAsync(T entity)
        {
            Context.Remove(entity);
            await Context.SaveChangesAsync();
        }

        public void DeleteRange(IEnumerable<T> entities)
        {
            Context.Set<T>().RemoveRange(entities);
        }

        public async Task DeleteRangeAsync(IEnumerable<T> entities)
        {
            Context.RemoveRange(entities);
            await Context.SaveChangesAsync();
        }

        /// <summary>
        /// A null filter loads the whole table; the entities in the list are tracked.
        /// </summary>
        public List<T> Find(Expression<Func<T, bool>> filter = null)
        {
            if (filter == null)
                return Context.Set<T>().ToList();
            return Context.Set<T>().Where(filter).ToList();
        }

        /// <summary>
        /// Deferred: nothing runs until enumeration, and each enumeration queries again.
        /// </summary>
        public IEnumerable<T> FindWithoutTracking(Expression<Func<T, bool>> filter = null)
        {
            if (filter == null)
                return Context.Set<T>().AsNoTracking();
            return Context.Set<T>().Where(filter).AsNoTracking();
        }

        public IEnumerable<T> Select(Expression<Func<T, T>> filter = null)
        {
            if (filter == null)
                return Context.Set<T>();
            return Context.Set<T>().Select(filter);
        }

        public List<T> GetAll()
        {
            return Context.Set<T>().ToList();
        }

        public IEnumerable<T> GetAllAsNoTracking()
        {
            return Context.Set<T>().AsNoTracking();
        }

        public IQueryable<T> GetAllQueryable()
        {
            return Context.Set<T>();
        }

        /// <summary>
        /// Find checks tracked entities first and returns null if the key is absent; TKey must
        /// match the key's type.
        /// </summary>
        public T Get<TKey>(TKey id)
        {
            return Context.Set<T>().Find(id);
        }

        /// <summary>
        /// Detaches the entity, then clears its key and foreign-key values except those kept. For
        /// example, with an int key of 5, a long foreign key of 12 and a long? foreign key of 3,
        /// keeping only the long one leaves 0, 12 and null.
        /// </summary>
        public void DetachAndReset(T entity, params Expression<Func<T, object>>[] propertiesToKeep)
        {
            Context.Entry(entity).State = Microsoft.EntityFrameworkCore.EntityState.Detached;
            long index = 0;
            foreach (var prop in Context.Entry(entity).Properties)
            {
                // Kept properties are matched by the name RdcHtmlHelper.GetName gives; a null or
                // empty list resets every key and foreign key.
                if (propertiesToKeep == null || !propertiesToKeep.Any(propToKeep => RdcHtmlHelper.GetName(propToKeep) == prop.Metadata.Name))
                {
                    // Other properties keep their values, and key types other than int, long and
                    // long? are not changed.
                    if (prop.Metadata.IsKey() || prop.Metadata.IsForeignKey())
                    {
                        if (prop.Metadata.PropertyInfo.PropertyType == typeof(int))
                        {
                            prop.CurrentValue = 0;
                        }
                        else if (prop.Metadata.PropertyInfo.PropertyType == typeof(long))
                        {
                            // index starts at 0 and is never changed, so long keys become 0.
                            prop.CurrentValue = index;
                        }
                        else if (prop.Metadata.PropertyInfo.PropertyType == typeof(long?))
                        {
                            prop.CurrentValue = null;
                        }
                    }
                }
            }
        }

        public void AddEntity(T entity)
        {
            // The entity is marked Added and then passed to Add.
            Context.Entry(entity).State = Microsoft.EntityFrameworkCore.EntityState.Added;
            Context.Add(entity);
        }
    }
}
