/*
 * Drives a report-generation screen for a study (Etude). On load it fills the template list, the
 * cover-image list, a two-level tree of hypotheses with their sections, and the study's stored
 * documents, and it warns when the edition-limit flag is off. Generation runs on a background task
 * in four steps: it saves the cover choice and the ticked sections, lets the subclass write the
 * HTML from a template, optionally converts that HTML to PDF, then opens the result and reloads
 * the document list. ListOfListCheckBoxItems is the view-facing copy of TreeViewItems, and its
 * tick states are copied back into TreeViewItems before anything is saved. Subclasses supply the
 * templates, the sections under each hypothesis, the template path and the HTML writing. Imported
 * files are copied into the reports folder and recorded, and deletion goes through the data or
 * document service.
 */
using TortaTix.Wpf.Services.Interfaces;
using Welvovo.Model.CustomListView;
using Welvovo.Model.DocumentModels;
using Welvovo.Model.Entity;
using System;
using System.Collections.Generic;
using System.Threading.Tasks;
using System.Windows;
using System.Collections.ObjectModel;
using GalaSoft.MvvmLight.Command;
using TortaTix.Wpf.Navigation;
using TortaTix.Wpf.Helpers;
using System.Linq;
using System.Diagnostics;
using MvvmDialogs;
using Syncfusion.Pdf;
using MvvmDialogs.FrameworkDialogs.OpenFile;
using System.IO;
using Microsoft.ApplicationInsights.DataContracts;
using Syncfusion.XlsIO;
using Welvovo.Controls.VNext.ControlesUtilisateur.Models;
using Welvovo.Controls.Base.ToolBar;
using Welvovo.FontWelvovo;

namespace TortaTix.Wpf.ViewModels.AbstractViewModels
{
    public abstract class AbstractGenerationDocumentViewModel : NavigationFrameViewModel<Etude>
    {
        /// <summary>
        /// Shows message boxes and the open-file dialog; every call passes this view model as the
        /// owner.
        /// </summary>
        private readonly IDialogService _dialogService;
        /// <summary>
        /// Stores and reads documents, the user's cover-image choice and the user's ticked tree
        /// items.
        /// </summary>
        private readonly IDataService _dataService;
        /// <summary>
        /// Converts HTML to PDF, saves PDF documents and removes stored documents.
        /// </summary>
        private readonly IDocumentService _documentService;

        protected AbstractGenerationDocumentViewModel(IDialogService dialogService, INotificationService notificationService, IDataService dataService, IMoteurHtmlService moteurHTMLService, IDocumentService documentService)
        {
            _dialogService = dialogService;
            _dataService = dataService;
            _documentService = documentService;
        }

        public const string ListOfListCheckBoxItemsPropertyName = "ListOfListCheckBoxItems";
        /// <summary>
        /// Checkbox lists the view binds to, one entry per hypothesis with its sections as
        /// SubItems. PopulateTree replaces this collection, and RebuildOfTreeViewItems reads it
        /// back by Id. Every hypothesis and section Id in TreeViewItems therefore needs a matching
        /// entry here.
        /// </summary>
        private ObservableCollection<ObjectOfListForCheckbox> _listOfListCheckBoxItems = new ObservableCollection<ObjectOfListForCheckbox>();

        /// <summary>
        /// Sets and gets the ListOfListCheckBoxItems property.
        /// Changes to that property's value raise the PropertyChanged event. 
        /// </summary>
        public ObservableCollection<ObjectOfListForCheckbox> ListOfListCheckBoxItems
        {
            get => _listOfListCheckBoxItems;

            set
            {
                if (_listOfListCheckBoxItems == value)
                {
                    return;
                }

                _listOfListCheckBoxItems = value;
                RaisePropertyChanged(ListOfListCheckBoxItemsPropertyName);
            }
        }

        /// <summary>
        /// The <see cref="BusyMessageInfo" /> property's name.
        /// </summary>
        public const string BusyMessageInfoPropertyName = "BusyMessageInfo";

        /// <summary>
        /// Text shown with the busy indicator. Generation first sets it to the report step, and
        /// GererDocumentPDF then changes it to the PDF save step from the background task.
        /// </summary>
        private string _busyMessageInfo = string.Empty;

        /// <summary>
        /// Sets and gets the BusyMessageInfo property.
        /// Changes to that property's value raise the PropertyChanged event. 
        /// </summary>
        public string BusyMessageInfo
        {
            get
            {
                return _busyMessageInfo;
            }

            set
            {
                if (_busyMessageInfo == value)
                {
                    return;
                }

                _busyMessageInfo = value;
                RaisePropertyChanged(BusyMessageInfoPropertyName);
            }
        }

        /// <summary>
        /// The <see cref="CanExecuteCreerDocumentCommand" /> property's name.
        /// </summary>
        public const string CanExecuteCreerDocumentCommandPropertyName =
            "CanExecuteCreerDocumentCommand";

        /// <summary>
        /// Starts true and is only read in this class. When it is false, NavigateLoaded shows the
        /// edition-limit message and the tooltip.
        /// </summary>
        private bool _canExecuteCreerDocumentCommand = true;

        /// <summary>
        /// Sets and gets the CanExecuteCreerDocumentCommand property.
        /// Changes to that property's value raise the PropertyChanged event. 
        /// </summary>
        public bool CanExecuteCreerDocumentCommand
        {
            get
            {
                return _canExecuteCreerDocumentCommand;
            }

            set
            {
                if (_canExecuteCreerDocumentCommand == value)
                {
                    return;
                }

                _canExecuteCreerDocumentCommand = value;
                RaisePropertyChanged(CanExecuteCreerDocumentCommandPropertyName);
            }
        }

        /// <summary>
        /// The <see cref="ToolTipCreationDocument" /> property's name.
        /// </summary>
        public const string ToolTipCreationDocumentPropertyName = "ToolTipCreationDocument";

        /// <summary>
        /// Text the view can show next to the create action; nothing in this class sets it.
        /// </summary>
        private string _toolTipCreationDocument;

        /// <summary>
        /// Sets and gets the ToolTipCreationDocument property.
        /// Changes to that property's value raise the PropertyChanged event. 
        /// </summary>
        public string ToolTipCreationDocument
        {
            get
            {
                return _toolTipCreationDocument;
            }

            set
            {
                if (_toolTipCreationDocument == value)
                {
                    return;
                }

                _toolTipCreationDocument = value;
                RaisePropertyChanged(ToolTipCreationDocumentPropertyName);
            }
        }

        /// <summary>
        /// The <see cref="ToolTipCreationDocumentVisibility" /> property's name.
        /// </summary>
        public const string ToolTipCreationDocumentVisibilityPropertyName = "ToolTipCreationDocumentVisibility";

        /// <summary>
        /// Set by NavigateLoaded to the inverse of CanExecuteCreerDocumentCommand on every load.
        /// </summary>
        private bool _toolTipCreationDocumentVisibility;

