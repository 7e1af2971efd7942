/*
 * Generic contract that every entity repository here extends, limited to reference types. It
 * offers single and bulk writes in both blocking and Task-returning forms. Tracked reads come back
 * as a List, untracked reads as an IEnumerable, and an IQueryable lets the caller build its own
 * query. DetachAndReset takes selectors for the properties to keep, and Get<TKey> lets int and
 * long keys share one method.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Linq.Expressions;
using System.Threading.Tasks;

namespace TortaTix.Wpf.Datas.Interfaces
{
    public interface IRepository<T> where T : class
    {
        void AddOrUpdate(T entity);
        Task AddOrUpdateAsync(T entity);
        Task AddAsync(T entity);
        void Update(T entity);
        void Reload(T entity);

        void AddRange(IEnumerable<T> entities);
        void AddRangeEntities(IEnumerable<T> entities);
        void UpdateRange(IEnumerable<T> entities);
        void UpdateAll(IEnumerable<T> entities);
        Task AddRangeAsync(IEnumerable<T> entities);

        void Delete(T entity);
        Task DeleteAsync(T entity);
        void DeleteRange(IEnumerable<T> entities);
        Task DeleteRangeAsync(IEnumerable<T> entities);

        T Get<TKey>(TKey id);
        List<T> GetAll();
        IEnumerable<T> GetAllAsNoTracking();
        IQueryable<T> GetAllQueryable();

        List<T> Find(Expression<Func<T, bool>> filter = null);
        IEnumerable<T> FindWithoutTracking(Expression<Func<T, bool>> filter = null);

        /// <summary>
        /// The parameter maps T to T, so it is a projection rather than a predicate, whatever its
        /// name says.
        /// </summary>
        IEnumerable<T> Select(Expression<Func<T, T>> filter = null);

        void DetachAndReset(T entity, params Expression<Func<T, object>>[] propertiesToKeep);
        void AddEntity(T entity);
    }
}
