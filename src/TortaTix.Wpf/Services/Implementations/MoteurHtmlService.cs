/*
 * Fills an HTML report template in place. Every element of a listed tag whose class names an
 * EidentifiantsNode member gets a value built from the study, its hypothesis, the client, the
 * user, the career years or screenshot files, and that value becomes its inner HTML.
 * ReplaceHtmlDatas picks the hypothesis, builds the career list, copies the hypothese sections,
 * fills everything else, then swaps each section for one filled clone per selected hypothesis.
 * Helpers either return markup, return NoeudASupprimer so that ReplaceNode deletes the element, or
 * remove the element themselves. Display conditions also write the adviser's choices back into the
 * shared rubrique list.
 */
using System;
using System.Linq;
using HtmlAgilityPack;
using TortaTix.Wpf.Helpers;
using TortaTix.Wpf.Helpers.STATUTREM;
using TortaTix.Wpf.Services.Interfaces;
using Welvovo.Controls.Base.Extensions;
using Welvovo.Model.Entity;
using TortaTix.Wpf.ViewModels;
using Welvovo.Model.STATUTREM;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Text;
using TortaTix.Wpf.Navigation;
using System.IO;
using Syncfusion.Data.Extensions;
using System.Drawing;
using Welvovo.Model.DocumentModels;

namespace TortaTix.Wpf.Services.Implementations
{
    public class MoteurHtmlService : IMoteurHtmlService
    {
        /// <summary>
        /// Captured once, when the service is built. The user fields in ObtenirDonneesUtilisateur
        /// and the logo test in ObtenirDonnees read this snapshot. GetLogo, GetImageDeGarde and the
        /// LOGO image path query NavigationService again at call time.
        /// </summary>
        private readonly User utilisateurEnCours = NavigationService.Instance.GetUser();
        /// <summary>
        /// Tag names searched by FillNodesDictionary. An identifier class on any other tag, such as
        /// li or h1, is never found, and that element stays untouched. Names are matched as
        /// written, so srem is looked up as an element name.
        /// </summary>
        private enum EbalisesHtml
        {
            div,
            span,
            section,
            img,
            p,
            tr,
            td,
            th,
            table,
            srem
        }

        /// <summary>
        /// Graph type keys. Each string is both a case label in GetCurrentScreenShotPath and the
        /// substring looked for in screenshot file names under the AuditPrevoyance folder.
        /// </summary>
        public string TypeGraphAPIJ => "GraphIJAP";
        public string TypeGraphAPInval => "GraphInvalAP";
        public string TypeGraphAPDC => "GraphDCAP";
        public string TypeGraphAPRenteConj => "GraphRenteConjointAP";
        public string TypeGraphAPRenteOrphan => "GraphRenteOrphanAP";

        private readonly IDataService _dataService;

        public MoteurHtmlService(IDataService dataService)
        {
            _dataService = dataService;
        }

        /// <summary>
        /// Fills htmlDocument in place and returns nothing. Outside zoomRIS the chosen hypothesis
        /// must not be null, because its career years are read. A template with hypothese sections
        /// also needs a non-null selection list. Any exception is reported to the insight helper,
        /// logged and rethrown, so the caller sees the original failure.
        /// </summary>
        public void ReplaceHtmlDatas(HtmlAgilityPack.HtmlDocument htmlDocument, Etude etude,
            List<Welvovo.Model.DocumentModels.ItemTreeViewGenerationDocument> listeItemsHypothesesSelectionnes, ETypesDeDocument typeDocument,
            bool zoomRIS = false)
        {
            try
            {
                Hypothese hypothese = etude.HypotheseEnCours;
                // SREM studies keep their hypothesis on the current situation rather than on the
                // study, so the default is replaced here before the selection is considered.
                if (etude.Mission == (long)(EMission.SREM))
                {
                    EtudeSrem etudeSrem = (EtudeSrem)etude;
                    hypothese = etudeSrem.SituationActuelle.HypotheseEnCours;
                }

                // A non-empty selection overrides the default. Retirement reports use the first
                // selected item and AP reports the last; other missions keep the default.
                // If no study hypothesis has the item's Id, the result is null.
                if (listeItemsHypothesesSelectionnes != null && listeItemsHypothesesSelectionnes.Count > 0)
                {
                    if (etude.Mission == (long)(EMission.SR))
                    {
                        hypothese = etude.Hypothese.FirstOrDefault(hyp => hyp.Id == listeItemsHypothesesSelectionnes.FirstOrDefault().Id);
                    }
                    else if (etude.Mission == (long)(EMission.AP))
                    {
                        hypothese = etude.Hypothese.FirstOrDefault(hyp => hyp.Id == listeItemsHypothesesSelectionnes.LastOrDefault().Id);
                    }
                }

                // The rubriques of the first result are taken by reference, not copied.
                // Display-condition handling later writes values and adds entries straight into
                // this hypothesis's result list.
                List<Rubrique> rubriquesEtude = hypothese?.ResultatHypothese?.FirstOrDefault()?.Rubrique;
                if (hypothese?.ResultatHypothese?.FirstOrDefault() == null)
                {
                    LogHelper.MessageInfo("resultats hypothèse null");
                }

                // Only templates whose text contains this title trigger a reload of every study
                // hypothesis through the synthesis view model, and the reload happens before
                // anything is read.
                if (htmlDocument.DocumentNode.InnerText.Contains("Stratégie Retraite"))
                {
                    foreach (Hypothese hyp in etude.Hypothese)
                    {
                        ViewModelLocator.SyntheseVM.RechargerHypotheseSelectionnee(hyp);
                    }
                }

                // Set before the career list is built, because the else branch below reads the
                // hypothesis through etude.HypotheseEnCours.
                etude.HypotheseEnCours = hypothese;

                List<AnneeCarriere> carrieres;
                if (zoomRIS)
                {
                    // Zoom mode keeps only the study's own years that carry at least one error;
                    // hypothesis years are not added.
                    carrieres = etude.AnneeCarrieres.Where(ac => ac.Errors.Any()).ToList();
                }
                else
                {
                    // Past years come from the study and later years from the hypothesis. With
                    // current year N, study rows before N are kept and the hypothesis supplies its
                    // own rows. The sort that follows merges both into one chronological list.
                    carrieres = etude.AnneeCarrieres.Where(ac => ac.Annee < DateTime.Now.Year).ToList();
                    carrieres.AddRange(etude.HypotheseEnCours.AnneeCarrieres);
                }
                carrieres = carrieres.OrderBy(ac => ac.Annee).ToList();

                // Nodes are listed once, before any change, so markup inserted by a replacement is
                // never scanned again. The hypothese sections are copied from this list before the
                // fill pass, which keeps their placeholders intact for the per-hypothesis clones.
                // The fill pass also fills the originals with the main hypothesis, but those
                // originals are removed afterwards.
                List<Tuple<EidentifiantsNode, HtmlNode>> nodesList = FillNodesDictionary(htmlDocument.DocumentNode);

                //Générer les nodes du document dans une liste 
                //créez deux listes pour mettre les nodes de type tableau + les analyseurs de noeuds dupliques
                List<Tuple<EidentifiantsNode, HtmlNode, HtmlNode>> nodesToCopy =
                    GetNodesBoucle(nodesList.Where(nd => nd.Item1 == EidentifiantsNode.hypothese));

                //remplacer toutes les nodes de type hors boucle 
                ReplaceDatasInHtml(etude, rubriquesEtude, nodesList, carrieres, hypothese, listeItemsHypothesesSelectionnes, typeDocument);

                //remplacer les nodes de type boucle
                foreach (Tuple<EidentifiantsNode, HtmlNode, HtmlNode> nodeBoucleCopy in nodesToCopy)
                {
                    // Returns one filled clone per selected item, in selection order. The clones
                    // are wrapped in a new div that takes the place of the original section; the
                    // original only marks where to insert them.
                    List<HtmlNode> htmlNodes = ReplaceNodeBoucle(etude, carrieres, nodeBoucleCopy, listeItemsHypothesesSelectionnes, typeDocument);

                    //Créer un noeud commun pour adopter les htmlNodes
                    HtmlNode div = HtmlNode.CreateNode("<div></div>");

                    foreach (var htmlNode in htmlNodes)
                    {
                        div.ChildNodes.Add(htmlNode);
                    }

                    //Substituez le noeud du comparateur par le noeud commun
                    nodeBoucleCopy.Item3.ParentNode.InsertAfter(div, nodeBoucleCopy.Item3);
                    //Supprimer noeud du comparateur (utilisé comme source pour cloner les nodes)
                    nodeBoucleCopy.Item3.Remove();

                }

                // Reasserted after the per-hypothesis pass, which fills clones with other
                // hypotheses. The study therefore leaves this method pointing at the hypothesis
                // picked at the top.
                etude.HypotheseEnCours = hypothese;
            }
            catch (Exception ex)
            {
                App.InsightHelper.TrackNonFatalExceptions(ex);
                LogHelper.MessageError(ex);
                throw;
            }

        }

        #region MethodesInstancesPrivees
        /// <summary>
        /// Searches the Rachat subfolder of App.PathRapports for the screenshot that matches
        /// typeGraph and the hypothesis. Returns an empty string when the folder is missing, is
        /// empty or has no match. RachatImpot and RachatTaux are the keys used by the dispatcher.
        /// </summary>
        private string GetRachatPath(Hypothese selectedHypothese, string typeGraph)
        {
            string currentScreenShotPath = string.Empty;

            string parameterRachatFolder = "Rachat\\";

            string tempDataFolderPath = App.PathRapports + parameterRachatFolder;

            DirectoryInfo directoryInfoPicture = new DirectoryInfo(tempDataFolderPath);
            if (directoryInfoPicture.Exists)
            {
                FileInfo[] files = directoryInfoPicture.GetFiles();
                if (files != null && files.Any())
                {
                    currentScreenShotPath = GetCurrentScreenShotPath(selectedHypothese, currentScreenShotPath, files, typeGraph);
                }
            }
            return currentScreenShotPath;
        }

        /// <summary>
        /// Same search as GetRachatPath, but in Temp\CER with the CER key, so any file in that
        /// folder whose name contains CER is a candidate.
        /// </summary>
        private string GetCerGraphPath(Hypothese selectedHypothese)
        {
            string currentScreenShotPath = string.Empty;
            string parameterRachatFolder = "Temp\\CER\\";

            string tempDataFolderPath = App.PathRapports + parameterRachatFolder;

            DirectoryInfo directoryInfoPicture = new DirectoryInfo(tempDataFolderPath);
            if (directoryInfoPicture.Exists)
            {
                FileInfo[] files = directoryInfoPicture.GetFiles();
                if (files != null && files.Any())
                {
                    currentScreenShotPath = GetCurrentScreenShotPath(selectedHypothese, currentScreenShotPath, files, "CER");
                }
            }
            return currentScreenShotPath;
        }

        /// <summary>
        /// Routes a graph key to its matcher. Every matcher keeps the files whose name contains a
        /// key substring and compares the fourth dot-separated part of the name with the hypothesis
        /// Id. An unknown key returns null, which ReplaceGraphique treats like an empty path.
        /// currentScreenShotPath is only the value returned when nothing matches.
        /// </summary>
        private static string GetCurrentScreenShotPath(Hypothese selectedHypothese, string currentScreenShotPath, FileInfo[] files, string typeGraph)
        {
            switch (typeGraph)
            {
                case "CER":
                    return GetCERCurrentScreenShotPath(selectedHypothese, ref currentScreenShotPath, files);
                case "RachatImpot":
                    return GetRachatImpotCurrentScreenShotPath(selectedHypothese, ref currentScreenShotPath, files);
                case "RachatTaux":
                    {
                        return GetRachatTauxCurrentScreenShotPath(selectedHypothese, ref currentScreenShotPath, files);
                    }

                case "GraphIJAP":
                    {
                        return GetGraphIJAPCurrentScreenShotPath(selectedHypothese, ref currentScreenShotPath, files, typeGraph);

                    }

                case "GraphInvalAP":
                    {
                        return GetGraphInvalAPCurrentScreenShotPath(selectedHypothese, ref currentScreenShotPath, files, typeGraph);

                    }
                case "GraphRenteConjointAP":
                    {
                        return GetGraphMontantBesoinRenteConjointAPCurrentScreenShotPath(selectedHypothese, ref currentScreenShotPath, files, typeGraph);

                    }
                case "GraphDCAP":
                    {
                        return GetGraphDCAPCurrentScreenShotPath(selectedHypothese, ref currentScreenShotPath, files, typeGraph);

                    }
                case "GraphRenteOrphanAP":
                    {
                        return GetGraphMontantBesoinRenteOrphelinAPCurrentScreenShotPath(selectedHypothese, ref currentScreenShotPath, files, typeGraph);

                    }

            }

            return null;

        }

        private static string GetGraphMontantBesoinRenteOrphelinAPCurrentScreenShotPath(Hypothese selectedHypothese, ref string currentScreenShotPath, FileInfo[] files, string typeGraph)
        {
            // Substring match on the type key. Example: a name such as Key.12.34.56.png splits
            // into Key, 12, 34, 56 and png; part 3 is 56, which is compared with the hypothesis Id
            // as text. A matching name with fewer than four parts throws IndexOutOfRangeException.
            // When several files match, the last one enumerated wins.
            var prestations = files.Where(file => file.Name.Contains(typeGraph));
            if (prestations != null)
            {
                foreach (var file in prestations)
                {
                    if (file.Name.Split(new char[] { '.' })[3] == selectedHypothese.Id.ToString())
                    {
                        currentScreenShotPath = file.FullName;
                    }
                }
            }

            return currentScreenShotPath;
        }

        private static string GetGraphDCAPCurrentScreenShotPath(Hypothese selectedHypothese, ref string currentScreenShotPath, FileInfo[] files, string typeGraph)
        {
            // Same matching rule as the orphan-pension matcher, applied to the GraphDCAP key.
            var prestations = files.Where(file => file.Name.Contains(typeGraph));
            if (prestations != null)
            {
                foreach (var file in prestations)
                {
                    if (file.Name.Split(new char[] { '.' })[3] == selectedHypothese.Id.ToString())
                    {
                        currentScreenShotPath = file.FullName;
                    }
                }
            }

            return currentScreenShotPath;
        }

        private static string GetGraphMontantBesoinRenteConjointAPCurrentScreenShotPath(Hypothese selectedHypothese, ref string currentScreenShotPath, FileInfo[] files, string typeGraph)
        {
            // Same matching rule, applied to the spouse-pension key.
            var prestations = files.Where(file => file.Name.Contains(typeGraph));
            if (prestations != null)
            {
                foreach (var file in prestations)
                {
                    if (file.Name.Split(new char[] { '.' })[3] == selectedHypothese.Id.ToString())
                    {
                        currentScreenShotPath = file.FullName;
                    }
                }
            }

            return currentScreenShotPath;
        }

