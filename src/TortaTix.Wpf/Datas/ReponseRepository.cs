/*
 * Reads and removes a client's questionnaire answers. Study and hypothesis answers share one
 * Reponse set and are told apart by TypeReponse; hypothesis answers are the ReponseHypothese
 * subtype, which carries IdHypothese. The removal methods only mark rows Deleted on the shared
 * context, and nothing reaches the database until that context saves. The GetLast methods read
 * with AsNoTracking and pass every row through Clone, so the context tracks none of the returned
 * objects.
 */
using System.Collections.ObjectModel;
using System.Collections.Generic;
using System.Linq;
using Welvovo.Model.Entity;
using TortaTix.Wpf.Datas.Interfaces;
using Microsoft.EntityFrameworkCore;

namespace TortaTix.Wpf.Datas
{
    public class ReponseRepository : Repository<Reponse>, IReponseRepository
    {
        public ReponseRepository(BaseWelvovoContext context) : base(context)
        {

        }

        /// <summary>
        /// Exposes the inherited context so callers can work on and save the same unit of work this
        /// repository changes.
        /// </summary>
        public BaseWelvovoContext BasewelvovoContext => Context;

        /// <summary>
        /// Matches the answer type, the study id and the study's client together, so hypothesis
        /// answers and other clients' answers with the same id stay.
        /// </summary>
        public void SupprimerReponses(List<Reponse> reponses, Etude etude)
        {
            // 1. SUPPRIMER =>  Supprimer les réponses actuelles en base
            var Toremove = Context.Reponse.Where(obj => (int)obj.TypeReponse == (int)ETypeReponse.Etude && obj.IdEtude == etude.Id && obj.IdClient == etude.IdClient);
            // RemoveRange runs the query and marks each match Deleted; the rows stay in the
            // database until the context saves.
            Context.Reponse.RemoveRange(Toremove);
        }

        /// <summary>
        /// Same pattern as for studies, keyed on the hypothesis id and its client; the cast is how
        /// the filter reaches IdHypothese.
        /// </summary>
        public void SupprimerReponsesHypothese(Hypothese hypothese)
        {
            // 1. SUPPRIMER =>  Supprimer les réponses actuelles en base
            var Toremove = Context.Reponse.Where(obj => (int)obj.TypeReponse == (int)ETypeReponse.Hypothese && ((ReponseHypothese)obj).IdHypothese == hypothese.Id && obj.IdClient == hypothese.IdClient);
            Context.Reponse.RemoveRange(Toremove);
        }

        /// <summary>
        /// Returns tracked answers with their question, client, study and hypothesis loaded,
        /// wrapped in an ObservableCollection for binding; a null idHypothese matches answers whose
        /// IdHypothese is null.
        /// </summary>
        public ObservableCollection<ReponseHypothese> GetReponsesHypothese(long idClient, long? idHypothese)
        {
            return new ObservableCollection<ReponseHypothese>(Context.Reponse.OfType<ReponseHypothese>().Where(obj => obj.IdHypothese == idHypothese && obj.IdClient == idClient)
                                                                                                                        .Include(obj => obj.CodeQuestionNavigation)
                                                                                                                        .Include(obj => obj.IdClientNavigation)
                                                                                                                        .Include(obj => obj.IdEtudeNavigation)
                                                                                                                        .Include(obj => obj.IdHypotheseNavigation));
        }

        /// <summary>
        /// Filters on type and study id only, without the client.
        /// </summary>
        public List<Reponse> GetLastReponsesEtude(Etude etude)
        {
            return Context.Reponse.AsNoTracking().Where(obj => (int)obj.TypeReponse == (int)ETypeReponse.Etude && obj.IdEtude == etude.Id).Select(r => r.Clone()).ToList();
        }

        public List<ReponseHypothese> GetLastReponsesHypothese(Hypothese hypothese)
        {
            // OfType after Clone keeps only the results that are ReponseHypothese.
            return Context.Reponse.AsNoTracking().Where(obj => (int)obj.TypeReponse == (int)ETypeReponse.Hypothese && ((ReponseHypothese)obj).IdHypothese == hypothese.Id).Select(r => r.Clone()).OfType<ReponseHypothese>().ToList();
        }

        public List<Reponse> GetReponsesByIdClient(long idClient)
        {
            // Tracked, every answer type, with question, client and study loaded but not the
            // hypothesis.
            return Context.Reponse.Where(obj => obj.IdClient == idClient).Include(obj => obj.CodeQuestionNavigation).Include(obj => obj.IdClientNavigation).Include(obj => obj.IdEtudeNavigation).ToList();
        }

        public Reponse GetReponse(int codeQuestion, int codeClient)
        {
            // FirstOrDefault gives null when nothing matches; with no ordering, which of several
            // matches comes back is not fixed.
            return Context.Reponse.Where(obj => obj.IdClient == codeClient && obj.CodeQuestion == codeQuestion).Include(obj => obj.CodeQuestionNavigation).Include(obj => obj.IdClientNavigation).Include(obj => obj.IdEtudeNavigation).FirstOrDefault();
        }

        public Reponse FindReponse(long id)
        {
            // Find checks entities already tracked before querying and returns null when the id is
            // absent.
            return Context.Reponse.Find(id);
        }
    }
}
