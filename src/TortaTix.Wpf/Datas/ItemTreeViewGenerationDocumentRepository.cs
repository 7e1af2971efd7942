/*
 * Looks up generated-document tree items, either one by identifier or all of them, through the
 * inherited context. Neither query loads related entities, so navigation properties stay unfilled
 * unless the caller loads them.
 */
using Welvovo.Model.DocumentModels;
using Welvovo.Model.Entity;
using TortaTix.Wpf.Datas.Interfaces;
using Microsoft.EntityFrameworkCore;
using System.Collections.Generic;
using System.Linq;

namespace TortaTix.Wpf.Datas  {
    public class ItemTreeViewGenerationDocumentRepository : Repository<ItemTreeViewGenerationDocument>, IItemTreeViewGenerationDocumentRepository {
       
        public ItemTreeViewGenerationDocumentRepository(BaseWelvovoContext context) : base(context) {}
        public BaseWelvovoContext baseWelvovoContext => Context;

        // Getters
        public ItemTreeViewGenerationDocument GetItemTreeViewGenerationDocument(int Id) {
            // Returns null when no row has this Id, and only the first match when several do.
            return Context.ItemTreeViewGenerationDocument.Where(obj => obj.Id == Id).FirstOrDefault();
        }

        public IEnumerable<ItemTreeViewGenerationDocument> GetAllItemsTreeViewGenerationDocument() {
            // The set is not materialised here, so the query runs each time the caller enumerates
            // the result.
            return Context.Set<ItemTreeViewGenerationDocument>().AsEnumerable(); ;
        }
    }
}
