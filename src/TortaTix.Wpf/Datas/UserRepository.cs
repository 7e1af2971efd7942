/*
 * Finds, lists and removes users. Listing loads each user's Logiciel entries, and lookup errors
 * are logged as fatal and rethrown.
 */
using TortaTix.Wpf.Datas.Interfaces;
using TortaTix.Wpf.Helpers;
using Welvovo.Model.Entity;
using Microsoft.EntityFrameworkCore;
using System;
using System.Collections.Generic;
using System.Linq;

namespace TortaTix.Wpf.Datas
{
    public class UserRepository : Repository<User>, IUserRepository
    {
        public UserRepository(BaseWelvovoContext context) : base(context)
        {
        }

        public BaseWelvovoContext basewelvovoContext => Context;

        public void SupprimerUtilisateur(User user)
        {
            var findUser = GetUser(user);
            // The removal is only marked in the context and reaches the database at the next
            // SaveChanges.
            Context.Remove(findUser);
        }

        public User GetUser(User user)
        {
            try
            {
                //Charge les utilisateurs
                Context.User.Load();
                // Matching is on Id only, so a detached copy of the user works as the argument;
                // null is returned when no user has that id.
                return Context.User.FirstOrDefault(obj => obj.Id == user.Id);
            }
            catch (Exception e)
            {
                LogHelper.MessageFatal(e);
                throw;
            }
        }

        public List<User> GetUsers()
        {
            // Each user comes with its Logiciel entries, and the returned users are tracked by the
            // context.
            var users = Context.User
                       .Include(obj => obj.Logiciel)
                       ?.ToList();

            return users;

        }

        public User RetournerUtilisateurParLogin(string reponseQuestion)
        {
            return Context.User.Include(obj => obj.Logiciel).FirstOrDefault(obj => obj.Login == reponseQuestion);
        }
    }
}
