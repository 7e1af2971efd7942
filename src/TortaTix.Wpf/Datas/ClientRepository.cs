/*
 * Loads clients from the shared BaseWelvovoContext with different sets of related data
 * attached, and marks a client for deletion. Each query uses Include calls so related collections
 * arrive with the client. Removal only changes tracker state, so the database changes only when
 * this same context saves.
 */
using TortaTix.Wpf.Datas.Interfaces;
using TortaTix.Wpf.Helpers;
using Welvovo.Model.Entity;
using Microsoft.EntityFrameworkCore;
using System;
using System.Collections.Generic;
using System.Linq;

namespace TortaTix.Wpf.Datas
{
    public class ClientRepository:Repository<Client>,IClientRepository
    {

        /// <summary>
        /// Exposes the inherited Context, so changes made through this repository can be saved on
        /// that same instance.
        /// </summary>
        public BaseWelvovoContext basewelvovoContext => Context;

        /// <summary>
        /// Constructeur
        /// </summary>
        public ClientRepository(BaseWelvovoContext context) : base(context)
        {
           
        }


        /// <summary>
        /// Permet de récupérer le client à partir de son ID
        /// </summary>
        public Client GetClient(long id)
        {
            // Filters by id, then eager-loads addresses, career years, studies, hypotheses,
            // relations, answers and the modifying user; returns null when no client has that id.
            return Context.Client.Where(obj => obj.Id == id)
                 .Include(obj => obj.AdresseClient)
                .Include(obj => obj.AnneeCarriere)
                .Include(obj => obj.Etude)
                .Include(obj => obj.Hypothese)
                .Include(obj => obj.RelationClient)
                .Include(obj => obj.Reponse)
                .Include(obj => obj.IdUtilisateurModificationNavigation).FirstOrDefault();
        }


        /// <summary>
        /// Permet de récupérer tous les clients
        /// </summary>
        public List<Client> GetAllClients()
        {
            // For studies it also pulls each study's answers, owning client and career years
            // through ThenInclude, so these are filled without further queries.
            return Context.Client
                  .Include(obj => obj.Reponse)
                .Include(obj => obj.Etude)
                .Include(obj => obj.Etude).ThenInclude(i => i.Reponses)
                .Include(obj => obj.Etude).ThenInclude(i => i.IdClientNavigation)
                .Include(obj => obj.Etude).ThenInclude(i => i.AnneeCarrieres)
                .Include(obj => obj.Hypothese)
                .Include(obj => obj.AnneeCarriere)
                .Include(obj => obj.AdresseClient)
                .Include(obj => obj.RelationClient).ToList();
        }


        /// <summary>
        /// A lighter load than GetAllClients: only answers, studies and addresses are attached.
        /// </summary>
        public List<Client> GetClientsEtudesAdresses()
        {
            return Context.Client
                .Include(obj => obj.Reponse)
                .Include(obj => obj.Etude)
                .Include(obj => obj.AdresseClient).ToList();
        }


        /// <summary>
        /// Supprimer le client dans la base
        /// </summary>
        public void SupprimerClient(Client client)
        {
            try
            {
                // Reloads the client by id instead of removing the given instance, so its
                // dependents are tracked and the context's delete behaviour reaches them; First
                // throws when the id is absent.
                var clientWelvovoASupprimer = Context.Client.Include(obj => obj.AdresseClient)
                 .Include(obj => obj.AnneeCarriere)
                 .Include(obj => obj.Etude)
                 .Include(obj => obj.Hypothese)
                 .Include(obj => obj.Reponse)
                 .Include(obj => obj.Document)
                 .First(obj => obj.Id == client.Id);

                // Only marks the entity Deleted; nothing reaches the database until SaveChanges
                // runs.
                Context.Client.Remove(clientWelvovoASupprimer);
            }
            catch (Exception ex)
            {

                // Logs the failure, including a missing client, then rethrows the same exception
                // with its stack trace intact.
                LogHelper.MessageError(ex);
                throw;
            }
        }
    }
}
