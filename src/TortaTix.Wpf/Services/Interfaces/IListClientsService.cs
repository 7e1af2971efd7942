/*
 * Holds a settable client list. SetDatas takes an IUnitOfWork, not a list as IDataService.SetDatas
 * does.
 */
using TortaTix.Wpf.Datas.Core;
using Welvovo.Model.Entity;
using System.Collections.Generic;

namespace TortaTix.Wpf.Services.Interfaces
{
    /// <summary>
    /// Interface du service de la liste des clients
    /// </summary>
    public interface IListClientsService
    {
        /// <summary>
        /// Liste des clients
        /// </summary>
        List<Client> Clients { get; set; }

        void SetDatas(IUnitOfWork unitOfWork);
    }
}