        /// <summary>
        /// Sets and gets the ToolTipCreationDocumentVisibility property.
        /// Changes to that property's value raise the PropertyChanged event. 
        /// </summary>
        public bool ToolTipCreationDocumentVisibility
        {
            get
            {
                return _toolTipCreationDocumentVisibility;
            }

            set
            {
                if (_toolTipCreationDocumentVisibility == value)
                {
                    return;
                }

                _toolTipCreationDocumentVisibility = value;
                RaisePropertyChanged(ToolTipCreationDocumentVisibilityPropertyName);
            }
        }

        /// <summary>
        /// The <see cref="TreeViewItems" /> property's name.
        /// </summary>
        public const string TreeViewItemsPropertyName = "TreeViewItems";
        /// <summary>
        /// Hypothesis nodes (Niveau 0) whose SubItems are the selectable sections. NavigateLoaded
        /// replaces it with a new empty collection before PopulateTree fills it.
        /// </summary>
        private ObservableCollection<ItemTreeViewGenerationDocument> _treeViewItems;

        /// <summary>
        /// Sets and gets the TreeViewItems property.
        /// Changes to that property's value raise the PropertyChanged event. 
        /// </summary>
        public ObservableCollection<ItemTreeViewGenerationDocument> TreeViewItems
        {
            get => _treeViewItems;

            set
            {
                if (_treeViewItems == value)
                {
                    return;
                }

                _treeViewItems = value;
                RaisePropertyChanged(TreeViewItemsPropertyName);
            }
        }

        /// <summary>
        /// The <see cref="ListDocuments" /> property's name.
        /// </summary>
        public const string ListDocumentsPropertyName = "ListDocuments";
        /// <summary>
        /// Stored documents whose IdEtude equals the current study's Id. A new collection is
        /// assigned after every load, import, generation or deletion so the bound list refreshes.
        /// </summary>
        private ObservableCollection<Document> _listDocuments;

        /// <summary>
        /// Sets and gets the ListDocuments property.
        /// Changes to that property's value raise the PropertyChanged event. 
        /// </summary>
        public ObservableCollection<Document> ListDocuments
        {
            get => _listDocuments;

            set
            {
                if (_listDocuments == value)
                {
                    return;
                }

                _listDocuments = value;
                RaisePropertyChanged(ListDocumentsPropertyName);
            }
        }


        /// <summary>
        /// The <see cref="NomDocument" /> property's name.
        /// </summary>
        public const string NomDocumentPropertyName = "NomDocument";

        /// <summary>
        /// File name typed by the user, without extension. It is combined with App.PathRapports to
        /// build the output path and is cleared on each load. AddFileNameIfEmpty runs before it is
        /// used.
        /// </summary>
        private string _nomDocument = "";

        /// <summary>
        /// Sets and gets the NomDocument property.
        /// Changes to that property's value raise the PropertyChanged event. 
        /// </summary>
        public string NomDocument
        {
            get
            {
                return _nomDocument;
            }

            set
            {
                if (_nomDocument == value)
                {
                    return;
                }

                _nomDocument = value;
                RaisePropertyChanged(NomDocumentPropertyName);
            }
        }

        /// <summary>
        /// The <see cref="ListePageGarde" /> property's name.
        /// </summary>
        public const string ListePageGardePropertyName = "ListePageGarde";

        /// <summary>
        /// Cover images found on disk followed by a final "aucune" entry with an empty path, so
        /// after GetImagesPageDeGarde the list is never empty.
        /// </summary>
        private List<ImageDeGarde> _listePageGarde = new List<ImageDeGarde>();

        /// <summary>
        /// Sets and gets the ListePageGarde property.
        /// Changes to that property's value raise the PropertyChanged event. 
        /// </summary>
        public List<ImageDeGarde> ListePageGarde
        {
            get
            {
                return _listePageGarde;
            }

            set
            {
                if (_listePageGarde == value)
                {
                    return;
                }

                _listePageGarde = value;
                RaisePropertyChanged(ListePageGardePropertyName);
            }
        }
        /// <summary>
        /// The <see cref="ImageDeGardeSelectionnee" /> property's name.
        /// </summary>
        public const string ImageDeGardeSelectionneePropertyName = "ImageDeGardeSelectionnee";

        /// <summary>
        /// Label of the chosen cover image. Labels are file names, and they are matched against
        /// ImageDeGarde.Libelle to find the path.
        /// </summary>
        private string _imageDeGardeSelectionnee;

        /// <summary>
        /// Sets and gets the ImageDeGardeSelectionnee property.
        /// Changes to that property's value raise the PropertyChanged event. 
        /// </summary>
        public string ImageDeGardeSelectionnee
        {
            get => _imageDeGardeSelectionnee;

            set
            {
                if (_imageDeGardeSelectionnee == value)
                {
                    return;
                }

                _imageDeGardeSelectionnee = value;

                // Writes the path field directly, so no change notification is raised for
                // CheminImageDeGardeSelectionnee here. A label with no match sets the path to
                // null, and "aucune" sets it to an empty string.
                _cheminImageDeGardeSelection = ListePageGarde.FirstOrDefault(page => page.Libelle == _imageDeGardeSelectionnee)?.Chemin;
                RaisePropertyChanged(ImageDeGardeSelectionneePropertyName);
            }
        }

        /// <summary>
        /// The <see cref="CheminImageDeGardeSelectionnee" /> property's name.
        /// </summary>
        public const string CheminImageDeGardeSelectionneePropertyName = "CheminImageDeGardeSelectionnee";

        /// <summary>
        /// Full path of the chosen cover image, kept in step with ImageDeGardeSelectionnee by that
        /// property's setter.
        /// </summary>
        private string _cheminImageDeGardeSelection;

        /// <summary>
        /// Sets and gets the CheminImageDeGardeSelectionnee property.
        /// Changes to that property's value raise the PropertyChanged event. 
        /// </summary>
        public string CheminImageDeGardeSelectionnee
        {
            get => _cheminImageDeGardeSelection;

            set
            {
                if (_cheminImageDeGardeSelection == value)
                {
                    return;
                }
                _cheminImageDeGardeSelection = value;
                RaisePropertyChanged(CheminImageDeGardeSelectionneePropertyName);
            }
        }

        /// <summary>
        /// The <see cref="ListModele" /> property's name.
        /// </summary>
        public const string ListModelePropertyName = "ListModele";
        /// <summary>
        /// Templates offered to the user, filled by the subclass in CreateListModele;
        /// NavigateLoaded selects the first one.
        /// </summary>
        private List<Modele> _listModele;

        /// <summary>
        /// Sets and gets the ListModele property.
        /// Changes to that property's value raise the PropertyChanged event. 
        /// </summary>
        public List<Modele> ListModele
        {
            get => _listModele;

            set
            {
                if (_listModele == value)
                {
                    return;
                }

                _listModele = value;
                RaisePropertyChanged(ListModelePropertyName);
            }
        }


        /// <summary>
        /// The <see cref="TypeDocument" /> property's name.
        /// </summary>
        public const string TypeDocumentPropertyName = "TypeDocument";

        /// <summary>
        /// Output format. PDF makes generation convert the HTML and open the PDF; any other value
        /// opens the HTML file directly.
        /// </summary>
        private ETypesDeDocument _typeDocument;