        private static string GetGraphInvalAPCurrentScreenShotPath(Hypothese selectedHypothese, ref string currentScreenShotPath, FileInfo[] files, string typeGraph)
        {
            // Same matching rule, applied to the invalidity key.
            var prestations = files.Where(file => file.Name.Contains(typeGraph));
            if (prestations != null)
            {
                foreach (var file in prestations)
                {
                    if (file.Name.Split(new char[] { '.' })[3] == selectedHypothese.Id.ToString())
                    {
                        currentScreenShotPath = file.FullName;
                    }
                }
            }

            return currentScreenShotPath;
        }

        private static string GetGraphIJAPCurrentScreenShotPath(Hypothese selectedHypothese, ref string currentScreenShotPath, FileInfo[] files, string typeGraph)
        {
            // Same matching rule, applied to the daily-allowance key.
            var prestations = files.Where(file => file.Name.Contains(typeGraph));
            if (prestations != null)
            {
                foreach (var file in prestations)
                {
                    if (file.Name.Split(new char[] { '.' })[3] == selectedHypothese.Id.ToString())
                    {
                        currentScreenShotPath = file.FullName;
                    }
                }
            }

            return currentScreenShotPath;
        }

        private static string GetRachatTauxCurrentScreenShotPath(Hypothese selectedHypothese, ref string currentScreenShotPath, FileInfo[] files)
        {
            // Uses the fixed substring GraphRachatTaux rather than the passed key, with the same
            // part-3 comparison.
            var prestations = files.Where(file => file.Name.Contains("GraphRachatTaux"));
            if (prestations != null)
            {
                foreach (var file in prestations)
                {
                    if (file.Name.Split(new char[] { '.' })[3] == selectedHypothese.Id.ToString())
                    {
                        currentScreenShotPath = file.FullName;
                    }
                }
            }
            return currentScreenShotPath;
        }

        private static string GetRachatImpotCurrentScreenShotPath(Hypothese selectedHypothese, ref string currentScreenShotPath, FileInfo[] files)
        {
            // Uses the fixed substring GraphRachatImpot, with the same part-3 comparison.
            var prestations = files.Where(file => file.Name.Contains("GraphRachatImpot"));
            if (prestations != null)
            {
                foreach (var file in prestations)
                {
                    if (file.Name.Split(new char[] { '.' })[3] == selectedHypothese.Id.ToString())
                    {
                        currentScreenShotPath = file.FullName;
                    }
                }
            }

            return currentScreenShotPath;
        }

        private static string GetCERCurrentScreenShotPath(Hypothese selectedHypothese, ref string currentScreenShotPath, FileInfo[] files)
        {
            // CER is a plain substring, so any file name containing those letters in that order is
            // compared.
            var prestations = files.Where(file => file.Name.Contains("CER"));
            if (prestations != null)
            {
                foreach (var file in prestations)
                {
                    if (file.Name.Split(new char[] { '.' })[3] == selectedHypothese.Id.ToString())
                    {
                        currentScreenShotPath = file.FullName;
                    }
                }
            }
            return currentScreenShotPath;
        }

        /// <summary>
        /// Only hypothese loops are expanded; any other identifier yields an empty list, which the
        /// caller turns into an empty div. The carrieres argument is ignored and rebuilt for each
        /// hypothesis, the same way as in ReplaceHtmlDatas.
        /// </summary>
        private List<HtmlNode> ReplaceNodeBoucle(Etude etude, List<AnneeCarriere> carrieres, Tuple<EidentifiantsNode, HtmlNode, HtmlNode> nodeBoucleCopy,
            List<Welvovo.Model.DocumentModels.ItemTreeViewGenerationDocument> listeItemsHypothesesSelectionnes, ETypesDeDocument typeDocument)
        {
            List<HtmlNode> htmlNodes = new List<HtmlNode>();

            {
                if (nodeBoucleCopy.Item1 == EidentifiantsNode.hypothese)
                {
                    foreach (Welvovo.Model.DocumentModels.ItemTreeViewGenerationDocument hypothese in listeItemsHypothesesSelectionnes)
                    {
                        // Items are matched by Tag here, not by Id. Every selected Tag must match
                        // a study hypothesis, because that hypothesis's career years are read
                        // next.
                        Hypothese hypEnCours = etude.Hypothese.FirstOrDefault(obj => obj.Id == hypothese.Tag);

                        carrieres = etude.AnneeCarrieres.Where(ac => ac.Annee < DateTime.Now.Year).ToList();
                        carrieres.AddRange(hypEnCours.AnneeCarrieres);
                        carrieres = carrieres.OrderBy(ac => ac.Annee).ToList();

                        // A fresh deep clone is made for each hypothesis, so the stored source
                        // copy stays untouched for the next iteration. Identifier nodes are then
                        // searched inside the clone only.
                        HtmlNode nodeCopy = nodeBoucleCopy.Item2.CloneNode(true);
                        List<Tuple<EidentifiantsNode, HtmlNode>> nodesListCopy = FillNodesDictionary(nodeCopy);

                        // ToList copies the rubrique list, so rubriques added by display
                        // conditions stay in this copy. Value changes still land on the shared
                        // Rubrique objects. First throws when the hypothesis has no result.
                        ReplaceDatasInHtml(etude, hypEnCours?.ResultatHypothese?.First()?.Rubrique?.ToList(), nodesListCopy, carrieres, hypEnCours,
                            listeItemsHypothesesSelectionnes, typeDocument);

                        htmlNodes.Add(nodeCopy);
                    }
                }
            }

            return htmlNodes;

        }

        /// <summary>
        /// Pairs each hypothese node with a detached section that holds a deep copy of its
        /// attributes and children (Item2). The live node is kept as the insertion point (Item3).
        /// Copies taken here still carry their placeholder text, because this runs before any fill.
        /// </summary>
        private static List<Tuple<EidentifiantsNode, HtmlNode, HtmlNode>> GetNodesBoucle(IEnumerable<Tuple<EidentifiantsNode, HtmlNode>> nodesToCopy)
        {
            List<Tuple<EidentifiantsNode, HtmlNode, HtmlNode>> returnListNode = new List<Tuple<EidentifiantsNode, HtmlNode, HtmlNode>>();
            foreach (Tuple<EidentifiantsNode, HtmlNode> node in nodesToCopy)
            {
                HtmlNode section = HtmlNode.CreateNode("<section></section>");
                section.CopyFrom(node.Item2, true);
                returnListNode.Add(new Tuple<EidentifiantsNode, HtmlNode, HtmlNode>(node.Item1, section, node.Item2));
            }

            return returnListNode;
        }

        /// <summary>
        /// Fills every listed node in list order, which is the FillNodesDictionary order:
        /// identifier declaration order, then tag list order, then document order.
        /// </summary>
        private void ReplaceDatasInHtml(Etude etude, List<Rubrique> rubriquesEtude, List<Tuple<EidentifiantsNode, HtmlNode>> nodesList,
            List<AnneeCarriere> carrieres, Hypothese hypothese, List<ItemTreeViewGenerationDocument> listeItemsHypothesesSelectionnes,
            ETypesDeDocument typeDocument)
        {
            foreach (Tuple<EidentifiantsNode, HtmlNode> item in nodesList)
            {
                string result = GetValueByNode(etude, item, rubriquesEtude,
                    carrieres, hypothese,
                    listeItemsHypothesesSelectionnes, typeDocument);
                ReplaceNode(item, result);
            }
        }

        /// <summary>
        /// Returns the markup for one node, an empty string to leave the node untouched, or the
        /// sentinel NoeudASupprimer. The client is read with the dictionary indexer, so a study
        /// whose client is not loaded throws KeyNotFoundException before any identifier is checked.
        /// </summary>
        private string GetValueByNode(Etude etude, Tuple<EidentifiantsNode, HtmlNode> node, List<Rubrique> rubriques, List<AnneeCarriere> carrieres,
            Hypothese hypothese, List<Welvovo.Model.DocumentModels.ItemTreeViewGenerationDocument> listeItemsHypothesesSelectionnes, ETypesDeDocument typeDocument)
        {
            try
            {
                Client clientToPrint = _dataService.ListeClientsWithEtudes[etude.IdClient];
                string result = string.Empty;
                // GetClasses is compared case-sensitively, while FillNodesDictionary matched
                // without regard to case. A class written with different casing is therefore
                // listed but skipped here.
                if (node.Item2.GetClasses().Contains(node.Item1.ToString()))
                {
                    switch (node.Item1)
                    {
                        case EidentifiantsNode.imageDeGarde:
                            result = GetImageDeGarde();
                            break;
                        case EidentifiantsNode.donnees:
                        case EidentifiantsNode.logo:
                            result = GetInfosGenerales(node.Item2, typeDocument);
                            break;
                        case EidentifiantsNode.donneesClient:
                            result = GetDonneesClient(clientToPrint, node.Item2);
                            break;
                        case EidentifiantsNode.donneesUtilisateur:
                            result = GetDonneesUtilisateur(node.Item2);
                            break;
                        case EidentifiantsNode.rubrique:
                            result = ReplaceRubrique(node, rubriques);
                            break;
                        case EidentifiantsNode.question:
                            result = GetReponsesAuxQuestions(etude, hypothese?.Reponses, node.Item2, carrieres);
                            break;
                        case EidentifiantsNode.conditionAffichage:
                            // Display conditions keep or delete the node themselves. result stays
                            // empty, so ReplaceNode leaves a kept node as it is.
                            ReplaceConditionAffichage(etude, node, rubriques, hypothese, listeItemsHypothesesSelectionnes);
                            break;
                        case EidentifiantsNode.donneesHypothese:
                            result = ReplaceDonneesHypothese(node, hypothese, typeDocument, result);
                            break;
                        case EidentifiantsNode.releveDeCarriere:
                            result = GetReleveDeCarriere(carrieres, hypothese, typeDocument, result);
                            break;
                        case EidentifiantsNode.zoomRISAnomaliesCarriere:
                            result = GetZoomAnomaliesCarriere(carrieres, result);
                            break;
                        case EidentifiantsNode.zoomRISPointsAttentionSuitePageAnomalies:
                            result = GetZoomPointsAttentionSuiteAnomalies(carrieres, typeDocument, result);
                            break;
                        case EidentifiantsNode.zoomRISPointsAttentionPageSeule:
                            result = GetZoomPointsAttentionPageSeule(carrieres, typeDocument, result);
                            break;
                        case EidentifiantsNode.zoomRISRevenuEgalPASSPage1:
                            result = GetZoomRevenuEgalPassP1(carrieres, typeDocument, result);
                            break;
                        case EidentifiantsNode.zoomRISRevenuEgalPASSPage2:
                            result = GetZoomRisRevenuEgalPassP2(carrieres, typeDocument, result);
                            break;
                        case EidentifiantsNode.zoomRISGraphTrimestres:
                            // The zoom graphs are always sized with the DOCX path form, whatever
                            // document type is being built.
                            result = ReplaceGraphique(ViewModelLocator.CarriereVM.PathTrimestresGraph, ETypesDeDocument.TypeWordComp);
                            break;
                        case EidentifiantsNode.zoomRISGraphPourcentageAnomalie:
                            result = ReplaceGraphique(ViewModelLocator.CarriereVM.PathPourcentageAnomalieGraph, ETypesDeDocument.TypeWordComp);
                            break;
                        case EidentifiantsNode.graphEvolPensions:
                            // The view model is pointed at this hypothesis before its screenshot
                            // path is requested, so the path belongs to the hypothesis being
                            // filled, inside loop clones too.
                            ViewModelLocator.PopUpGraphiqueEvolutionPensionRetraiteVM.Item.HypotheseEnCours = hypothese;
                            result = ReplaceGraphique(ViewModelLocator.PopUpGraphiqueEvolutionPensionRetraiteVM.GetSaveScreenShotPath(), typeDocument);
                            break;
                        case EidentifiantsNode.graphFriseDeVie:
                            ViewModelLocator.PopUpFriseDeVieVM.EtudeEnCours.HypotheseEnCours = hypothese;
                            result = ReplaceGraphique(ViewModelLocator.PopUpFriseDeVieVM.GetSavePathScreenShot(), typeDocument);
                            break;
                        case EidentifiantsNode.graphDecrochagePa:
                            result = ReplaceGraphique(GetDecrochagePAGraph(etude, hypothese), typeDocument);
                            break;
                        case EidentifiantsNode.cumulEmploiRetraite:
                            result = ReplaceGraphique(GetCerGraphPath(hypothese), typeDocument);
                            break;
                        case EidentifiantsNode.rachatImpot:
                            result = ReplaceGraphique(GetRachatPath(hypothese, "RachatImpot"), typeDocument);
                            break;
                        case EidentifiantsNode.rachatTaux:
                            result = ReplaceGraphique(GetRachatPath(hypothese, "RachatTaux"), typeDocument);
                            break;
                        case EidentifiantsNode.rachatTrimestresRachetes:
                            result = ReplaceTrimestresRachetes(hypothese.Reponses.ToList());
                            break;
                        case EidentifiantsNode.rachatTextTauxLiquidation:
                            result = ReplaceTextTauxLiquidation(hypothese.Reponses, hypothese);
                            break;
                        case EidentifiantsNode.syntheseHypothese:
                            result = ReplaceSyntheseHypothese(etude.Hypothese.ToList(), listeItemsHypothesesSelectionnes);
                            break;
                        case EidentifiantsNode.pageIntercalaireHypothese:
                            result = CreationPageIntercalaire(hypothese, listeItemsHypothesesSelectionnes);
                            break;
                        // For these identifiers the enum name itself is the folder name passed to
                        // the legal-page loader. A mission other than SR or AP
                        // leaves the result empty.
                        case EidentifiantsNode.cavamac:
                        case EidentifiantsNode.cnbf:
                        case EidentifiantsNode.carmf:
                        case EidentifiantsNode.carpimko:
                        case EidentifiantsNode.carpv:
                        case EidentifiantsNode.cavec:
                        case EidentifiantsNode.cavom:
                        case EidentifiantsNode.cavp:
                        case EidentifiantsNode.cipav:
                        case EidentifiantsNode.cprn:
                        case EidentifiantsNode.salaries:
                        case EidentifiantsNode.carcdsf:
                            result = GetResultSelonMission(etude, node, hypothese, typeDocument, result);
                            break;
                        // These two identifiers use hyphenated folder names instead of their enum
                        // names.
                        case EidentifiantsNode.artisanscommercants:
                            string regimeArtisansCommercants = "artisans-commercants";
                            result = GetResultSelonMissionEtRegime(etude, hypothese, typeDocument, result, regimeArtisansCommercants);
                            break;
                        case EidentifiantsNode.exploitantsMsa:
                            string regimeExploitantsMsa = "exploitants-agricoles";
                            result = GetResultSelonMissionEtRegime(etude, hypothese, typeDocument, result, regimeExploitantsMsa);
                            break;
                        case EidentifiantsNode.graphIJAP:
                            result = ReplaceGraphique(GetGraphAPPath(hypothese, TypeGraphAPIJ), typeDocument);
                            break;
                        case EidentifiantsNode.graphInvalAP:
                            result = ReplaceGraphique(GetGraphAPPath(hypothese, TypeGraphAPInval), typeDocument);
                            break;
                        case EidentifiantsNode.graphDecesAPRenteOrphelin:
                            result = ReplaceGraphique(GetGraphAPPath(hypothese, TypeGraphAPRenteOrphan), typeDocument);
                            break;
                        case EidentifiantsNode.graphDecesAPRenteConjoint:
                            result = ReplaceGraphique(GetGraphAPPath(hypothese, TypeGraphAPRenteConj), typeDocument);
                            break;
                        case EidentifiantsNode.graphMontantBesoinDCAP:
                            result = ReplaceGraphique(GetGraphAPPath(hypothese, TypeGraphAPDC), typeDocument);
                            break;
                        case EidentifiantsNode.numerotation:
                            result = ReplaceNumerotationPageSelonCoche(etude);
                            break;
                        // The SREM cases cast the study to EtudeSrem, so these identifiers are
                        // only valid in templates filled for SREM studies. Any other study type
                        // throws InvalidCastException, which is logged below and rethrown.
                        case EidentifiantsNode.tableauSremRevenuDisponibleM1:
                            result = ReplaceTableauSremRevenuDisponibleM1((EtudeSrem)etude);
                            break;
                        case EidentifiantsNode.tableauSremRevenuDisponibleM2:
                            result = ReplaceTableauSremRevenuDisponibleM2((EtudeSrem)etude);
                            break;
                        case EidentifiantsNode.tableauSremImpotRevenu:
                            result = ReplaceTableauSremImpotRevenu((EtudeSrem)etude);
                            break;
                        case EidentifiantsNode.tableauIndemnitesJournalieres:
                            result = ReplaceTableauSRemIndemnitesJournalieres((EtudeSrem)etude);
                            break;
                        case EidentifiantsNode.tableauPrestationsInvalidite:
                            result = ReplaceTableauSRemPrestationsInvalidite((EtudeSrem)etude);
                            break;
                        case EidentifiantsNode.tableauPrestationsEnCasDeDeces:
                            result = ReplaceTableauSRemPrestationsEnCasDeDeces((EtudeSrem)etude);
                            break;
                        case EidentifiantsNode.tableauPrestationsDeRetraite:
                            result = ReplaceTableauSRemPrestationDeRetraite((EtudeSrem)etude);
                            break;
                        case EidentifiantsNode.tableauPrestationsDuRegimeObligatoire:
                            result = ReplaceTableauSRemPrestationsDuRegimeObligatoire((EtudeSrem)etude);
                            break;
                        case EidentifiantsNode.tableauControleDividende:
                            result = ReplaceTableauSRemControleDividende((EtudeSrem)etude);
                            break;
                        case EidentifiantsNode.nSimComplet:
                            result = NoeudSimulationCompleteSREM((EtudeSrem)etude, node.Item2);
                            break;
                        case EidentifiantsNode.tabCotSocSituationActuel:
                            result = ReplaceTableauSRemCotisationsSocialesActuel((EtudeSrem)etude);
                            break;
                        case EidentifiantsNode.tabCotSocSituationOptimisee:
                            result = ReplaceTableauSRemCotisationsSocialesOptimisé((EtudeSrem)etude);
                            break;
                        case EidentifiantsNode.tabCotSocSituationComparee:
                            result = ReplaceTableauSRemCotisationsSocialesComparee((EtudeSrem)etude);
                            break;
                        case EidentifiantsNode.tabCotSocSituationCompareeOptimisee:
                            result = ReplaceTableauSRemCotisationsSocialesCompareeOptimisee((EtudeSrem)etude);
                            break;
                        case EidentifiantsNode.tabCoutEntreprise:
                            result = ReplaceTableauSRemCoutEntreprise((EtudeSrem)etude);
                            break;
                        case EidentifiantsNode.nSimSansComparaison:
                            result = NoeudSansComparaison((EtudeSrem)etude, node.Item2);
                            break;
                        case EidentifiantsNode.nSimSituationActuEiIr:
                            result = NoeudSituationActuelleEiIr((EtudeSrem)etude, node.Item2);
                            break;
                        case EidentifiantsNode.nSimSituationCompEiIr:
                            result = NoeudSituationCompareeEiIr((EtudeSrem)etude, node.Item2);
                            break;
                        case EidentifiantsNode.nDeplacerTitreSrem:
                            result = DeplacerTitre((EtudeSrem)etude, node.Item2);
                            break;
                    }
                }

                return result;
            }
            catch (Exception ex)
            {
                // Logs the node's text and identifier before rethrowing, so the failing
                // placeholder can be located in the template.
                LogHelper.MessageInfo("Erreur dans la methode GetValueByNode de MoteurHtmlService lors de l'insertion de l'élément " + node.Item2.InnerText + " de type " + node.Item1);
                LogHelper.MessageError(ex);
                throw;
            }

        }

