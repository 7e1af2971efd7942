/*
 * Declares the Choice repository, adding only the context property.
 */
using Welvovo.Model.Entity;

namespace TortaTix.Wpf.Datas.Interfaces
{
    public interface IChoiceRepository : IRepository<Choice>
    {
        BaseWelvovoContext baseWelvovoContext { get; }

    }
}