        /// <summary>
        /// Sets and gets the TypeDocument property.
        /// Changes to that property's value raise the PropertyChanged event. 
        /// </summary>
        public ETypesDeDocument TypeDocument
        {
            get
            {
                return _typeDocument;
            }

            set
            {
                if (_typeDocument == value)
                {
                    return;
                }

                _typeDocument = value;
                RaisePropertyChanged(TypeDocumentPropertyName);
            }
        }

        /// <summary>
        /// The <see cref="RadioButtonHtmlVisibility" /> property's name.
        /// </summary>
        public const string RadioButtonHtmlVisibilityPropertyName = "RadioButtonHtmlVisibility";

        /// <summary>
        /// Visibility of the HTML option in the view; this class never changes it, so it keeps its
        /// default until a subclass sets it.
        /// </summary>
        private Visibility _radioButtonHtmlVisibility;

        /// <summary>
        /// Sets and gets the RadioButtonHtmlVisibility property.
        /// Changes to that property's value raise the PropertyChanged event. 
        /// </summary>
        public Visibility RadioButtonHtmlVisibility
        {
            get
            {
                return _radioButtonHtmlVisibility;
            }

            set
            {
                if (_radioButtonHtmlVisibility == value)
                {
                    return;
                }

                _radioButtonHtmlVisibility = value;
                RaisePropertyChanged(RadioButtonHtmlVisibilityPropertyName);
            }
        }

        /// <summary>
        /// The <see cref="VisibilityBoutonRetour" /> property's name.
        /// </summary>
        public const string VisibilityBoutonRetourPropertyName = "VisibilityBoutonRetour";

        /// <summary>
        /// Starts collapsed; this class never changes it.
        /// </summary>
        private Visibility _VisibilityBoutonRetour = Visibility.Collapsed;

        /// <summary>
        /// Sets and gets the VisibilityBoutonRetour property.
        /// Changes to that property's value raise the PropertyChanged event. 
        /// </summary>
        public Visibility VisibilityBoutonRetour
        {
            get
            {
                return _VisibilityBoutonRetour;
            }

            set
            {
                if (_VisibilityBoutonRetour == value)
                {
                    return;
                }

                _VisibilityBoutonRetour = value;
                RaisePropertyChanged(VisibilityBoutonRetourPropertyName);
            }
        }

        /// <summary>
        /// The <see cref="ModeleSelectionne" /> property's name.
        /// </summary>
        public const string ModeleSelectionnePropertyName = "ModeleSelectionne";

        /// <summary>
        /// Backing field for the abstract ModeleSelectionne, so subclasses can implement its getter
        /// and setter. Generation switches on its Libelle.
        /// </summary>
        protected Modele _modeleSelectionne;

        /// <summary>
        ///  Abstract  property of : ModeleSelectionne
        /// </summary>
        public abstract Modele ModeleSelectionne { get; set; }


        /// <summary>
        /// The <see cref="IsNumPageChecked" /> property's name.
        /// </summary>
        public const string IsNumPageCheckedPropertyName = "IsNumPageChecked";

        private bool _isNumPageChecked;

        /// <summary>
        /// Sets and gets the IsNumPageChecked property.
        /// Changes to that property's value raise the PropertyChanged event. 
        /// </summary>
        public bool IsNumPageChecked
        {
            get
            {
                return _isNumPageChecked;
            }

            set
            {
                if (_isNumPageChecked == value)
                {
                    return;
                }

                _isNumPageChecked = value;
                RaisePropertyChanged(IsNumPageCheckedPropertyName);
            }
        }
        /// <summary>
        /// Abstract abstract method from : void AddFileNameIfEmpty()
        /// </summary>
        public abstract void AddFileNameIfEmpty();

        /// <summary>
        /// Abstract abstract method from :  void CreateListModele()
        /// </summary>
        public abstract void CreateListModele();


        /// <summary>
        /// Abstract abstract method from : void PopulateSubItems(ItemTreeViewGenerationDocument itemTree, int numHypothese, EMission mission)
        /// </summary>
        public abstract void PopulateSubItems(ItemTreeViewGenerationDocument itemTree, int numHypothese, EMission mission);



        /// <summary>
        /// Abstract abstract method from : string AddModelePath(ref bool brut)
        /// </summary>
        public abstract string AddModelePath(ref bool brut);

        /// <summary>
        /// The <see cref="CloseCommand" /> property's name.
        /// </summary>
        public const string CloseCommandPropertyName = "CloseCommand";

        /// <summary>
        /// Each command here is created on first read and reused after that.
        /// </summary>
        private RelayCommand _CloseCommand;

        /// <summary>
        /// Gets the CloseCommand.
        /// </summary>
        public RelayCommand CloseCommand
        {
            get
            {
                return _CloseCommand
                    ?? (_CloseCommand = new RelayCommand(ExecuteCloseCommand));
            }
        }

        /// <summary>
        /// Method to invoke when the CloseCommand command is executed.
        /// </summary>
        protected void ExecuteCloseCommand()
        {
            // Times the navigation so the elapsed seconds can be sent with the telemetry event.
            var watchRapport = System.Diagnostics.Stopwatch.StartNew();

            // Returns to the previous page without passing any state.
            NavigationService.Instance.GoBack();

            watchRapport.Stop();
            App.InsightHelper.TrackEvent(new EventTelemetry("GenerationDocumentViewModel/CloseCommand"), watchRapport.Elapsed.TotalSeconds);
        }

        private RelayCommand _GoBackCommand;

        /// <summary>
        /// Gets the GoBackCommand.
        /// </summary>
        public RelayCommand GoBackCommand
        {
            get
            {
                return _GoBackCommand ?? (_GoBackCommand = new RelayCommand(ExecuteGoBackCommand));
            }
        }

        /// <summary>
        /// Method to invoke when the GoBackCommand command is executed.
        /// </summary>
        private void ExecuteGoBackCommand()
        {
            var watchRapport = System.Diagnostics.Stopwatch.StartNew();

            // Goes back passing the current study, unlike CloseCommand, which goes back plainly.
            NavigationService.Instance.GoBackFromRapportAP(Item);

            watchRapport.Stop();
            App.InsightHelper.TrackEvent(new EventTelemetry("GenerationDocumentViewModel/GoBackCommand"), watchRapport.Elapsed.TotalSeconds);
        }

        private RelayCommand<ContentItem> _openSelectedDocument;

        /// <summary>
        /// Gets the OpenSelectedDocument.
        /// </summary>
        public RelayCommand<ContentItem> OpenSelectedDocument
        {
            get
            {
                return _openSelectedDocument
                    ?? (_openSelectedDocument = new RelayCommand<ContentItem>((ContentItem contentItem) =>
                    {
                        // A null argument, for example when nothing is selected, does nothing.
                        if (contentItem != null)
                        {
                            // The list item's AttachedObject must be a Document. Any other type
                            // throws InvalidCastException here, outside the try block.
                            Document doc = (Document)contentItem.AttachedObject;

                            try
                            {
                                // A stored HTML report is not opened from disk; the report is
                                // regenerated from the current screen state instead. Any other
                                // file, such as an imported .docx, is opened with the program the
                                // shell associates with it.
                                if (doc.NomDocument.Contains(".html"))
                                {
                                    ExecuteCreerDocumentCommand();
                                }
                                else
                                {
                                    Process.Start(doc.NomDocument);
                                }
                            }
                            catch (Exception e)
                            {
                                // Failures to open are logged and tracked, but they are not shown
                                // to the user and not rethrown.
                                LogHelper.MessageError(e);
                                App.InsightHelper.TrackNonFatalExceptions(e);
                            }
                        }
                    }));
            }
        }

