/*
 * Declares legal-form lookups by acronyme, by int id with its possible tax regimes loaded, and a
 * read of every form.
 */
using System.Collections.Generic;
using Welvovo.Model.Entity;

namespace TortaTix.Wpf.Datas.Interfaces
{
    public interface IFormeJuridiqueRepository: IRepository<FormeJuridique>
    {
        BaseWelvovoContext baseWelvovoContext { get; }
        FormeJuridique GetFormeJuridiqueByAcronyme(string acronyme);

        FormeJuridique GetFormeJuridiqueAvecRegimeFiscauxPossique(int id);

        IEnumerable<FormeJuridique> GetAllFormesJuridiques();
    }
}
