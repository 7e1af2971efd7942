/*
 * Gives ElementLigne entities the generic repository operations and exposes the shared context,
 * with no added queries.
 */
using TortaTix.Wpf.Datas.Interfaces;
using Welvovo.Model.Entity;

namespace TortaTix.Wpf.Datas
{
    public class ElementLigneRepository : Repository<ElementLigne>, IElementLigneRepository
    {

        public BaseWelvovoContext basewelvovoContext => Context;

        public ElementLigneRepository(BaseWelvovoContext context) : base(context)
        {
        }


     
    }
}
