/*
 * Declares access to ItemTreeViewGenerationDocument entries, fetched singly by int Id or all
 * together as an enumerable, plus the context property.
 */
using System.Collections.Generic;
using Welvovo.Model.Entity;
using Welvovo.Model.DocumentModels;

namespace TortaTix.Wpf.Datas.Interfaces
{
    public interface IItemTreeViewGenerationDocumentRepository : IRepository<ItemTreeViewGenerationDocument>
    {
        BaseWelvovoContext baseWelvovoContext { get; }
        ItemTreeViewGenerationDocument GetItemTreeViewGenerationDocument(int Id);

        IEnumerable<ItemTreeViewGenerationDocument> GetAllItemsTreeViewGenerationDocument();
    }
}
