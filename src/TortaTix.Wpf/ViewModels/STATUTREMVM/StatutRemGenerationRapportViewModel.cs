/*
 * Produces a client's pay-status study report as HTML and, when PDF is chosen, converts it. The
 * command handler runs the work on a background thread, generating a name from the received study
 * if none was given and rejecting names containing '/'. The HTML is then written into a Temp
 * folder, and that path is stored on the shared Document record. GererDocumentPDF reads that path,
 * so it must run after the HTML save. The document is then opened, and the elapsed time is sent to
 * telemetry.
 */
using System;
using System.IO;
using System.Text;
using System.Windows;
using System.Diagnostics;
using GalaSoft.MvvmLight.Command;
using GalaSoft.MvvmLight.Messaging;
using MvvmDialogs;
using TortaTix.Wpf.Helpers;
using TortaTix.Wpf.Services.Interfaces;
using Welvovo.Model;
using Welvovo.Model.Entity;
using System.Threading.Tasks;
using HtmlAgilityPack;
using Syncfusion.Pdf;
using Welvovo.Model.STATUTREM;

namespace TortaTix.Wpf.ViewModels.STATUTREMVM
{
    /// <summary>
    /// Item holds the study received through the messenger, and its IdClient and Id feed both the
    /// default file name and the Document record.
    /// </summary>
    public class StatutRemGenerationRapportViewModel:NavigationFrameViewModel<EtudeSrem>
    {
        private readonly IDialogService _dialogService;
        private readonly IDocumentService _documentService;
        private readonly IDataService _dataService;
        private readonly INotificationService _notificationService;

        public const string EtudeEnCoursPropertyName = "EtudeEnCours";
        private EtudeSrem etudeEnCours;
        public EtudeSrem EtudeEnCours
        {
            get => etudeEnCours;
            set
            {
                if (etudeEnCours == value) return;
                etudeEnCours = value;
                RaisePropertyChanged(EtudeEnCoursPropertyName);
            }
        }
        public const string TypeDocumentPropertyName = "TypeDocument";
        private ETypesDeDocument _typeDocument;
        /// <summary>
        /// Only the Pdf value sends generation through GererDocumentPDF; any other value opens the
        /// HTML file directly.
        /// </summary>
        public ETypesDeDocument TypeDocument
        {
            get => _typeDocument;
            set
            {
                if (_typeDocument == value) return;
                _typeDocument = value;
                RaisePropertyChanged(TypeDocumentPropertyName);
            }
        }

        public const string NomDocumentPropertyName = "NomDocument";
        private string _nomDocument = "";
        /// <summary>
        /// Starts empty, so AddFileNameIfEmpty replaces it unless the user types a name; the value
        /// has no extension, which is appended later.
        /// </summary>
        public string NomDocument
        {
            get => _nomDocument;
            set
            {
                if (_nomDocument == value) return;
                _nomDocument = value;
                RaisePropertyChanged(NomDocumentPropertyName);
            }
        }

        public const string PaginationPropertyName = "Pagination";
        private bool _pagination = false;
        public bool Pagination
        {
            get => _pagination;
            set
            {
                if (_pagination == value) return;
                _pagination = value;
                RaisePropertyChanged(PaginationPropertyName);
            }
        }

        #region Commands

        private RelayCommand _genererDocumentCommand;

        public RelayCommand GenererDocumentCommand
        {
            // The command is built once on first access and reused afterwards.
            get { return _genererDocumentCommand ?? (_genererDocumentCommand = new RelayCommand(ExecuteCreerDocumentCommand, false)); }
        }

