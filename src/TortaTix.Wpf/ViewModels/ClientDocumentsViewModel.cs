/*
 * Shows the documents linked to one client, either directly or through one of the client's
 * studies, and lets the user import, open or delete them. Each time the page is loaded, the list
 * is rebuilt from the data service, the count and the step title are derived from it, and the
 * toolbar gets a delete button bound to the delete command. Import and delete both write to the
 * data service and then rebuild the list, so the count and the title follow the stored records.
 * Opening a document either renders an HTML report through the document service or hands the file
 * path to the system. Errors while importing or opening are logged and sent to Application
 * Insights.
 */
using TortaTix.Wpf.Helpers;
using TortaTix.Wpf.Services.Interfaces;
using Welvovo.Controls.Base.ToolBar;
using Welvovo.Model.Entity;
using GalaSoft.MvvmLight.Command;
using Microsoft.ApplicationInsights.DataContracts;
using Microsoft.VisualBasic;
using MvvmDialogs;
using MvvmDialogs.FrameworkDialogs.OpenFile;
using System;
using System.Collections.ObjectModel;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Windows;

namespace TortaTix.Wpf.ViewModels
{
    /// <summary>
    /// Reads the current client through Item, using its Id and its Etude collection to decide which
    /// documents belong on this page.
    /// </summary>
    public class ClientDocumentsViewModel : NavigationFrameViewModel<Client>
    {
        #region Fields

        private readonly IDataService _dataService;
        private readonly IDialogService _dialogService;
        private readonly IDocumentService _documentService;
        private string _titreOnglet = string.Empty;

        #endregion

        public ClientDocumentsViewModel(IDataService dataService, IDialogService dialogService, IDocumentService documentService)
        {
            _dataService = dataService;
            _dialogService = dialogService;
            _documentService = documentService;
        }

        /// <summary>
        /// Runs when the page is shown: it records a page view, lets the base handler run, then
        /// builds the document list, count and title, and installs the toolbar action last.
        /// </summary>
        public override void NavigateLoaded()
        {
            App.InsightHelper.TrackPageView(new PageViewTelemetry("ClientDocuments"));
            base.NavigateLoaded();
            RefreshListeDocuments();
            SetToolBarDocumentListActions();
        }

        #region Private Methods

        /// <summary>
        /// Replaces the toolbar actions with a single delete button, and assigning a new list
        /// raises the change notification so the bound toolbar redraws. The button runs
        /// SupprimerCommand, which receives the document as its parameter and asks for confirmation
        /// before deleting.
        /// </summary>
        private void SetToolBarDocumentListActions()
        {
            ListActionsToolBarDocument = new System.Collections.Generic.List<ActionBaseType>
            {                
                new EmbeddedActionButtonType
                {
                    ButtonText = "Supprimer Document",
                    ButtonIcon = Welvovo.FontWelvovo.FontWelvovoIconEnum.TrashAlt,
                    ButtonCommand = SupprimerCommand
                }
            };
        }

        public void RefreshListeDocuments()
        {
            var listdoc = new ObservableCollection<Document>();
            // A null result from the data service stays null and leads to an empty list. Any
            // record whose name contains ".html" is dropped before the client test.
            var list = _dataService.GetAllDocuments()?.Where(doc => !doc.NomDocument.Contains(".html"));

            if (list != null && list.Any())
            {
                foreach (Document doc in list)
                {
                    // A document is kept when its IdClient matches the client. Otherwise it is
                    // kept only if it has a study Id that appears among the client's studies.
                    // Example: with client Id 7, a document with IdClient 3 and IdEtude 12 is kept
                    // when the client has a study with Id 12, and skipped when its IdEtude is
                    // null.
                    if (doc.IdClient != Item.Id)
                    {
                        if (doc.IdEtude == null || !Item.Etude.Any(et => et.Id == doc.IdEtude))
                            continue;
                    }
                    listdoc.Add(doc);
                }
            }

            // A new collection is assigned every time, so the reference check in the setter never
            // blocks the notification. The count and the step title are then derived from it, and
            // an empty list gives 0 and the plain title.
            ListDocuments = listdoc;
            NbreDeDocuments = ListDocuments?.Count() ?? 0;
            GetTitle();
        }

        #endregion Private Methods

        #region Properties

        public const string NbreDeDocumentsPropertyName = "NbreDeDocuments";

        private int _nbreDeDocuments = 0;

        /// <summary>
        /// Compteur du nombre de Documents
        /// </summary>
        public int NbreDeDocuments
        {
            get
            {
                return _nbreDeDocuments;
            }

            set
            {
                // Setting the same value again raises no notification.
                if (_nbreDeDocuments == value)
                {
                    return;
                }

                _nbreDeDocuments = value;

                // Mise à jour du binding  
                RaisePropertyChanged(NbreDeDocumentsPropertyName);
            }
        }

        public const string TitreOngletPropertyName = "TitreOnglet";

