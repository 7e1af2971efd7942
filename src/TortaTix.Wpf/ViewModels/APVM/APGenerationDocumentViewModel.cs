/*
 * Builds the report-generation screen for an income-protection audit study by overriding hooks of
 * a shared generation view model. On arrival, the study is stored in Item and the navigation
 * banner is configured. The template list is the embedded standard report plus every file in the
 * custom reports folder. The section tree comes from all tree items of the current mission, and
 * the three chart sections are enabled only when a PNG for this client, study and tree tag is on
 * disk. Creation is refused once the audit software's quota is flagged, and saving renders HTML
 * into a Temp folder that also receives the AP asset files.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.IO;
using System.Linq;
using System.Windows;
using DevExpress.Mvvm.Native;
using TortaTix.Wpf.Helpers;
using TortaTix.Wpf.Navigation;
using TortaTix.Wpf.ViewModels.AbstractViewModels;
using Welvovo.Model.Entity;
using GalaSoft.MvvmLight.Command;
using MvvmDialogs;
using TortaTix.Wpf.Services.Interfaces;
using Welvovo.Controls.VNext.ControlesUtilisateur;
using Welvovo.Model.DocumentModels;
using HtmlAgilityPack;
using Microsoft.ApplicationInsights.DataContracts;
using Color = System.Windows.Media.Color;
using SolidColorBrush = System.Windows.Media.SolidColorBrush;
using Thickness = System.Windows.Thickness;

namespace TortaTix.Wpf.ViewModels.APVM
{
    public class APGenerationDocumentViewModel : AbstractGenerationDocumentViewModel
    {
        /// <summary>
        /// These references are kept here as well as being passed to the base constructor.
        /// </summary>
        private readonly INotificationService _notificationService;
        private readonly IDataService _dataService;
        private readonly IDocumentService _documentService;

        private List<ListOfCheckBox> _listItemsCheckBox = new List<ListOfCheckBox>();
       
        public List<ListOfCheckBox> ListItemsCheckBox
        {
            get => _listItemsCheckBox;
            set
            {
                // This is a reference comparison, so mutating the current list in place raises no
                // notification and bindings will not refresh.
                if (_listItemsCheckBox == value)
                {
                    return;
                }

                _listItemsCheckBox = value;
                RaisePropertyChanged(ListItemsCheckBoxPropertyName);
            }
        }

        /// <summary>
        /// RaisePropertyChanged receives these strings, so they must match the property names
        /// exactly.
        /// </summary>
        public const string ListItemsCheckBoxPropertyName = "ListItemsCheckBox";
        public const string RadioButtonWordVisibilityPropertyName = "RadioButtonWordVisibility";

        private Visibility _radioButtonWordVisibility;
        public Visibility RadioButtonWordVisibility
        {
            get { return _radioButtonWordVisibility; }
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

        public override Modele ModeleSelectionne
        {
            get { return _modeleSelectionne; }
            set
            {
                if (_modeleSelectionne == value)
                {
                    return;
                }

                _modeleSelectionne = value;
                // Choosing any template hides the Word option and forces HTML output. Clearing the
                // selection to null leaves both as they were.
                if (_modeleSelectionne != null)
                {
                    RadioButtonWordVisibility = Visibility.Collapsed;
                    TypeDocument = ETypesDeDocument.TypeHtmlComp;
                }
                RaisePropertyChanged(ModeleSelectionnePropertyName);
            }
        }

        private RelayCommand _goFicheClientCommand;
        public RelayCommand GoFicheClientCommand => _goFicheClientCommand ?? (_goFicheClientCommand = new RelayCommand(ExecuteGoFicheClientCommand));
        /// <summary>
        /// The client is looked up by the study's IdClient and opened without a study.
        /// </summary>
        void ExecuteGoFicheClientCommand()
        {
            var withEtude = false;
            var c = _dataService.GetClient(Item.IdClient);

            NavigationService.Instance.GoFicheClient(_dataService, withEtude, c);

        }
        public APGenerationDocumentViewModel(IDialogService dialogService, INotificationService notificationService, IDataService dataService,
            IMoteurHtmlService moteurHTMLService, IDocumentService documentService) : base(dialogService, notificationService, dataService, moteurHTMLService, documentService)
        {
            _notificationService = notificationService;
            _dataService = dataService;
            _documentService = documentService;
        }

       public override void CreateListModele()
        {
            // The standard template is always first and has a relative path, while custom entries
            // get absolute paths.
            ListModele = new List<Modele>
            {
                new Modele {Libelle = "Modèle rapport audit prévoyance Orvanne", Chemin = "RapportsHTML\\AP\\rapport-audit-prevoyance.html" }
            };

            var rootDirectory = new DirectoryInfo(Path.Combine(AppDomain.CurrentDomain.BaseDirectory + "\\Rapports\\RapportsPersonnalises"));
            if (rootDirectory.Exists)
            {
                // Every file in the folder becomes a template whatever its extension, labelled by
                // its name without extension. If the folder is absent, only the standard template
                // is offered.
                var oo = rootDirectory.GetFiles();
                if (oo != null)
                {
                    if (oo.Any())
                    {
                        foreach (var file in oo)
                        {
                            ListModele.Add(new Modele { Libelle = Path.GetFileNameWithoutExtension(file.Name), Chemin = file.FullName });
                        }
                    }
                }
            }
        }

        public override void PopulateSubItems(ItemTreeViewGenerationDocument itemTree, int numHypothese, EMission mission)
        {

            var listeUserItems = _dataService.GetAllItemsUser();
            // Sections are added in Niveau then Ordre order, but the collection is sorted again by
            // Ordre at the end.
            var listSubItems = _dataService.GetAllItemsTreeViewGenerationDocument()
                .Where(obj => obj.Mission == (int)mission)
                .OrderBy(obj => obj.Niveau)
                .ThenBy(obj => obj.Ordre);
            var directory = @"AuditPrevoyance\";
            var resultsDirectory = new DirectoryInfo(App.PathRapports + directory);
            // Image names embed client id, study id and tree tag. For example, client 7, study 3
            // and tag 2 give GraphIJAP.7.3.2.png in the AuditPrevoyance folder under
            // App.PathRapports.
            var filePathIJ = String.Format(resultsDirectory.FullName + "GraphIJAP.{0}.{1}.{2}.png", Item.IdClient, Item.Id, itemTree.Tag);
            var filePathInvalid = String.Format(resultsDirectory.FullName + "GraphInvalAP.{0}.{1}.{2}.png", Item.IdClient, Item.Id, itemTree.Tag);
            var filePathDC = String.Format(resultsDirectory.FullName + "GraphDCAP.{0}.{1}.{2}.png", Item.IdClient, Item.Id, itemTree.Tag);

            foreach (var subItem in listSubItems)
            {
                // && binds tighter than ||, so ids 11, 12 and 13 each need their own image, id 15
                // is always checkable, and every other id is disabled.
                var checkable =
                    subItem.Id == 11 && File.Exists(filePathIJ)
                    || subItem.Id == 12 && File.Exists(filePathInvalid)
                    || subItem.Id == 13 && File.Exists(filePathDC)
                    || subItem.Id == 15;
                AddSubItem(itemTree, numHypothese, listeUserItems, subItem, checkable);
            }
            // The sort is redone because AddSubItem may overwrite Ordre with the user's saved
            // order. A new collection instance replaces the old one, and it keeps any sub-items
            // added before this call.
            itemTree.SubItems = new ObservableCollection<ItemTreeViewGenerationDocument>(itemTree.SubItems.OrderBy(obj => obj.Ordre));
        }

        public override void AddSubItem(ItemTreeViewGenerationDocument itemTree, int numHypothese, List<ItemsUser> listeItemsUser, ItemTreeViewGenerationDocument subItem, bool isCheckable)
        {


            // An enabled section is pre-checked only if the user saved it for this same hypothesis
            // number. A disabled one is unchecked even when saved.
            if (isCheckable)
            {
                subItem.IsEnabled = true;
                subItem.IsChecked = listeItemsUser.Any(obj => obj.IdItemTreeView == subItem.Id && obj.IdHypothese == numHypothese);
            }
            else
            {
                subItem.IsEnabled = false;
                subItem.IsChecked = false;
            }
            // The saved order applies to disabled sections too. Any guarantees FirstOrDefault
            // finds a match, and with duplicates the first one wins.
            if (listeItemsUser.Any(obj => obj.IdItemTreeView == subItem.Id && obj.IdHypothese == numHypothese))
            {
                subItem.Ordre = listeItemsUser.FirstOrDefault(obj => obj.IdItemTreeView == subItem.Id && obj.IdHypothese == numHypothese).Ordre;
            }
            itemTree.SubItems.Add(subItem);
        }

        /// <summary>
        /// The same embedded resource name is returned whatever brut or the selected template is.
        /// </summary>
        public override string AddModelePath(ref bool brut)
        {
            return "TortaTix.Wpf.Rapports.AP.rapport-audit-prevoyance.html";
        }

        public override void OnNavigateTo(NavigationEventArgs argument)
        {
            App.InsightHelper.TrackPageView(new PageViewTelemetry("APGenerationDocument"));
            // The parameter must be an Etude or the cast throws. Item is set before NavigateLoaded
            // and the base call, which run after it.
            Item = (Etude)argument.Parameter;
            NavigationService.Instance.TuileFicheClientVisibility = Visibility.Visible;
            NavigationService.Instance.TuileFicheClientBandeauTitreCommand = GoFicheClientCommand;
            NavigationService.Instance.TextBoxSearchVisibility = Visibility.Collapsed;
            NavigationService.Instance.UpdateTitleForeground(new SolidColorBrush((Color)System.Windows.Media.ColorConverter.ConvertFromString("#11B1A9")));
            NavigationService.Instance.TitreMarginLeft = new Thickness(0, 30, 0, 0);
            NavigationService.Instance.TuileFicheClientVisibility = Visibility.Visible;
            NavigationService.Instance.TuileFicheClientBandeauTitreCommand = GoFicheClientCommand;
            NavigationService.Instance.VisibilityIconSRem = Visibility.Visible;
            NavigationService.Instance.TitleIcon = "\uE2BC";
            NavigationService.Instance.Title = "Audit Prévoyance";
            VisibilityBoutonRetour = Visibility.Visible;
            NavigateLoaded();
            base.OnNavigateTo(argument);
        }

        public override void OnNavigateFrom()
        {
            // This undoes the banner tile and the hidden search box set on arrival.
            NavigationService.Instance.TuileFicheClientVisibility = Visibility.Collapsed;
            NavigationService.Instance.TextBoxSearchVisibility = Visibility.Visible;
            base.OnNavigateFrom();
        }
        public override void ExecuteCreerDocumentCommand()
        {

            var userClient = NavigationService.Instance.GetUser();
            // Limits are applied for every software entry with a nonzero maximum before the check
            // below, so anything AppliquerLimite changes is visible to it.
            if (userClient.Logiciel.Any(log => log.NombreRapportsMax != 0))
            {
                userClient
                    .Logiciel
                    .Where(log => log.NombreRapportsMax != 0)
                    .ForEach(log =>
                    {
                        ViewModelLocator.AccueilVM.AppliquerLimite(log, log.NombreRapportsMax);
                    });
            }

            // Only the entry whose MissionType is AP decides whether this screen may create a
            // report.
            var logiciel = userClient.Logiciel.FirstOrDefault(log => log.MissionType == EMission.AP);
            if (logiciel.LimiteAtteinte)
            {
                // When the limit is reached, the command is disabled and the tooltip shown, and
                // the base creation never runs.
                CanExecuteCreerDocumentCommand = false;
                ToolTipCreationDocumentVisibility = true;
                return;
            }
            CanExecuteCreerDocumentCommand = true;
            ToolTipCreationDocumentVisibility = false;
            base.ExecuteCreerDocumentCommand();
        }

        public override void AddFileNameIfEmpty()
        {
            // A name the user typed is kept, and a default is built only when it is empty.
            if (string.IsNullOrEmpty(NomDocument))
            {
                NomDocument = Path.GetFileNameWithoutExtension(ModeleSelectionne.Chemin) + "_" + Item.IdClient + "_" + Item.Id;
                // For example, a template file ModeleX.html with client 7 and study 3 gives
                // ModeleX_7_3, and dropping the six-character prefix leaves X_7_3. The standard
                // template gives rapport-audit-prevoyance_7_3 unchanged.
                if (NomDocument.StartsWith("Modele"))
                {
                    var length = NomDocument.Length - 6;
                    string s = NomDocument.Substring(6, length);
                    NomDocument = s;
                }
            }
        }


        public override void SauvegarderDocHtml(Document doc, string modeleNameInAssembly, List<ItemTreeViewGenerationDocument> listeItemsHypothesesSelectionnes, bool brut)
        {
            var path = Path.Combine(App.PathRapports, "Temp");

            // The type is always HTML here, whatever TypeDocument holds, and the resource name
            // comes from the caller.
            var htmldoc = _documentService.CreerDocumentHtml(modeleNameInAssembly, NomDocument, Item, listeItemsHypothesesSelectionnes, ETypesDeDocument.TypeHtmlComp, brut, false);

            var sb = new System.Text.StringBuilder();
            // The asset source is resolved from the application base directory, like the custom
            // templates.
            sb.Append(AppDomain.CurrentDomain.BaseDirectory);
            sb.Append("\\Rapports\\AP");
            var source = new DirectoryInfo(sb.ToString());
            var target = new DirectoryInfo(path);
            // The assets are copied into the same Temp folder where the document is saved below.
            DocumentsHelpers.CopyDirectory(source, target);
            var fullPath = Path.Combine(path.ToString(), NomDocument + ".html");
            // The save service receives the target path through doc.NomDocument, so it must be set
            // before the call.
            doc.NomDocument = fullPath;
            _documentService.SauvegarderDocumentHtml(htmldoc, doc);
            // The notification is shown only after the save returns without throwing.
            _notificationService.Show("Edition nouveau document", $"Edition du rapport {NomDocument} terminée avec succès.", "/TortaTix;component/images/information.png");
        }
    }
}
