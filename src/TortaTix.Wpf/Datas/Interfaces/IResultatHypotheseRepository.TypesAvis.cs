/*
 * Declares storage of hypothesis results, distinguished by an EnumTypeAvis kind and a push flag.
 * Results can be read by hypothesis and client or by study, and removed per study or per
 * hypothesis. GetHypotheseExistByteacteLie returns an int, so callers test it as a number. Both
 * removals take the entity itself, not an id.
 */
using TortaTix.Wpf.Datas.Core;
using Welvovo.Model.DocumentModels;
using Welvovo.Model.Entity;
using System.Collections.Generic;

namespace TortaTix.Wpf.Datas.Interfaces
{
    /// <summary>
    /// Both read methods accept nullable hypothesis and client ids; how a null narrows the search
    /// is left to the implementation.
    /// </summary>
    public interface IResultatHypotheseRepository : IRepository<ResultatHypothese>
    {
        BaseWelvovoContext baseWelvovoContext { get; }


        /// <summary>
        /// Retourne un flag booléen d'avis sur l'existence ou non d'un résultat d'hypothèse lié à un couple push/usedhypothese
        /// cela permet de distinguer le patrimonial du social
        /// </summary>
        /// <param name="idHypothese"></param>
        /// <param name="push"></param>
        /// <returns></returns>
        int GetHypotheseExistByteacteLie(ResultatHypothese.EnumTypeAvis typeAvis, bool push, long? idHypothese, int? idClient);
        

        /// <summary>
        /// Retourne les résultats d'hypothèses en fonction d'un type d'avis
        /// </summary>
        /// <param name="idHypothese"></param>
        /// <param name="typeAvis"></param>
        /// <returns></returns>
        List<ResultatHypothese> GetActeByHypotheseAndType(long? idHypothese, int? idClient, ResultatHypothese.EnumTypeAvis typeAvis);

        /// <summary>
        /// Supprime les résultats d'hypothèses d'une étude
        /// </summary>
        /// <param name="etude"></param>
        void SupprimerResultatsHypotheses(Etude etude);

        /// <summary>
        /// Supprime les résultats d'hypothèses d'une hypothèse
        /// </summary>
        /// <param name="hypothese"></param>
        void SupprimerResultatHypothese(Hypothese hypothese);

        /// <summary>
        /// Retourne la liste des résultats d'hypothèses pour une étude donnée
        /// </summary>
        /// <param name="idEtude"></param>
        /// <returns></returns>
        List<ResultatHypothese> GetResultatHypothesesByIdEtude(long idEtude);
    }
}
