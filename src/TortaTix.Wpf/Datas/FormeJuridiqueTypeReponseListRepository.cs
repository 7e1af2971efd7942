/*
 * Finds the link between a legal form and a tax regime chosen from list 40, then loads the form's
 * own list entry onto that link with a second query.
 */
using System.Linq;
using TortaTix.Wpf.Datas.Interfaces;
using Welvovo.Model.Entity;
using Microsoft.EntityFrameworkCore;

namespace TortaTix.Wpf.Datas
{
    public class FormeJuridiqueTypeReponseListRepository : Repository<FormeJuridiqueTypeReponsesList>,IFormeJuridiqueTypeReponseListRepository
    {
        public FormeJuridiqueTypeReponseListRepository(BaseWelvovoContext context) : base(context) { }
        /// <summary>
        /// Exposes the repository's context to callers.
        /// </summary>
        public BaseWelvovoContext basewelvovoContext
        {
            get { return Context; }
        }

        /// <summary>
        /// Obtenir l'objet formejuridiquetypereponselist pour un régimefiscal donné dans la trl 40
        /// </summary>
        /// <param name="idFormeJuridique"></param>
        /// <param name="trlRegimeFiscal"></param>
        /// <returns></returns>
        public FormeJuridiqueTypeReponsesList GetFormeJuridiqueEtRegimeFiscal(int idFormeJuridique, long trlRegimeFiscal)
        {
            //recupérer l'objet formejuridiquetypereponselist pour lequel l'identifiant du regime fiscal dans la trl 40 correspond à l'id passé en parametre
            var formeJuridiqueEtRegimeFiscalChoisi = Context.FormeJuridiqueTypeReponsesList.FirstOrDefault(fj => fj.IdFormeJuridique == idFormeJuridique && fj.IdListeRegimeFiscal == 40 && fj.IdDansLaListeRegimeFiscal == trlRegimeFiscal);
            //Si l'objet n'est pas null, à partir de l'id de la trl "forme juridique" et de l'identifiant dans la liste de la forme juridique dans la trl regimefiscal
            //on récupère l'objet qui représente la forme juridique dans la trl 40
            if (formeJuridiqueEtRegimeFiscalChoisi != null)
            {
                // Example: for form 3 and regime 2, the query above found the link row with
                // IdFormeJuridique 3, IdListeRegimeFiscal 40 and IdDansLaListeRegimeFiscal 2. That
                // row's IdListeFormeJuridique and IdDansLaListeFormeJuridique pair then picks the
                // TypeReponseListes entry, which stays null if none matches.
                var typeReponseFormeJuridique = Context.TypeReponseListes.FirstOrDefault(formeJuridique => formeJuridique.IdListe == formeJuridiqueEtRegimeFiscalChoisi.IdListeFormeJuridique && formeJuridique.IdDansLaListe == formeJuridiqueEtRegimeFiscalChoisi.IdDansLaListeFormeJuridique);
                // The entry is attached by hand here rather than loaded through Include.
                formeJuridiqueEtRegimeFiscalChoisi.ObjFormeJuridiqueTypeReponsesList = typeReponseFormeJuridique;
            }
            // Returns null when no link matches, and in that case the second query is never made.
            return formeJuridiqueEtRegimeFiscalChoisi;
        }
    }
}
