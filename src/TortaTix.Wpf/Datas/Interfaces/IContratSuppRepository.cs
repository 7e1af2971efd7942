/*
 * Declares storage for ContratSupp records, with an asynchronous lookup that returns those of one
 * ETypeContrat value as a list.
 */
using System.Collections.Generic;
using System.Threading.Tasks;
using Welvovo.Model.Entity;

namespace TortaTix.Wpf.Datas.Interfaces
{
    public interface IContratSuppRepository : IRepository<ContratSupp>
    {
        BaseWelvovoContext basewelvovoContext { get; }
        Task<List<ContratSupp>> GetContratsSuppByTypeAsync(ContratSupp.ETypeContrat eTypeContrat);
    }
}
