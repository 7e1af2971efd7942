/*
 * Repository contract for ResultatHypothese entities. It fetches one result by a nullable id, or
 * all results of a study, optionally narrowed to one hypothesis. It also reads results untracked
 * and deletes either one result or all of a study's results.
 */
using Welvovo.Model.Entity;
using System.Collections.Generic;

namespace TortaTix.Wpf.Datas.Interfaces
{
    public interface IResultatHypotheseRepository : IRepository<ResultatHypothese>
    {
        BaseWelvovoContext basewelvovoContext { get; }

        ResultatHypothese GetResultatHypothese(long? id);

        List<ResultatHypothese> GetResultatsHypotheses(Etude etude, Hypothese hypothese = null);

        void SupprimerResultatHypothese(ResultatHypothese resultat);

        List<ResultatHypothese> FindWithoutTracking(Hypothese hypothese);
        void SupprimerResultatsHypothese(Etude etude);
    }
}