        /// <summary>
        /// EstSimulationComplete must have a value. When it is true, the node is kept by returning
        /// its outer markup. When it is false, the node is detached and an empty string is
        /// returned, so ReplaceNode has nothing to write.
        /// </summary>
        private string NoeudSimulationCompleteSREM(EtudeSrem etude, HtmlNode node)
        {
            if (etude.EstSimulationComplete.Value)
            {
                return node.OuterHtml;
            }
            node.Remove();
            return string.Empty;
        }

        /// <summary>
        /// Removed when the study has no comparison; EstAvecComparaison must have a value.
        /// </summary>
        private string NoeudSansComparaison(EtudeSrem etude, HtmlNode node)
        {
            if (!etude.EstAvecComparaison.Value)
            {
                node.Remove();
                return string.Empty;
            }

            return node.OuterHtml;
        }

        /// <summary>
        /// Removed only when comparison is on and the compared situation's form text is exactly EI
        /// à l'IR; every other case keeps the node.
        /// </summary>
        private string NoeudSituationCompareeEiIr(EtudeSrem etude, HtmlNode node)
        {
            if (etude.EstAvecComparaison.Value && etude.SituationComparee.FormeJuridiqueEtFiscalText.ToString() == "EI à l'IR")
            {
                node.Remove();
                return string.Empty;
            }

            return node.OuterHtml;
        }

        /// <summary>
        /// Same rule as the compared-situation test, applied to the current situation.
        /// </summary>
        private string NoeudSituationActuelleEiIr(EtudeSrem etude, HtmlNode node)
        {
            if (etude.EstAvecComparaison.Value && etude.SituationActuelle.FormeJuridiqueEtFiscalText.ToString() == "EI à l'IR")
            {
                node.Remove();
                return string.Empty;
            }

            return node.OuterHtml;
        }

        /// <summary>
        /// Exact inverse of NoeudSituationActuelleEiIr: this node survives only in the case that
        /// method removes its node, so exactly one of the two versions remains.
        /// </summary>
        private string DeplacerTitre(EtudeSrem etude, HtmlNode node)
        {
            if (etude.EstAvecComparaison.Value && etude.SituationActuelle.FormeJuridiqueEtFiscalText.ToString() == "EI à l'IR")
            {
                return node.OuterHtml;
            }

            node.Remove();
            return string.Empty;
        }

        /// <summary>
        /// Renders the first report table of this type through StatutRemTableauxHtmlHelper. With no
        /// such table, the empty string leaves the placeholder node untouched. The table methods
        /// below follow the same pattern with their own table type.
        /// </summary>
        private string ReplaceTableauSRemCotisationsSocialesActuel(EtudeSrem etude)
        {
            TableauRapport tableau = etude.TableauRapports.FirstOrDefault(tab => (int)tab.TypeTableau == (int)TypeTableau.CotisationSocialActuel);
            if (tableau != null)
            {
                string tableauxHtml = StatutRemTableauxHtmlHelper.GetTableauxSrem(tableau, etude);
                return tableauxHtml;
            }

            return string.Empty;
        }

        /// <summary>
        /// Uses TableauCotisationSocialeSituationOptimisee.
        /// </summary>
        private string ReplaceTableauSRemCotisationsSocialesOptimisé(EtudeSrem etude)
        {
            TableauRapport tableau = etude.TableauRapports.FirstOrDefault(tab => (int)tab.TypeTableau == (int)TypeTableau.CotisationSocialOptimisee);
            if (tableau != null)
            {
                string tableauxHtml = StatutRemTableauxHtmlHelper.GetTableauxSrem(tableau, etude);
                return tableauxHtml;
            }

            return string.Empty;
        }

        /// <summary>
        /// Uses TableauCotisationSocialeSituationComparee.
        /// </summary>
        private string ReplaceTableauSRemCotisationsSocialesComparee(EtudeSrem etude)
        {
            TableauRapport tableau = etude.TableauRapports.FirstOrDefault(tab => (int)tab.TypeTableau == (int)TypeTableau.CotisationSocialComparee);
            if (tableau != null)
            {
                string tableauxHtml = StatutRemTableauxHtmlHelper.GetTableauxSrem(tableau, etude);
                return tableauxHtml;
            }

            return string.Empty;
        }

        /// <summary>
        /// Uses TableauCotisationSocialeSituationCompareeOptimisee.
        /// </summary>
        private string ReplaceTableauSRemCotisationsSocialesCompareeOptimisee(EtudeSrem etude)
        {
            TableauRapport tableau = etude.TableauRapports.FirstOrDefault(tab => (int)tab.TypeTableau == (int)TypeTableau.CotisationSocialCompareeOptimisee);
            if (tableau != null)
            {
                string tableauxHtml = StatutRemTableauxHtmlHelper.GetTableauxSrem(tableau, etude);
                return tableauxHtml;
            }

            return string.Empty;
        }

        /// <summary>
        /// Uses TableauIndemnitesJournalieres.
        /// </summary>
        private string ReplaceTableauSRemIndemnitesJournalieres(EtudeSrem etude)
        {
            TableauRapport tableau = etude.TableauRapports.FirstOrDefault(tab => (int)tab.TypeTableau == (int)TypeTableau.IndemnitesJournalieres);
            if (tableau != null)
            {
                string tableauxHtml = StatutRemTableauxHtmlHelper.GetTableauxSrem(tableau, etude);
                return tableauxHtml;
            }

            return string.Empty;
        }

        /// <summary>
        /// Uses TableauPrestationsInvalidite.
        /// </summary>
        private string ReplaceTableauSRemPrestationsInvalidite(EtudeSrem etude)
        {
            TableauRapport tableau = etude.TableauRapports.FirstOrDefault(tab => (int)tab.TypeTableau == (int)TypeTableau.PrestationsInvalidite);
            if (tableau != null)
            {
                string tableauxHtml = StatutRemTableauxHtmlHelper.GetTableauxSrem(tableau, etude);
                return tableauxHtml;
            }

            return string.Empty;
        }

        /// <summary>
        /// Uses TableauPrestationsDeces.
        /// </summary>
        private string ReplaceTableauSRemPrestationsEnCasDeDeces(EtudeSrem etude)
        {
            TableauRapport tableau = etude.TableauRapports.FirstOrDefault(tab => (int)tab.TypeTableau == (int)TypeTableau.PrestationsEnCasDeDeces);
            if (tableau != null)
            {
                string tableauxHtml = StatutRemTableauxHtmlHelper.GetTableauxSrem(tableau, etude);
                return tableauxHtml;
            }

            return string.Empty;
        }

        /// <summary>
        /// Uses TableauPrestationsRetraite.
        /// </summary>
        private string ReplaceTableauSRemPrestationDeRetraite(EtudeSrem etude)
        {
            TableauRapport tableau = etude.TableauRapports.FirstOrDefault(tab => (int)tab.TypeTableau == (int)TypeTableau.PrestationsDeRetraite);
            if (tableau != null)
            {
                string tableauxHtml = StatutRemTableauxHtmlHelper.GetTableauxSrem(tableau, etude);
                return tableauxHtml;
            }

            return string.Empty;
        }

        /// <summary>
        /// Uses TableauPrestationsRegimeObligatoire.
        /// </summary>
        private string ReplaceTableauSRemPrestationsDuRegimeObligatoire(EtudeSrem etude)
        {
            TableauRapport tableau = etude.TableauRapports.FirstOrDefault(tab => (int)tab.TypeTableau == (int)TypeTableau.ResumePrestationObligatoire);
            if (tableau != null)
            {
                string tableauxHtml = StatutRemTableauxHtmlHelper.GetTableauxSrem(tableau, etude);
                return tableauxHtml;
            }

            return string.Empty;
        }

        /// <summary>
        /// Uses TableauxImpotSurLeRevenu.
        /// </summary>
        private string ReplaceTableauSremImpotRevenu(EtudeSrem etude)
        {
            TableauRapport tableau = etude.TableauRapports.FirstOrDefault(tab => (int)tab.TypeTableau == (int)TypeTableau.ImpotRevenu);
            if (tableau != null)
            {
                string tableauxHtml = StatutRemTableauxHtmlHelper.GetTableauxSrem(tableau, etude);
                return tableauxHtml;
            }

            return string.Empty;
        }

        /// <summary>
        /// Uses the TableauRevenuDisponibleM0 table. Unlike the other table methods, it first
        /// reorders the lines by Ordre. The sorted list is stored back on the study's table, so the
        /// new order persists after the report is built.
        /// </summary>
        private string ReplaceTableauSremRevenuDisponibleM1(EtudeSrem etude)
        {
            TableauRapport tableau = etude.TableauRapports.FirstOrDefault(tab => (int)tab.TypeTableau == (int)TypeTableau.TableauRevenuDisponibleM0);
            if (tableau != null)
            {
                tableau.ElementLignes = tableau.ElementLignes.OrderBy(p => p.Ordre).ToList();
                string tableauxHtml = StatutRemTableauxHtmlHelper.GetTableauxSrem(tableau, etude);
                return tableauxHtml;
            }

            return string.Empty;
        }

        /// <summary>
        /// Uses the TableauRevenuDisponibleM1 table, without reordering.
        /// </summary>
        private string ReplaceTableauSremRevenuDisponibleM2(EtudeSrem etude)
        {
            TableauRapport tableau = etude.TableauRapports.FirstOrDefault(tab => (int)tab.TypeTableau == (int)TypeTableau.TableauRevenuDisponibleM1);
            if (tableau != null)
            {
                string tableauxHtml = StatutRemTableauxHtmlHelper.GetTableauxSrem(tableau, etude);
                return tableauxHtml;
            }

            return string.Empty;
        }

        /// <summary>
        /// Uses TableauControleDividende.
        /// </summary>
        private string ReplaceTableauSRemControleDividende(EtudeSrem etude)
        {
            TableauRapport tableau = etude.TableauRapports.FirstOrDefault(tab => (int)tab.TypeTableau == (int)TypeTableau.ControleDividende);
            if (tableau != null)
            {
                string tableauxHtml = StatutRemTableauxHtmlHelper.GetTableauxSrem(tableau, etude);
                return tableauxHtml;
            }

            return string.Empty;
        }


        /// <summary>
        /// Uses TableauCoutEntreprise.
        /// </summary>
        private string ReplaceTableauSRemCoutEntreprise(EtudeSrem etude)
        {
            TableauRapport tableau = etude.TableauRapports.FirstOrDefault(tab => (int)tab.TypeTableau == (int)TypeTableau.CoutEntreprise);
            if (tableau != null)
            {
                string tableauxHtml = StatutRemTableauxHtmlHelper.GetTableauxSrem(tableau, etude);
                return tableauxHtml;
            }
            return string.Empty;
        }