        private RelayCommand _creerDocumentCommand;

        /// <summary>
        /// Gets the CreerDocumentCommand.
        /// </summary>
        public RelayCommand CreerDocumentCommand
        {
            get
            {
                return _creerDocumentCommand
                    ?? (_creerDocumentCommand = new RelayCommand(ExecuteCreerDocumentCommand));
            }
        }

        /// <summary>
        /// Method to invoke when the CreerDocumentCommand command is executed.
        /// </summary>
        public virtual async void ExecuteCreerDocumentCommand()
        {
            // Copies the report fonts before anything else, so the HTML and PDF steps can use
            // them.
            DocumentsHelpers.CopyFonts();

            Stopwatch watchRapport = System.Diagnostics.Stopwatch.StartNew();
            // The busy message, the dimmed window and IsBusy are set on the UI thread before the
            // work moves to a background task. The finally block undoes the window and IsBusy
            // changes whatever happens.
            BusyMessageInfo = "Génération du rapport";
            ViewModelLocator.MainWindowVM.ChangeWindowOpacity();
            IsBusy = true;
            try
            {
                // The generation work runs on a thread-pool thread, so message boxes raised inside
                // it go through the dispatcher.
                await Task.Run(() =>
                {
                    // The cover choice and the ticked sections are saved first, so they are stored
                    // for the user even if template writing fails later.
                    SauvegarderPageDeGarde();

                    SauvegarderItemsUserSelectionnes(TreeViewItems);
                    // Lets the subclass supply a file name when NomDocument is empty, before the
                    // output path is built from it.
                    AddFileNameIfEmpty();

                    List<ItemTreeViewGenerationDocument> listeItemsHypothesesSelectionnes = new List<ItemTreeViewGenerationDocument>();

                    // Génération du document HTML
                    Document doc = new Document() { DateCreation = DateTime.Now, IdClient = Item.IdClient, IdEtude = Item.Id, IdHypothese = Item.HypotheseEnCours.Id };

                    // The path has no extension yet; GererDocumentPDF appends .pdf. Example:
                    // App.PathRapports "C:\R" and NomDocument "Bilan" give "C:\R\Bilan", and later
                    // "C:\R\Bilan.pdf". The record above uses local time and the study's current
                    // hypothesis.
                    string outputFileName = Path.Combine(App.PathRapports, NomDocument);

                    // The check runs on the combined path. A '/' shows a message and returns only
                    // from the background lambda, so the document list is still refreshed and the
                    // telemetry event is still sent.
                    if (outputFileName.Contains("/"))
                    {
                        Application.Current.Dispatcher.Invoke((Action)(() =>
                        {
                            _dialogService.ShowMessageBox(
                            this, "Attention, pour être valide, le nom du rapport ne doit pas comporter le caractère suivant :  / . Veuillez renommer votre rapport.", "Erreur de nom du document", MessageBoxButton.OK);
                        }));
                        return;
                    }

                    string path = string.Empty;
                    var brut = false;
                    // Only the two listed template labels produce a document. For any other label,
                    // no HTML is written and no PDF is made.
                    switch (ModeleSelectionne.Libelle)
                    {
                        case "Modèle rapport stratégie retraite Welvovo":
                        case "Modèle rapport audit prévoyance Welvovo":
                            // The record starts as HTML. GererDocumentPDF switches it to PDF when
                            // a PDF is requested.
                            doc.TypeDoc = (int)ETypesDeDocument.TypeHtmlComp;
                            // The subclass returns the template path and may set brut, which is
                            // passed on unchanged to SauvegarderDocHtml.
                            path = AddModelePath(ref brut);
                            // Collects the ticked hypothesis nodes in tree order; their ticked
                            // sections travel inside them.
                            AddItemChecked(listeItemsHypothesesSelectionnes);
                            // SauvegarderDocHtml must leave the written HTML file path in
                            // doc.NomDocument. Both the PDF conversion and the direct open below
                            // read the path from there.
                            SauvegarderDocHtml(doc, path, listeItemsHypothesesSelectionnes, brut);
                            // Document PDF à Créer
                            if (TypeDocument == ETypesDeDocument.TypePdfComp)
                                GererDocumentPDF(doc, outputFileName);
                            break;
                    }

                    // Document HTML a créer
                    if (TypeDocument != ETypesDeDocument.TypePdfComp)
                    {
                        // Opens the generated HTML with the shell's default program for that file
                        // type.
                        Process.Start(doc.NomDocument);
                    }
                });
                // Runs back on the captured UI context after the await, so the bound list is
                // replaced there.
                RefreshListeDocuments();
            }
            catch (FileNotFoundException e)
            {
                // A missing file shows the template label and the exception message, is logged,
                // and is then rethrown. Because the method is async void, the rethrown exception
                // goes to the synchronization context rather than to a caller.
                _dialogService.ShowMessageBox(this, "Impossible de trouver : " + ModeleSelectionne.Libelle + Environment.NewLine + e.Message, "", MessageBoxButton.OK);
                LogHelper.MessageError(e);
                throw;
            }
            catch (Exception e)
            {
                // Any other failure is reported as a save failure with the exception message, then
                // logged and rethrown in the same way.
                _dialogService.ShowMessageBox(this, "Impossible de sauvegarder le document dans le répertoire spécifié. " + e.Message, "", MessageBoxButton.OK);
                LogHelper.MessageError(e);
                throw;
            }
            finally
            {
                IsBusy = false;
                ViewModelLocator.MainWindowVM.ResetWindowOpacity();
            }

            // Reached only when no exception escaped, so failed generations send no timing event.
            watchRapport.Stop();
            App.InsightHelper.TrackEvent(new EventTelemetry("GenerationDocumentViewModel/CreerDocumentCommand"), watchRapport.Elapsed.TotalSeconds);
        }

