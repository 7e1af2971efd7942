/*
 * Declares document access by long id, for one study, or for all documents, plus removal by id.
 * Per its comment, removal only sets a flag and leaves the record in storage. The list reads
 * return IEnumerable rather than List, so callers should not rely on indexing or on a count being
 * already known.
 */
using Welvovo.Model.Entity;
using System.Collections.Generic;


namespace TortaTix.Wpf.Datas.Interfaces
{
    public interface IDocumentRepository : IRepository<Document>
    {
        BaseWelvovoContext baseWelvovoContext { get; }

        Document GetDocument(long id);

        IEnumerable<Document> GetAllDocuments();


        /// <summary>
        /// va supprimer le document en passant le flag isdeleted à 1
        /// aucune suppression physique est effectuée en db
        /// </summary>
        /// <param name="id"></param>
        void SupprimerDocument(long id);

        /// <summary>
        /// recupère tout les documents pour une étude donnée
        /// </summary>
        /// <param name="idEtude"></param>
        /// <returns></returns>
        IEnumerable<Document> GetDocumentsByEtude(long idEtude);

    }
}
