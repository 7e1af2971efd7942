/*
 * Repository contract for SpecificitesParFormeJuridique entities that adds a lookup of every
 * specificity linked to one legal-form id.
 */
using Welvovo.Model.Entity;
using System.Collections.Generic;

namespace TortaTix.Wpf.Datas.Interfaces
{
    public interface ISpecificitesParFormeJuridiqueRepository : IRepository<SpecificitesParFormeJuridique>
    {
        BaseWelvovoContext baseWelvovoContext { get; }
        IEnumerable<SpecificitesParFormeJuridique> GetSpecificitesByFormeJuridique(int idFormeJuridique);
    }
}