        /// <summary>
        /// Converts the HTML already written for doc into a PDF beside it, records the PDF and
        /// opens it. It runs on the background task, so its message boxes go through the
        /// dispatcher.
        /// </summary>
        public void GererDocumentPDF(Document doc, string outputFileName)
        {
            // From here on the record describes the PDF. The HTML path is kept aside first because
            // doc.NomDocument is overwritten on the next lines.
            doc.TypeDoc = (int)ETypesDeDocument.TypePdfComp;
            BusyMessageInfo = "Sauvegarde du document pdf";
            string outputHtmlFileName = doc.NomDocument;
            string outputFileNamePdf = outputFileName + ".pdf";
            doc.NomDocument = outputFileNamePdf;
            // If FileHelper.FileLocked reports the PDF as locked, the user is told to close it and
            // nothing is converted or saved. By that point doc.NomDocument already points at the
            // PDF.
            if (FileHelper.FileLocked(outputFileNamePdf))
            {
                Application.Current.Dispatcher.Invoke((Action)(() =>
                {
                    _dialogService.ShowMessageBox(
                        this, "Le document PDF que vous essayez de générer est déjà ouvert sur votre ordinateur. Veuillez le fermer avant de créer un nouveau un rapport.", "Erreur d'ouverture du document PDF",
                        MessageBoxButton.OK);
                }));
                return;
            }


            // Removes any earlier document at the PDF path through the document service before the
            // new one is written.
            CheckIfFileExist(outputFileNamePdf, doc);

            // Converts a copy named "<html path>_temp.html" (overwriting any earlier copy), so the
            // written HTML file itself stays in place. The copy is deleted only after a successful
            // conversion.
            string output = outputHtmlFileName + "_temp.html";
            File.Copy(outputHtmlFileName, output, true);

            // Uses landscape page orientation. A null result means the conversion failed.
            PdfDocument pdfDoc = _documentService.ConvertirHtmlEnPdf(output, PdfPageOrientation.Landscape, 10);



            if (pdfDoc != null)
            {
                File.Delete(output);
                doc.NomDocument = outputFileNamePdf;
                // A false return only shows an error message; the list is still refreshed and the
                // PDF path is still opened.
                if (!_documentService.SauvegarderDocumentPdf(pdfDoc, doc))
                {
                    Application.Current.Dispatcher.Invoke((Action)(() =>
                    {
                        _dialogService.ShowMessageBox(
                            this, "Une erreur s'est produite lors de la sauvegarde du document, veuillez recommencer. Si le problème persiste contactez Welvovo", "Erreur de sauvegarde",
                            MessageBoxButton.OK);
                    }));
                }
                RefreshListeDocuments();
                // Opens the PDF with the shell's default program for PDF files.
                Process.Start(doc.NomDocument);
            }
            else
            {
                // When the conversion fails, the temporary copy stays on disk and nothing is
                // recorded or opened.
                Application.Current.Dispatcher.Invoke((Action)(() =>
                {
                    _dialogService.ShowMessageBox(
                        this, "Une erreur s'est produite lors de la conversion du document en PDF. Si le problème persiste contactez Welvovo", "Erreur de conversion PDF", MessageBoxButton.OK);
                }));
            }
        }

        /// <summary>
        /// Sauvegarde l'image de page de garde séléctionée
        /// </summary>
        private void SauvegarderPageDeGarde()
        {
            // Finds the path for the selected label and stores it for the current user, so
            // NavigateLoaded can preselect it on the next visit. Choosing "aucune" stores an empty
            // path.
            var pathImageChoisie = ListePageGarde.FirstOrDefault(p => p.Libelle == ImageDeGardeSelectionnee).Chemin;
            var user = NavigationService.Instance.GetUser();
            _dataService.SauvegarderImageDeGarde(user, pathImageChoisie);
        }

        private RelayCommand _ajouterNouveauDocumentCommand;

        /// <summary>
        /// Gets the AjouterNouveauDocumentCommand.
        /// </summary>
        public RelayCommand AjouterNouveauDocumentCommand
        {
            get
            {
                return _ajouterNouveauDocumentCommand
                    ?? (_ajouterNouveauDocumentCommand = new RelayCommand(ExecuteAjouterNouveauDocumentCommand));
            }
        }

        /// <summary>
        /// Method to invoke when the AjouterNouveauDocumentCommand command is executed.
        /// </summary>
        protected void ExecuteAjouterNouveauDocumentCommand()
        {
            // Import flow: pick a file, copy it into the reports folder, then record it against
            // the current study.
            var watchRapport = System.Diagnostics.Stopwatch.StartNew();

            try
            {
                string safeFileName = string.Empty;
                // The filter covers PDF, Word, CSV and two Excel entries that both use .xlsx;
                // SauvegarderDocEnBase maps both Excel entries to XLS.
                OpenFileDialogSettings settings = new OpenFileDialogSettings
                {
                    InitialDirectory = Environment.GetFolderPath(Environment.SpecialFolder.Personal),
                    Filter = "PDF file(*.pdf)|*.pdf|Word Document(*.docx)|*.docx|Fichier CSV(*.csv)|*.csv|Fichier Excel 2007 à 2010(*.xlsx)|*.xlsx|Fichier Excel 2013(*.xlsx)|*.xlsx",
                    Title = "Document à importer"
                };

                // A cancelled dialog returns false or null, and then nothing is copied or
                // recorded.
                if (_dialogService.ShowOpenFileDialog(this, settings) == true)
                {
                    var path = settings.FileName;
                    safeFileName = settings.SafeFileName;

                    var outputFileName = Path.Combine(App.PathRapports, safeFileName);

                    // Copies under the file's own name. When a file of the same name is already in
                    // the reports folder, the copy gets a unique suffix before its extension and
                    // the existing file is kept.
                    if (File.Exists(outputFileName))
                    {
                        outputFileName = Path.Combine(App.PathRapports, Path.GetFileNameWithoutExtension(safeFileName) + "_" + Guid.NewGuid().ToString("N") + Path.GetExtension(safeFileName));
                    }
                    File.Copy(path, outputFileName, false);

                    if (!string.IsNullOrEmpty(outputFileName))
                    {
                        SauvegarderDocEnBase(outputFileName);
                    }
                }

                // Telemetry is sent whether or not a file was chosen, but not when an exception
                // occurs.
                watchRapport.Stop();
                App.InsightHelper.TrackEvent(new EventTelemetry("GenerationDocumentViewModel/ExecuteAjouterNouveauDocumentCommand"), watchRapport.Elapsed.TotalSeconds);
            }
            catch (Exception e)
            {
                // Errors are logged and tracked, then rethrown to the command's caller.
                LogHelper.MessageError(e);
                App.InsightHelper.TrackNonFatalExceptions(e);
                throw;
            }

        }

        /// <summary>
        /// The <see cref="IsCheckedCommand" /> property's name.
        /// </summary>
        public const string IsCheckedCommandPropertyName = "IsCheckedCommand";

        private RelayCommand<ItemTreeViewGenerationDocument> _isCheckedCommand;

        /// <summary>
        /// Gets the IsChecked.
        /// </summary>
        public RelayCommand<ItemTreeViewGenerationDocument> IsCheckedCommand
        {
            get
            {
                return _isCheckedCommand
                    ?? (_isCheckedCommand = new RelayCommand<ItemTreeViewGenerationDocument>(ExecuteIsCheckedCommand));
            }
        }

