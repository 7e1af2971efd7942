/*
 * Reads legal business forms in three ways: the full list, one form by its acronym, or one form
 * with its links to the tax-regime and form entries it allows.
 */
using System.Collections.Generic;
using System.Linq;
using TortaTix.Wpf.Datas.Interfaces;
using Welvovo.Model.Entity;
using Microsoft.EntityFrameworkCore;

namespace TortaTix.Wpf.Datas
{
    public class FormeJuridiqueRepository: Repository<FormeJuridique>,IFormeJuridiqueRepository
    {
        public FormeJuridiqueRepository(BaseWelvovoContext context) : base(context) { }

        public BaseWelvovoContext baseWelvovoContext=>Context;

        /// <summary>
        /// Retourne la liste complète de toutes les formes juridiques.
        /// </summary>
        /// <returns></returns>
        public IEnumerable<FormeJuridique> GetAllFormesJuridiques()
        {
            // AsEnumerable defers the query, so the table is read each time the result is
            // enumerated, not when this method returns.
            return Context.FormeJuridique.AsEnumerable();
        }
        /// <summary>
        /// Obtenir tout les régimes fiscaux possibles pour une forme juridique
        /// </summary>
        /// <param name="id">identifiant de la forme juridique</param>
        /// <returns></returns>
        public FormeJuridique GetFormeJuridiqueAvecRegimeFiscauxPossique(int id)
        {
            // The link collection is included twice so that each link gets both its tax-regime
            // entry and its form entry loaded. Returns null when no form has this id.
            return Context.FormeJuridique.Include(p => p.FormeJuridiqueTypeReponsesLists).ThenInclude(p => p.ObjRegimeFiscalTypeReponsesList).Include(p => p.FormeJuridiqueTypeReponsesLists).ThenInclude(p => p.ObjFormeJuridiqueTypeReponsesList).FirstOrDefault(p => p.Id == id);
        }

        /// <summary>
        /// Obtenir la forme juridique en fonction de son acronyme le sigle
        /// </summary>
        /// <param name="acronyme"></param>
        /// <returns></returns>
        public FormeJuridique GetFormeJuridiqueByAcronyme(string acronyme)
        {
            return Find(formeJuridique => formeJuridique.Acronyme == acronyme).FirstOrDefault();
        }
    }
}
