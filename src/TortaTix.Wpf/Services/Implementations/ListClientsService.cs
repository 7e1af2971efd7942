using System.Collections.Generic;
using TortaTix.Wpf.Datas.Core;
using TortaTix.Wpf.Services.Interfaces;
using Welvovo.Model.Entity;

namespace TortaTix.Wpf.Services.Implementations
{
    /// <summary>
    /// Liste des clients chargée depuis la base, avec leurs études, réponses, carrières et adresses.
    /// </summary>
    public class ListClientsService : IListClientsService
    {
        public List<Client> Clients { get; set; }

        public ListClientsService(IUnitOfWork unitOfWork)
        {
            SetDatas(unitOfWork);
        }

        public void SetDatas(IUnitOfWork unitOfWork)
        {
            Clients = unitOfWork.Client.GetAllClients();
        }
    }
}
