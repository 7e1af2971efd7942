/*
 * Repository contract for Reponse entities, the stored questionnaire answers. It reads answers per
 * client, per study or per hypothesis, finds a single answer by id or by question and client
 * codes, and deletes answer sets. Hypothesis answers come back as an ObservableCollection, so a
 * WPF view bound to it sees additions and removals.
 */
using Welvovo.Model.Entity;
using System.Collections.Generic;
using System.Collections.ObjectModel;

namespace TortaTix.Wpf.Datas.Interfaces
{
    public interface IReponseRepository : IRepository<Reponse>
    {
        BaseWelvovoContext BasewelvovoContext { get; }

        ObservableCollection<ReponseHypothese> GetReponsesHypothese(long idClient, long? idHypothese);

        List<Reponse> GetReponsesByIdClient(long idClient);

        Reponse GetReponse(int codeQuestion, int codeClient);

        List<Reponse> GetLastReponsesEtude(Etude etude);
        List<ReponseHypothese> GetLastReponsesHypothese(Hypothese hypothese);
        void SupprimerReponses(List<Reponse> reponses, Etude etude);
        void SupprimerReponsesHypothese(Hypothese hypothese);

        Reponse FindReponse(long id);
    }
}
