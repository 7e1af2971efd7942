/*
 * Drives the retirement-strategy report screen for one study (Etude) received on navigation.
 * Opening the screen adds any files found in the custom-reports folder as templates and builds,
 * for each scenario, a tree of report sections whose enabled and checked state comes from the
 * user's saved choices, the scenario's answers and files already on disk. Picking a template
 * decides whether the output is HTML or Word with logo. Creating a document first checks the
 * user's report quota; HTML output is then written to the reports Temp folder next to a copy of
 * the report assets, recorded in the database, and announced by a notification.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.IO;
using System.Linq;
using System.Text;
using System.Windows;
using System.Windows.Media;
using Welvovo.Controls.Base;
using Welvovo.Controls.Base.Extensions;
using Welvovo.Controls.VNext.ControlesUtilisateur.Models;
using Welvovo.Model.DocumentModels;
using Welvovo.Model.Entity;
using GalaSoft.MvvmLight.Command;
using HtmlAgilityPack;
using Microsoft.ApplicationInsights.DataContracts;
using Microsoft.EntityFrameworkCore.Storage;
using MvvmDialogs;
using Syncfusion.DocIO;
using Syncfusion.DocIO.DLS;
using TortaTix.Wpf.Helpers;
using TortaTix.Wpf.Navigation;
using TortaTix.Wpf.Services.Implementations;
using TortaTix.Wpf.Services.Interfaces;
using TortaTix.Wpf.ViewModels.AbstractViewModels;
using DevExpress.Mvvm.Native;

namespace TortaTix.Wpf.ViewModels
{
    public class GenerationDocumentViewModel : AbstractGenerationDocumentViewModel
    {
        private readonly INotificationService _notificationService;
        private readonly IDataService _dataService;
        private readonly IDocumentService _documentService;

        #region ListItemsCheckBox

        /// <summary>
        /// The <see cref="ListItemsCheckBox" /> property's name.
        /// </summary>
        public const string ListItemsCheckBoxPropertyName = "ListItemsCheckBox";

        private List<ListCheckBoxItem> _listItemsCheckBox;

        /// <summary>
        /// Gets the ListItemsCheckBox property.
        /// </summary>
        public List<ListCheckBoxItem> ListItemsCheckBox
        {
            get
            {
                return _listItemsCheckBox;
            }

            set
            {
                if (_listItemsCheckBox == value)
                {
                    return;
                }

                _listItemsCheckBox = value;
                RaisePropertyChanged(ListItemsCheckBoxPropertyName);
            }
        }

        #endregion

        #region RadioButtonWordVisibility

        /// <summary>
        /// The <see cref="RadioButtonWordVisibility" /> property's name.
        /// </summary>
        public const string RadioButtonWordVisibilityPropertyName = "RadioButtonWordVisibility";

        private Visibility _radioButtonWordVisibility;

        /// <summary>
        /// Gets the RadioButtonWordVisibility property.
        /// </summary>
        public Visibility RadioButtonWordVisibility
        {
            get
            {
                return _radioButtonWordVisibility;
            }
            set
            {
                if (_radioButtonWordVisibility == value)
                {
                    return;
                }

                _radioButtonWordVisibility = value;
                RaisePropertyChanged(RadioButtonWordVisibilityPropertyName);
            }
        }


        #endregion



        /// <summary>
        /// Chooses the output format from the template label: the four built-in labels give HTML
        /// only, and any other label (such as a custom file) gives Word with logo, with the format
        /// radio buttons shown or hidden to match. Setting null leaves format and visibilities
        /// unchanged but still raises the change notification.
        /// </summary>
        public override Modele ModeleSelectionne
        {
            get
            {
                return _modeleSelectionne;
            }

            set
            {
                if (_modeleSelectionne == value)
                {
                    return;
                }

                _modeleSelectionne = value;


                if (_modeleSelectionne != null)
                {
                    if (_modeleSelectionne.Libelle == "Modèle rapport stratégie retraite Welvovo" || _modeleSelectionne.Libelle == "Modèle données saisies" || _modeleSelectionne.Libelle == "Modèle rapport stratégie retraite brut" ||
                        _modeleSelectionne?.Libelle == "Modèle rapport stratégie retraite personnalisé")
                    {
                        RadioButtonHtmlVisibility = Visibility.Visible;
                        RadioButtonWordVisibility = Visibility.Collapsed;
                        TypeDocument = ETypesDeDocument.HTMLSR;
                    }
                    else
                    {
                        RadioButtonHtmlVisibility = Visibility.Collapsed;
                        RadioButtonWordVisibility = Visibility.Visible;
                        TypeDocument = ETypesDeDocument.WordAvecLogo;
                    }
                }

                RaisePropertyChanged(ModeleSelectionnePropertyName);
            }
        }

        public GenerationDocumentViewModel(IDialogService dialogService, INotificationService notificationService,
            IDataService dataService, IMoteurHtmlService moteurHTMLService, IDocumentService documentService) : base(
            dialogService, notificationService, dataService, moteurHTMLService, documentService)
        {
            _notificationService = notificationService;
            _dataService = dataService;
            _documentService = documentService;
        }

        public override void NavigateLoaded()
        {
            App.InsightHelper.TrackPageView(new PageViewTelemetry("GenerationDocumentSR"));

            base.NavigateLoaded();

            // Each file in the custom-reports folder becomes a template whose label is the file
            // name without its extension and whose path is its full path, which AddModelePath
            // later returns unchanged. A missing folder simply adds nothing.
            var directoryInfoPerso = new DirectoryInfo(Path.Combine(System.AppDomain.CurrentDomain.BaseDirectory + @"\Rapports\RapportsPersonnalises"));
            if (directoryInfoPerso.Exists)
            {
                var dirFiles = directoryInfoPerso.GetFiles();
                if (dirFiles != null && dirFiles.Any())
                {
                    foreach (var file in dirFiles)
                    {
                        ListModele.Add(new Modele { Libelle = Path.GetFileNameWithoutExtension(file.Name), Chemin = file.FullName });
                    }
                }
            }

            ViewModelLocator.SyntheseVM.PreparationRubriquesRetraiteProgressive();
        }

        /// <summary>
        /// Starts the template list with the single built-in HTML template; custom templates are
        /// appended to this list later in NavigateLoaded.
        /// </summary>
        public override void CreateListModele()
        {
            ListModele = new List<Modele>
            {
                new Modele { Libelle = "Modèle rapport stratégie retraite Welvovo", Chemin = @"\RapportsHTML\SR\RapportSR.html" }
            };
        }

        /// <summary>
        /// Fills one scenario's node (itemTree.Tag is the scenario id) with the SR sections.
        /// Availability flags are computed once here and passed to AddSubItem, which uses them to
        /// override the checked state of the gated sections.
        /// </summary>
        public override void PopulateSubItems(ItemTreeViewGenerationDocument itemTree, int numHypothese, EMission mission)
        {
            List<ItemsUser> listItemsUser = _dataService.GetAllItemsUser();


            // Sections are taken in Niveau then Ordre order, but the final collection is re-sorted
            // by Ordre alone at the end.
            var subItemsSource = _dataService.GetAllItemsTreeViewGenerationDocument().Where(obj => obj.Mission == (int)EMission.SR).OrderBy(obj => obj.Niveau).ThenBy(obj => obj.Ordre);

            var path = @"/Temp/CER/";

            var dirInfo = new DirectoryInfo(App.PathRapports + path);

            var CERCheckbable = false;
            var isRVCCheckable = false;
            var isRetProgCheckable = false;

            // The CER section needs an image named after the client id, study id and scenario id,
            // e.g. client 12, study 40, scenario 3 gives CER.12.40.3.png in Temp/CER.
            var pathImg = $@"{dirInfo.FullName}\CER.{Item.IdClient}.{Item.Id}.{itemTree.Tag}.png";
            var hypB = Item.Hypothese?.FirstOrDefault(hyp => hyp.Id == itemTree.Tag);
            var repCy1919 = hypB?.Reponses?.FirstOrDefault(rep => rep.IdHypothese == itemTree.Tag && rep.CodeQuestion == 1919);
            var hypC = Item.Hypothese?.FirstOrDefault(hyp => hyp.Id == itemTree.Tag);
            var repCy1682 = hypC?.Reponses?.FirstOrDefault(rep => rep.IdHypothese == itemTree.Tag && rep.CodeQuestion == 1682);
            var hypD = Item.Hypothese?.FirstOrDefault(hyp => hyp.Id == itemTree.Tag);
            var repCy1683 = hypD?.Reponses?.FirstOrDefault(rep => rep.IdHypothese == itemTree.Tag && rep.CodeQuestion == 1683);
            var hypE = Item.Hypothese?.FirstOrDefault(hyp => hyp.Id == itemTree.Tag);
            var repCy1684 = hypE?.Reponses?.FirstOrDefault(rep => rep.IdHypothese == itemTree.Tag && rep.CodeQuestion == 1684);

            string pathRachat = Path.Combine(App.PathRapports, "Rachat");

            var hypProg = Item.Hypothese?.FirstOrDefault(hyp => hyp.Id == itemTree.Tag);
            // Unlike the lookups above, this answer is matched on question code only, not on the
            // scenario id.
            var repCahierProg = hypProg?.Reponses?.FirstOrDefault(rep => rep.CodeQuestion == 1899)?.Valeur;

            // The buy-back section is offered when answer 1899 exists, is not "0", and some file
            // in the Rachat folder has the scenario id as the hypothesis part of its name, as in
            // GraphRachatTaux.42.7.3.png for scenario 3.
            bool isRachatCheckable = repCahierProg != null && repCahierProg != "0" && Directory.Exists(pathRachat) && Directory.GetFiles(pathRachat).Any(fi => Path.GetFileName(fi).Split('.').ElementAtOrDefault(3) == itemTree.Tag.ToString());

            if (Directory.Exists(dirInfo.FullName) && File.Exists(pathImg))
            {
                CERCheckbable = true;
            }

            if (repCy1919 != null)
            {
                if (repCy1919.Valeur == "Oui")
                {
                    isRetProgCheckable = true;
                }
            }

            foreach (var item in subItemsSource)
            {
                // Any "Oui" among answers 1682, 1683 and 1684 makes the RVC section available.
                isRVCCheckable = CheckRVC(repCy1682, repCy1683, repCy1684);


                // Section 4 is never added to the tree.
                if (item.Id == 4)
                {
                    continue;
                }

                AddSubItem(itemTree, numHypothese, listItemsUser, CERCheckbable, isRVCCheckable, isRachatCheckable, isRetProgCheckable, item);
            }

            // A new collection replaces SubItems, so the ordered result reaches bindings as a new
            // instance.
            itemTree.SubItems = new ObservableCollection<ItemTreeViewGenerationDocument>(itemTree.SubItems.OrderBy(obj => obj.Ordre));
        }

        /// <summary>
        /// Returns true as soon as one of the three answers exists with the exact value "Oui";
        /// missing answers count as no.
        /// </summary>
        private static bool CheckRVC(ReponseHypothese reponseQ1682, ReponseHypothese reponseQ1683,
            ReponseHypothese reponseQ1684)
        {
            if (reponseQ1682 != null && reponseQ1682.Valeur == "Oui" ||
                reponseQ1683 != null && reponseQ1683.Valeur == "Oui" ||
                reponseQ1684 != null && reponseQ1684.Valeur == "Oui")
            {
                return true;
            }

            return false;
        }


        /// <summary>
        /// Copies a template section into the scenario node. If the user has saved any choices for
        /// this scenario, only sections saved for it start checked; with no saved choices, every
        /// section starts checked.
        /// </summary>
        public override void AddSubItem(ItemTreeViewGenerationDocument itemTree, int numHypothese, List<ItemsUser> listeItemsUser, bool isCERChekacble, bool isRVCCheckable, bool isRachatCheckable, bool isRetProgCheckable, ItemTreeViewGenerationDocument item)
        {
            bool isChecked;

            if (listeItemsUser.Any(obj => obj.IdHypothese == numHypothese))
            {
                isChecked = listeItemsUser.Any(obj => obj.IdItemTreeView == item.Id && obj.IdHypothese == numHypothese);
            }
            else
            {
                isChecked = true;
            }

            var subItem = new ItemTreeViewGenerationDocument()
            {
                Id = item.Id,
                Tag = item.Tag,
                Header = item.Header,
                IsChecked = isChecked,
                Niveau = item.Niveau,
                Ordre = item.Ordre,
                Mission = item.Mission
            };

            // Sections 6 to 9 are also gated: their enabled and checked state both take the
            // matching availability flag, overriding the saved choice. An unavailable section is
            // therefore always unchecked and cannot be ticked.
            if (subItem.Id == 6)
            {
                subItem.IsEnabled = isCERChekacble;
                subItem.IsChecked = isCERChekacble;
            }

            if (subItem.Id == 7)
            {
                subItem.IsEnabled = isRVCCheckable;
                subItem.IsChecked = isRVCCheckable;
            }

            if (subItem.Id == 8)
            {
                subItem.IsEnabled = isRachatCheckable;
                subItem.IsChecked = isRachatCheckable;
            }
            if (subItem.Id == 9)
            {
                subItem.IsEnabled = isRetProgCheckable;
                subItem.IsChecked = isRetProgCheckable;
            }

            itemTree.SubItems.Add(subItem);
        }


        /// <summary>
        /// Item must be set first, because NavigateLoaded and the tree building read the study and
        /// its scenarios. The header is then switched to the SR mission's look and title
        /// before loading.
        /// </summary>
        public override void OnNavigateTo(NavigationEventArgs argument)
        {
            Item = (Etude)argument.Parameter;

            NavigationService.Instance.TuileFicheClientVisibility = Visibility.Visible;
            NavigationService.Instance.TextBoxSearchVisibility = Visibility.Collapsed;
            NavigationService.Instance.TitreMarginLeft = new Thickness(80, 30, 0, 0);
            NavigationService.Instance.UpdateTitleForeground(new SolidColorBrush((Color)ColorConverter.ConvertFromString("#11B1A9")));
            NavigationService.Instance.VisibilityIconSRem = Visibility.Visible;
            NavigationService.Instance.TitleIcon = "\uF277";
            NavigationService.Instance.Title = EMission.SR.GetDescription();

            NavigateLoaded();
            base.OnNavigateTo(argument);
        }

        public override void OnNavigateFrom()
        {
            base.OnNavigateFrom();
        }

        /// <summary>
        /// Refreshes the limit state of every software entry that has a non-zero report maximum,
        /// then reads the SR entry. When its limit is reached, the command is disabled, the
        /// explanatory tooltip is shown, and no document is generated. Otherwise both are reset and
        /// generation proceeds in the base class.
        /// </summary>
        public override void ExecuteCreerDocumentCommand()
        {
            User user = NavigationService.Instance.GetUser();

            user.Logiciel.Where(log => log.NombreRapportsMax != 0)
            .ForEach(log =>
            {
                ViewModelLocator.AccueilVM.AppliquerLimite(log, log.NombreRapportsMax);
            });
            var logiciel = user.Logiciel.FirstOrDefault(log => log.MissionType == EMission.SR);
            if (logiciel.LimiteAtteinte)
            {
                CanExecuteCreerDocumentCommand = false;
                ToolTipCreationDocumentVisibility = true;
                return;
            }
            CanExecuteCreerDocumentCommand = true;
            ToolTipCreationDocumentVisibility = false;

            base.ExecuteCreerDocumentCommand();
        }

        /// <summary>
        /// Maps the selected template to its source: the two built-in templates give embedded
        /// resource names, and every other template gives its stored path. The label test for
        /// "brut" runs first and sets the brut flag, so any label containing that word takes the
        /// raw template regardless of the other checks.
        /// </summary>
        public override string AddModelePath(ref bool brut)
        {
            string pathToInput;
            if (ModeleSelectionne.Libelle.Contains("brut"))
            {
                pathToInput = "TortaTix.Wpf.Rapports.ModeleRapportBrut.html";
                brut = true;
            }
            else if (ModeleSelectionne.Libelle == "Modèle rapport stratégie retraite Welvovo")
            {
                pathToInput = @"TortaTix.Wpf.Rapports.SR.RapportSR.html";
        
            }
            else
            {
                pathToInput = ModeleSelectionne.Chemin;
            }
            
            return pathToInput;
        }

        /// <summary>
        /// Saves the Word document in the requested format. If the file cannot be written, for
        /// example because it is open elsewhere, a second save is attempted under a changed name,
        /// which is returned through outputFileName so the caller records the name actually
        /// written.
        /// </summary>
        public void SauvegarderWordDocumentPourAffichage(WordDocument document, string pathRacine, ref string outputFileName,
            FormatType typeDeDoc)
        {
            try
            {
                document.Save(outputFileName, typeDeDoc);
            }
            catch (IOException)
            {
                var files = Directory.GetFiles(Path.Combine(pathRacine, "Temp"),
                    Path.GetFileNameWithoutExtension(outputFileName) + "*" + Path.GetExtension(outputFileName));

                var extension = Path.GetExtension(outputFileName);
                var lastIndex = 1;
                foreach (var file in files)
                {
                    _ = int.TryParse(file[file.Length - (extension.Length + 1)].ToString(),
                        out int lastCharacter);
                    if (lastCharacter > lastIndex)
                    {
                        lastIndex = lastCharacter;
                    }
                }

                // Inserts the next free index before the extension: Rapport.docx
                // becomes Rapport2.docx, then Rapport3.docx.
                outputFileName = outputFileName.Insert(outputFileName.Length - extension.Length, (lastIndex + 1).ToString());
                document.Save(outputFileName, typeDeDoc);
            }
        }

        /// <summary>
        /// Records the generated report against the current study and client with a UTC creation
        /// time and the numeric document type. Any failure is logged and tracked but not rethrown,
        /// so report generation continues without the database record.
        /// </summary>
        public void SauvegarderRapportEnBase(string outputFileName, ETypesDeDocument typeDoc)
        {
            try
            {
                Document doc = new Document
                {
                    NomDocument = outputFileName,
                    DateCreation = DateTime.UtcNow,
                    IdEtude = Item.Id,
                    IdClient = Item.IdClient,
                    TypeDoc = ((int)typeDoc)
                };

                _dataService.SauvegarderDocument(doc);
            }
            catch (Exception ex)
            {
                LogHelper.MessageError(ex);
                App.InsightHelper.TrackNonFatalExceptions(ex);
            }
        }

        /// <summary>
        /// Builds a default name from the template file name, client id and study id when none was
        /// entered. Worked example: path ModeleSR.html, client 12, study 40 gives ModeleSR_12_40,
        /// and the leading six characters "Modele" are then dropped, giving SR_12_40.
        /// </summary>
        public override void AddFileNameIfEmpty()
        {
            if (string.IsNullOrEmpty(NomDocument))
            {
                NomDocument =
                $"{Path.GetFileNameWithoutExtension(ModeleSelectionne.Chemin)}_{Item.IdClient}_{Item.Id}";
                if (NomDocument.StartsWith("Modele"))
                {
                    var position = NomDocument.Length - 6;
                    var substring = NomDocument.Substring(6, position);
                    NomDocument = substring;
                }
            }
        }

        /// <summary>
        /// Fills the HTML template with the study and the selected sections, then copies the
        /// Rapports\SR folder under the application base directory into Temp so the page's companion
        /// files sit beside it. The output path Temp\&lt;NomDocument&gt;.html is written into doc
        /// before the document service saves it, which means the stored name is the full path.
        /// </summary>
        public override void SauvegarderDocHtml(Document doc, string modeleNameInAssembly, List<ItemTreeViewGenerationDocument> listeItemsHypothesesSelectionnes, bool brut)
        {
            string pathRacine = Path.Combine(App.PathRapports, "Temp");

            var htmlDoc = _documentService.CreerDocumentHtml(modeleNameInAssembly, NomDocument, Item, listeItemsHypothesesSelectionnes, ETypesDeDocument.HTMLSR, brut);


            StringBuilder stringBuilder = new StringBuilder();

            stringBuilder.Append(AppDomain.CurrentDomain.BaseDirectory);
            stringBuilder.Append("\\Rapports\\SR");
            DirectoryInfo source = new DirectoryInfo(stringBuilder.ToString());
            DirectoryInfo target = new DirectoryInfo(pathRacine);

            DocumentsHelpers.CopyDirectory(source, target);


            string outputFileName = Path.Combine(pathRacine.ToString(), NomDocument + ".html");
            doc.NomDocument = outputFileName;

            _documentService.SauvegarderDocumentHtml(htmlDoc, doc);

            _notificationService.Show("Edition nouveau document", $"Edition du rapport {NomDocument} terminée avec succès.", "/TortaTix;component/images/information.png");
        }

        /// <summary>
        /// Delegates to DocumentsHelpers.CopyDirectory, the same routine SauvegarderDocHtml uses
        /// for the report assets.
        /// </summary>
        public static void CopyDirectory(DirectoryInfo source, DirectoryInfo destination)
        {
            DocumentsHelpers.CopyDirectory(source, destination);
        }

    }


}
