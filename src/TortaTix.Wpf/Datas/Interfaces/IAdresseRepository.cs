/*
 * Declares address lookups by nullable client id, with or without the city loaded, and a step that
 * adds addresses to a client query passed by reference.
 */
using System.Collections.Generic;
using System.Linq;
using Welvovo.Model.Entity;

namespace TortaTix.Wpf.Datas.Interfaces
{
    public interface IAdresseRepository: IRepository<AdresseClient>
	{
        BaseWelvovoContext basewelvovoContext { get; }
	    List<AdresseClient> GetByIdClient(long? idClient);

        void IncludeAdresseForClients(ref IQueryable<Client> clients);

	    List<AdresseClient> GetByIdClientWithVille(long? idClient);
    }
}
