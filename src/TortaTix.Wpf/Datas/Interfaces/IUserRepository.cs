/*
 * Declares user storage with one lookup by login that returns null when no user matches, so
 * callers must check the result before use.
 */
using Welvovo.Model.Entity;

namespace TortaTix.Wpf.Datas.Interfaces
{
    public partial interface IUserRepository : IRepository<User>
    {


        /// <summary>
        /// Retourner un utilisateur en fonction du login, si l'utilisateur est introuvable retourne null
        /// </summary>
        /// <param name="reponseQuestion"></param>
        /// <returns></returns>
        User RetournerUtilisateurParLogin(string reponseQuestion);
    }
}
