/*
 * Declares how reports are built, converted and stored. An HTML document is assembled from a
 * template resource and filled with the study and selected hypothesis items. A Word document is
 * filled from one hypothesis result. Either format converts to a Syncfusion PdfDocument. Each save
 * pairs the produced HtmlAgilityPack, WordDocument or PdfDocument object with a Document record.
 */
using TortaTix.Wpf.Messages;
using Syncfusion.HtmlConverter;
using Syncfusion.Pdf;
using System.Collections.Generic;
using System.Windows;

using System.Net.Http;
using System.Net.Http.Headers;
using Newtonsoft.Json;
using Syncfusion.DocIO;
using Syncfusion.DocIO.DLS;
using GalaSoft.MvvmLight.Messaging;
using System.Security.Permissions;
using Welvovo.Model.DocumentModels;
using Welvovo.Model.Entity;

namespace TortaTix.Wpf.Services.Interfaces
{
    public interface IDocumentService
    {
        /// <summary>
        /// Every save and delete returns a bool, so a failure shows up as false that the caller has
        /// to check.
        /// </summary>
        bool SauvegarderDocumentPdf(PdfDocument documentPdf, Document documentBase);
        bool SauvegarderDocumentHtml(HtmlAgilityPack.HtmlDocument documentHtml, Document documentBase);
        bool SauvegarderDocumentWord(WordDocument documentWord, Document documentBase);
        bool SupprimerDocument(Document documentASupprimer);
        ///<summary>
        /// Convertit un document au format Html vers un format Pdf
        ///</summary>
        PdfDocument ConvertirHtmlEnPdf(string cheminDuDocument, PdfPageOrientation pageOrientation = PdfPageOrientation.Landscape, int marge = 10);

        /// <summary>
        /// Convertit un document au format Word vers un format Pdf
        /// </summary>
        PdfDocument ConvertirWordEnPdf(string cheminDuDocument);

        /// <summary>
        /// Methode permettant de créér un document Html à la base d'une liste de modèles concaténé
        /// </summary>
        /// <param name="modelesNames">Liste des noms de ressources à concaténer</param>
        /// <param name="etude"> etude qui est en cours</param>
        /// <returns>Chaine de caractère contenant les données d'un document Html</returns>
        ///
        HtmlAgilityPack.HtmlDocument CreerDocumentHtml(string modeleNameInAssembly, string NomDocument, Etude etude, List<ItemTreeViewGenerationDocument> listeItemsHypothesesSelectionnes, ETypesDeDocument typeDocument, bool brut = false, bool zoomRIS = false);

        /// <summary>
        /// Takes a WordDocument and returns one, so callers should use the returned object.
        /// avecGraphiquesRetraite chooses whether retirement charts are included, and
        /// bookmarkRelevesCarriere optionally names a bookmark by string.
        /// </summary>
        WordDocument CreerDocumentWord(WordDocument document, Etude etude, ResultatHypothese resultatHypothese, bool avecGraphiquesRetraite, string bookmarkRelevesCarriere = "");

        /// <summary>
        /// Takes the Word document and a single ResultatHypothese. It returns void, so it acts on
        /// the document passed in.
        /// </summary>
        void RemplacerRubriques(WordDocument document, ResultatHypothese ResultatHypothese);

    }
}
