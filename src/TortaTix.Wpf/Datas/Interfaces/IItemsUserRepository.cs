/*
 * Declares access to ItemsUser records: read all of them, or remove every record for one int user
 * id in a single call.
 */
using System.Collections.Generic;
using Welvovo.Model.Entity;
using Welvovo.Model.DocumentModels;

namespace TortaTix.Wpf.Datas.Interfaces
{
    public interface IItemsUserRepository : IRepository<ItemsUser>
    {
        BaseWelvovoContext baseWelvovoContext { get; }
        IEnumerable<ItemsUser> GetAllItemsUser();
        void SupprimerAllItemsUser(int idUser);
    }
}