        private async void ExecuteCreerDocumentCommand()
        {
            Stopwatch stopWatch = Stopwatch.StartNew();

            // The window is dimmed for the whole run and restored in the finally block, even when
            // an exception escapes.
            ViewModelLocator.MainWindowVM.ChangeWindowOpacity();
            try
            {
                // Runs on the thread pool, so message boxes inside are marshalled to the UI
                // dispatcher through Application.Current.Dispatcher.
                await Task.Run(async () =>
                {
                    AddFileNameIfEmpty();

                    // One Document instance is shared by every later step, each of which
                    // overwrites TypeDoc and NomDocument as the output moves from HTML to PDF.
                    var doc = new Document
                    {
                        DateCreation = DateTime.Now,
                        IdClient = Item.IdClient,
                        IdEtude = Item.Id,
                    };

                    // Extensionless base path for the PDF, for example
                    // PathRapports\rapportStatutRem_12_34; ".pdf" is added in GererDocumentPDF.
                    string outputFileName = Path.Combine(App.PathRapports, NomDocument);
                    if (outputFileName.Contains("/"))
                    {
                        Application.Current.Dispatcher.Invoke(() => { _dialogService.ShowMessageBox(this, "Attention, pour être valide, le nom du rapport ne doit pas comporter le caractère suivant :  / . Veuillez renommer votre rapport."
                                , "Erreur de nom du document"); });
                        return;
                    }

                    doc.TypeDoc = (int)(ETypesDeDocument.TypeHtmlComp);

                    string htmlFile = @"TortaTix.Wpf.Rapports.StatutRem.RapportStatutRem.html";
                    // Sets doc.NomDocument to the saved HTML path, which the open step below and
                    // the PDF conversion both rely on.
                    SauvegargerDocHtml(doc, htmlFile);

                    if (TypeDocument == ETypesDeDocument.TypePdfComp)
                    {
                        GererDocumentPDF(doc, outputFileName);
                    }

                    //Ouvrir le document
                    if (TypeDocument != ETypesDeDocument.TypePdfComp)
                        Process.Start(doc.NomDocument);
                });
            }
            catch (Exception e)
            {
                // Reached after the await, so the message box runs back on the calling context;
                // the exception is then rethrown.
                _dialogService.ShowMessageBox(this, "Impossible de sauvegarder le document dans le répertoire spécifié. " + e.Message, "");
                LogHelper.MessageError(e);
                throw;
            }
            finally
            {
                ViewModelLocator.MainWindowVM.ResetWindowOpacity();
            }
            

            // Skipped whenever an exception is rethrown, so telemetry records only runs that
            // finish.
            stopWatch.Stop();
            App.InsightHelper.TrackEvent(new Microsoft.ApplicationInsights.DataContracts.EventTelemetry("StatutRemGenerationRapportViewModel/GenererDocumentCommand"), stopWatch.Elapsed.TotalSeconds);
        }

        public void GererDocumentPDF(Document doc, string outputFileName)
        {

            doc.TypeDoc = (int)ETypesDeDocument.TypePdfComp;

            // Captures the HTML path before doc.NomDocument is overwritten with the PDF path two
            // lines below.
            string htmlPath = doc.NomDocument;

            outputFileName = outputFileName + ".pdf";


            // Set before the existence check so that CheckIfFileExist passes a record pointing at
            // the PDF file.
            doc.NomDocument = outputFileName;

            // Returns without converting when the target PDF is held by another process, so
            // neither the PDF nor anything else gets opened.
            if (FileHelper.FileLocked(outputFileName))
            {
                Application.Current.Dispatcher.Invoke(() =>{ _dialogService.ShowMessageBox(this, "Le document PDF que vous essayez de générer est déjà ouvert sur votre ordinateur. Veuillez le fermer avant de créer un nouveau un rapport."
                    , "Erreur d'ouverture du document PDF"); });
                return;
            }

            CheckIfFileExist(outputFileName, doc);

            // For example ...\Temp\rapportStatutRem_12_34.html becomes
            // ...\Temp\rapportStatutRem_12_34.html_temp.html; the conversion reads this copy, and
            // an existing copy is overwritten.
            string tempHtmlFile = htmlPath + "_temp.html";

            File.Copy(htmlPath, tempHtmlFile, true);

            PdfDocument pdfDocument = _documentService.ConvertirHtmlEnPdf(tempHtmlFile, PdfPageOrientation.Portrait, 0);

            if (pdfDocument != null)
            {
                // The temporary copy is deleted only after a successful conversion; on failure it
                // stays in Temp.
                File.Delete(tempHtmlFile);
                doc.NomDocument = outputFileName;

                if (!_documentService.SauvegarderDocumentPdf(pdfDocument, doc))
                {
                    Application.Current.Dispatcher.Invoke(() => { _dialogService.ShowMessageBox(this, "Une erreur s'est produite lors de la sauvegarde du document, veuillez recommencer. Si le problème persiste contactez Welvovo", "Erreur de sauvegarde"); });
                }

                // The PDF is opened even when SauvegarderDocumentPdf reports failure.
                Process.Start(doc.NomDocument);
            }
            else
            {
                Application.Current.Dispatcher.Invoke(() => { _dialogService.ShowMessageBox(this, "Une erreur s'est produite lors de la conversion du document en PDF. Si le problème persiste contactez Welvovo", "Erreur de conversion PDF"); });
            }
        }