        /// <summary>
        /// Method to invoke when the IsChecked command is executed.
        /// </summary>
        protected void ExecuteIsCheckedCommand(ItemTreeViewGenerationDocument item)
        {
            // Runs after the box is ticked, so the count already includes this item. Example: with
            // hypotheses 1, 2 and 3 ticked, ticking hypothesis 4 makes the count 4, so 4 is
            // unticked again and the message is shown.
            if (item.Niveau == 0)
            {
                if (TreeViewItems.Where(obj => obj.IsChecked == true).ToList().Count > 3)
                {
                    item.IsChecked = false;
                    _dialogService.ShowMessageBox(this, "Pour des raisons de présentation, vous ne pouvez pas sélectionner plus de trois hypothèses.", "Information", MessageBoxButton.OK);
                    return;
                }
            }
            // Ticking a hypothesis that has no ticked sections ticks all of its enabled sections.
            // If some sections were already ticked, they are left as they are.
            if (item.Niveau == 0)
            {
                if (!item.SubItems.Any(obj => obj.IsChecked == true))
                {
                    foreach (var sub in TreeViewItems.FirstOrDefault(obj => obj == item).SubItems)
                    {
                        if (sub.IsEnabled)
                            sub.IsChecked = true;
                    }
                }
            }

            // Ticking a section (Niveau 2) also ticks every hypothesis whose SubItems contain it.
            // This path does not go through the three-hypothesis check.
            if (item.Niveau == 2)
            {
                foreach (var parent in TreeViewItems)
                {
                    if (parent.SubItems.Contains(item))
                        parent.IsChecked = true;
                }
            }
        }

        private RelayCommand<ItemTreeViewGenerationDocument> _isUnCheckedCommand;

        /// <summary>
        /// Gets the IsUnCheckedCommand.
        /// </summary>
        public RelayCommand<ItemTreeViewGenerationDocument> IsUnCheckedCommand
        {
            get
            {
                return _isUnCheckedCommand
                    ?? (_isUnCheckedCommand = new RelayCommand<ItemTreeViewGenerationDocument>(ExecuteIsUnCheckedCommand));
            }
        }

        /// <summary>
        /// Method to invoke when the IsUnCheckedCommand command is executed.
        /// </summary>
        protected void ExecuteIsUnCheckedCommand(ItemTreeViewGenerationDocument item)
        {
            // Unticking a hypothesis clears all of its sections, disabled ones included. Unticking
            // a section leaves its hypothesis ticked.
            if (item.Niveau == 0)
            {
                foreach (var sub in TreeViewItems.FirstOrDefault(obj => obj == item).SubItems)
                {
                    sub.IsChecked = false;
                }
            }
        }

        /// <summary>
        /// The <see cref="ListActionsToolBarDocument" /> property's name.
        /// </summary>
        public const string ListActionsToolBarDocumentPropertyName = "ListActionsToolBarDocument";

        /// <summary>
        /// Actions shown on the document list toolbar; SetToolBarDocumentListActions replaces it.
        /// </summary>
        private List<ActionBaseType> actionBaseTypes = new List<ActionBaseType>();

        /// <summary>
        /// Sets and gets the ListActionsToolBarDocument property.
        /// Changes to that property's value raise the PropertyChanged event. 
        /// </summary>
        public List<ActionBaseType> ListActionsToolBarDocument
        {
            get => actionBaseTypes;

            set
            {
                if (actionBaseTypes == value)
                {
                    return;
                }

                actionBaseTypes = value;
                RaisePropertyChanged(ListActionsToolBarDocumentPropertyName);
            }
        }

        /// <summary>
        /// The <see cref="SupprimerCommand" /> property's name.
        /// </summary>
        public const string SupprimerCommandPropertyName = "SupprimerCommand";

        private RelayCommand<ContentItem> _supprimerCommand;

        /// <summary>
        /// Gets the SupprimerCommand.
        /// </summary>
        public RelayCommand<ContentItem> SupprimerCommand
        {
            get
            {
                return _supprimerCommand
                    ?? (_supprimerCommand = new RelayCommand<ContentItem>((ContentItem contentItem) =>
                    {

                        // Passes the clicked list item on to ExecuteSupprimerCommand.
                        ExecuteSupprimerCommand(contentItem);
                    }));
            }
        }

        /// <summary>
        /// Method to invoke when the SupprimerCommand command is executed.
        /// </summary>
        protected void ExecuteSupprimerCommand(ContentItem contentItem)
        {
            try
            {
                // The list item's Document is used only as a key: the stored record is looked up
                // by client, study and file name.
                Document documentTemp = (Document)contentItem.AttachedObject;
                Document doc = _dataService.GetAllDocuments().FirstOrDefault(doc1 => doc1.IdClient == documentTemp.IdClient && doc1.IdEtude == documentTemp.IdEtude && doc1.NomDocument == documentTemp.NomDocument);


                // The lookup happens before the confirmation is shown. Answering No still reloads
                // the list.
                var resultMessageBox = _dialogService.ShowMessageBox(this, "Êtes-vous sûr de vouloir supprimer ce document ? ", "Confirmation de suppression", MessageBoxButton.YesNo);

                if (resultMessageBox == MessageBoxResult.Yes)
                {
                    // When a record exists but its file is gone from disk, only the record is
                    // removed. In every other case the document service handles the removal.
                    if (doc != null && !File.Exists(doc.NomDocument))
                    {
                        _dataService.SupprimerDocument(doc);
                    }
                    else
                    {
                        _documentService.SupprimerDocument(doc);
                    }
                }
                // Reloads the study's documents after the attempt. This is skipped if an exception
                // is thrown above.
                var listBoxItems = new ObservableCollection<Document>(_dataService.GetAllDocuments().Where(obj => obj.IdEtude == Item.Id));
                ListDocuments = listBoxItems;
            }
            catch (FileNotFoundException e)
            {
                // A missing file during removal falls back to deleting the record attached to the
                // list item.
                LogHelper.MessageError(e);
                Document documentTemp = (Document)contentItem.AttachedObject;
                _dataService.SupprimerDocument(documentTemp);
            }
            catch (IOException e)
            {
                LogHelper.MessageError(e);
                // Other I/O errors are reported with the in-use message, and nothing more is
                // removed.
                _dialogService.ShowMessageBox(this,
                    "Le document ne peut pas être supprimé car il est déjà utilisé. Veuillez vérifier qu'il n'est pas ouvert puis recommencer.", "Accès au fichier impossible", MessageBoxButton.OK);
            }
            catch (Exception e)
            {
                // Any other failure is only logged; the user sees nothing.
                LogHelper.MessageError(e);
            }
        }

        protected void SetToolBarDocumentListActions()
        {
            // A single delete button bound to SupprimerCommand, rebuilt by NavigateLoaded on every
            // load.
            ListActionsToolBarDocument = new List<ActionBaseType>
            {

                new EmbeddedActionButtonType
                {
                    ButtonText = "Supprimer Document", ButtonIcon = FontWelvovoIconEnum.LocalPoubelleSimple,
                    ButtonCommand = SupprimerCommand
                }

            };
        }