        /// <summary>
        /// Page 2 of the revenue-equal-PASS pages. A null list returns the incoming result, which
        /// is empty at the only call site.
        /// </summary>
        private string GetZoomRisRevenuEgalPassP2(List<AnneeCarriere> carrieres, ETypesDeDocument typeDocument, string result)
        {
            if (carrieres != null)
            {
                result = ReplaceReleveRevenuEgalPASS(carrieres, 2, typeDocument);
            }
            return result;
        }

        /// <summary>
        /// Page 1 of the revenue-equal-PASS pages, with the same null handling.
        /// </summary>
        private string GetZoomRevenuEgalPassP1(List<AnneeCarriere> carrieres, ETypesDeDocument typeDocument, string result)
        {
            if (carrieres != null)
            {
                result = ReplaceReleveRevenuEgalPASS(carrieres, 1, typeDocument);
            }
            return result;
        }

        /// <summary>
        /// Requests page 2 of the attention points. A null or empty list keeps the incoming empty
        /// result, which leaves the node untouched.
        /// </summary>
        private string GetZoomPointsAttentionPageSeule(List<AnneeCarriere> carrieres, ETypesDeDocument typeDocument, string result)
        {
            if (carrieres != null && carrieres.Count > 0)
            {
                result = ReplacePointsAttention(carrieres, 2, typeDocument);
            }
            return result;
        }

        /// <summary>
        /// Requests page 1 of the attention points, with the same empty handling.
        /// </summary>
        private string GetZoomPointsAttentionSuiteAnomalies(List<AnneeCarriere> carrieres, ETypesDeDocument typeDocument, string result)
        {
            if (carrieres != null && carrieres.Count > 0)
            {
                result = ReplacePointsAttention(carrieres, 1, typeDocument);
            }
            return result;
        }

        /// <summary>
        /// An empty or null list leaves the node showing its placeholder.
        /// </summary>
        private string GetZoomAnomaliesCarriere(List<AnneeCarriere> carrieres, string result)
        {
            if (carrieres != null && carrieres.Count > 0)
            {
                result = ReplaceReleveAnomaliesCarriere(carrieres);
            }
            return result;
        }

        /// <summary>
        /// Needs both a career list and a hypothesis; otherwise the node keeps its placeholder.
        /// </summary>
        private string GetReleveDeCarriere(List<AnneeCarriere> carrieres, Hypothese hypothese, ETypesDeDocument typeDocument, string result)
        {
            if (carrieres != null && hypothese != null)
            {
                result = ReplaceReleveDeCarriere(carrieres, hypothese, typeDocument);
            }
            return result;
        }

        /// <summary>
        /// Skipped for a null hypothesis, because every hypothesis key read by ObtenirDonnees
        /// dereferences it.
        /// </summary>
        private string ReplaceDonneesHypothese(Tuple<EidentifiantsNode, HtmlNode> node, Hypothese hypothese, ETypesDeDocument typeDocument, string result)
        {
            if (hypothese != null)
            {
                result = GetDonneesHypothese(hypothese, node.Item2, typeDocument);
            }
            return result;
        }

        /// <summary>
        /// With no rubrique list, the condition node is neither evaluated nor removed, so it stays
        /// visible.
        /// </summary>
        private void ReplaceConditionAffichage(Etude etude, Tuple<EidentifiantsNode, HtmlNode> node, List<Rubrique> rubriques, Hypothese hypothese, List<Welvovo.Model.DocumentModels.ItemTreeViewGenerationDocument> listeItemsHypothesesSelectionnes)
        {
            if (rubriques != null)
            {
                GetConditionsAffichages(etude, rubriques, node.Item2, listeItemsHypothesesSelectionnes, hypothese?.Id);
            }
        }

        /// <summary>
        /// Without rubriques, the placeholder is blanked with an empty span instead of showing its
        /// identifier.
        /// </summary>
        private string ReplaceRubrique(Tuple<EidentifiantsNode, HtmlNode> node, List<Rubrique> rubriques)
        {
            string result;
            if (rubriques != null)
            {
                result = GetValeurRubriques(rubriques, node.Item2);
            }
            else
            {
                result = "<span></span>";
            }
            return result;
        }

        /// <summary>
        /// Returns a page-number container when the numbering option of the mission's generation
        /// view model is on. SREM also adds a total-pages span. In every other case an empty span
        /// blanks the placeholder.
        /// </summary>
        private string ReplaceNumerotationPageSelonCoche(Etude etude)
        {
            if (etude.MissionId == EMission.SR && ViewModelLocator.GenerationDocumentVM.IsNumPageChecked)
            {
                return "<div class=\"page-number\"></div>";
            }
            if (etude.MissionId == EMission.AP && ViewModelLocator.APGenerationDocumentVM.IsNumPageChecked)
            {
                return "<div class=\"page-number\"></div>";
            }
            if (etude.MissionId == EMission.SREM && ViewModelLocator.StatutRemGenerationRapportVM.Pagination)
            {
                return "<span class=\"page-number\"></span><span class=\"pageTotal\"></span>";
            }

            return "<span></span>";
        }

        /// <summary>
        /// Returns NoeudASupprimer when the list rebuilt by RdcHtmlHelper is empty, so ReplaceNode
        /// deletes the whole block. page tells the helper which page to build.
        /// </summary>
        private string ReplacePointsAttention(List<AnneeCarriere> carrieres, int page, ETypesDeDocument typeDocument)
        {
            string logo = GetLogo(typeDocument);

            List<AnneeCarriere> carrieresModifiees = RdcHtmlHelper.GetRdcModifiePourZoomRIS(carrieres);
            if (!carrieresModifiees.Any())
                return "NoeudASupprimer";

            return RdcHtmlHelper.GetPointsAttentionHtml(carrieresModifiees, page, logo);
        }

        /// <summary>
        /// Only SR and AP produce legal pages. The two tests check one value, so at
        /// most one applies.
        /// </summary>
        private string GetResultSelonMissionEtRegime(Etude etude, Hypothese hypothese, ETypesDeDocument typeDocument, string result, string regime)
        {
            if (etude.Mission == (long)(EMission.SR))
            {
                result = ReplaceRetraiteFromGPS(etude, hypothese, regime, typeDocument);
            }

            if (etude.Mission == (long)(EMission.AP))
            {
                result = ReplaceAPFromGPS(etude, hypothese, regime, typeDocument);
            }

            return result;
        }

        private string GetResultSelonMission(Etude etude, Tuple<EidentifiantsNode, HtmlNode> node, Hypothese hypothese, ETypesDeDocument typeDocument, string result)
        {
            if (etude.Mission == (long)(EMission.SR))
            {
                result = ReplaceRetraiteFromGPS(etude, hypothese, node.Item1.ToString(), typeDocument);
            }

            if (etude.Mission == (long)(EMission.AP))
            {
                result = ReplaceAPFromGPS(etude, hypothese, node.Item1.ToString(), typeDocument);
            }

            return result;
        }

        /// <summary>
        /// Uses the current user's cover image path when it is set; otherwise returns a placeholder
        /// rectangle.
        /// </summary>
        private string GetImageDeGarde()
        {
            string imageDegarde = NavigationService.Instance.GetUser().PathImageDeGarde;
            if (string.IsNullOrEmpty(imageDegarde))
            {
                return "<div class=\"rectangle-757\"></div>";
            }
            return "<img class=\"paul-dumont\" src=\"" + imageDegarde + "\">" + "</div>";
        }

        /// <summary>
        /// Expects DroitsRetraite.{client}.{study}.{hypothesis}.png under Temp in the reports
        /// folder. A missing file gives an empty path, which ReplaceGraphique turns into an empty
        /// string, so the node keeps its placeholder.
        /// </summary>
        private string GetDecrochagePAGraph(Etude etude, Hypothese selectedHypothese)
        {
            string path = Path.Combine(App.PathRapports, $"Temp\\DroitsRetraite.{etude.IdClient}.{etude.Id}.{selectedHypothese.Id}.png");
            if (File.Exists(path))
            {
                return path;
            }

            return string.Empty;
        }

        /// <summary>
        /// Public entry that searches the AuditPrevoyance subfolder with one of the TypeGraphAP
        /// keys. Returns an empty string when nothing matches, and null for an unrecognised key.
        /// </summary>
        public string GetGraphAPPath(Hypothese selectedHypothese, string typeGraph)
        {
            string currentScreenShotPath = string.Empty;

            string parameterIJAPFolder = "AuditPrevoyance\\";

            string tempDataFolderPath = App.PathRapports + parameterIJAPFolder;

            DirectoryInfo directoryInfoPicture = new DirectoryInfo(tempDataFolderPath);
            if (directoryInfoPicture.Exists)
            {
                FileInfo[] files = directoryInfoPicture.GetFiles();
                if (files != null && files.Any())
                {
                    currentScreenShotPath = GetCurrentScreenShotPath(selectedHypothese, currentScreenShotPath, files, typeGraph);
                }
            }
            return currentScreenShotPath;
        }

        /// <summary>
        /// Builds a divider page only when three conditions hold: this hypothesis is among the
        /// selected items, more than one item is selected, and its header does not contain 1.
        /// Example: with a single selected hypothesis the result is always an empty span.
        /// </summary>
        private string CreationPageIntercalaire(Hypothese hypothese, List<Welvovo.Model.DocumentModels.ItemTreeViewGenerationDocument> listeItemsHypothesesSelectionnes)
        {
            string pageIntercalaire;
            string enteteItem = listeItemsHypothesesSelectionnes.FirstOrDefault(hyp => hyp.Tag == hypothese.Id)?.Header;

            if (enteteItem != null && listeItemsHypothesesSelectionnes.Count > 1 && !enteteItem.Contains("1"))
            {
                //le premier item du document doit comporter les pages référentes (d'où le !enteteItem.Contains("1"))
                {
                    pageIntercalaire = ReplacePageIntercalaireHypothese(hypothese);
                }
            }
            else
            {
                pageIntercalaire = "<span></span>";
            }

            return pageIntercalaire;
        }

        /// <summary>
        /// Loads the -vie legal page for the folder, takes the element whose id is retraite, and
        /// emits one report page per h9 heading found under it. A missing document or element
        /// returns an empty string, leaving the node untouched.
        /// </summary>
        private string ReplaceRetraiteFromGPS(Etude etude, Hypothese hypothese, string nomDossier, ETypesDeDocument typeDocument)
        {

            // carcdsf is replaced by a profession-specific folder chosen from the careers and
            // answers. It becomes an empty name when neither profession is detected.
            if (nomDossier == "carcdsf")
            {
                nomDossier = GetNomPageCarcdsf(etude, hypothese, nomDossier);
            }

            string nomCarac = "-vie";
            string logo = GetLogo(typeDocument);

            HtmlAgilityPack.HtmlDocument htmlDocument = GpsHelper.RecupererPageHtmlGps(nomDossier, nomCarac);

            if (htmlDocument != null)
            {
                HtmlNode retraite = htmlDocument.GetElementbyId("retraite");

                if (retraite != null)
                {
                    string content = retraite.OuterHtml;
                    StringBuilder sb = new StringBuilder();
                    StringBuilder sb2 = new StringBuilder();
                    StringBuilder table = new StringBuilder();
                    if (!string.IsNullOrEmpty(content))
                    {
                        foreach (HtmlNode nNode in retraite.Descendants("h9"))
                        {
                            // Repeated for every heading, but each call gives the same uppercase
                            // name.
                            nomDossier = GestionNomDossier(nomDossier);
                            CreatePageElementsJuridiquesRetraite(nomDossier, logo, sb, sb2, table, nNode);
                        }
                        return sb.ToString();

                    }
                    return string.Empty;

                }
                return string.Empty;
            }
            return string.Empty;

        }

        /// <summary>
        /// Appends one full page section for the heading nNode. GetParagraphes fills sb2 with the
        /// elements and table with the tables that follow the heading, and both are inlined into
        /// the page. The page number follows the retirement generation option.
        /// </summary>
        private static void CreatePageElementsJuridiquesRetraite(string nomDossier, string logo, StringBuilder sb, StringBuilder sb2, StringBuilder table, HtmlNode nNode)
        {
            if (nNode.NodeType == HtmlNodeType.Element)
            {
                GetParagraphes(sb2, table, nNode);
            }
            sb.Append("<section class=\"page scaled pages_gps\">\n");
            sb.Append("<div class=\"container-center-horizontal\">\n");
            sb.Append("<div class=\"rapport-retraite-elements-juridiques screen\">\n");
            sb.Append("<div class=\"flex-row\">\n");
            sb.Append("<div class=\"flex-col\">\n");
            sb.Append("<div class=\"futurapt-book-normal-teal-blue-9px\">RAPPORT STRATÉGIE RETRAITE</div>\n");
            sb.Append("<div class=\"elements-juridique-et-reglementaire futurapt-medium-ebony-clay-12px\">ÉLÉMENTS JURIDIQUES</div>\n");
            sb.Append("<div class=\"futurapt-medium-ebony-clay-12px\">" + nomDossier + "</div>\n");
            sb.Append("<div class=\"groupe-de-masques-1\">\n");
            sb.Append("<div class=\"logo-welvovo-monogramme\">\n");
            sb.Append("<div class=\"overlap-group-1\">\n");
            sb.Append("<div class=\"header_logo\">" + logo + "</div>" + "\n");
            sb.Append("</div>\n");
            sb.Append("</div>\n");
            sb.Append("</div>\n");
            sb.Append("<div class=\"bodi\">\n");
            sb.Append($"<div style=\"width: 100%;\">{sb2}</div>\n");
            sb.Append($"<div class=\"tableau_GPS\">{table}</div>\n");
            sb.Append("</div>\n");
            sb.Append("</div>\n");
            sb.Append("</div>\n");
            if (ViewModelLocator.GenerationDocumentVM.IsNumPageChecked)
            {
                sb.Append("<div class=\"number\"><div class=\"page-number\"/></div>\n");
            }
            sb.Append("</div>\n");
            sb.Append("</div>\n");
            sb.Append("</section>\n");
            // Both buffers are shared across headings; without clearing, each later page would
            // repeat the content of all earlier headings.
            sb2.Clear();
            table.Clear();
        }

        /// <summary>
        /// 45 is the bounding side passed to GetImageHtml. The bundled monogram file is used when
        /// the user has no logo.
        /// </summary>
        private string GetLogo(ETypesDeDocument typeDocument)
        {
            if (!string.IsNullOrEmpty(NavigationService.Instance.GetUser().Logo))
            {
                return GetImageHtml(NavigationService.Instance.GetUser().Logo, 45, typeDocument, true, "right");
            }
            return GetImageHtml(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "images\\logo-welvovo-monogramme.svg"), 45, typeDocument, true, "right");
        }

        /// <summary>
        /// Walks the siblings after the heading until the next h9 or the end of the parent. Only
        /// siblings at the same level count, so content nested elsewhere is not collected.
        /// </summary>
        private static void GetParagraphes(StringBuilder sb2, StringBuilder table, HtmlNode nNode)
        {
            for (HtmlNode sibling = nNode.NextSibling; sibling != null && sibling.Name != "h9"; sibling = sibling.NextSibling)
            {
                AddParagrapheSelonType(sb2, table, sibling);
            }
        }

