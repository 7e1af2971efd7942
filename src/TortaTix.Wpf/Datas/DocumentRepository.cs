/*
 * Reads documents with their client, study and hypothesis navigations, and marks single documents
 * for deletion. GetDocument serves both the detailed read and the delete. The list methods return
 * deferred queries that run only when enumerated, so the context must still be open then.
 */
using TortaTix.Wpf.Datas.Interfaces;
using Welvovo.Model.Entity;
using Microsoft.EntityFrameworkCore;
using System.Collections.Generic;
using System.Linq;


namespace TortaTix.Wpf.Datas
{
    public class DocumentRepository : Repository<Document>, IDocumentRepository
    {

        public BaseWelvovoContext baseWelvovoContext => Context;

        /// <summary>
        /// Constructeur
        /// </summary>
        public DocumentRepository(BaseWelvovoContext context) : base(context)
        {
        }

        /// <summary>
        /// On récupère le Document en fonction de son id
        /// </summary>
        public Document GetDocument(long id)
        {
            // Eager-loads the client, the study with its answers and the hypothesis with its
            // results; returns null when the id is absent.
            return Context.Document.Where(obj => obj.Id == id)
                .Include(obj => obj.IdClientNavigation)
                .Include(obj => obj.IdEtudeNavigation)
                .Include(obj => obj.IdEtudeNavigation.Reponses)
                .Include(obj => obj.IdHypotheseNavigation)
                .Include(obj => obj.IdHypotheseNavigation.ResultatHypothese)
                .FirstOrDefault();
        }

        public IEnumerable<Document> GetDocumentsByEtude(long idEtude)
        {
            // AsEnumerable keeps the query deferred: it executes when the caller enumerates, and
            // again on each enumeration.
            return Context.Document.Include(obj => obj.IdClientNavigation).Where(obj => obj.IdEtude == idEtude).AsEnumerable();
        }

        /// <summary>
        /// On récupère tous les documents existant dans la base
        /// </summary>

        public IEnumerable<Document> GetAllDocuments()
        {
           // Attaches client and study but not the hypothesis, unlike GetDocument.
           return Context.Document.Include(obj => obj.IdClientNavigation).Include(obj => obj.IdEtudeNavigation).AsEnumerable();
        }

      

        /// <summary>
        /// On supprime le document
        /// </summary>
        public  void SupprimerDocument(long id)
        {
            // Goes through GetDocument, so the document's loaded relations become tracked too; an
            // unknown id is ignored without error.
            var document = GetDocument(id);
            if (document != null)
            {
                // Marks the document for deletion only; the row goes when the context saves.
                Context.Remove(document);
            }
        }

   
    }
}