        /// <summary>
        /// Titre du menu de navigation
        /// </summary>
        public string TitreOnglet
        {
            get
            {
                return _titreOnglet;
            }

            set
            {
                if (_titreOnglet == value)
                {
                    return;
                }

                _titreOnglet = value;

                // Mise à jour du binding  
                RaisePropertyChanged(TitreOngletPropertyName);
            }
        }

        //// Actions de la barre d'action  du MasterDetail
        public const string ListActionsToolBarDocumentPropertyName = "ListActionsToolBarDocument";

        private System.Collections.Generic.List<ActionBaseType> actionBaseTypes = new System.Collections.Generic.List<ActionBaseType>();

        public System.Collections.Generic.List<ActionBaseType> ListActionsToolBarDocument
        {
            get
            {
                return actionBaseTypes;
            }

            set
            {
                // Compares references, so only assigning a different list instance notifies the
                // view. Items added to or removed from the current list are not announced.
                if (actionBaseTypes == value)
                {
                    return;
                }

                actionBaseTypes = value;

                // Mise à jour du binding  
                RaisePropertyChanged(ListActionsToolBarDocumentPropertyName);
            }
        }

        public const string ListDocumentsPropertyName = "ListDocuments";

        private ObservableCollection<Document> _listDocuments;

        /// <summary>
        /// Liste des documents
        /// </summary>
        public ObservableCollection<Document> ListDocuments
        {
            get
            {
                return _listDocuments;
            }

            set
            {
                if (_listDocuments == value)
                {
                    return;
                }

                _listDocuments = value;

                // Mise à jour du binding  
                RaisePropertyChanged(ListDocumentsPropertyName);
            }
        }

        public RelayCommand AjouterNouveauDocumentCommand => _ajouterNouveauDocumentCommand ?? (_ajouterNouveauDocumentCommand =
                                                new RelayCommand(ExecuteAjouterNouveauDocumentCommand));

        /// <summary>
        /// Lets the user pick one file and copies it into the reports folder under its own file
        /// name. It then stores a Document record for the copy and rebuilds the list.
        /// </summary>
        private void ExecuteAjouterNouveauDocumentCommand()
        {
            Stopwatch stopwatch = Stopwatch.StartNew();
            try
            {
                string source = string.Empty;
                string destination = string.Empty;
                OpenFileDialogSettings dialogSetting = new OpenFileDialogSettings
                {
                    InitialDirectory = Environment.GetFolderPath(Environment.SpecialFolder.Personal),
                    Filter = "PDF file(*.pdf)|*.pdf|Word Document(*.docx)|*.docx|Fichier CSV(*.csv)|*.csv|Fichier Excel 2007 à 2010(*.xlsx)|*.xlsx|Fichier Excel 2013(*.xlsx)|*.xlsx",
                    Title = "Document à importer"
                };

                // Nothing is copied or stored when the dialog returns false or null, but the
                // timing event is still sent.
                if (_dialogService.ShowOpenFileDialog(this, dialogSetting) == true)
                {
                    source = dialogSetting.FileName;
                    destination = dialogSetting.SafeFileName;
                    // When a file of the same name is already in the reports folder, the copy gets
                    // a unique suffix before its extension and the existing file is kept.
                    // The stored name is this full destination path, not the source path.
                    string path = Path.Combine(App.PathRapports, destination);
                    if (File.Exists(path))
                    {
                        path = Path.Combine(App.PathRapports, Path.GetFileNameWithoutExtension(destination) + "_" + Guid.NewGuid().ToString("N") + Path.GetExtension(destination));
                    }
                    File.Copy(source, path, false);

                    if (!string.IsNullOrEmpty(path))
                    {
                        try
                        {
                            string extension = Path.GetExtension(path);
                            ETypesDeDocument typeDoc = ETypesDeDocument.TypeInconnu;

                            // The extension is compared exactly as written, so only the listed
                            // forms set a type and any other extension keeps Inconnu. For example,
                            // report.docx gives WORD.
                            switch (extension)
                            {
                                case ".pdf":
                                    typeDoc = ETypesDeDocument.TypePdfComp;
                                    break;

                                case ".docx":
                                    typeDoc = ETypesDeDocument.TypeWordComp;
                                    break;

                                case ".xlsx":
                                    typeDoc = ETypesDeDocument.TypeExcel;
                                    break;

                                case ".csv":
                                    typeDoc = ETypesDeDocument.TypeCsv;
                                    break;

                                case ".html":
                                    typeDoc = ETypesDeDocument.TypeHtmlComp;
                                    break;

                                case ".rtf":
                                    typeDoc = ETypesDeDocument.TypeRtfComp;
                                    break;
                            }

                            // The record links to the client only: IdEtude is not set here, and
                            // DateCreation is in UTC.
                            Document document = new Document
                            {
                                NomDocument = path,
                                DateCreation = DateTime.UtcNow,
                                IdClient = Item.Id,
                                TypeDoc = (int)typeDoc                                
                            };

                            _dataService.SauvegarderDocument(document);
                            RefreshListeDocuments();
                        }
                        catch (Exception ex)
                        {
                            // Failures while saving or refreshing are logged and tracked but not
                            // rethrown, so the command ends normally.
                            LogHelper.MessageError(ex);
                            App.InsightHelper.TrackNonFatalExceptions(ex);
                        }
                    }
                }
                stopwatch.Stop();
                // The elapsed time in seconds is sent with the event and includes the time the
                // dialog was open.
                App.InsightHelper.TrackEvent(new Microsoft.ApplicationInsights.DataContracts.EventTelemetry("ClientDocumentsViewModel/ExecuteAjouterNouveauDocumentCommand"), stopwatch.Elapsed.TotalSeconds);
            }
            catch (Exception ex)
            {
                LogHelper.MessageError(ex);
                App.InsightHelper.TrackNonFatalExceptions(ex);
                // Failures outside the inner block, such as in the dialog or the copy, are logged,
                // tracked and then rethrown to the caller.
                throw;
            }
        }