        /// <summary>
        /// Uppercases the folder name for the page header and restores the accent or the space for
        /// two known names. Example: exploitants-agricoles becomes EXPLOITANTS AGRICOLES.
        /// </summary>
        private string GestionNomDossier(string nomDossier)
        {
            nomDossier = nomDossier.ToUpper();
            if (nomDossier == "SALARIES")
                nomDossier = "SALARIÉS";
            if (nomDossier == "EXPLOITANTS-AGRICOLES")
                nomDossier = "EXPLOITANTS AGRICOLES";
            return nomDossier;
        }

        /// <summary>
        /// AP reports combine four legal pages for the folder, with the suffixes -aff, -cot, -vie
        /// and -mor. All four documents must load, or the result is empty. Pages are emitted in
        /// that order, affiliation first, and each section contributes one page per h9 heading it
        /// contains.
        /// </summary>
        private string ReplaceAPFromGPS(Etude etude, Hypothese hypothese, string nomDossier, ETypesDeDocument typeDocument)
        {

            if (nomDossier == "carcdsf")
            {
                nomDossier = GetNomPageCarcdsf(etude, hypothese, nomDossier);
            }
            string nomCarac = "-aff";
            string nomCarac2 = "-cot";
            string nomCarac3 = "-vie";
            string nomCarac4 = "-mor";
            string logo = GetLogo(typeDocument);

            HtmlAgilityPack.HtmlDocument htmlDocument = GpsHelper.RecupererPageHtmlGps(nomDossier, nomCarac);
            HtmlAgilityPack.HtmlDocument htmlDocument2 = GpsHelper.RecupererPageHtmlGps(nomDossier, nomCarac2);
            HtmlAgilityPack.HtmlDocument htmlDocument3 = GpsHelper.RecupererPageHtmlGps(nomDossier, nomCarac3);
            HtmlAgilityPack.HtmlDocument htmlDocument4 = GpsHelper.RecupererPageHtmlGps(nomDossier, nomCarac4);

            if (htmlDocument != null && htmlDocument2 != null && htmlDocument3 != null && htmlDocument4 != null)
            {
                HtmlNode affiliation = htmlDocument.GetElementbyId("affiliationAP");
                HtmlNode cotisation = htmlDocument2.GetElementbyId("cotisationAP");
                HtmlNode prestation1 = htmlDocument3.GetElementbyId("prestationAP1");
                HtmlNode prestation2 = htmlDocument4.GetElementbyId("prestationAP2");
                StringBuilder sb = new StringBuilder();
                StringBuilder sb2 = new StringBuilder();
                StringBuilder table = new StringBuilder();

                if (affiliation != null)
                {
                    CreateNode(affiliation, nomDossier, logo, sb, sb2, table);
                }

                if (cotisation != null)
                {
                    CreateNode(cotisation, nomDossier, logo, sb, sb2, table);
                }

                if (prestation1 != null)
                {
                    CreateNode(prestation1, nomDossier, logo, sb, sb2, table);
                }

                if (prestation2 != null)
                {
                    CreateNode(prestation2, nomDossier, logo, sb, sb2, table);
                }

                return sb.ToString();
            }
            return string.Empty;
        }

        /// <summary>
        /// Emits a page for every h9 under noeud. The builders are shared with the caller, so pages
        /// accumulate in sb across all four sections.
        /// </summary>
        private void CreateNode(HtmlNode noeud, string nomDossier, string logo, StringBuilder sb, StringBuilder table, StringBuilder sb2)
        {
            if (!string.IsNullOrEmpty(noeud.OuterHtml))
            {
                foreach (HtmlNode item in noeud.Descendants("h9"))
                {
                    nomDossier = GestionNomDossier(nomDossier);
                    CreatePageElementsJuridiquesAP(nomDossier, logo, sb, table, sb2, item);
                }
            }
        }

        /// <summary>
        /// AP counterpart of the retirement page builder, with its own title and header layout. The
        /// page number follows the AP generation option.
        /// </summary>
        private static void CreatePageElementsJuridiquesAP(string nomDossier, string logo, StringBuilder sb, StringBuilder table, StringBuilder sb2, HtmlNode nNode)
        {
            if (nNode.NodeType == HtmlNodeType.Element)
            {
                GetParagraphes(sb2, table, nNode);
            }
            sb.Append("<section class=\"page scaled pages_gps\">\n");
            sb.Append("<div class=\"container-center-horizontal\">\n");
            sb.Append("<div class=\"rapport-audit-prevoyance-elements-juridique-et-reglementaire screen\">\n");
            sb.Append("<div class=\"flex-row\">\n");
            sb.Append("<div class=\"flex-col\">\n");
            sb.Append("<div class=\"rapport-audit-prvoyance futurapt-book-normal-teal-blue-9px\">RAPPORT AUDIT PRÉVOYANCE</div>\n");
            sb.Append("<div class=\"elements-juridique-et-reglementaire futurapt-medium-ebony-clay-12px\">ÉLÉMENTS JURIDIQUES</div>\n");
            sb.Append("<div class=\"groupe-de-masques-1\">\n");
            sb.Append("<div class=\"logo-welvovo-monogramme\">\n");
            sb.Append("<div class=\"overlap-group-1\">\n");
            sb.Append("<div class=\"header_logo\">" + logo + "</div>" + "\n");
            sb.Append("</div>\n");
            sb.Append("</div>\n");
            sb.Append("</div>\n");
            sb.Append("<div class=\" futurapt-medium-ebony-clay-12px margin_gps_ap\">" + nomDossier + "</div>\n");
            sb.Append("<div class=\"bodi\">\n");
            sb.Append($"<div class=\"overlap-group-container\">{sb2}</div>\n");
            sb.Append($"<div class=\"tableau_GPS\">{table}</div>\n");
            sb.Append("</div>\n");
            sb.Append("</div>\n");
            sb.Append("</div>\n");
            sb.Append("</div>\n");
            if (ViewModelLocator.APGenerationDocumentVM.IsNumPageChecked)
            {
                sb.Append("<div class=\"number\"><div class=\"page-number\"/></div>\n");
            }
            sb.Append("</div>\n");
            sb.Append("</section>\n");
            sb2.Clear();
            table.Clear();
        }

        /// <summary>
        /// Tables go to the table buffer and other elements to the paragraph buffer. Text and
        /// comment nodes, including whitespace between tags, are dropped.
        /// </summary>
        private static void AddParagrapheSelonType(StringBuilder sb2, StringBuilder table, HtmlNode sibling)
        {
            if (sibling.Name == "table")
            {
                if (sibling.NodeType == HtmlNodeType.Element)
                {
                    table.Append(sibling.OuterHtml);
                }
            }
            else if (sibling.NodeType == HtmlNodeType.Element)
            {
                sb2.Append(sibling.OuterHtml);
            }
        }

        /// <summary>
        /// Both answers are read only for AP, and FirstOrDefault(...).Valeur needs answers
        /// 1069 and 1068 to exist. Regime 27 or a Oui to 1068 selects chirurgiens-dentistes. Regime
        /// 16 or a Oui to 1069 selects sages_femmes; that test comes last, so it wins when both
        /// match. When neither matches, the name is empty.
        /// </summary>
        private static string GetNomPageCarcdsf(Etude etude, Hypothese hypothese, string nomDossier)
        {
            string reponseFemmes = string.Empty;
            string reponseDentistes = string.Empty;

            if (etude.Mission == (long)EMission.AP)
            {
                reponseFemmes = etude.Reponses.FirstOrDefault(q => q.CodeQuestion == 1069).Valeur;
                reponseDentistes = etude.Reponses.FirstOrDefault(q => q.CodeQuestion == 1068).Valeur;
            }

            bool isChirurgiens =
                etude.AnneeCarrieres.Any(reg => reg.IdRegime == 27) ||
                hypothese.AnneeCarrieres.Any(reg => reg.IdRegime == 27) ||
                reponseDentistes?.ToString() == "Oui";

            bool isFemmes =
                etude.AnneeCarrieres.Any(reg => reg.IdRegime == 16) ||
                hypothese.AnneeCarrieres.Any(reg => reg.IdRegime == 16) ||
                reponseFemmes?.ToString() == "Oui";

            if (isChirurgiens)
            {
                nomDossier = "chirurgiens-dentistes";
            }
            if (isFemmes)
            {
                nomDossier = "sages_femmes";
            }
            if (!isChirurgiens && !isFemmes)
            {
                nomDossier = string.Empty;
            }

            return nomDossier;
        }

        /// <summary>
        /// Each of the four values is read first from the hypothesis's first result by rubrique
        /// code and, when absent, from the hypothesis answers by question code. Rates are then
        /// rescaled: a value at or below 0.5 is multiplied by 100, and then a value above 50 is
        /// divided by 100. Example: 0.45 becomes 45.
        /// </summary>
        private string ReplaceTextTauxLiquidation(ObservableCollection<ReponseHypothese> reponseHypotheses, Hypothese hypothese)
        {
            string reponse1 = hypothese?.ResultatHypothese?.FirstOrDefault()
                ?.Rubrique?.FirstOrDefault(rub => rub.CodeRubriqueWelvovo == "VNextRachat_TauxLiquidation_AvtRachat")?.Valeur;

            if (reponse1 == null)
                reponse1 = reponseHypotheses?.FirstOrDefault(rep => rep.CodeQuestion == 1887)?.Valeur;

            if (reponse1 != null && ConversionHelper.ConvertStringToDouble(reponse1) <= 0.5)
            {
                reponse1 = (ConversionHelper.ConvertStringToDouble(reponse1) * 100).ToString();
            }

            if (reponse1 != null && ConversionHelper.ConvertStringToDouble(reponse1) > 50)
            {
                reponse1 = (ConversionHelper.ConvertStringToDouble(reponse1) / 100).ToString();
            }

            string reponse2 = hypothese?.ResultatHypothese?.FirstOrDefault()
                ?.Rubrique?.FirstOrDefault(rub => rub.CodeRubriqueWelvovo == "VNextRachat_TauxLiquidation_ApresRachat")?.Valeur;

            if (reponse2 == null)
                reponse2 = reponseHypotheses?.FirstOrDefault(rep => rep.CodeQuestion == 1888)?.Valeur;

            if (reponse2 != null && ConversionHelper.ConvertStringToDouble(reponse2) <= 0.5)
            {
                reponse2 = (ConversionHelper.ConvertStringToDouble(reponse2) * 100).ToString();
            }

            if (reponse2 != null && ConversionHelper.ConvertStringToDouble(reponse2) > 50)
            {
                reponse2 = (ConversionHelper.ConvertStringToDouble(reponse2) / 100).ToString();
            }

            string reponse3 = hypothese?.ResultatHypothese?.FirstOrDefault()
                ?.Rubrique?.FirstOrDefault(rub => rub.CodeRubriqueWelvovo == "VNextRachat_Montant_Pension_Sans_Rachat")?.Valeur;

            if (reponse3 == null)
                reponse3 = reponseHypotheses?.FirstOrDefault(rep => rep.CodeQuestion == 1900)?.Valeur;

            string reponse31 = hypothese?.ResultatHypothese?.FirstOrDefault()
                ?.Rubrique?.FirstOrDefault(rub => rub.CodeRubriqueWelvovo == "VNextRachat_Montant_Pension_Avec_Rachat")?.Valeur;

            if (reponse31 == null)
                reponse31 = reponseHypotheses?.FirstOrDefault(rep => rep.CodeQuestion == 1901)?.Valeur;

            // Both rates must exist. After rescaling they are compared as text: differing text
            // yields the summary with both pension amounts, and equal text yields the no-change
            // message. A missing rate blanks the node with an empty span.
            if (reponse1 != null && reponse2 != null)
            {
                if (reponse1 != reponse2)
                {
                    StringBuilder texte = new StringBuilder();
                    texte.Append("<span class=\"futurapt-light-ebony-clay-12px\">Le montant de votre pension retraite sans rachat s'élève à : </span><span class=\"futurapt-light-ebony-clay-12px\"><bold>" + ConversionHelper.ConvertStringToDouble(reponse3) + " €</bold></span></br>");
                    texte.Append("<span class=\"futurapt-light-ebony-clay-12px\">Le montant de votre pension retraite avec rachat s'élève à : </span><span class=\"futurapt-light-ebony-clay-12px\"><bold>" + ConversionHelper.ConvertStringToDouble(reponse31) + " €</bold></span></br>");
                    texte.Append("<span class=\"futurapt-light-ebony-clay-12px\">Le rachat de vos trimestres permet de faire évoluer le taux de liquidation qui passe de </span><span class=\"futurapt-light-ebony-clay-12px\"><bold>" + ConversionHelper.ConvertStringToDouble(reponse1) + "%</bold></span><span class=\"futurapt-light-ebony-clay-12px\"> à </span><span class=\"futurapt-light-ebony-clay-12px\"><bold>" + ConversionHelper.ConvertStringToDouble(reponse2) + "%</bold></span>");

                    return texte.ToString();
                }
                else
                {
                    return "<span class=\"futurapt-light-ebony-clay-12px\">Le rachat de vos trimestres ne permet pas de faire évoluer votre taux de liquidation</Span>";
                }
            }
            return "<span></span>";
        }


        /// <summary>
        /// Methode pour trier les réponses correspondants au rachats
        /// </summary>
        /// <param name="reponsesHypothese"></param>
        /// <returns>string de texte correspondant au réponses au rachats</returns>
        private string ReplaceTrimestresRachetes(List<ReponseHypothese> reponsesHypothese)
        {
            List<ReponseHypothese> listReponsesTrimestres = new List<ReponseHypothese>();
            // Only these five question codes are kept. The output lists the answers in the order
            // they appear in the input, not in the order of the switch.
            List<string> listeQuestionRachat = new List<string>() { "1469", "1472", "1724", "1473", "1904" };

            StringBuilder texte = new StringBuilder();
            if (reponsesHypothese.Any())
            {
                reponsesHypothese.Where(rep => listeQuestionRachat.Contains(rep.CodeQuestion.ToString())).ForEach(reponse => listReponsesTrimestres.Add(reponse));
            }

            if (listReponsesTrimestres.Any())
            {
                foreach (ReponseHypothese reponse in listReponsesTrimestres)
                {
                    // Answers whose value is the text 0 are skipped, so a code answered with zero
                    // produces no line.
                    if (reponse != null && reponse.Valeur != "0")
                    {
                        switch (reponse.CodeQuestion)
                        {
                            case 1469:
                                texte.Append("<span class=\"text_roboto_bold\">" + reponse.Valeur +
                                             "</span><span> trimestre(s) au titre de l'apprentissage</span><br>");
                                break;
                            case 1472:
                                texte.Append("<span class=\"text_roboto_bold\">" + reponse.Valeur +
                                             "</span><span> trimestre(s) au titre des études supérieures<br>");
                                break;
                            case 1724:
                                texte.Append("<span class=\"text_roboto_bold\">" + reponse.Valeur +
                                             "</span><span> trimestre(s) au titre des années incomplètes pour les régimes alignés (« rachat Fillon »)<br>");
                                break;
                            case 1473:
                                texte.Append("<span class=\"text_roboto_bold\">" + reponse.Valeur +
                                             "</span><span> trimestre(s) au titre du rachat Madelin<br>");
                                break;
                            case 1904:
                                texte.Append("<span class=\"text_roboto_bold\">" + reponse.Valeur +
                                             "</span><span> trimestre(s) au titre des années incomplètes pour les professions libérales (« rachat Fillon »)<br>");
                                break;
                        }
                    }
                }
            }

            return texte.ToString();
        }

