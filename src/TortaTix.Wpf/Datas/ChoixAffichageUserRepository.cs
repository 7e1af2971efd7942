/*
 * Reads and stores each user's display settings per screen through the base repository over
 * BaseWelvovoContext.
 */
using TortaTix.Wpf.Datas.Interfaces;
using Welvovo.Model.Entity;
using System.Linq;

namespace TortaTix.Wpf.Datas
{
    public class ChoixAffichageUserRepository : Repository<ChoixAffichageUser>, IChoixAffichageUserRepository
    {
        public ChoixAffichageUserRepository(BaseWelvovoContext context) : base(context)
        {
        }

        public BaseWelvovoContext baseWelvovoContext => Context;

        /// <summary>
        /// Returns the first row matching both the user id and the screen name, or null when that
        /// user has nothing saved for the screen. With no OrderBy, which duplicate comes first is
        /// not fixed.
        /// </summary>
        public ChoixAffichageUser GetChoixAffichageUserByUserAndEcran(int userId, string NomEcran)
        {
            return Context.ChoixAffichageUser.Where(obj => obj.IdUser == userId && obj.NomEcran == NomEcran).FirstOrDefault();
        }
    }
}
