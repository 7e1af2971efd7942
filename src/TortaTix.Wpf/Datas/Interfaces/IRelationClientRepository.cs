/*
 * Repository contract for RelationClient entities, exposing the shared BaseWelvovoContext.
 */
using Welvovo.Model.Entity;

namespace TortaTix.Wpf.Datas.Interfaces
{
    public interface IRelationClientRepository : IRepository<RelationClient>
    {
        BaseWelvovoContext basewelvovoContext { get; }
    }
}