        /// <summary>
        /// The hypothesis name is written directly into a span with the donneesHypothese class.
        /// Node lists are built before insertion, so that span is not filled again. A null
        /// hypothesis gives an empty string, which leaves the node untouched.
        /// </summary>
        private string ReplacePageIntercalaireHypothese(Hypothese hypothese)
        {
            StringBuilder texte = new StringBuilder();
            
            if (hypothese != null)
            {
                texte.Append("<section class='page'>\n");
                texte.Append("<section class='header'>\n");
                texte.Append("<div class='header_titre'>\n");
                texte.Append("<div class='header_titre_principal'> Hypothèse : <span class='donneesHypothese'>" + hypothese.Nom + "</span> </div>\n");
                texte.Append("<div class='header_sous_titre'> détail sur les pages suivantes</div>\n");
                texte.Append("</div>\n");
                texte.Append("</section>\n");
                
                texte.Append("<section class='content'>\n");
                texte.Append("</section>\n");

                texte.Append("<section class='footer'>\n");
                texte.Append("<div class=\"page-number text_align_right\"></div>\n");
                texte.Append("<div class='footer_trait_fin'> </div>\n");
                texte.Append("</section>\n");

                texte.Append("</section>\n");
            }
            return texte.ToString();
        }

        /// <summary>
        /// The node's text is the key passed to ObtenirDonnees, for example NOMHYPOTHESE.
        /// </summary>
        private string GetDonneesHypothese(Hypothese hypothese, HtmlNode nodeToReplace, ETypesDeDocument typeDocument)
        {
            string identifiantCA = nodeToReplace.InnerText;
            return ObtenirDonnees(identifiantCA, hypothese, typeDocument);
        }

        /// <summary>
        /// Same key lookup, with no hypothesis, so only keys that do not read one, such as LOGO,
        /// work under donnees or logo nodes. The image branch runs only when the node's attribute
        /// values contain all four strings; otherwise the looked-up value is returned as it is.
        /// </summary>
        private string GetInfosGenerales(HtmlNode nodeToReplace, ETypesDeDocument typeDocument)
        {
            string identifiantCA = nodeToReplace.InnerText;
            string resultDonnee = ObtenirDonnees(identifiantCA, null, typeDocument);

            if (nodeToReplace.Attributes.Any(att => att.Value.Contains($"header_logo")) && nodeToReplace.Attributes.Any(att => att.Value.Contains($"basdepage")) && nodeToReplace.Attributes.Any(att => att.Value.Contains($"logo-home")) && nodeToReplace.Attributes.Any(att => att.Value.Contains($"logo-footer")))
            {
                if (!string.IsNullOrEmpty(resultDonnee))
                {
                    return GetImageHtml(resultDonnee, 45, typeDocument, false);
                }
                return "<span></span>";
            }

            return resultDonnee;
        }

        /// <summary>
        /// Scales the image to fit a square of sideCadre pixels while keeping its ratio, using
        /// integer division. Example: a 1200 by 600 image with side 600 gives width 600 and height
        /// 600*600/1200 = 300. A 300 by 900 image with side 45 gives height 45 and width 15. A
        /// missing file, or any failure after logging, yields an empty span.
        /// </summary>
        private string GetImageHtml(string pathImage, int sideCadre, ETypesDeDocument typeDocument, bool isLogo = false, string position = null)
        {
            try
            {
                if (string.IsNullOrEmpty(position))
                    position = "center";
                if (File.Exists(pathImage))
                {
                    // The bundled monogram is returned without sizing, and without going through
                    // Bitmap.
                    if (isLogo && pathImage.EndsWith("logo-welvovo-monogramme.svg"))
                    {
                        pathImage = ModificationPathImageEnFonctionTypeDocEtEmplacement(pathImage, typeDocument);
                        return "<div class=\"text_align_right\"><img class=\"logo\" src=\"" + pathImage + "\"/></div>";
                    }
                    // Path.Combine returns pathImage unchanged when it is rooted. Absolute paths
                    // therefore load as they are, and relative ones resolve under the rapports
                    // folder of the application directory.
                    using (Bitmap bitmapGraph = new Bitmap(Path.Combine(AppDomain.CurrentDomain.BaseDirectory + "\\rapports", pathImage), true))
                    {
                        int width = bitmapGraph.Width;
                        int height = bitmapGraph.Height;
                        int heightToReturn = 0;
                        int widthToReturn = 0;
                        if (width > height)
                        {
                            widthToReturn = sideCadre;
                            heightToReturn = sideCadre * height / width;
                        }
                        else
                        {
                            heightToReturn = sideCadre;
                            widthToReturn = sideCadre * width / height;
                        }

                        pathImage = ModificationPathImageEnFonctionTypeDocEtEmplacement(pathImage, typeDocument);
                        if (isLogo)
                        {
                            return $"<div class=\"text_align_{position}\"><img class=\"logo_print_dimensions\" src=\"{pathImage}\" height=\"{heightToReturn.ToString()}\" width=\"{widthToReturn.ToString()}\"></div>";
                        }

                        return $"<span class=\"text_align_{position}\"><img class=\"graph_print_dimensions\" src=\"{pathImage}\" height=\"{heightToReturn.ToString()}\" width=\"{widthToReturn.ToString()}\"></span>";
                    }
                }
                return "<span></span>";
            }
            catch (Exception e)
            {

                LogHelper.MessageInfo("Pb d'insertion du graphique " + pathImage);
                LogHelper.MessageError(e);
                return "<span></span>";
            }

        }

        /// <summary>
        /// Turns the local path into a File:\\\ reference for the img src. The branch taken depends
        /// on the document type and on whether the path starts with a backslash.
        /// </summary>
        private static string ModificationPathImageEnFonctionTypeDocEtEmplacement(string pathImage, ETypesDeDocument typeDocument)
        {
            if (typeDocument == ETypesDeDocument.TypeWordComp && pathImage.StartsWith("\\"))
            {
                pathImage = Path.Combine(@"File:\\\", pathImage);
            }
            else if (pathImage.StartsWith("\\"))
            {
                pathImage = @"File:\\\" + pathImage;
            }
            else
            {
                pathImage = @"File:\\\" + pathImage;
            }

            return pathImage;
        }

        /// <summary>
        /// Maps a placeholder key to text. Unknown keys give an empty string, which leaves the node
        /// showing its key. NOMHYPOTHESE, DATEDEPARTHYPOTHESE, AGEDEPART and DATEDEPARTTAUXPLEIN
        /// need a non-null hypothesis, and AGEDEPART also needs at least one result.
        /// </summary>
        private string ObtenirDonnees(string identifiantDonneesStr, Hypothese hypothese, ETypesDeDocument typeDocument)
        {
            string donnees = string.Empty;
            switch (identifiantDonneesStr)
            {

                case "LOGO":
                    if (!string.IsNullOrEmpty(utilisateurEnCours.Logo))
                    {
                        donnees = GetImageHtml(NavigationService.Instance.GetUser().Logo, 45, typeDocument, true, "right");
                    }
                    else
                    {
                        donnees = GetImageHtml(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "images\\logo-welvovo-monogramme.svg"), 45, typeDocument, true, "right");
                    }
                    break;
                case "NOMHYPOTHESE":
                    donnees = hypothese.Nom;
                    break;
                case "DATEDEPARTHYPOTHESE":
                    donnees = hypothese.DateDebutHypothese.ToShortDateString();
                    break;
                case "AGEDEPART":
                    donnees = hypothese.ResultatHypothese.FirstOrDefault().Age.ToString();
                    break;
                case "DATEDEPARTTAUXPLEIN":
                    // The age at the full-rate date is computed from the client's birth date,
                    // which must be set. Example: 62 years and 3 months gives 62 ans, a line
                    // break, then 3 mois.
                    DateTime tauxPleinDate = hypothese.TauxPlein;
                    DateTime? dateNaissance = _dataService.GetClient(hypothese.IdClient).DateDeNaissance;
                    Age age = RetraiteHelper.CalculerAge(dateNaissance.Value, tauxPleinDate);
                    donnees = age.Annee.ToString() + " ans" + System.Environment.NewLine + age.Mois.ToString() + " mois";
                    break;

            }

            return donnees;
        }

        private string GetDonneesUtilisateur(HtmlNode nodeToReplace)
        {
            string identifiantCA = nodeToReplace.InnerText;
            return ObtenirDonneesUtilisateur(identifiantCA);
        }

        /// <summary>
        /// Unknown keys and null fields give an empty string, so such a node keeps its key text.
        /// NOM is uppercased.
        /// </summary>
        private string ObtenirDonneesUtilisateur(string identifiantDonneesStr)
        {
            string donnees = string.Empty;
            switch (identifiantDonneesStr)
            {
                case "CIVILITE":
                    donnees = utilisateurEnCours.Civilite;
                    break;
                case "LOGIN":
                    donnees = utilisateurEnCours.Login;
                    break;
                case "MAIL":
                    donnees = utilisateurEnCours.Mail;
                    break;
                case "PRENOM":
                    donnees = utilisateurEnCours.Prenom;
                    break;
                case "NOM":
                    donnees = utilisateurEnCours.Nom.ToUpper();
                    break;
            }
            if (donnees == null)
            {
                donnees = string.Empty;
            }

            return donnees;
        }

        private string GetDonneesClient(Client client, HtmlNode nodeToReplace)
        {
            string identifiantCA = nodeToReplace.InnerText;
            return ObtenirDonneesClient(client, identifiantCA);
        }

        /// <summary>
        /// Every empty or null outcome, an unknown key included, becomes an empty span at the end,
        /// so the key text disappears.
        /// </summary>
        private string ObtenirDonneesClient(Client client, string identifiantDonneesStr)
        {
            string donnees = string.Empty;
            switch (identifiantDonneesStr)
            {
                case "NOM":
                    donnees = client.Nom.ToUpper();
                    break;
                case "PRENOM":
                    donnees = client.Prenom;
                    break;
                case "MAIL":
                    donnees = client.Mail;
                    break;
                case "RAISONSOCIALE":
                    donnees = client.RaisonSociale;
                    break;
                case "DATENAISSANCE":
                    donnees = client.DateDeNaissance?.ToShortDateString();
                    break;
                case "NOMBREENFANT":
                    donnees = client.NombreEnfant?.ToString();
                    if (donnees == null)
                    {
                        donnees = "0";
                    }
                    break;
                case "TELEPHONE":
                    donnees = client.Telephone;
                    break;
                case "GENRE":
                    donnees = client.Genre?.ToString();
                    break;
                case "SITUATIONMATRIMONIALE":
                    donnees = client.SituationMatrimoniale?.GetDescription().ToString();
                    break;
                case "CIVILITE":
                    donnees = client.Titre?.GetDescription().ToString();
                    break;
                case "COMMENTAIRE":
                    donnees = client.Commentaire;
                    break;
                case "VILLE":
                    donnees = ObtenirVille(client);
                    break;
                case "CODEPOSTAL":
                    donnees = ObtenirCodePostal(client);
                    break;
                case "ADRESSE":

                    // A non-empty first address line is returned with a trailing dash separator;
                    // otherwise null, which is later turned into an empty span.
                    if (!string.IsNullOrEmpty(client.FirstAdresseClient?.Champ1))
                        donnees = client.FirstAdresseClient.Champ1 + " - ";
                    else
                        donnees = null;
                    break;
                case "HASANFANT":
                    if (client.HasEnfants != null && client.HasEnfants == true)
                    {
                        donnees = "Oui";
                    }
                    else
                    {
                        donnees = "Non";
                    }
                    break;
                case "NBRETRIMESTRESTXPLEIN":
                    donnees = client.NombreTrimestresTxPlein.ToString();
                    break;
                case "NBRETRIMESTRESACQUIS":
                    donnees = client.NombreTrimestresAcquis.ToString();
                    break;
                case "NBRETRIMESTRESACQUERIR":
                    {
                        // Nullable arithmetic applies: if either count is null, the difference is
                        // null, which is not less than zero. Its ToString then gives an empty
                        // string, later an empty span. Example: 172 needed and 180 acquired gives
                        // -8, shown as 0; 172 and 150 gives 22.
                        int? nombreTrimestresAAcquerir = client.NombreTrimestresTxPlein - client.NombreTrimestresAcquis;
                        if (nombreTrimestresAAcquerir < 0)
                        {
                            donnees = "0";
                        }
                        else
                        {
                            donnees = (client.NombreTrimestresTxPlein - client.NombreTrimestresAcquis).ToString();
                        }

                        break;
                    }

                case "TAUXANOMALIESRIS":
                    donnees = client.TxAnomaliesRis.ToString();
                    break;
                case "DATEJOUR":
                    donnees = DateTime.Now.ToShortDateString();
                    break;
                case "AGEDEPARTLEGAL":
                    // The legal departure age stored in months, divided by 12.
                    donnees = (client.DateDepartLegaleEnMois / 12).ToString();
                    break;
            }

            if (string.IsNullOrEmpty(donnees))
                donnees = "<span></span>";
            return donnees;
        }

        /// <summary>
        /// First throws when the INSEE code has no entry in the town list, so that list must
        /// contain every code stored on client addresses. Without an address or code, the value is
        /// an empty span.
        /// </summary>
        private string ObtenirCodePostal(Client client)
        {
            string codePostal;
            if (client.FirstAdresseClient != null && client.FirstAdresseClient.CodeInseeVille != null)
            {
                codePostal = _dataService.ListeVilles.First(vi => vi.ViCodeinsee == client.FirstAdresseClient.CodeInseeVille).ViCodepostal;
            }
            else
            {
                codePostal = "<span></span>";
            }

            return codePostal;
        }

        /// <summary>
        /// Same lookup as ObtenirCodePostal, returning the commune name instead.
        /// </summary>
        private string ObtenirVille(Client client)
        {
            string ville;
            if (client.FirstAdresseClient != null && client.FirstAdresseClient.CodeInseeVille != null)
            {
                ville = _dataService.ListeVilles.First(vi => vi.ViCodeinsee == client.FirstAdresseClient.CodeInseeVille).ViCommune;
            }
            else
            {
                ville = "<span></span>";
            }

            return ville;
        }