        /// <summary>
        /// Sauvegardes the in database bdd.
        /// </summary>
        /// <param name="destinationFile">The destination file.</param>
        protected void SauvegarderDocEnBase(string destinationFile)
        {
            try
            {
                // The extension comparison is exact and case-sensitive. ".PDF" or an unlisted
                // extension keeps the enum's default value.
                string extension = Path.GetExtension(destinationFile);
                ETypesDeDocument typeDeDocument = default(ETypesDeDocument);
                if (extension == ".pdf")
                {
                    typeDeDocument = ETypesDeDocument.TypePdfComp;
                }
                if (extension == ".docx")
                {
                    typeDeDocument = ETypesDeDocument.TypeWordComp;
                }
                if (extension == ".xlsx")
                {
                    typeDeDocument = ETypesDeDocument.TypeExcel;
                }
                if (extension == ".csv")
                {
                    typeDeDocument = ETypesDeDocument.TypeCsv;
                }

                // Imported records carry a UTC creation time and no hypothesis Id, unlike
                // generated ones, which use local time and the current hypothesis.
                Document doc = new Document { NomDocument = destinationFile, DateCreation = DateTime.UtcNow, IdEtude = Item.Id, IdClient = Item.IdClient, TypeDoc = (int)typeDeDocument };
                _dataService.SauvegarderDocument(doc);

                RefreshListeDocuments();
            }
            catch (Exception e)
            {
                // Failures are logged and tracked but not rethrown, so a copied file can stay in
                // the reports folder without a record.
                LogHelper.MessageError(e);
                App.InsightHelper.TrackNonFatalExceptions(e);
            }
        }

        /// <summary>
        /// Refreshes the liste documents.
        /// </summary>
        protected void RefreshListeDocuments()
        {
            // Loads all documents and keeps those of the current study. Assigning a new collection
            // instance makes the setter raise a change.
            var listBoxItems = new ObservableCollection<Document>(_dataService.GetAllDocuments().Where(obj => obj.IdEtude == Item.Id));
            ListDocuments = listBoxItems;
        }

        public override void NavigateLoaded()
        {
            // Clears toolbar actions left by the previous page; this page shows
            // ListActionsToolBarDocument instead.
            NavigationService.Instance.ToolBarActions = null;

            // The order matters. Templates must exist before the first is selected, images before
            // one is chosen, and the tree must be filled before the three-hypothesis limit is
            // applied.
            CreateListModele();

            ListePageGarde = GetImagesPageDeGarde();

            // Preselects the image whose path matches the user's saved one. Otherwise it takes the
            // first entry, which is "aucune" when no image files were found.
            if (!string.IsNullOrEmpty(ListePageGarde.FirstOrDefault(img => img.Chemin == NavigationService.Instance.GetUser().PathImageDeGarde)?.Libelle))
                ImageDeGardeSelectionnee = ListePageGarde.FirstOrDefault(img => img.Chemin == NavigationService.Instance.GetUser().PathImageDeGarde).Libelle;
            else
                ImageDeGardeSelectionnee = ListePageGarde.FirstOrDefault().Libelle;
            // Sets the path property explicitly so its change notification fires, since the label
            // setter writes only the field.
            CheminImageDeGardeSelectionnee = ListePageGarde.FirstOrDefault(img => img.Libelle == ImageDeGardeSelectionnee).Chemin;

            // ModeleSelectionne is null if CreateListModele leaves the list empty.
            ModeleSelectionne = ListModele.FirstOrDefault();

            // A fresh collection on each load, so hypotheses are not added twice when the page is
            // revisited.
            TreeViewItems = new ObservableCollection<ItemTreeViewGenerationDocument>();
            PopulateTree();
            NomDocument = string.Empty;
            var listBoxItems = new ObservableCollection<Document>(_dataService.GetAllDocuments().Where(obj => obj.IdEtude == Item.Id));
            ListDocuments = listBoxItems;

            SetToolBarDocumentListActions();
            // Unticks hypotheses past the third in TreeViewItems and in ListOfListCheckBoxItems
            // when four or more are ticked.
            VerifierNbreHypotheseCochees();
            // When the edition-limit flag is false, the tooltip is shown and the user is warned
            // once per load. Creation is not blocked here.
            if (!CanExecuteCreerDocumentCommand)
            {
                ToolTipCreationDocumentVisibility = true;
                _dialogService.ShowMessageBox(
                    this, "Vous avez atteint le nombre d'éditions autorisées annuellement pour votre contrat. Vous n'êtes plus autorisé à éditer un nouveau rapport avec votre contrat actuel. En cas de besoin, veuillez vous rapprocher de votre délégué commercial chez Welvovo.", "",
                    MessageBoxButton.OK);
            }
            else
            {

                ToolTipCreationDocumentVisibility = false;
            }

            // The base handler runs last, after all lists are in place.
            base.NavigateLoaded();
        }

        /// <summary>
        /// Récupérer la liste des images contenues dans le répertoire Rapports/SR/img
        /// </summary>
        /// <returns></returns>
        private List<ImageDeGarde> GetImagesPageDeGarde()
        {
            // The folder is relative to the application base directory. GetFiles throws when the
            // folder does not exist.
            DirectoryInfo di = new DirectoryInfo(AppDomain.CurrentDomain.BaseDirectory + "/Rapports/SR/img");
            // Keeps files whose name contains "SR" (case-sensitive), in the order the file system
            // returns them.
            IEnumerable<FileInfo> fileInfosSR = di.GetFiles().Where(fileInfo => fileInfo.Name.Contains("SR"));

            List<ImageDeGarde> imagesGarde = new List<ImageDeGarde>();

            foreach (var fileInfo in fileInfosSR)
            {
                imagesGarde.Add(new ImageDeGarde
                {
                    Libelle = fileInfo.Name,
                    Chemin = fileInfo.FullName
                });
            }

            // The "aucune" entry is always added last, with an empty path.
            imagesGarde.Add(new ImageDeGarde
            {
                Libelle = "aucune",
                Chemin = String.Empty
            });


            return imagesGarde.ToList();
        }


        /// <summary>
        /// Vérifier si le nombre d'hypothèses cochés a l'intérieur de la treeview est supérieur à  3.
        /// </summary>
        protected void VerifierNbreHypotheseCochees()
        {
            // Example: with five hypotheses and four ticked, the count is 4, so the items at
            // indexes 3 and 4 are unticked and only the first three positions can stay ticked.
            // With three or fewer ticked, nothing changes.
            if (TreeViewItems.Count(obj => obj.IsChecked == true) >= 4)
            {
                for (int i = 3; i < TreeViewItems.Count; i++)
                {
                    TreeViewItems[i].IsChecked = false;
                    ListOfListCheckBoxItems.First(obj => obj.Id == TreeViewItems[i].Id).IsChecked = false;
                }
            }
        }