        #endregion Properties

        #region Commandes

        #region AjouterNouveauDocumentCommand

        private RelayCommand _ajouterNouveauDocumentCommand;

        #endregion AjouterNouveauDocumentCommand

        #region OpenSelectedDocumentCommand

        public RelayCommand<Document> OpenSelectedDocumentCommand => _openSelectedDocumentCommand ?? (_openSelectedDocumentCommand
            = new RelayCommand<Document>(document =>
            {
                // A null parameter does nothing. Any error raised while opening is shown to the
                // user in a message box, then logged and tracked.
                if (document != null)
                {
                    try
                    {
                        GetDocument(document);
                    }
                    catch (Exception ex)
                    {
                        _dialogService.ShowMessageBox(this, ex.Message, "Erreur à l'ouverture du document");
                        LogHelper.MessageError(ex);
                        App.InsightHelper.TrackNonFatalExceptions(ex);
                    }
                }
            }));

        private void GetDocument(Document attachedDocument)
        {
            // Reloads the record by Id so the type check uses stored data. If its name contains
            // ".pdf" but the type differs, the type is set to PDF and saved before opening.
            Document document = _dataService.GetDocument(attachedDocument.Id);
            if ((document.NomDocument.Contains(".pdf")) && (document.TypeDoc != (int)ETypesDeDocument.TypePdfComp))
            {
                document.TypeDoc = (int)ETypesDeDocument.TypePdfComp;
                _dataService.SauvegarderDocument(document);
            }

            // HTML-type documents are rebuilt from the embedded report template through the
            // document service, using the study and document types from the reloaded record. Every
            // other type opens the stored path with the program the system associates with it.
            if (document.TypeDoc == (int)ETypesDeDocument.TypeHtmlComp)
            {
                string modele = "TortaTix.Wpf.Rapports.Rapport.html";

                _documentService.CreerDocumentHtml(modele, attachedDocument.NomDocument,
                    document.IdEtudeNavigation, null, document.TypesDeDocument, false, false);
            }
            else
            {
                Process.Start(attachedDocument.NomDocument);
            }
        }

        private RelayCommand<Document> _openSelectedDocumentCommand;

        #endregion OpenSelectedDocumentCommand

        #region SupprimerCommand

        public RelayCommand<Document> SupprimerCommand => _supprimerCommand ?? (_supprimerCommand = new RelayCommand<Document>(doc =>
                                                {
                                                    ExecuteSupprimerCommand(doc);
                                                }));

        private void ExecuteSupprimerCommand(Document doc)
        {
            // Deletion needs a non-null document and a Yes answer; otherwise nothing is removed.
            if (doc != null && _dialogService.ShowMessageBox(this, "Êtes-vous sûr de vouloir supprimer ce document ? ", "Confirmation de suppression",
                MessageBoxButton.YesNo) == MessageBoxResult.Yes)
            {
                // The file is removed only when it still exists, but the record is deleted in both
                // cases. A document whose file is already gone can therefore still be cleared from
                // the list.
                if (File.Exists(doc.NomDocument))
                {
                    File.Delete(doc.NomDocument);
                }

                _dataService.SupprimerDocument(doc);
                RefreshListeDocuments();
            }

            // Runs even when the user answered No or the document was null, keeping StepName in
            // step with the current list.
            GetTitle();
        }

        #endregion SupprimerCommand        

        private RelayCommand<Document> _supprimerCommand;

        /// <summary>
        /// Builds the step title from the current list: three documents give "Documents (3)" and
        /// none give "Documents". It expects ListDocuments to have been set by
        /// RefreshListeDocuments.
        /// </summary>
        private void GetTitle()
        {
            if (ListDocuments.Any())
            {
                StepName = $"Documents ({ListDocuments.Count()})";
            }
            else
            {
                StepName = "Documents";
            }
        }

        #endregion Commandes
    }
}