        protected void CheckIfFileExist(string outputFileNamePdf, Document doc)
        {
            // Removal goes through the document service with the record, and its errors are logged
            // and tracked but never stop generation.
            if (File.Exists(outputFileNamePdf)) //Au cas où le même rapport avait déjà été généré
            {
                try
                {
                    _documentService.SupprimerDocument(doc);
                }
                catch (Exception e)
                {
                    LogHelper.MessageError(e);
                    App.InsightHelper.TrackNonFatalExceptions(e);
                }
            }
        }

        private void SauvegargerDocHtml(Document doc, string modeleNameInAssembly)
        {
            // HTML reports always go to the Temp subfolder of PathRapports, whatever name was
            // chosen.
            string temporaryPath = Path.Combine(App.PathRapports, @"Temp");

            string path;

            // Fills the embedded template named by modeleNameInAssembly with data from Item.
            HtmlDocument htmlDocument = _documentService.CreerDocumentHtml(modeleNameInAssembly, NomDocument, Item, null, ETypesDeDocument.TypeHtmlComp, false, false);

            //Copier les fichiers du répertoire dans le dossier temporaire
            StringBuilder downloadfolder = new StringBuilder();
            // The source folder is under the application base directory, wherever the
            // application was launched from.
            downloadfolder.Append(AppDomain.CurrentDomain.BaseDirectory);
            downloadfolder.Append(@"\Rapports\StatutRem");

            DirectoryInfo sourceDir = new DirectoryInfo(downloadfolder.ToString());
            DirectoryInfo destinationDir = new DirectoryInfo(temporaryPath);

            // Copies the contents of Rapports\StatutRem into the same Temp folder where the HTML
            // file is written.
            DocumentsHelpers.CopyDirectory(sourceDir, destinationDir);

            path = Path.Combine(temporaryPath.ToString(), NomDocument + ".html");

            doc.NomDocument = path;

            _documentService.SauvegarderDocumentHtml(htmlDocument, doc);
            _notificationService.Show("Edition nouveau document", $"Edition du rapport {NomDocument} terminée avec succès.", "/TortaTix;component/images/information.png");
        }

        private void AddFileNameIfEmpty()
        {
            //Générer un nom de document s'il n'en a pas
            if (string.IsNullOrEmpty(NomDocument))
            {
                // For example, IdClient 12 and Id 34 give rapportStatutRem_12_34; setting the
                // property raises its change notification from the background thread.
                NomDocument = $"{"rapportStatutRem"}_{Item.IdClient}_{Item.Id}";
            }
        }
        #endregion
        public StatutRemGenerationRapportViewModel(
            IDialogService dialogService,
            IDocumentService documentService,
            INotificationService notificationService,
            IDataService dataService)
        {
            _dialogService = dialogService;
            _documentService = documentService;
            _dataService = dataService;
            this._notificationService = notificationService;

            // The study arrives by message rather than by constructor, so Item stays unset until
            // another view model sends an EtudeSrem.
            Messenger.Default.Register<EtudeSrem>(this, RecevoirEtude);

            App.InsightHelper.TrackPageView(new Microsoft.ApplicationInsights.DataContracts.PageViewTelemetry("GenerationDocumentStatutRem"));
        }

        private void RecevoirEtude(EtudeSrem etudeSrem)
        {
            Item = etudeSrem;
        }
    }
}
