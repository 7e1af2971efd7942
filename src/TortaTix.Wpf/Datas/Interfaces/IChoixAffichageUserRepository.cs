/*
 * Declares display-choice storage, looked up for one user id and one screen name.
 */
using Welvovo.Model.Entity;

namespace TortaTix.Wpf.Datas.Interfaces
{
    public interface IChoixAffichageUserRepository : IRepository<ChoixAffichageUser>
    {
        BaseWelvovoContext baseWelvovoContext { get; }

        ChoixAffichageUser GetChoixAffichageUserByUserAndEcran(int userId, string NomEcran);
    }
}