        /// <summary>
        /// Peuple la tree view
        /// </summary>
        public void PopulateTree()
        {
            // With no hypotheses the tree stays empty and ListOfListCheckBoxItems keeps its
            // previous value.
            if (Item.Hypothese.Any())
            {
                // Hypotheses are ordered by Id, so the displayed number follows Id order. Example:
                // Ids 7, 12 and 30 are shown as Hypothèse 1, 2 and 3.
                var listeHypothesePopulateTree = Item.Hypothese.OrderBy(obj => obj.Id).ToList();

                ObservableCollection<ObjectOfListForCheckbox> listeOfListItems = new ObservableCollection<ObjectOfListForCheckbox>();

                for (int i = 0; i < listeHypothesePopulateTree.Count; i++)
                {
                    //Populate TreeView
                    var itemTree = new ItemTreeViewGenerationDocument { Id = Convert.ToInt32(listeHypothesePopulateTree.ElementAt(i).Id), Header = "Hypothèse " + (i + 1) + " : " + listeHypothesePopulateTree.ElementAt(i).Nom, IsChecked = true, Tag = Convert.ToInt32(listeHypothesePopulateTree.ElementAt(i).Id) };

                    // Each node starts ticked. The subclass adds its sections, using a 1-based
                    // number that matches the position count in SauvegarderItemsUserSelectionnes.
                    // Item.Mission must have a value here.
                    PopulateSubItems(itemTree, i + 1, (EMission)Item.Mission.Value);
                    TreeViewItems.Add(itemTree);
                }

                foreach (var itemTree in TreeViewItems)
                {
                    // Makes sure any hypothesis with a ticked section is itself ticked.
                    if (itemTree.SubItems.Any(el => el.IsChecked))
                    {
                        itemTree.IsChecked = true;
                    }

                    // Builds the view-facing copy of each node, with its sections converted by
                    // ConversionHelper. The Ids are carried over so RebuildOfTreeViewItems can
                    // match them back.
                    var newSubItemList = new ObservableCollection<ListCheckBoxItem>(ConversionHelper.ConvertToListCheckBoxItems(itemTree));

                    ObjectOfListForCheckbox objectOfListForCheckbox = new ObjectOfListForCheckbox
                    {
                        Id = itemTree.Id,
                        Ordre = itemTree.Ordre,
                        Libelle = itemTree.Header,
                        SubItems = newSubItemList,
                        IsChecked = itemTree.IsChecked,
                        IsEnabled = itemTree.IsEnabled,
                    };
                    listeOfListItems.Add(objectOfListForCheckbox);
                }

                // The whole list is assigned once at the end, so the view is notified a single
                // time.
                ListOfListCheckBoxItems = listeOfListItems;
            }
        }

        /// <summary>
        /// Sauvegardes the items user selectionnes.
        /// </summary>
        /// <param name="TreeViewItems">The tree view items.</param>
        protected void SauvegarderItemsUserSelectionnes(ObservableCollection<ItemTreeViewGenerationDocument> TreeViewItems)
        {
            try
            {
                // Tick states from the view-facing lists are copied into TreeViewItems first, so
                // what is saved matches the screen.
                RebuildOfTreeViewItems();
                // All of the user's previous items are deleted before the new selection is
                // written, so the stored set is replaced rather than merged.
                _dataService.SupprimerAllItemsUser(NavigationService.Instance.GetUser().Id);
                // numHypothese counts every hypothesis by position, ticked or not. Sections of the
                // third node are stored with 3 even when the second node is unticked.
                int numHypothese = 0;
                foreach (var parent in TreeViewItems)
                {
                    numHypothese++;
                    if (parent.IsChecked)
                    {
                        foreach (var sub in parent.SubItems)
                        {
                            if (sub.IsChecked)
                            {
                                // Stores the section Id, its hypothesis position and its order for
                                // the current user.
                                ItemsUser item = new ItemsUser() { IdUser = NavigationService.Instance.GetUser().Id, IdItemTreeView = sub.Id, IdHypothese = numHypothese, Ordre = sub.Ordre };
                                _dataService.SauvegarderItemsUser(item);
                            }
                        }
                    }
                }
            }
            catch (Exception e)
            {
                // Failures are logged and tracked but not rethrown, so generation continues with
                // whatever was saved.
                LogHelper.MessageError(e);
                App.InsightHelper.TrackNonFatalExceptions(e);
            }
        }

        private void RebuildOfTreeViewItems()
        {


            foreach (var treeViewItem in TreeViewItems)
            {
                // Matches by Id. Every node and section must have an entry in
                // ListOfListCheckBoxItems, because a null from FirstOrDefault is dereferenced
                // directly.
                treeViewItem.IsChecked =
                    ListOfListCheckBoxItems.FirstOrDefault(obj => obj.Id == treeViewItem.Id).IsChecked;

                foreach (var subItem in treeViewItem.SubItems)
                {
                    subItem.IsChecked = ListOfListCheckBoxItems.FirstOrDefault(obj => obj.Id == treeViewItem.Id).SubItems
                        .FirstOrDefault(si => si.Id == subItem.Id).IsChecked;
                }
            }
        }

        /// <summary>
        /// Checks the if file exist.
        /// </summary>
        /// <param name="outputFileNamePdf">The output file name PDF.</param>
        /// <param name="doc">The document.</param>
        protected void CheckIfFileExist(string outputFileNamePdf, Document doc)
        {
            // Acts only when a file already exists at the PDF path; at this point doc names that
            // PDF. Failures are logged and tracked so that generation continues.
            if (File.Exists(outputFileNamePdf))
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

        /// <summary>
        /// Adds all the items checked in a list
        /// </summary>
        /// <param name="listeItemsHypothesesSelectionnes">List of item</param>
        protected void AddItemChecked(List<ItemTreeViewGenerationDocument> listeItemsHypothesesSelectionnes)
        {
            // Adds only ticked hypothesis nodes, in tree order, to the caller's list; sections are
            // not added separately.
            foreach (var item in TreeViewItems)
            {
                if (item.IsChecked)
                {
                    listeItemsHypothesesSelectionnes.Add(item);
                }
            }
        }

        /// <summary>
        /// Empty by default. Overrides write the HTML for the given hypotheses from
        /// modeleNameInAssembly and must leave the written path in doc.NomDocument for the steps
        /// that follow.
        /// </summary>
        public virtual void SauvegarderDocHtml(Document doc, string modeleNameInAssembly, List<ItemTreeViewGenerationDocument> listeItemsHypothesesSelectionnes, bool brut)
        {
        }

        /// <summary>
        /// Virtual method from : void AddSubItem(ItemTreeViewGenerationDocument itemTree,int numHypothese,List<ItemsUser> listeItemsUser, bool isCERChekacble, bool isRVCCheckable, bool isRachatCheckable, bool isRetProgCheckable, ItemTreeViewGenerationDocument item)
        /// </summary>
        public virtual void AddSubItem(ItemTreeViewGenerationDocument itemTree, int numHypothese, List<ItemsUser> listeItemsUser, bool isCERChekacble, bool isRVCCheckable, bool isRachatCheckable, bool isRetProgCheckable, ItemTreeViewGenerationDocument item)
        {
        }

        /// <summary>
        /// Virtual method from :void AddSubItem(ItemTreeViewGenerationDocument itemTree, int numHypothese, List<ItemsUser> listeItemsUser, ItemTreeViewGenerationDocument subItem, bool isCheckable)
        /// </summary>
        public virtual void AddSubItem(ItemTreeViewGenerationDocument itemTree, int numHypothese, List<ItemsUser> listeItemsUser, ItemTreeViewGenerationDocument subItem, bool isCheckable)
        {
        }
    }
}
