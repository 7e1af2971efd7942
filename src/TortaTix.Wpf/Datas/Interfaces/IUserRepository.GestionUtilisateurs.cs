/*
 * Repository contract for User entities that adds user deletion, a lookup that takes and returns a
 * User, and a full list of users.
 */
using Welvovo.Model.Entity;
using System.Collections.Generic;

namespace TortaTix.Wpf.Datas.Interfaces
{
    public partial interface IUserRepository : IRepository<User>
    {
        BaseWelvovoContext basewelvovoContext { get; }

        void SupprimerUtilisateur(User user);

        User GetUser(User user);

    
        List<User> GetUsers();

    }
}
