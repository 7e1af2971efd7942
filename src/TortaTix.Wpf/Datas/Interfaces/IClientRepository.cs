/*
 * Declares client reads by id, as a full list, or with studies and addresses loaded, plus removal
 * of a client together with its linked records.
 */
using System.Collections.Generic;
using Welvovo.Model.Entity;

namespace TortaTix.Wpf.Datas.Interfaces
{
    public interface IClientRepository : IRepository<Client>
    {
        BaseWelvovoContext basewelvovoContext { get; }

        Client GetClient(long id);

        List<Client> GetAllClients();

        List<Client> GetClientsEtudesAdresses();

        /// <summary>
        /// Supprime un client et tout les autres éléments liées à son compte (adresse/etude/etc)
        /// </summary>
        /// <param name="client"></param>
        void SupprimerClient(Client client);

    }
}
