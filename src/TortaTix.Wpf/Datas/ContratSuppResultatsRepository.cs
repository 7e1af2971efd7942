/*
 * Gives ContratSuppResultats entities the generic repository operations and exposes the shared
 * context, adding no queries of its own.
 */
using TortaTix.Wpf.Datas.Interfaces;
using Welvovo.Model.Entity;

namespace TortaTix.Wpf.Datas
{
    public class ContratSuppResultatsRepository : Repository<ContratSuppResultats>, IContratSuppResultatsRepository
    {
        public BaseWelvovoContext basewelvovoContext => Context;

        /// <summary>
        /// Constructeur
        /// </summary>
        public ContratSuppResultatsRepository(BaseWelvovoContext context) : base(context)
        {
        }
    }
}
