/*
 * Produces client report documents in three formats and records each one through the data service.
 * HTML reports start from an embedded or on-disk template, which may be narrowed to one section
 * moved into a wrapper template, and the HTML engine service then fills it. ConvertirHtmlEnPdf
 * renders an HTML file to an A4 PDF with the Blink engine on the UI thread. Word reports go
 * through CreerDocumentWord, which fills bookmarks and $...$ tokens in a fixed order, inserts a
 * career table and chart images, removes conditional sections and refreshes the table of contents.
 * The save methods write the file to the path in Document.NomDocument and store the Document
 * record, so that property is both the file path and the lookup key for existing records.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Text;
using System.Text.RegularExpressions;
using System.Windows;
using TortaTix.Wpf.Datas.Core;
using TortaTix.Wpf.Helpers;
using TortaTix.Wpf.Services.Interfaces;
using TortaTix.Wpf.ViewModels;
using Welvovo.Controls.Base.Extensions;
using Welvovo.Model.DocumentModels;
using Welvovo.Model.Entity;
using static Welvovo.Model.Entity.Question;
using ETypeReponse = Welvovo.Model.Entity.Question.ETypeReponse;
using GalaSoft.MvvmLight.Ioc;
using HtmlAgilityPack;
using Syncfusion.DocIO.DLS;
using Syncfusion.HtmlConverter;
using Syncfusion.Pdf;
using Syncfusion.Pdf.Graphics;
using Size = System.Drawing.Size;
using WMargins = Syncfusion.DocIO.DLS.Margins;
using WTable = Syncfusion.DocIO.DLS.WTable;
using HorizontalAlignment = Syncfusion.DocIO.DLS.HorizontalAlignment;
using VerticalAlignment = Syncfusion.DocIO.DLS.VerticalAlignment;


namespace TortaTix.Wpf.Services.Implementations
{
    /// <summary>
    /// Holds no state of its own beyond the two injected services, so one instance can serve
    /// successive report generations.
    /// </summary>
    public class DocumentService : IDocumentService
    {
        #region Chapitre Initialisations

        /// <summary>
        /// Used to find, delete and store Document records, and to read question definitions and
        /// answer lists when formatting Word answers.
        /// </summary>
        private readonly IDataService _dataService;
        /// <summary>
        /// Fills the placeholders of an HTML template with study data; CreerDocumentHtml calls it
        /// as its last step.
        /// </summary>
        private readonly IMoteurHtmlService _moteurHTMLService;

        public DocumentService(IDataService dataService, IMoteurHtmlService moteurHTMLService)
        {
            _dataService = dataService;
            _moteurHTMLService = moteurHTMLService;
        }

        #endregion

        #region IDocumentService Members

        /// <summary>
        /// Convertit un document Word en Pdf : le texte du document, paragraphe par paragraphe, sur des pages A4.
        /// Renvoie null si la conversion échoue.
        /// </summary>
        public PdfDocument ConvertirWordEnPdf(string cheminDuDocument)
        {
            try
            {
                var documentWord = new WordDocument(cheminDuDocument);
                PdfSharp.Fonts.GlobalFontSettings.UseWindowsFontsUnderWindows = true;
                var documentPdf = new PdfSharp.Pdf.PdfDocument();
                var police = new PdfSharp.Drawing.XFont("Arial", 10);
                const double marge = 40, interligne = 14;
                PdfSharp.Drawing.XGraphics graphique = null;
                double y = 0, hauteur = 0, largeur = 0;
                foreach (var ligne in documentWord.GetText().Split(new[] { Environment.NewLine }, StringSplitOptions.None))
                {
                    if (graphique == null || y + interligne > hauteur - marge)
                    {
                        graphique?.Dispose();
                        var page = documentPdf.AddPage();
                        graphique = PdfSharp.Drawing.XGraphics.FromPdfPage(page);
                        hauteur = page.Height.Point;
                        largeur = page.Width.Point;
                        y = marge;
                    }
                    graphique.DrawString(ligne, police, PdfSharp.Drawing.XBrushes.Black, new PdfSharp.Drawing.XRect(marge, y, largeur - 2 * marge, interligne), PdfSharp.Drawing.XStringFormats.TopLeft);
                    y += interligne;
                }
                graphique?.Dispose();
                return new PdfDocument(documentPdf);
            }
            catch (Exception ex)
            {
                LogHelper.MessageError(ex);
                LogHelper.MessageWarning("chemin du document à convertir : " + cheminDuDocument);
                return null;
            }
        }

        /// <summary>
        /// Returns null instead of throwing when conversion fails, so callers must check the result
        /// before saving. The marge value is applied to all four page margins.
        /// </summary>
        public PdfDocument ConvertirHtmlEnPdf(string cheminDuDocument, PdfPageOrientation pageOrientation = PdfPageOrientation.Landscape, int marge = 10)
        {
            try
            {
                // Only a non-empty PathTemp value replaces the converter's own temporary folder;
                // otherwise that setting is left untouched.
                var pathTemp = ConfigHelper.GetParametresV2().ToList().FirstOrDefault(p => p.Key == "PathTemp");
                var htmlConverter = new HtmlToPdfConverter(HtmlRenderingEngine.Blink);

                var settings = new BlinkConverterSettings();
                settings.BlinkPath = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "BlinkBinaries");
                // Blink waits 3000 ms after loading before rendering, which gives scripts and
                // charts in the page time to draw.
                settings.AdditionalDelay = 3000;
                // Offline mode keeps the renderer from loading remote resources, so the page must
                // carry or reference its assets locally.
                settings.EnableOfflineMode = true;
                settings.Margin = new PdfMargins() { All = marge };
                settings.PdfPageSize = PdfPageSize.A4;
                settings.Orientation = pageOrientation;
                settings.MediaType = MediaType.Screen;
                if (!string.IsNullOrEmpty(pathTemp.Value))
                {
                    settings.TempPath = pathTemp.Value;
                }
                settings.TempFileName = "SyncfusionWelvovo";

                // These Chromium switches turn off the sandbox for the Blink process the converter
                // starts.
                settings.CommandLineArguments.Add("--no-sandbox");
                settings.CommandLineArguments.Add("--disable-setuid-sandbox");

                htmlConverter.ConverterSettings = settings;
                PdfDocument documentPdf = null;
                // Invoke blocks until the conversion has finished on the UI dispatcher, so
                // documentPdf is set before it is returned. Calling this from the UI thread runs
                // the conversion inline.
                Application.Current.Dispatcher.Invoke(() =>
                    {
                        documentPdf = htmlConverter.Convert(cheminDuDocument);
                    });
                return documentPdf;
            }
            catch (Exception ex)
            {
                // The document path and the Blink binaries folder are logged with the error
                // because a wrong path to either is a likely cause of failure.
                LogHelper.MessageError(ex);
                LogHelper.MessageWarning("chemin du document à convertir : " + cheminDuDocument);
                LogHelper.MessageWarning("chemin des fichiers Blink : " + Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "BlinkBinaries"));
                return null;
            }
        }

        /// <summary>
        /// Returns the filled HtmlDocument without writing it to disk. Callers save it with
        /// SauvegarderDocumentHtml, which also stores the record.
        /// </summary>
        public HtmlDocument CreerDocumentHtml(
            string modeleNameInAssembly,
            string NomDocument,
            Etude etude,
            List<ItemTreeViewGenerationDocument> listeItemsHypothesesSelectionnes,
            ETypesDeDocument typeDocument,
            bool brut = false,
            bool zoomRIS = false)
        {
            // For the pension study with the RapportSR template, the purchasing-power chart is
            // regenerated on the UI thread before the template is loaded, so the report picks up
            // the current chart.
            if (etude.MissionId == EMission.SR && modeleNameInAssembly.Contains("RapportSR"))
            {
                Application.Current.Dispatcher.Invoke(() =>
                {
                    GraphiqueDecrochagePouvoirAchatHelper.Generer(etude, _dataService);
                });
            }

          

            HtmlDocument html = new HtmlDocument();
            // A name containing RapportsPersonnalises is read as a file path on disk. Any other
            // name is the resource name of a template embedded in the assembly.
            if (modeleNameInAssembly.Contains("RapportsPersonnalises"))
            {
                var stream = TortaTix.Wpf.Services.Implementations.DocumentService.GenerateStreamFromString(modeleNameInAssembly);
                html.Load(stream, Encoding.UTF8);
            }
            else
            {
                // The two flags choose a one-section edition. Either one loads the full RapportSR
                // template as the source of the section.
                var avecREOb = modeleNameInAssembly.Contains("Obligatoires");
                var avecREFacultatif = modeleNameInAssembly.Contains("Reversion");

                string pathModele;

                // The non-short-circuit | evaluates both sides, which gives the same result as ||
                // here because both operands are plain booleans.
                if (avecREOb | avecREFacultatif)
                {
                    pathModele = @"TortaTix.Wpf.Rapports.SR.RapportSR.html";
                }
                else
                {
                    pathModele = modeleNameInAssembly;
                }
                var stream = AssemblyHelper.GetStreamFromAssembly(pathModele);
                html.Load(stream, Encoding.UTF8);
                // Takes the element with id editionDetailRegimesObligatoires from the full report
                // and appends it to the body of its own wrapper template, which then replaces
                // html. Only that section, hosted by the wrapper, goes on to be filled.
                if (avecREOb)
                {
                    var bodyRIO = html.GetElementbyId("editionDetailRegimesObligatoires");
                    var htmlDocumentRIO = new HtmlDocument();
                    var streamRIO = AssemblyHelper.GetStreamFromAssembly("TortaTix.Wpf.Rapports.SR.editionDetailRegimesObligatoires.html");
                    htmlDocumentRIO.Load(streamRIO, Encoding.UTF8);
                    htmlDocumentRIO.DocumentNode.SelectSingleNode("//body").ChildNodes.Add(bodyRIO);
                    CloseStream(stream);
                    html = htmlDocumentRIO;
                }
                // Works on whatever html is at this point. When both flags are set, the
                // editionReversion element is looked up in the wrapper built just above rather
                // than in the full report.
                if (avecREFacultatif)
                {
                    var bodyReversion = html.GetElementbyId("editionReversion");
                    var htmlDocumentReversion = new HtmlDocument();
                    var streamReversion = AssemblyHelper.GetStreamFromAssembly("TortaTix.Wpf.Rapports.SR.editionReversion.html");
                    htmlDocumentReversion.Load(streamReversion, Encoding.UTF8);
                    htmlDocumentReversion.DocumentNode.SelectSingleNode("//body").ChildNodes.Add(bodyReversion);
                    CloseStream(stream);
                    html = htmlDocumentReversion;
                }
            }
          
                
            // Placeholder replacement runs after any section swap, so only the content that
            // survived the swap is filled.
            _moteurHTMLService.ReplaceHtmlDatas(html, etude, listeItemsHypothesesSelectionnes, typeDocument, zoomRIS);
            return html;
        }

        /// <summary>
        /// Disposes the template stream once its content has been parsed into an HtmlDocument.
        /// </summary>
        private static void CloseStream(Stream stream)
        {
            stream.Dispose();
        }

        /// <summary>
        /// Takes a file path and copies the file into a MemoryStream line by line. WriteLine is
        /// used, so each line keeps its line break. The writer is left
        /// undisposed so the stream stays open, and Position is reset to 0 so the caller reads from
        /// the start. The caller owns the returned stream.
        /// </summary>
        public static Stream GenerateStreamFromString(string pathModele)
        {
            using (StreamReader sr = File.OpenText(pathModele))
            {
                var stream = new MemoryStream();
                var writer = new StreamWriter(stream);
                string s;
                while ((s = sr.ReadLine()) != null)
                {
                    writer.WriteLine(s);
                }
                writer.Flush();
                stream.Position = 0;
                return stream;
            }
        }

        /// <summary>
        /// Writes the PDF first, then stores the record, keeping at most one record per file path.
        /// Returns false on any exception. A failure after File.Create leaves the new file on disk
        /// without an updated record.
        /// </summary>
        public bool SauvegarderDocumentPdf(PdfDocument documentPdf, Document documentBase)
        {
            try
            {
                // File.Create overwrites any file already at this path.
                using (FileStream outputStream = File.Create(documentBase.NomDocument))
                {
                    documentPdf.Save(outputStream);
                }

                // A record with the same NomDocument is removed before the new one is stored, so
                // regenerating a report replaces its entry instead of adding a second one.
                Document documentATrou = _dataService.GetAllDocuments().FirstOrDefault(doc => doc.NomDocument == documentBase.NomDocument);

                if (documentATrou != null)
                {
                    _dataService.SupprimerDocument(documentATrou);
                }
                _dataService.SauvegarderDocument(documentBase);

                return true;
            }
            catch (Exception ex)
            {
                LogHelper.MessageError(ex);
                LogHelper.MessageWarning(documentBase?.NomDocument);
                return false;
            }
        }

        /// <summary>
        /// Like the PDF saver, it writes the file before removing the old record, but it has no try
        /// block. A save error reaches the caller with the old record kept, and a normal return
        /// is always true.
        /// </summary>
        public bool SauvegarderDocumentHtml(HtmlDocument documentHtml, Document documentBase)
        {
            documentHtml.Save(documentBase.NomDocument);

            Document documentATrou = _dataService.GetAllDocuments().FirstOrDefault(doc => doc.NomDocument == documentBase.NomDocument);
            if (documentATrou != null)
            {
                _dataService.SupprimerDocument(documentATrou);
            }

            _dataService.SauvegarderDocument(documentBase);

            return true;
        }


        /// <summary>
        /// Writes the Word file and stores the record without first removing an existing record
        /// with the same NomDocument, unlike the PDF and HTML savers.
        /// </summary>
        public bool SauvegarderDocumentWord(WordDocument documentWord, Document documentBase)
        {
            try
            {
                documentWord.Save(documentBase.NomDocument);

                _dataService.SauvegarderDocument(documentBase);

                return true;
            }
            catch (Exception ex)
            {
                LogHelper.MessageError(ex);
                return false;
            }
        }

        /// <summary>
        /// A failed file deletion is only logged, and the record is still removed, so the record
        /// can go while the file stays. File.Delete does not throw when the file is missing. A null
        /// document skips the file step and is still passed to the data service. It always returns
        /// true.
        /// </summary>
        public bool SupprimerDocument(Document documentASupprimer)
        {
            if (documentASupprimer != null)
            {
                try
                {
                    File.Delete(documentASupprimer.NomDocument);
                }
                catch (Exception ex)
                {
                    LogHelper.MessageError(ex);
                }
            }

            _dataService.SupprimerDocument(documentASupprimer);

            return true;
        }

        #endregion

        #region Word

        /// <summary>
        /// The order matters. The $Q...$ answer tokens and the $NOM$-style client tokens are
        /// replaced before RemplacerRubriques, whose broader $...$ pattern also matches them and
        /// would blank them out when no rubric has that code. Conditional sections are removed
        /// after all content is inserted, and the table of contents is refreshed last so it
        /// reflects those removals.
        /// </summary>
        public WordDocument CreerDocumentWord(WordDocument document, Etude etude, ResultatHypothese resultatHypothese, bool avecGraphiquesRetraite, string bookmarkRelevesCarriere = "")
        {
            BookmarksNavigator bookmarkNavigator = new BookmarksNavigator(document);
            InfosGenerales(document, bookmarkNavigator);
            InfosClientCourant(document, bookmarkNavigator, etude);
            RemplacerReponsesQuestions(document, etude);
            RemplacerRubriques(document, resultatHypothese);
            if (!string.IsNullOrEmpty(bookmarkRelevesCarriere))
            {
                InsererReleveCarriere(document, bookmarkNavigator, bookmarkRelevesCarriere, etude);
            }

            if (avecGraphiquesRetraite)
            {
                InsererGraphiques(document, bookmarkNavigator, etude);
            }

            // Display conditions use the first result of the study's current hypothesis, not the
            // resultatHypothese argument that filled the rubric tokens.
            GererConditionsAffichage(document, etude.HypotheseEnCours.ResultatHypothese.FirstOrDefault(), bookmarkNavigator);
            try
            {
                document.UpdateTableOfContents();
            }
            catch (Exception ex) { LogHelper.MessageError(ex); }
            return document;
        }

        /// <summary>
        /// Bookmarks named µCA_&lt;code&gt; or µCA_&lt;code&gt;µ&lt;suffix&gt; wrap conditional
        /// content. When the rubric with that code has the value "0", its content is removed. The
        /// value must be exactly the string "0", so "0.00" keeps the section, as does a code with
        /// no matching rubric.
        /// </summary>
        private void GererConditionsAffichage(WordDocument document, ResultatHypothese resultatHypothese, BookmarksNavigator bookmarkNavigator)
        {
            try
            {
                if (resultatHypothese == null)
                {
                    return;
                }

                List<string> listeBkmNameASupprimer = new List<string>();
                Dictionary<string, Tuple<BookmarkStart, BookmarkEnd>> listeBkmStartEndASupprimer = new Dictionary<string, Tuple<BookmarkStart, BookmarkEnd>>();

                string codeRubriqueRapport;
                // Names are gathered first and deleted afterwards in RemoveBookmark because
                // deleting content while enumerating document.Bookmarks would change the
                // collection being walked.
                foreach (Bookmark bkm in document.Bookmarks)
                {
                    if (bkm.Name.StartsWith("µCA_"))
                    {
                        codeRubriqueRapport = bkm.Name.Substring(4);
                        // The µ suffix lets several bookmarks test the same code. For example,
                        // µCA_ABCµ2 yields Substring(4, 8 - 4) = ABC, and µCA_ABC yields ABC
                        // through the Substring(4) above.
                        if (codeRubriqueRapport.LastIndexOf("µ") != -1)
                        {
                            codeRubriqueRapport = bkm.Name.Substring(4, bkm.Name.LastIndexOf("µ") - 4);
                        }

                        var rubrique = resultatHypothese.Rubrique.FirstOrDefault(r => r.CodeRubriqueWelvovo == codeRubriqueRapport);
                        if (rubrique == null)
                        {
                            LogHelper.MessageInfo("Ne trouve pas le résultat de la rubrique");
                        }
                        else
                        {
                            if (rubrique.Valeur == "0")
                            {
                                listeBkmNameASupprimer.Add(bkm.Name);
                                listeBkmStartEndASupprimer.Add(bkm.Name, new Tuple<BookmarkStart, BookmarkEnd>(bkm.BookmarkStart, bkm.BookmarkEnd));
                            }
                        }
                    }
                }

                RemoveBookmark(document, bookmarkNavigator, listeBkmNameASupprimer, listeBkmStartEndASupprimer);
            }
            catch (Exception ex)
            {
                LogHelper.MessageError(ex);
                // The error is logged and rethrown, so a failure here stops CreerDocumentWord; the
                // other steps only log their errors.
                throw;
            }
        }

        /// <summary>
        /// Deletes the content of each collected bookmark. A name already gone, for example because
        /// it sat inside content removed for an earlier bookmark, is skipped by the FindByName
        /// check.
        /// </summary>
        private static void RemoveBookmark(WordDocument document, BookmarksNavigator bookmarkNavigator, List<string> listeBkmNameASupprimer, Dictionary<string, Tuple<BookmarkStart, BookmarkEnd>> listeBkmStartEndASupprimer)
        {
            foreach (string bkmName in listeBkmNameASupprimer)
            {
                if (document.Bookmarks.FindByName(bkmName) != null)
                {
                    bookmarkNavigator.MoveToBookmark(bkmName);

                    // When the navigator finds no end marker, one is appended to the paragraph of
                    // the end recorded during collection, and the bookmark is selected again so
                    // its content has a defined range.
                    if (bookmarkNavigator.CurrentBookmark.BookmarkEnd == null)
                    {
                        listeBkmStartEndASupprimer[bkmName].Item2.OwnerParagraph.AppendBookmarkEnd(bkmName);
                        bookmarkNavigator.MoveToBookmark(bkmName);
                    }
                    try
                    {
                        // DeleteBookmarkContent(true, true) removes the content along with empty
                        // paragraphs and tables left behind.
                        if (bookmarkNavigator.GetBookmarkContent() != null)
                        {
                            bookmarkNavigator.DeleteBookmarkContent(true, true);
                        }
                    }
                    catch (Exception)
                    {
                        // When deleting the content fails, the whole paragraph that holds the
                        // bookmark start is removed from its text body instead.
                        bookmarkNavigator.CurrentBookmark.BookmarkStart.OwnerParagraph.OwnerTextBody.Paragraphs.RemoveAt(bookmarkNavigator.CurrentBookmark.BookmarkStart.OwnerParagraph.OwnerTextBody.Paragraphs.IndexOf(bookmarkNavigator.CurrentBookmark.BookmarkStart.OwnerParagraph));
                    }
                }
            }
        }

        /// <summary>
        /// Inserts the current date, in the long date format of the current culture, at the Jour
        /// bookmark.
        /// </summary>
        private void InfosGenerales(WordDocument document, BookmarksNavigator bookmarkNavigator)
        {
            try
            {
                if (document != null && bookmarkNavigator != null)
                {
                    bookmarkNavigator.MoveToBookmark("Jour");

                    bookmarkNavigator.InsertText(DateTime.Now.ToLongDateString());
                }
            }
            catch (Exception ex)
            {
                if (document == null) LogHelper.MessageInfo("aucun document word n'a été chargé");
                if (bookmarkNavigator == null) LogHelper.MessageInfo("pas de signet trouvé");
                LogHelper.MessageError(ex);
                App.InsightHelper.TrackNonFatalExceptions(ex);
            }
        }

        /// <summary>
        /// Fills client details in two ways: $NOM$-style text tokens anywhere in the document, and
        /// named bookmarks. A study with no client, or any other error, is logged without stopping
        /// the report.
        /// </summary>
        private void InfosClientCourant(WordDocument document, BookmarksNavigator bookmarkNavigator, Etude etude)
        {
            if (etude == null) return;
            Client clientWelvovo;

            // The unit of work is disposed right after the client is read, so only properties
            // already loaded on clientWelvovo are used below.
            using (UnitOfWork unitOfWork = new UnitOfWork())
            {
                clientWelvovo = unitOfWork.Client.GetClient(etude.IdClient);
            }

            try
            {
                // These replacements match the whole token, ignoring case. A null value writes an
                // empty string.
                RemplacerInfosClient(document, "$NOM$", clientWelvovo.Nom);

                // $PRENOM$ and the Prenom bookmark are left untouched when the first name is
                // empty.
                if (!string.IsNullOrEmpty(clientWelvovo.Prenom))
                {
                    RemplacerInfosClient(document, "$PRENOM$", clientWelvovo.Prenom);
                }

                RemplacerInfosClient(document, "$SITUATION MATRIMONIALE$", clientWelvovo.SituationMatrimoniale.GetDescription());
                RemplacerInfosClient(document, "$RS$", clientWelvovo.RaisonSociale);

                bookmarkNavigator.MoveToBookmark("Civilite");

                bookmarkNavigator.InsertText(clientWelvovo.Titre.ToString());


                if (!string.IsNullOrEmpty(clientWelvovo.Prenom))
                {
                    bookmarkNavigator.MoveToBookmark("Prenom");
                    bookmarkNavigator.InsertText(clientWelvovo.Prenom);
                }

                bookmarkNavigator.MoveToBookmark("Nom");
                bookmarkNavigator.InsertText(clientWelvovo.Nom);
                bookmarkNavigator.MoveToBookmark("DateNaissance");
                bookmarkNavigator.InsertText(clientWelvovo.DateDeNaissance?.ToShortDateString());

                // Societe is filled only when the template defines it. The other bookmarks are
                // expected to exist in every template.
                Bookmark bkm = document.Bookmarks.FindByName("Societe");
                if (bkm != null)
                {
                    bookmarkNavigator.MoveToBookmark(bkm.Name);
                    bookmarkNavigator.InsertText(clientWelvovo.RaisonSociale);
                }
            }
            catch (Exception ex)
            {
                if (document == null) LogHelper.MessageInfo("aucun document word n'a été chargé");
                if (bookmarkNavigator == null) LogHelper.MessageInfo("pas de signet trouvé");
                LogHelper.MessageError(ex);
                App.InsightHelper.TrackNonFatalExceptions(ex);
            }
        }

        /// <summary>
        /// Replaces every occurrence of infoATrouver with the client value. FindAll returns null
        /// when there are no matches, so a missing token is not an error.
        /// </summary>
        private void RemplacerInfosClient(WordDocument document, string infoATrouver, string infoClient)
        {
            try
            {
                TextSelection[] signets = document.FindAll(infoATrouver, false, true);

                if (signets != null)
                {
                    foreach (TextSelection signet in signets)
                    {
                        // GetAsOneRange merges a match that spans several text runs into one
                        // range, so the whole token is replaced at once.
                        WTextRange textRange = signet.GetAsOneRange();
                        textRange.Text = infoClient ?? string.Empty;
                    }
                }
                else
                {
                    infoClient = "";
                }
            }
            catch (Exception ex)
            {
                if (document == null) LogHelper.MessageInfo("aucun document word n'a été chargé");
                if (string.IsNullOrEmpty(infoATrouver)) LogHelper.MessageInfo("pas de variable trouvée");
                if (string.IsNullOrEmpty(infoClient)) LogHelper.MessageInfo("pas d'info trouvée");
                LogHelper.MessageError(ex);
                App.InsightHelper.TrackNonFatalExceptions(ex);
            }
        }

        /// <summary>
        /// Récupère la valeur en base de la réponse en cherchant par rapport au code question
        /// </summary>
        private void RemplacerReponsesQuestions(WordDocument document, Etude etude)
        {
            // Tokens have the form $Q<number>$. For $Q123$ (length 6), Substring(2, 6 - 3) gives
            // 123, which is parsed as the question code.
            TextSelection[] signets = RechercherDansDocument(document, @"\$Q(\w*)\$");

            if (signets != null)
            {
                // Each token has its own try, so a token whose code does not parse, such as
                // $QABC$, is logged and the loop goes on with the later tokens.
                foreach (TextSelection signet in signets)
                {
                    try
                    {
                        WTextRange textRange = signet.GetAsOneRange();
                        // Answers stored on the study are searched first, then those of the
                        // current hypothesis. A code found in neither blanks the token.
                        Reponse reponse = etude.Reponses.FirstOrDefault(r => r.CodeQuestion == int.Parse(textRange.Text.Substring(2, textRange.Text.Length - 3)));
                        if (reponse == null)
                        {
                            reponse = etude.HypotheseEnCours.Reponses.FirstOrDefault(r => r.CodeQuestion == int.Parse(textRange.Text.Substring(2, textRange.Text.Length - 3)));
                        }

                        if (reponse != null)
                        {
                            GererReponse(textRange, reponse);
                        }
                        else
                        {
                            textRange.Text = string.Empty;
                        }
                    }
                    catch (Exception ex)
                    {
                        LogHelper.MessageInfo(ex.Message);
                    }
                }
            }
        }

        /// <summary>
        /// Returns null when nothing matches, which is why every caller checks for null.
        /// </summary>
        private TextSelection[] RechercherDansDocument(WordDocument document, string regex)
        {
            return document.FindAll(new Regex(regex));
        }

        /// <summary>
        /// Saves the three retirement charts as images through the synthesis view model, then
        /// places each image at the bookmark of the same base name (Frise, CourbePensions,
        /// DroitsRetraite).
        /// </summary>
        private void InsererGraphiques(WordDocument document, BookmarksNavigator bookmarkNavigator, Etude etude)
        {
            ViewModelLocator.SyntheseVM.ExecuteSaveGraphique(ViewModelLocator.PopUpGraphiqueEvolutionPensionRetraiteVM);
            ViewModelLocator.SyntheseVM.ExecuteSaveGraphique(ViewModelLocator.PopUpGraphiqueDecrochagePouvoirDAchatVM);
            ViewModelLocator.SyntheseVM.ExecuteSaveGraphique(ViewModelLocator.PopUpFriseDeVieVM);
            if (bookmarkNavigator != null)
            {
                foreach (Bookmark bkm in document.Bookmarks)
                {
                    List<String> listeGraphiques = new List<String>() { "Frise.png", "CourbePensions.png", "DroitsRetraite.png" };
                    if (listeGraphiques.FirstOrDefault(obj => GetNomGraphique(obj) == bkm.Name) != null)
                    {
                        try
                        {
                            string nomFichier = listeGraphiques.FirstOrDefault(obj => obj.StartsWith(bkm.Name));
                            string nomSansExtension = nomFichier.Substring(0, nomFichier.IndexOf("."));
                            // The image file name combines the chart name with the client, study
                            // and current hypothesis ids. For example, Frise with client 12, study
                            // 5 and hypothesis 3 gives Temp\Frise.12.5.3.png under
                            // App.PathRapports.
                            string pathChargementImage = Path.Combine(App.PathRapports, $"Temp\\" + nomSansExtension + $".{etude.IdClient}.{etude.Id}.{etude.HypotheseEnCours.Id}.png");
                            bookmarkNavigator.MoveToBookmark(bkm.Name);
                            // A missing or unreadable image makes Image.FromFile throw. The error
                            // is caught per bookmark, so the other charts are still inserted.
                            RemplacerSignet(bookmarkNavigator, pathChargementImage);
                        }
                        catch (Exception ex)
                        {
                            if (bookmarkNavigator == null) LogHelper.MessageInfo("pas de signet trouvé");
                            LogHelper.MessageError(ex);
                            App.InsightHelper.TrackNonFatalExceptions(ex);
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Inserts the picture at the bookmark and scales it to 70 percent of its original width
        /// and height.
        /// </summary>
        private void RemplacerSignet(BookmarksNavigator bookmarkNavigator, string pathChargementImage)
        {
            WPicture picture = bookmarkNavigator.InsertParagraphItem(ParagraphItemType.Picture) as WPicture;
            using (var image = System.Drawing.Image.FromFile(pathChargementImage))
            {
                picture.LoadImage(image);
            }
            picture.WidthScale = 70f;
            picture.HeightScale = 70f;
        }

        /// <summary>
        /// Returns the part before the first dot, for example CourbePensions from
        /// CourbePensions.png.
        /// </summary>
        private string GetNomGraphique(string stringGraphique)
        {
            return stringGraphique.Substring(0, stringGraphique.IndexOf("."));
        }

        /// <summary>
        /// The answer type comes from the question definition, not from the answer itself. An empty
        /// value blanks the token without formatting.
        /// </summary>
        private void GererReponse(WTextRange textRange, Reponse reponse)
        {
            ETypeReponse? typeReponse = _dataService.GetQuestion(reponse.CodeQuestion).TypeReponse;
            string resultatReponse = reponse?.Valeur ?? "";
            if (resultatReponse != "")
            {
                textRange.Text = ConvertResultatReponse(resultatReponse, typeReponse, reponse);
            }
            else
            {
                textRange.Text = string.Empty;
            }
        }

        /// <summary>
        /// Places the career table at the given bookmark. If the bookmark or the table fails, the
        /// error is logged and the rest of the report is still produced.
        /// </summary>
        private void InsererReleveCarriere(WordDocument document, BookmarksNavigator bookmarkNavigator, string bookmarkRelevesCarriere, Etude etude)
        {
            try
            {
                bookmarkNavigator.MoveToBookmark(bookmarkRelevesCarriere);
                WTable table = InsererRdc(document, etude);
                bookmarkNavigator.InsertTable(table);
            }
            catch (Exception ex)
            {
                if (document == null) LogHelper.MessageInfo("aucun document word n'a été chargé");
                LogHelper.MessageError(ex);
                App.InsightHelper.TrackNonFatalExceptions(ex);
            }
        }

        /// <summary>
        /// Builds a table with an eight-column header row and one row per career year in ascending
        /// year order. Column widths add up to 455 points. When AnneeCarrieres is null, a table
        /// with no rows is returned.
        /// </summary>
        private WTable InsererRdc(WordDocument document, Etude etude)
        {
            WTable table = new WTable(document) { Description = "Relevé de carrière passées et futures" };
            table.TableFormat.IsAutoResized = false;

            table.TableFormat.HorizontalAlignment = RowAlignment.Center;
            table.TableFormat.Paddings.All = 3;
            table.TableFormat.Borders.LineWidth = 1f;
            table.TableFormat.Borders.Color = System.Drawing.Color.Orange;
            // The header row is marked as a header so it repeats on each page, and no row may
            // split across a page break.
            table.ApplyStyleForHeaderRow = true;

            table.TableFormat.IsBreakAcrossPages = false;

            if (etude.AnneeCarrieres != null)
            {
                WTableRow row = table.AddRow();
                row.IsHeader = true;
                row.RowFormat.BackColor = System.Drawing.Color.WhiteSmoke;
                row.Height = 30;
                // The header row is exactly 30 points high, so longer column titles wrap inside
                // that height.
                row.HeightType = TableRowHeightType.Exactly;

                WTableCell cell = row.AddCell();
                cell.AddParagraph().AppendText("Année");
                cell.Width = 50;

                var cell1 = row.AddCell();
                cell1.Width = 100;
                cell1.AddParagraph().AppendText("Régime");

                var cell2 = row.AddCell();
                cell2.Width = 50;
                cell2.AddParagraph().AppendText("Revenu annuel");

                var cell3 = row.AddCell();
                cell3.Width = 50;
                cell3.AddParagraph().AppendText("Nb de trimestres");

                var cell4 = row.AddCell();
                cell4.Width = 50;
                cell4.AddParagraph().AppendText("Nb de points Arrco, CNAVPL");

                var cell5 = row.AddCell();
                cell5.Width = 50;
                cell5.AddParagraph().AppendText("Nb de points Agirc TB, RCO, section B");

                var cell6 = row.AddCell();
                cell6.Width = 50;
                cell6.AddParagraph().AppendText("Nb de points Agirc TC");

                var cell7 = row.AddCell();
                cell7.Width = 55;
                cell7.AddParagraph().AppendText("Nb de points RCI, ASV, PCV, section C");

                row.RowFormat.IsBreakAcrossPages = false;

                // Header formatting is applied after all header cells exist, because it walks
                // row.Cells.
                SetFormatLigneEntete(row);
                foreach (AnneeCarriere anneeCarriere in etude.AnneeCarrieres.OrderBy(t => t.Annee))
                {
                    // AddRow(false, false) adds a row without copying the previous row's format or
                    // cells, so each cell is created and sized here.
                    row = table.AddRow(false, false);
                    row.RowFormat.IsBreakAcrossPages = false;

                    cell = row.AddCell();
                    cell.Width = 50;
                    cell.AddParagraph().AppendText(anneeCarriere.Annee.ToString());

                    cell1 = row.AddCell();
                    cell1.Width = 100;
                    // A career year with no regime makes this line throw. The exception reaches
                    // InsererReleveCarriere, which then inserts no table.
                    cell1.AddParagraph().AppendText(anneeCarriere.Regime.Nom.ToString());

                    cell2 = row.AddCell();
                    cell2.Width = 50;
                    // The annual income is shown with two decimals.
                    cell2.AddParagraph().AppendText(ConversionHelper.ConvertDoubleToString(anneeCarriere.RevenusAnnuel, "F2"));

                    cell3 = row.AddCell();
                    cell3.Width = 50;
                    cell3.AddParagraph().AppendText(anneeCarriere.Trimestres.ToString());

                    cell4 = row.AddCell();
                    cell4.Width = 50;
                    cell4.AddParagraph().AppendText(anneeCarriere.PointsArrco.ToString());

                    cell5 = row.AddCell();
                    cell5.Width = 50;
                    cell5.AddParagraph().AppendText(anneeCarriere.PointsAgircTB.ToString());

                    cell6 = row.AddCell();
                    cell6.Width = 50;
                    cell6.AddParagraph().AppendText(anneeCarriere.PointsAgircTC.ToString());

                    cell7 = row.AddCell();
                    cell7.Width = 55;
                    cell7.AddParagraph().AppendText(anneeCarriere.PointsAutres.ToString());

                    SetFormatLignes(row);
                }
            }

            return table;
        }

        /// <summary>
        /// Centres the header text and uses 7 pt Arial. The LightGray cell shading takes precedence
        /// over the WhiteSmoke set on the row.
        /// </summary>
        private void SetFormatLigneEntete(WTableRow row)
        {
            foreach (WTableCell wTableCell in row.Cells)
            {
                wTableCell.CellFormat.VerticalAlignment = VerticalAlignment.Middle;
                wTableCell.CellFormat.Paddings.All = 0;
                wTableCell.CellFormat.BackColor = System.Drawing.Color.LightGray;
                foreach (WParagraph wParagraph in wTableCell.Paragraphs)
                {
                    wParagraph.ParagraphFormat.HorizontalAlignment = HorizontalAlignment.Center;
                    foreach (ParagraphItem paragraphItem in wParagraph.ChildEntities)
                    {
                        SetFont(paragraphItem);
                    }
                }
            }
        }

        /// <summary>
        /// Data rows use the same centring and font as the header but with transparent cell
        /// shading.
        /// </summary>
        private void SetFormatLignes(WTableRow row)
        {
            foreach (WTableCell wTableCell in row.Cells)
            {
                wTableCell.CellFormat.VerticalAlignment = VerticalAlignment.Middle;
                wTableCell.CellFormat.Paddings.All = 0;
                wTableCell.CellFormat.BackColor = System.Drawing.Color.Transparent;
                foreach (WParagraph wParagraph in wTableCell.Paragraphs)
                {
                    wParagraph.ParagraphFormat.HorizontalAlignment = HorizontalAlignment.Center;
                    foreach (ParagraphItem paragraphItem in wParagraph.ChildEntities)
                    {
                        SetFont(paragraphItem);
                    }
                }
            }
        }

        /// <summary>
        /// Only text ranges get the font. Other paragraph items are skipped.
        /// </summary>
        private void SetFont(ParagraphItem paragraphItem)
        {
            if (paragraphItem is WTextRange)
            {
                WTextRange wTextRange = paragraphItem as WTextRange;
                wTextRange.CharacterFormat.FontSize = 7f;
                wTextRange.CharacterFormat.FontName = "Arial";
            }
        }

        /// <summary>
        /// Space as group separator and comma as decimal separator for answer formatting.
        /// </summary>
        private static NumberFormatInfo FormatNombre()
        {
            return new NumberFormatInfo { NumberGroupSeparator = " ", NumberDecimalSeparator = "," };
        }

        /// <summary>
        /// Formats a stored answer by its question type. An answer with no type is returned as is.
        /// A type the switch does not handle, or any conversion error, gives an empty string.
        /// </summary>
        private string ConvertResultatReponse(string resultatReponse, ETypeReponse? typeReponse, Reponse reponse)
        {
            try
            {
                if (typeReponse.HasValue)
                {
                    switch (typeReponse)
                    {
                        case ETypeReponse.Nombre:
                            {
                                var resultatDouble = ConversionHelper.ConvertStringToDouble(resultatReponse);
                                // Groups of thousands are separated by a space.
                                // For example, 1234 becomes "1 234", and the value is rounded to a
                                // whole number.
                                return resultatDouble.ToString("#,##0", FormatNombre());
                            }

                        case ETypeReponse.TexteMemo:
                        case ETypeReponse.Texte:
                        case ETypeReponse.Oui_Non:
                        case ETypeReponse.Radio:
                            return resultatReponse;

                        case ETypeReponse.Liste:
                            // For list questions, the stored value is the item's id in the list,
                            // and the item's label is shown. A question without a list, or an id
                            // with no match, gives an empty string.
                            var idListe = _dataService.GetQuestion(reponse.CodeQuestion)?.IdListe;
                            if (!idListe.HasValue)
                            {
                                return string.Empty;
                            }

                            var listeReponses = _dataService.GetTypeReponseListeByIdListe(idListe.Value);
                            return listeReponses?.FirstOrDefault(obj => obj.IdDansLaListe.ToString() == resultatReponse)?.Libelle ?? string.Empty;

                        // The booleans stored as "True" and "False" are shown as Vrai and Faux.
                        // Any other text passes through unchanged.
                        case ETypeReponse.Booleen:
                            switch (resultatReponse)
                            {
                                case "True":
                                    return "Vrai";

                                case "False":
                                    return "Faux";

                                default:
                                    return resultatReponse;
                            }

                        case ETypeReponse.Jour:
                            // A value that does not parse as a date, with the current culture, is
                            // shown unchanged.
                            if (DateTime.TryParse(resultatReponse, out var r))
                            {
                                return DateTime.Parse(resultatReponse).ToShortDateString();
                            }
                            else
                            {
                                return resultatReponse;
                            }

                        case ETypeReponse.Montant:
                            {
                                double resultatDouble = ConversionHelper.ConvertStringToDouble(resultatReponse);
                                return resultatDouble.ToString("#,##0.00 €", FormatNombre());
                            }

                        case ETypeReponse.Pourcentage:
                            {
                                var resultatDouble = ConversionHelper.ConvertStringToDouble(resultatReponse);
                                // The % in the pattern makes .NET multiply the value by 100 before
                                // formatting, so a stored 0.05 is shown as five percent.
                                return resultatDouble.ToString("##0.000 %", FormatNombre());
                            }
                    }
                    return "";
                }
                return resultatReponse;
            }
            catch (Exception ex)
            {
                LogHelper.MessageInfo(ex.ToString());
                return "";
            }
        }

        /// <summary>
        /// Replaces every $code$ token whose code is made of word characters, hyphens, € or
        /// slashes. A code with no matching rubric becomes an empty string. Nothing is replaced
        /// when there is no result or it has no rubrics.
        /// </summary>
        public void RemplacerRubriques(WordDocument document, ResultatHypothese ResultatHypothese)
        {
            TextSelection[] signets = RechercherDansDocument(document, @"\$((?:\w|-|€|\/)*)\$");
            if (signets != null && ResultatHypothese != null && ResultatHypothese.Rubrique.Any())
            {
                foreach (TextSelection signet in signets)
                {
                    WTextRange textRange = signet.GetAsOneRange();
                    // The dollar signs are cut off to get the code. For example, $TAUX-1$ (length
                    // 8) gives Substring(1, 6) = TAUX-1.
                    Rubrique resultat = ResultatHypothese.Rubrique.FirstOrDefault(r => r.CodeRubriqueWelvovo == textRange.Text.Substring(1, textRange.Text.Length - 2));
                    textRange.Text = ConvertResultatRubrique(resultat);
                }
            }
        }

        /// <summary>
        /// Formats a rubric by its result type. A null rubric or an unhandled type gives an empty
        /// string.
        /// </summary>
        private string ConvertResultatRubrique(Rubrique resultatRubrique)
        {
            if (resultatRubrique != null)
            {
                switch (resultatRubrique.TypeResultat)
                {
                    case ETypeResultat.Euros:
                        // C2 formats the amount as currency with two decimals in the current
                        // culture.
                        return ConversionHelper.ConvertStringToDec(resultatRubrique.Valeur).ToString("C2");

                    case ETypeResultat.Date:
                        return ConversionHelper.ConvertStringToDate(resultatRubrique.Valeur).ToString("dd-MM-yyyy");

                    case ETypeResultat.Pourcentage:
                        // The stored ratio is multiplied by 100 and shown without a percent sign.
                        // For example, 0.1234 becomes 12.34.
                        decimal pourr = ConversionHelper.ConvertStringToDec(resultatRubrique.Valeur) * 100;
                        return pourr.ToString("##0.00");

                    case ETypeResultat.NumeriqueEntier:
                        // The fraction is dropped rather than rounded: 1234.9 becomes 1,234 with
                        // the culture's group separator.
                        return Math.Truncate(ConversionHelper.ConvertStringToDec(resultatRubrique.Valeur)).ToString("N0");

                    case ETypeResultat.Entier:
                        return ConversionHelper.ConvertStringToInt(resultatRubrique.Valeur).ToString("N0");

                    case ETypeResultat.Float:
                        return ConversionHelper.ConvertStringToDec(resultatRubrique.Valeur).ToString("#0.00");

                    case ETypeResultat.Texte:
                        // Text rubrics show their Commentaire, not their Valeur.
                        return resultatRubrique.Commentaire;

                    case ETypeResultat.Booleen:
                        // Only a value that parses as true gives Oui. False or unparseable text
                        // gives Non.
                        if (bool.TryParse(resultatRubrique.Valeur, out bool bin))
                        {
                            if (bin)
                            {
                                return "Oui";
                            }
                            return "Non";
                        }
                        return "Non";

                    case ETypeResultat.CaseACocher:
                    case ETypeResultat.ListeAValeur:
                        return resultatRubrique.Valeur;
                }
                return string.Empty;
            }
            return string.Empty;
        }

        #endregion Word
    }
}
