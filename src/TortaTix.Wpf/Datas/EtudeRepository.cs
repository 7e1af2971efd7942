/*
 * Reads and removes client studies through the BaseWelvovoContext held by the
 * Repository<Etude> base, and passes new ones to its AddOrUpdate. Its queries either materialise
 * studies with chosen related entities eagerly loaded, or return an unexecuted query that the
 * caller composes further and enumerates. Removal only marks the study in the context. Nothing
 * here commits it, so the deletion reaches the database only when the context's changes are saved.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using TortaTix.Wpf.Datas.Interfaces;
using Welvovo.Model.Entity;
using Microsoft.EntityFrameworkCore;
using TortaTix.Wpf.Helpers;

namespace TortaTix.Wpf.Datas
{
    public class EtudeRepository : Repository<Etude>, IEtudeRepository
    {
        public EtudeRepository(BaseWelvovoContext context) : base(context) 
        {  }

        public BaseWelvovoContext basewelvovoContext
        {
            get { return Context; }
        }
        /// <summary>
        /// sauvegarder une nouvelle étude
        /// </summary>
        /// <param name="etude"></param>
        public void SaveEtude(Etude etude)
        {
            AddOrUpdate(etude);
        }

        /// <summary>
        /// supprimer l'étude séléctionnée
        /// </summary>
        /// <param name="etude"></param>
        public void SupprimerEtude(Etude etude)
        {
            try
            {
               
                // First throws when no study has this Id, and that exception lands in the catch
                // below. The includes load the study's hypotheses, career years, answers,
                // documents, client and users into the context, so they are tracked along with it.
                var obj = Context.Etude.Include(i => i.Hypothese)
                .Include(i => i.AnneeCarrieres)
                .Include(i => i.Reponses)
                .Include(i => i.Document)
                .Include(i => i.IdClientNavigation)
                .Include(i => i.IdUtilisateurNavigation)
                .Include(i => i.IdUtilisateurModificationNavigation).First(l => l.Id == etude.Id);
                Context.Etude.Remove(obj);           

            }
            catch (Exception ex)
            {
                LogHelper.MessageError(ex);
                // The error is logged and then rethrown unchanged, so callers still see the
                // failure.
                throw;
            }
        }

        /// <summary>
        /// recuperer la list des études pour un client donnée
        /// </summary>
        /// <param name="idClient">identifiant du client</param>
        /// <returns></returns>
        public List<Etude> GetEtudesIncludeChildrens(int? idClient)
        {
            IQueryable<Etude> query = Context.Set<Etude>();
            // A null idClient skips the filter and returns every study of every client.
            if (idClient != null)
                query = query.Where(obj => obj.IdClient == idClient);
            query = query.Include(obj => obj.IdClientNavigation)
            .Include(obj => obj.Hypothese)
            .ThenInclude(obj2 => obj2.ResultatHypothese);
            return query.ToList();
        }
      
        /// <summary>
        /// récupère la dernière étude du client.
        /// </summary>
        /// <param name="idClient"></param>
        /// <returns></returns>
        public Etude GetLastEtudeByIdClient(long idClient)
        {
            // Returns null when the client has no study. Only the answers are loaded with it.
            return Context.Set<Etude>().Where(obj => obj.IdClient == idClient).Include(obj => obj.Reponses).OrderByDescending(obj => obj.Id).FirstOrDefault();
        }

        /// <summary>
        /// récupérer l'Etude par son id
        /// </summary>
        /// <param name="id"></param>
        /// <returns></returns>
        public Etude GetEtudeById(long id)
        {
            return Context.Set<Etude>().Where(obj => obj.Id == id).Include(obj => obj.Reponses).Include(obj => obj.IdClientNavigation).FirstOrDefault();
        }

        /// <summary>
        /// récupérer les études par identifiant du client
        /// </summary>
        /// <param name="idClient"></param>
        /// <returns></returns>
        public List<Etude> GetEtudeByIdClient(long idClient)
        {
            return Context.Set<Etude>().Where(obj => obj.IdClient == idClient).Include(obj => obj.Reponses).ToList();
        }

        /// <summary>
        /// récupérer les études par client
        /// </summary>
        /// <param name="clients"></param>
        public void GetEtudesForClients(ref IQueryable<Client> clients)
        {
            // Include returns a new query rather than changing the one passed in, which is why the
            // parameter is by ref. The caller's variable is replaced with a query that also loads
            // each client's studies, their answers and their client, and nothing runs until the
            // caller enumerates it.
            clients = clients.Include(obj => obj.Etude);
            clients = clients.Include(obj => obj.Etude).ThenInclude(obj2 => obj2.Reponses).Include(obj => obj.Etude).ThenInclude(obj2 => obj2.IdClientNavigation);
        }

        public IQueryable<Etude> GetEtudes(long? idClient)
        {
            // Returns an unexecuted query, so the caller can add filters before it runs. A null
            // idClient means the studies of all clients, and answers, client and documents are
            // loaded either way.
            if (idClient == null)
            {
                return basewelvovoContext.Etude.Include(obj => obj.Reponses).Include(obj => obj.IdClientNavigation).Include(obj => obj.Document);
            }
            else
            {
                return basewelvovoContext.Etude.Where(obj => obj.IdClient == idClient).Include(obj => obj.Reponses).Include(obj => obj.IdClientNavigation).Include(obj => obj.Document);
            }
        }

        public Etude FindEtude(long id)
        {
            // Find checks the entities the context already tracks before querying, and returns
            // null when no study has this key. No related entities are loaded.
            return Context.Etude.Find(id);
        }
    }
}
