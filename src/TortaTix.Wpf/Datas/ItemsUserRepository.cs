/*
 * Reads every user document-tree item with its user and tree-item navigations loaded, and marks
 * all items of one user for deletion. Both calls go through the context inherited from the base
 * repository, and the deletions reach the store only once that context is saved.
 */
using Welvovo.Model.DocumentModels;
using Welvovo.Model.Entity;
using TortaTix.Wpf.Datas.Interfaces;
using Microsoft.EntityFrameworkCore;
using System.Collections.Generic;
using System.Linq;

namespace TortaTix.Wpf.Datas  {
    public class ItemsUserRepository : Repository<ItemsUser>, IItemsUserRepository {

        public ItemsUserRepository(BaseWelvovoContext context) : base(context) {}
        public BaseWelvovoContext baseWelvovoContext => Context;

        // Getters
        public IEnumerable<ItemsUser> GetAllItemsUser() {
            return Context.ItemsUser
                .Include(obj => obj.IdUserNavigation)
                .Include(obj => obj.IdItemTreeViewNavigation)
                .AsEnumerable();
        }

        // Setters
        public void SupprimerAllItemsUser(int idUser) {
            // The filter runs in memory after every item is loaded, because GetAllItemsUser hands
            // back an enumerable. An idUser that owns no items removes nothing.
            foreach (var item in GetAllItemsUser().Where(obj => obj.IdUser == idUser)) {
                Context.Remove(item);
            }
        }
    }
}