        /// <summary>
        /// The node's text is either a numeric rubrique Id or a rubrique code. A rubrique that is
        /// found is formatted by RubriqueHelper. A missing one becomes an empty span, except
        /// AGERESULTATHYPOTHESE and DIFFERENTIEL, which stay empty so the node keeps its text.
        /// </summary>
        private string GetValeurRubriques(List<Rubrique> collectionRubriques, HtmlNode nodeToReplace)
        {
            try
            {
                string identifiantCA = nodeToReplace.InnerText;
                int identifiantRubrique;
                string codeWelvovo;
                GetIdentifiantrubrique(identifiantCA, out bool bokIsIdentifiantInteger, out identifiantRubrique, out codeWelvovo);
                Rubrique rubrique;
                if (bokIsIdentifiantInteger)
                {
                    rubrique = collectionRubriques.FirstOrDefault(rub => rub.Id == identifiantRubrique);
                }
                else
                {
                    rubrique = collectionRubriques.FirstOrDefault(rub => rub.CodeRubriqueWelvovo == codeWelvovo);
                }

                string resultRubrique = string.Empty;
                if (rubrique != null)
                {
                    resultRubrique = RubriqueHelper.ObtenirValeurRubrique(_dataService, rubrique);
                    // For this one identifier, a raw value from 1 to 4 is shown as a period word
                    // instead of the formatted value. Other values keep the formatted text.
                    if (nodeToReplace.InnerText == "481846")
                    {
                        switch (rubrique.Valeur)
                        {
                            case "1":
                                resultRubrique = "mois";
                                break;
                            case "2":
                                resultRubrique = "trimestre";
                                break;
                            case "3":
                                resultRubrique = "semestre";
                                break;
                            case "4":
                                resultRubrique = "année";
                                break;
                        }
                    }
                }
                else
                {
                    if (identifiantCA != "AGERESULTATHYPOTHESE" && identifiantCA != "DIFFERENTIEL")
                        resultRubrique = "<span></span>";
                }

                // These two identifiers are blanked with an empty paragraph when no value was
                // produced.
                if (string.IsNullOrEmpty(resultRubrique) && nodeToReplace.InnerText == "411846")
                    resultRubrique = "<p></p>";
                if (string.IsNullOrEmpty(resultRubrique) && nodeToReplace.InnerText == "414552")
                    resultRubrique = "<p></p>";

                return resultRubrique;
            }
            catch (Exception ex)
            {
                LogHelper.MessageError(ex);
                throw;
            }

        }

        /// <summary>
        /// Example: 312055 parses as integer Id 312055 with an empty code. AGERESULTATHYPOTHESE
        /// fails the parse and becomes the code, with Id 0. Null or empty input gives Id 0 and an
        /// empty code.
        /// </summary>
        private static void GetIdentifiantrubrique(string identifiantCA, out bool bokIsIdentifiantInteger, out int identifiantRubrique, out string codeWelvovo)
        {
            bokIsIdentifiantInteger = false;
            identifiantRubrique = 0;
            codeWelvovo = string.Empty;
            if (!string.IsNullOrEmpty(identifiantCA))
            {
                bokIsIdentifiantInteger = int.TryParse(identifiantCA, out identifiantRubrique);
                if (!bokIsIdentifiantInteger)
                {
                    codeWelvovo = identifiantCA;
                }
            }
        }

        /// <summary>
        /// The node's text must be an integer question code, because Convert.ToInt32 throws
        /// otherwise; empty text means code 0. The hypothesis answers are searched first, then the
        /// study answers.
        /// </summary>
        private string GetReponsesAuxQuestions(Etude etude, ObservableCollection<ReponseHypothese> reponseHypotheses, HtmlNode nodeToReplace,
            List<AnneeCarriere> anneesCarriere = null)
        {
            var identifiantCA = nodeToReplace.InnerText;
            int identifiantQuestion = 0;
            if (!string.IsNullOrEmpty(identifiantCA))
            {
                identifiantQuestion = Convert.ToInt32(identifiantCA);
            }

            Question.ETypeReponse? typeReponse = _dataService.GetQuestion(identifiantQuestion)?.TypeReponse;
            Reponse reponse = reponseHypotheses.FirstOrDefault(rep => rep.CodeQuestion == identifiantQuestion);
            if (reponse == null)
            {
                reponse = etude.Reponses.FirstOrDefault(rep => rep.CodeQuestion == identifiantQuestion);
            }

            string resultReponse = string.Empty;
            if (reponse?.Valeur != null)
            {
                resultReponse = ReponseHelper.ObtenirReponsesEnFonctionDuType(_dataService, reponse);
            }
            else
            {
                resultReponse = "<span></span>";
            }

            // Numeric questions whose formatted answer is empty show 0. An absent answer has
            // already produced an empty span, so it is not affected.
            if (string.IsNullOrEmpty(resultReponse) && typeReponse != null)
            {
                if (typeReponse == Question.ETypeReponse.Nombre || typeReponse == Question.ETypeReponse.Numerique)
                {
                    resultReponse = "0";
                }
            }

            // For retirement studies this question is answered with the regime name of the current
            // year's career row, not with the stored answer.
            if (identifiantQuestion == 146)
            {
                if (etude.Mission == (long)(EMission.SR))
                {
                    resultReponse = anneesCarriere?.FirstOrDefault(ac => ac.Annee == DateTime.Now.Year)?.Regime.Nom;
                    if (resultReponse == null)
                    {
                        resultReponse = "<span></span>";
                    }
                }
            }

            // Codes 1 to 5 become a payment-frequency word; other values keep the formatted
            // answer.
            if (identifiantQuestion == 1254 && reponse?.Valeur != null)
            {
                switch (reponse.Valeur)
                {
                    case "1":
                        {
                            resultReponse = "mensuelle";
                            break;
                        }

                    case "2":
                        {
                            resultReponse = "bimestrielle";
                            break;
                        }

                    case "3":
                        {
                            resultReponse = "trimestrielle";
                            break;
                        }

                    case "4":
                        {
                            resultReponse = "semestrielle";
                            break;
                        }

                    case "5":
                        {
                            resultReponse = "annuelle";
                            break;
                        }
                }
            }

            return resultReponse;
        }

        /// <summary>
        /// Decides whether a conditionAffichage node stays. Its NumCA attribute names a rubrique by
        /// Id or code. A rubrique missing from the list counts as value 1, so the node stays unless
        /// the adviser's options say otherwise. The selection list must not be null.
        /// </summary>
        public void GetConditionsAffichages(Etude etude, List<Rubrique> collectionRubriques, HtmlNode nodeToReplace,
            List<Welvovo.Model.DocumentModels.ItemTreeViewGenerationDocument> listeItemsHypothesesSelectionnes, long? idHypotheseEnCours)
        {
            List<HtmlNode> nodesToRemove = new List<HtmlNode>();
            string identifiantCA = nodeToReplace.Attributes["NumCA"].Value;

            GetIdentifiantrubrique(identifiantCA, out bool bokIsIdentifiantRubriqueInteger, out int identifiantRubrique, out string codeWelvovo);
            Rubrique rubrique;
            if (bokIsIdentifiantRubriqueInteger)
            {
                rubrique = collectionRubriques.FirstOrDefault(rub => rub.Id == identifiantRubrique);
            }
            else
            {
                rubrique = collectionRubriques.FirstOrDefault(rub => rub.CodeRubriqueWelvovo == codeWelvovo);
            }

            if (rubrique == null)
            {
                rubrique = new Rubrique()
                {
                    Id = identifiantRubrique,
                    Valeur = "1",
                    TypeRubrique = ETypeRubrique.Booleen,
                    TypeResultat = ETypeResultat.HYPOTHESE
                };
            }

            // The options come from the selected item whose Tag is the current hypothesis Id. Its
            // sub-items are matched to the rubrique by Tag.
            var subItems = listeItemsHypothesesSelectionnes.Where(obj => obj.Tag == idHypotheseEnCours);

            //SubItems éléments HTML de chaque hypothèse
            if (subItems != null && subItems.Any())
            {
                var listeSubItemsHypEnCours = subItems.SelectMany(subi => subi.SubItems);
                ItemTreeViewGenerationDocument subItemValue = listeSubItemsHypEnCours.FirstOrDefault(subsubi => subsubi.Tag == rubrique.Id);

                // The dependency checks run before the rubrique's own option is applied. A
                // dependent rubrique first takes a forced or recalculated value, then its own
                // check box overrides it when one exists. Their writes go into
                // collectionRubriques, so they affect condition nodes evaluated later in the same
                // pass.
                CheckCondAffCER(collectionRubriques, rubrique, subItems, subItemValue);
                CheckCondAffRVC(collectionRubriques, rubrique, subItems, subItemValue);
                CheckCondAffRachat(collectionRubriques, rubrique, subItemValue);

                // A check box overrides the value from the results: unchecked forces 0 and checked
                // forces 1. When the rubrique came from the list rather than the default, this
                // write stays on that hypothesis's result after the report.
                if (subItemValue != null && !subItemValue.IsChecked)
                {
                    rubrique.Valeur = "0";
                }
                if (subItemValue != null && subItemValue.IsChecked)
                {
                    rubrique.Valeur = "1";
                }
            }

            int nbrValeurCondAffichage = 0;
            if (!string.IsNullOrEmpty(rubrique.Valeur))
            {
                nbrValeurCondAffichage = ConversionHelper.ConvertStringToInt(rubrique.Valeur);
            }

            // Example: a value of 2 keeps the node; 0 or an empty value removes it.
            if (nbrValeurCondAffichage == 0 || string.IsNullOrEmpty(rubrique.Valeur))
            {
                nodesToRemove.Add(nodeToReplace);
            }
            foreach (HtmlNode node in nodesToRemove)
            {
                node.Remove();
            }
        }

        /// <summary>
        /// When the option for 486752 is unchecked, that rubrique is set to 0 in the list, and
        /// created if absent, so later conditions on the same Id are hidden too.
        /// </summary>
        private void CheckCondAffRachat(List<Rubrique> collectionRubriques, Rubrique rubrique, ItemTreeViewGenerationDocument subItem)
        {
            int idFusionTrim = 486752;
            if (rubrique.Id == idFusionTrim)
            {
                int? tag = subItem?.Tag;
                int id = idFusionTrim;
                if (tag.GetValueOrDefault() == id & tag.HasValue && !subItem.IsChecked)
                {
                    SearchOrCreateCerRubrique(collectionRubriques, 486752);
                }
            }
        }

        /// <summary>
        /// If the first rente option is unchecked, its two dependents are forced to 0. When a
        /// dependent is evaluated and that option is checked, both dependents take their values
        /// from RenteViagereVM.CaRVCCalculees. The dependent branch needs the first option to exist
        /// among the sub-items.
        /// </summary>
        private void CheckCondAffRVC(List<Rubrique> collectionRubriques, Rubrique rubrique, IEnumerable<ItemTreeViewGenerationDocument> listeSubItemsHypEnCours, ItemTreeViewGenerationDocument subItem)
        {
            int idRenteComplementaire = 474746;
            int idRenteMaladie = 474785;
            int idRenteAccidentTravail = 474796;

            if (rubrique.Id == idRenteComplementaire)
            {
                int? tag = subItem?.Tag;
                int id = idRenteComplementaire;
                if (tag.GetValueOrDefault() == id & tag.HasValue && !subItem.IsChecked)
                {
                    SearchOrCreateCerRubrique(collectionRubriques, 474785);
                    SearchOrCreateCerRubrique(collectionRubriques, 474796);
                }
            }

            if (rubrique.Id == idRenteMaladie || rubrique.Id == idRenteAccidentTravail)
            {
                ItemTreeViewGenerationDocument _subItem = listeSubItemsHypEnCours.SelectMany(subi => subi.SubItems).FirstOrDefault(subsubi => subsubi.Tag == idRenteComplementaire);
                if (_subItem.IsChecked)
                {
                    AddOrUpdateRubriqueRVC(collectionRubriques, idRenteMaladie);
                    AddOrUpdateRubriqueRVC(collectionRubriques, idRenteAccidentTravail);
                }
            }
        }

        /// <summary>
        /// Same scheme as the rente check, for three dependents of the first CER option, with
        /// recalculated values taken from CumulEmploiRetraiteVM.CaCERCalculees. Dependents whose
        /// nodes come before the main option's node in list order are not affected by the forced 0.
        /// </summary>
        private void CheckCondAffCER(List<Rubrique> collectionRubriques, Rubrique rubrique, IEnumerable<ItemTreeViewGenerationDocument> listeSubItemsHypEnCours, ItemTreeViewGenerationDocument subItem)
        {
            int idCERComplementaire = 469623;
            int idCERPrincipal = 469601;
            int idCERComplementaireAnterdit = 350248;
            int idCERArreDeTravail = 469612;

            if (rubrique.Id == idCERComplementaire)
            {
                int? tag = subItem?.Tag;
                int id = idCERComplementaire;
                if (tag.GetValueOrDefault() == id & tag.HasValue && !subItem.IsChecked)
                {
                    SearchOrCreateCerRubrique(collectionRubriques, 469601);
                    SearchOrCreateCerRubrique(collectionRubriques, 350248);
                    SearchOrCreateCerRubrique(collectionRubriques, 469612);
                }
            }

            if (rubrique.Id == idCERPrincipal || rubrique.Id == idCERComplementaireAnterdit || rubrique.Id == idCERArreDeTravail)
            {
                ItemTreeViewGenerationDocument _subItem = listeSubItemsHypEnCours.SelectMany(subi => subi.SubItems).FirstOrDefault(subsubi => subsubi.Tag == idCERComplementaire);
                if (_subItem.IsChecked)
                {
                    AddOrUpdateRubriqueCER(collectionRubriques, idCERPrincipal);
                    AddOrUpdateRubriqueCER(collectionRubriques, idCERComplementaireAnterdit);
                    AddOrUpdateRubriqueCER(collectionRubriques, idCERArreDeTravail);
                }
            }
        }

        /// <summary>
        /// Adds the rubrique with the recalculated value, or with null when none is available;
        /// GetConditionsAffichages treats null as hidden. An existing entry is updated only when
        /// the recalculated list exists.
        /// </summary>
        private void AddOrUpdateRubriqueCER(List<Rubrique> collectionRubriques, int numRubrique)
        {
            if (!collectionRubriques.Any(obj => obj.Id == numRubrique))
            {

                collectionRubriques.Add(new Rubrique()
                {
                    Id = numRubrique,
                    Valeur = ViewModelLocator.CumulEmploiRetraiteVM.CaCERCalculees?.FirstOrDefault(rub => rub.Id == numRubrique)?.Valeur,
                    TypeResultat = ETypeResultat.HYPOTHESE,
                    TypeRubrique = ETypeRubrique.Booleen
                });
            }
            else
            {
                if (ViewModelLocator.CumulEmploiRetraiteVM.CaCERCalculees != null)
                {
                    collectionRubriques.FirstOrDefault(obj => obj.Id == numRubrique).Valeur = ViewModelLocator.CumulEmploiRetraiteVM.CaCERCalculees?.FirstOrDefault(rub => rub.Id == numRubrique)?.Valeur;
                }
            }
        }

