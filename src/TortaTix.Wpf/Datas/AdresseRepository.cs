/*
 * Loads client addresses through the shared repository base over BaseWelvovoContext. It can
 * load them plainly by client id, load them with each address's Ville, or add the address and
 * Ville includes to a Client query supplied by the caller.
 */
using TortaTix.Wpf.Datas.Interfaces;
using Welvovo.Model.Entity;
using System.Collections.Generic;
using System.Linq;
using Microsoft.EntityFrameworkCore;

namespace TortaTix.Wpf.Datas
{
    public class AdresseRepository : Repository<AdresseClient>, IAdresseRepository
    {
        public AdresseRepository(BaseWelvovoContext context) : base(context)
        {
        }

        public BaseWelvovoContext basewelvovoContext => Context;

        public List<AdresseClient> GetByIdClient(long? idClient)
        {
            return Find(c => c.ClientId == idClient);
        }

        public List<AdresseClient> GetByIdClientWithVille(long? idClient)
        {
            return Context.AdresseClient.Where(a => a.ClientId == idClient).Include(a=>a.Ville).ToList();
        }

        /// <summary>
        /// The query is passed by ref, so the caller's variable is replaced with the extended
        /// query; nothing runs until the caller enumerates it.
        /// </summary>
        public void IncludeAdresseForClients(ref IQueryable<Client> clients)
        {
            clients = clients.Include(obj => obj.AdresseClient).ThenInclude(obj2 => obj2.Ville);
        }
    }
}
