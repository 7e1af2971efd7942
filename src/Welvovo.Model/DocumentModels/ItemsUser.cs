/*
 * Links a user to a document tree item for one hypothesis, with the item's order in that user's
 * selection.
 */
using Welvovo.Model.Entity;

namespace Welvovo.Model.DocumentModels
{
    public class ItemsUser
    {
        public int IdUser { get; set; }
        public int IdItemTreeView { get; set; }
        public int Ordre { get; set; }
        public long IdHypothese { get; set; }


        public virtual User IdUserNavigation { get; set; }
        public virtual ItemTreeViewGenerationDocument IdItemTreeViewNavigation { get; set; }
    }
}