        /// <summary>
        /// Same as the CER version, except that a missing recalculated list is first replaced by an
        /// empty one on the view model, so the new entry's value is null.
        /// </summary>
        private void AddOrUpdateRubriqueRVC(List<Rubrique> collectionRubriques, int numRubrique)
        {
            if (!collectionRubriques.Any(obj => obj.Id == numRubrique))
            {
                if (ViewModelLocator.RenteViagereVM.CaRVCCalculees == null)
                {
                    ViewModelLocator.RenteViagereVM.CaRVCCalculees = new List<Rubrique>();
                }
                collectionRubriques.Add(new Rubrique()
                {
                    Id = numRubrique,
                    Valeur = ViewModelLocator.RenteViagereVM.CaRVCCalculees?.FirstOrDefault(rub => rub.Id == numRubrique)?.Valeur,
                    TypeResultat = ETypeResultat.HYPOTHESE,
                    TypeRubrique = ETypeRubrique.Booleen
                });
            }
            else
            {
                if (ViewModelLocator.RenteViagereVM.CaRVCCalculees != null)
                {
                    collectionRubriques.FirstOrDefault(obj => obj.Id == numRubrique).Valeur = ViewModelLocator.RenteViagereVM.CaRVCCalculees?.FirstOrDefault(rub => rub.Id == numRubrique)?.Valeur;
                }
            }
        }

        /// <summary>
        /// Sets the rubrique to 0, creating a boolean hypothesis rubrique if the Id is absent. The
        /// CER, rente and buy-back dependency checks all use it.
        /// </summary>
        private void SearchOrCreateCerRubrique(List<Rubrique> collectionRubriques, int numRubrique)
        {

            if (!collectionRubriques.Any(obj => obj.Id == numRubrique))
            {
                collectionRubriques.Add(new Rubrique()
                {
                    Id = numRubrique,
                    Valeur = "0",
                    TypeResultat = ETypeResultat.HYPOTHESE,
                    TypeRubrique = ETypeRubrique.Booleen
                });
            }
            else
            {
                collectionRubriques.FirstOrDefault(obj => obj.Id == numRubrique).Valeur = "0";
            }
        }

        /// <summary>
        /// Writes one synthesis table per selected item, in selection order, each followed by a
        /// line break, and then two closing div tags.
        /// </summary>
        private string ReplaceSyntheseHypothese(List<Hypothese> listeHypotheses,
            List<Welvovo.Model.DocumentModels.ItemTreeViewGenerationDocument> listeItemsHypothesesSelectionnes)
        {
            StringBuilder sb = new StringBuilder();

            foreach (var hypothese in listeItemsHypothesesSelectionnes)
            {
                Hypothese hypotheseEnCOurs = listeHypotheses.FirstOrDefault(obj => obj.Id == hypothese.Tag);
                // The index in the study's hypothesis list, not in the selection, picks the colour
                // class, so a hypothesis keeps its colour whatever else is selected.
                int indexHyp = listeHypotheses.IndexOf(hypotheseEnCOurs);

                ReplaceInRapportSRHtml(sb, hypotheseEnCOurs, indexHyp);

                sb.Append("<br/>\n");
            }

            sb.Append("</div>\n");
            sb.Append("</div>");

            return sb.ToString();
        }

        /// <summary>
        /// Index 0, 1 or 2 picks one of three border classes. Any other index, including -1 when
        /// the hypothesis was not found, gets none. Each row gets one column per result of the
        /// hypothesis.
        /// </summary>
        private void ReplaceInRapportSRHtml(StringBuilder sb, Hypothese hypotheseEnCours, int indexHyp)
        {
            string identifiantCouleur = string.Empty;
            if (indexHyp == 0)
            {
                identifiantCouleur = "border9FE0DC";
            }

            if (indexHyp == 1)
            {
                identifiantCouleur = "borderFA7555";
            }

            if (indexHyp == 2)
            {
                identifiantCouleur = "borderB5CDF4";
            }

            sb.Append("<Table class=\"tableSynthese " + identifiantCouleur + "\">\n");
            sb.Append("<tbody>\n");

            sb.Append("<tr>\n");
            sb.Append("<td class=\"td_col1_Synthese " + identifiantCouleur + "\" rowspan=\"4\">\n");
            sb.Append("<p>Hypothèse</p>\n");
            sb.Append("<p>" + hypotheseEnCours.Nom + "</p>\n");
            sb.Append("</td>\n");
            sb.Append("<td class=\"td_col2_Synthese " + identifiantCouleur + "\"><i class=\"fa-solid\" Style=\"color:#11B1A9; line-height:25px;\" >&#xf5b0;</i><p> Âge de <br/>départ</p></td>\n");
            foreach (ResultatHypothese resultat in hypotheseEnCours.ResultatHypothese)
            {
                sb.Append($"<td class=\"td_Age_Synthese {identifiantCouleur}\"><p>{resultat.Age} ans</p>\n<p class=\"futurapt-book-normal-ebony-clay-8px\">{resultat.AgeMois} mois</p></td>\n");
            }

            sb.Append("<tr>\n");
            sb.Append("<td class=\"td_col2_Synthese " + identifiantCouleur + "\"><i class=\"fa-solid\" Style=\"color:#11B1A9; line-height:25px;\">&#xf51e;</i><p> Montant net <br/>mensuel</p></td>\n");

            foreach (ResultatHypothese resultat in hypotheseEnCours.ResultatHypothese)
            {
                sb.Append("<td class=\"td_autresCol_Synthese " + identifiantCouleur + "\">");
                sb.Append("<p>" + (resultat.Rubrique.FirstOrDefault(rub => rub.Id == 451554) == null ? "<span></span>" :
                    RubriqueHelper.ObtenirValeurRubrique(_dataService, resultat.Rubrique.FirstOrDefault(rub => rub.Id == 451554))) + "<span> €</span></p>");
                sb.Append("</td>\n");
            }

            sb.Append("</tr>\n");

            sb.Append("<tr>\n");
            sb.Append("<td class=\"td_col2_Synthese " + identifiantCouleur + "\"><i class=\"fa-solid\" Style=\"color:#11B1A9; line-height:25px;\">&#xf51e;</i><p> Montant net <br/>des droits</p></td>\n");
            foreach (ResultatHypothese resultat in hypotheseEnCours.ResultatHypothese)
            {
                sb.Append("<td class=\"td_autresCol_Synthese " + identifiantCouleur + "\">");
                sb.Append("<p>" + (resultat.Rubrique.FirstOrDefault(rub => rub.Id == 299410) == null ? "<span></span>" :
                    RubriqueHelper.ObtenirValeurRubrique(_dataService, resultat.Rubrique.FirstOrDefault(rub => rub.Id == 299410))) + "<span> €</span></p>");
                // The differential compares each result with the first result of the same
                // hypothesis on rubrique 299410, rounded with Math.Round. Example: 1500 for the
                // first result and 1620.6 for this one give 121, and the first column shows 0.
                // Every result must carry that rubrique, because its Valeur is read without a null
                // check.
                double montantNetDroitPremierHyp =
                    ConversionHelper
                        .ConvertStringToDouble(hypotheseEnCours.ResultatHypothese.ToList()[0]
                            .Rubrique.FirstOrDefault(rub => rub.Id == 299410).Valeur);
                double differentiel = Math.Round(ConversionHelper
                    .ConvertStringToDouble(resultat.Rubrique.FirstOrDefault(rub => rub.Id == 299410).Valeur)
                         - montantNetDroitPremierHyp);
                sb.Append($"<span class=\"differentiel\">+</span><span class=\"differentiel\">{differentiel} €</span>");
                sb.Append("</td>\n");
            }

            sb.Append("</tr>\n");

            sb.Append("<tr>\n");
            sb.Append("<td class=\"td_col2_Synthese " + identifiantCouleur + "\"><i class=\"fa-solid\" Style=\"color:#11B1A9; line-height:25px;\">&#xf88e;</i><p> Taux de <br/>liquidation</p></td>\n");
            foreach (ResultatHypothese resultat in hypotheseEnCours.ResultatHypothese)
            {
                sb.Append("<td class=\"td_autresCol_Synthese " + identifiantCouleur + "\">");
                sb.Append("<span>" + (resultat.Rubrique.FirstOrDefault(rub => rub.Id == 312055) == null ? "<span></span>" :
                    RubriqueHelper.ObtenirValeurRubrique(_dataService, resultat.Rubrique.FirstOrDefault(rub => rub.Id == 312055))) + " </span>");
                sb.Append("</td>\n");
            }

            sb.Append("</tr>\n");

            sb.Append("</span>\n");
            sb.Append("</tbody>\n");
            sb.Append("</table>\n");

        }

        /// <summary>
        /// Returns NoeudASupprimer unless some career year has an error message containing PASS, so
        /// the page disappears when it has nothing to show.
        /// </summary>
        private string ReplaceReleveRevenuEgalPASS(List<AnneeCarriere> carrieres, int page, ETypesDeDocument typeDocument)
        {
            string logo = GetLogo(typeDocument);
            if (!carrieres.Any(ac => ac.Errors.Any(error => error.Contains("PASS"))))
                return "NoeudASupprimer";

            return RdcHtmlHelper.GetRdcRevenuEgalPASSHtml(carrieres, page, logo);
        }

        /// <summary>
        /// Anomalies are rendered from the list rebuilt by RdcHtmlHelper for the zoom, not from the
        /// raw careers.
        /// </summary>
        private string ReplaceReleveAnomaliesCarriere(List<AnneeCarriere> carrieres)
        {

            List<AnneeCarriere> carrieresModifiees = RdcHtmlHelper.GetRdcModifiePourZoomRIS(carrieres);

            return RdcHtmlHelper.GetRdcAnomalieHtml(carrieresModifiees);
        }

        /// <summary>
        /// Passes the column selectors in table order, year first. The helper also receives the
        /// hypothesis and the logo.
        /// </summary>
        private string ReplaceReleveDeCarriere(List<AnneeCarriere> carrieres, Hypothese hypothese, ETypesDeDocument typeDocument)
        {
            string logo = GetLogo(typeDocument);
            return RdcHtmlHelper.GetRdcHtml<AnneeCarriere>(
                hypothese,
                logo,
                carrieres,
                ac => ac.Annee, ac => ac.Regime.Nom, ac => ac.RevenusAnnuel, ac => ac.RevenuRevalorise,
                ac => ac.Trimestres, ac => ac.PointsAutres, ac => ac.PointsArrco, ac => ac.PointsAgircTB,
                ac => ac.PointsAgircTC, ac => ac.PointsAgircArrco, ac => ac.PointsIrcantec);
        }

        /// <summary>
        /// The bounding side comes from the first substring found in the path: zoom bar chart 175,
        /// zoom donut 300, DroitsRetraite or GraphRachat 600, CER 650, Orphan, Conjoint or DC 270,
        /// and 700 otherwise. Example: a GraphDCAP file gets 270 and a GraphIJAP file 700. The
        /// order matters when a path contains several of these substrings.
        /// </summary>
        private string ReplaceGraphique(string pathGraphique, ETypesDeDocument typeDocument)
        {
            if (!string.IsNullOrEmpty(pathGraphique))
            {
                if (pathGraphique.Contains("zoomRISBarChart"))
                {
                    return GetImageHtml(pathGraphique, 175, typeDocument);
                }

                if (pathGraphique.Contains("zoomRISDonutChart"))
                {
                    return GetImageHtml(pathGraphique, 300, typeDocument);
                }

                if (pathGraphique.Contains("DroitsRetraite") || pathGraphique.Contains("GraphRachat"))
                {
                    return GetImageHtml(pathGraphique, 600, typeDocument);
                }

                if (pathGraphique.Contains("CER"))
                {
                    return GetImageHtml(pathGraphique, 650, typeDocument);
                }

                if (pathGraphique.Contains("Orphan") || pathGraphique.Contains("Conjoint") || pathGraphique.Contains("DC"))
                {
                    return GetImageHtml(pathGraphique, 270, typeDocument);
                }
                return GetImageHtml(pathGraphique, 700, typeDocument);
            }

            return string.Empty;
        }

        /// <summary>
        /// NoeudASupprimer deletes the node. An empty value leaves the node and its marker class
        /// untouched. Any other value replaces the inner HTML and removes the marker class, except
        /// on releveDeCarriere nodes, which keep it. Errors are logged with the node text and
        /// rethrown.
        /// </summary>
        public void ReplaceNode(Tuple<EidentifiantsNode, HtmlNode> nodeToReplace, string valeur)
        {

            try
            {
                if (valeur == "NoeudASupprimer")
                {
                    nodeToReplace.Item2.Remove();
                    return;
                }

                if (!string.IsNullOrEmpty(valeur))
                {
                    nodeToReplace.Item2.InnerHtml = valeur;
                    if (nodeToReplace.Item1 != EidentifiantsNode.releveDeCarriere)
                    {
                        // Removes only this identifier's class. Other identifier classes on the
                        // same node still produce their own entries and replacements.
                        nodeToReplace.Item2.RemoveClass(nodeToReplace.Item1.ToString());
                    }
                }
            }
            catch (Exception ex)
            {
                LogHelper.MessageInfo("Problème de calcul avec " + nodeToReplace.Item2.InnerText);
                LogHelper.MessageError(ex);
                throw;
            }
        }

        /// <summary>
        /// Scans the subtree once per identifier-and-tag pair, so a node with two identifier
        /// classes is listed twice, once under each. Enum.TryParse cannot fail here, because the
        /// names come from the enum itself. A loop clone passed in confines the search to that
        /// clone.
        /// </summary>
        private List<Tuple<EidentifiantsNode, HtmlNode>> FillNodesDictionary(HtmlNode rootNode)
        {
            List<string> eidentifiantsNode = Enum.GetNames(typeof(EidentifiantsNode)).ToList();
            List<Tuple<EidentifiantsNode, HtmlNode>> nodes = new List<Tuple<EidentifiantsNode, HtmlNode>>();

            foreach (string nodeName in eidentifiantsNode)
            {
                Enum.TryParse(nodeName, out EidentifiantsNode nodeEnum);

                List<string> baliseHtml = Enum.GetNames(typeof(EbalisesHtml)).ToList();

                foreach (string baliseName in baliseHtml)
                {
                    List<HtmlNode> nodesFound = GetNodesIfExist(rootNode, baliseName, nodeName);
                    if (nodesFound != null && nodesFound.Any())
                    {
                        foreach (HtmlNode node in nodesFound)
                        {

                            nodes.Add(new Tuple<EidentifiantsNode, HtmlNode>(nodeEnum, node));
                        }
                    }
                }
            }

            return nodes;
        }

        /// <summary>
        /// Splits the class attribute on single spaces and compares in lowercase, so Rubrique and
        /// rubrique both match. Descendants excludes rootNode itself, so the clone root's own class
        /// is never matched.
        /// </summary>
        private List<HtmlNode> GetNodesIfExist(HtmlNode rootNode, string baliseDescendantName, string searchNodeName)
        {
            List<HtmlNode> foundNodes = new List<HtmlNode>();
            foreach (HtmlNode node in rootNode.Descendants(baliseDescendantName))
            {
                HtmlAttribute attribute = node.Attributes.FirstOrDefault(at => at.Name == "class");
                if (attribute != null)
                {
                    if (attribute.Value.ToLower().Split(' ').Contains(searchNodeName.ToLower()))
                    {
                        foundNodes.Add(node);
                    }
                }
            }

            return foundNodes;
        }

        #endregion
    }

}
