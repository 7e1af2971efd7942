/*
 * Declares the FormeJuridiqueTypeReponsesList repository, whose single lookup takes
 * idFormeJuridique as an int and trlRegimeFiscal as a long.
 */
using Welvovo.Model.Entity;

namespace TortaTix.Wpf.Datas.Interfaces
{
    public interface IFormeJuridiqueTypeReponseListRepository: IRepository<FormeJuridiqueTypeReponsesList>
    {
        BaseWelvovoContext basewelvovoContext { get; }

        FormeJuridiqueTypeReponsesList GetFormeJuridiqueEtRegimeFiscal(int idFormeJuridique, long trlRegimeFiscal);
    }
}
