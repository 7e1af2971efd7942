/*
 * Reads and writes the tool's reference data, settings, documents, questionnaires and
 * supplementary contracts through short-lived UnitOfWork instances, and reads release notes from
 * an XML source. Most methods open a UnitOfWork, run one query or one save, commit with Complete,
 * and dispose it before returning, so entities leave these methods detached. The methods that save
 * documents or the last screen of a study also patch the in-memory ListeClientsWithEtudes
 * collection, so that the client objects already loaded show the change without being read again.
 * Errors in the supplementary-contract methods are logged and tracked rather than rethrown, and
 * their callers get an empty list or null instead.
 */
using TortaTix.Wpf.Datas.Core;
using TortaTix.Wpf.Helpers;
using TortaTix.Wpf.Model;
using TortaTix.Wpf.Services.Interfaces;
using Welvovo.Model.DocumentModels;
using Welvovo.Model.Entity;
using Welvovo.Model.STATUTREM;
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Threading.Tasks;
using System.Xml;
using System.Xml.Linq;

namespace TortaTix.Wpf.Services.Implementations
{
    public sealed partial class DataService : IDataService
    {
        public List<TypeReponseListes> GetTypeReponseListeByIdListe(long idListe)
        {
            using (var unitOfWork = new UnitOfWork())
            {
                // Only list entries whose Annulation is 0 are returned; entries flagged otherwise
                // are left out.
                return unitOfWork.TypeReponseListe.Find(obj => obj.IdListe == idListe && obj.Annulation == 0).ToList();
            }
        }

        public TypeReponseListes GetTypeReponseListeByIdListeAndIdDansLaListe(long idListe, long idDanslaListe)
        {
            using (var unitOfWork = new UnitOfWork())
            {
                // Read without tracking, so the entity stays detached; null is returned when no
                // entry matches the pair.
                return unitOfWork.TypeReponseListe.FindWithoutTracking(trl => trl.IdListe == idListe && trl.IdDansLaListe == idDanslaListe).FirstOrDefault();
            }
        }
        public Regime GetRegime(string acronyme)
        {
            // The acronyms AVA and ORGANIC are rewritten to SSIART and SSICO before the lookup, so
            // callers passing either value get the scheme stored under the replacement acronym.
            if (acronyme == "AVA")
            {
                acronyme = "SSIART";
            }
            if (acronyme == "ORGANIC")
            {
                acronyme = "SSICO";
            }
            using (UnitOfWork unitOfWork = new UnitOfWork())
            {
                return unitOfWork.Regime.Find(r => r.Acronyme == acronyme).FirstOrDefault();
            }
        }

        public List<Regime> GetRegimeList(EGroupeRegimes groupesDeRegimes)
        {
            using (UnitOfWork unitOfWork = new UnitOfWork())
            {
                // HasFlag keeps every scheme whose group is contained in the requested
                // combination, so passing two group flags returns the schemes of both groups,
                // ordered by group and then by Ordre within each group.
                return
                    unitOfWork.Regime.Find(r => groupesDeRegimes.HasFlag(r.IdGroupeRegimes))
                        .OrderBy(r => r.IdGroupeRegimes).ThenBy(r => r.Ordre).ToList();
            }
        }

        public void SauvegarderParametres(Parametres param)
        {
            using (UnitOfWork unitOfWork = new UnitOfWork())
            {
                // Delegates to the overload below, which commits on this unit before the using
                // block disposes it.
                SauvegarderParametres(param, unitOfWork);
            }
        }
        public void SauvegarderParametres(Parametres param, UnitOfWork unitOfWork)
        {
            // Commits at once on the caller's unit, so any other pending changes on that unit are
            // saved too; the caller still owns and disposes the unit.
            unitOfWork.Parametres.AddOrUpdate(param);
            unitOfWork.Complete();
        }

        //V2 use this to located DB
        public void SavePathInParametresXml(string pathToSave)
        {
            var doc = new XmlDocument();
            // With no settings file, a new document is built whose root element is DbPath, so the
            // /DbPath XPath below finds that root; an existing file must already have DbPath as
            // its root.
            if (!File.Exists(Properties.Settings.Default.Parametres))
            {
                var parameters = doc.CreateElement(string.Empty, "DbPath", string.Empty);
                doc.AppendChild(parameters);
                doc.DocumentElement.SelectSingleNode("/DbPath").InnerText = pathToSave;
            }
            else
            {
                doc.Load(Properties.Settings.Default.Parametres);
                doc.DocumentElement.SelectSingleNode("/DbPath").InnerText = pathToSave;
            }

            // The result is always written to ParametresV2.xml beside the running executable,
            // whatever path the settings file was read from.
            string targetV2 = Path.Combine(Path.GetDirectoryName(Process.GetCurrentProcess().MainModule.FileName), "ParametresV2.xml");
            doc.Save(targetV2);
        }

        public List<Parametres> GetParametres()
        {
            using (UnitOfWork unitOfWork = new UnitOfWork())
            {
                return GetParametres(unitOfWork);
            }
        }

        public List<Parametres> GetParametres(UnitOfWork unitOfWork)
        {
            // The settings are kept in the row whose Id is 0, so this list holds that single row
            // or is empty.
            return unitOfWork.Parametres.Find(param => param.Id == 0).ToList();
        }

        public bool GetCTAStatus()
        {
            // First throws when the settings row is missing, so this needs the Id 0 row to exist.
            return GetParametres().First().IsCtaEnable;
        }
        public bool SaveCTAStatus(bool newCtaValue)
        {
            try
            {
                using (UnitOfWork unitOfWork = new UnitOfWork())
                {
                    // The row is read through a separate unit opened by GetParametres, so it
                    // reaches this unit detached, and AddOrUpdate attaches it for the save.
                    var paramBase = GetParametres().First();
                    paramBase.IsCtaEnable = newCtaValue;
                    unitOfWork.Parametres.AddOrUpdate(paramBase);
                    unitOfWork.Complete();
                    return true;
                }
            }
            catch (Exception exc)
            {
                // Any failure, including a missing settings row, is logged and reported as false
                // instead of being thrown.
                LogHelper.MessageError(exc);
                return false;
            }
        }

        public List<Villes> GetVilles()
        {
            using (UnitOfWork unitOfWork = new UnitOfWork())
            {
                return unitOfWork.Villes.GetAllWithoutTracking();
            }
        }

        public Villes GetVille(string codePostal, string nomVille)
        {
            using (UnitOfWork unitOfWork = new UnitOfWork())
            {
                // Both the postal code and the town name must match exactly; when several towns
                // share the pair, the first one found is returned.
                return unitOfWork.Villes.FindWithoutTracking(obj => obj.ViCodepostal == codePostal && obj.ViCommune == nomVille).FirstOrDefault();
            }
        }

        public Villes GetVille(long codeInsee)
        {
            using (UnitOfWork unitOfWork = new UnitOfWork())
            {
                return unitOfWork.Villes.FindWithoutTracking(obj => obj.ViCodeinsee == codeInsee).FirstOrDefault();
            }
        }

        // Document
        public Document GetDocument(long id)
        {
            using (UnitOfWork unitOfWork = new UnitOfWork())
            {
                return unitOfWork.Document.GetDocument(id);
            }
        }
        public void SupprimerDocument(Document document)
        {
            using (UnitOfWork unitOfWork = new UnitOfWork())
            {
                // The database delete is committed first; the cached client copy is only changed
                // after that succeeds.
                unitOfWork.Document.SupprimerDocument(document.Id);
                unitOfWork.Complete();

                // Only the entry whose key equals the document's IdClient is changed, and the
                // method returns after the first removal.
                foreach (KeyValuePair<int, Client> keyValuePair in ListeClientsWithEtudes)
                {
                    if (keyValuePair.Key != document.IdClient)
                    {
                        continue;
                    }
                    if (keyValuePair.Value.Document.Any(obj => obj.Id == document.Id))
                    {
                        var toRemove = keyValuePair.Value.Document.First(obj => obj.Id == document.Id);
                        keyValuePair.Value.Document.Remove(toRemove);
                        return;
                    }
                }
            }
        }
        public List<Document> GetAllDocuments()
        {
            using (UnitOfWork unitOfWork = new UnitOfWork())
            {
                return unitOfWork.Document.GetAllDocuments().ToList();
            }
        }
        /// <summary>
        /// Saves the document, then replaces or adds it in the cached client's Document collection
        /// so the cache holds the instance that was just saved.
        /// </summary>
        public void SauvegarderDocument(Document document)
        {
            using (UnitOfWork unitOfWork = new UnitOfWork())
            {
                unitOfWork.Document.AddOrUpdate(document);
                unitOfWork.Complete();

                foreach (KeyValuePair<int, Client> keyValuePair in ListeClientsWithEtudes)
                {
                    if (keyValuePair.Key != document.IdClient)
                    {
                        continue;
                    }

                    if (keyValuePair.Value.Document.Any(obj => obj.Id == document.Id))
                    {
                        var toRemove = keyValuePair.Value.Document.First(obj => obj.Id == document.Id);
                        keyValuePair.Value.Document.Remove(toRemove);
                    }

                    // The document is added even when no earlier copy was found, so a new document
                    // also shows up in the cache.
                    keyValuePair.Value.Document.Add(document);
                }
            }
        }

        public async Task SauvegarderDernerEcran(EtudeSrem etudeSrem, string codeEcran)
        {
            using (UnitOfWork unitOfWork = new UnitOfWork())
            {
                // The study must already exist: if no row matches the Id, etudeSaved is null and
                // setting the screen code throws.
                var etudeSaved = unitOfWork.Etude.Find(p => p.Id == etudeSrem.Id).FirstOrDefault();
                etudeSaved.DernierEcransSauvegarder = codeEcran;
                await unitOfWork.Etude.AddOrUpdateAsync(etudeSaved);
                await unitOfWork.CompleteAsync();
            }
            // The cache is updated with the caller's etudeSrem object, not with the row just
            // saved, and only after the database commit has finished.
            foreach (var itemClients in ListeClientsWithEtudes.Where(cl => cl.Key == etudeSrem.IdClient))
            {
                if (itemClients.Value.Etude.Any(obj => obj.Id == etudeSrem.Id))
                {
                    var toRemove = itemClients.Value.Etude.First(obj => obj.Id == etudeSrem.Id);
                    itemClients.Value.Etude.Remove(toRemove);
                }
                itemClients.Value.Etude.Add(etudeSrem);
            }
        }

        //ItemTreeViewGenerationDocument
        public ItemTreeViewGenerationDocument GetItemTreeViewGenerationDocument(int id)
        {
            using (UnitOfWork unitOfWork = new UnitOfWork())
            {
                return unitOfWork.ItemTreeViewGenerationDocument.GetItemTreeViewGenerationDocument(id);
            }
        }
        public List<ItemTreeViewGenerationDocument> GetAllItemsTreeViewGenerationDocument()
        {
            using (UnitOfWork unitOfWork = new UnitOfWork())
            {
                return unitOfWork.ItemTreeViewGenerationDocument.GetAllItemsTreeViewGenerationDocument().ToList();
            }
        }

        //ItemsUser
        public List<ItemsUser> GetAllItemsUser()
        {
            using (UnitOfWork unitOfWork = new UnitOfWork())
            {
                return unitOfWork.ItemsUser.GetAllItemsUser().ToList();
            }
        }
        public void SupprimerAllItemsUser(int idUser)
        {
            using (UnitOfWork unitOfWork = new UnitOfWork())
            {
                unitOfWork.ItemsUser.SupprimerAllItemsUser(idUser);
                unitOfWork.Complete();
            }
        }

        public void SauvegarderItemsUser(ItemsUser itemsUser)
        {
            using (UnitOfWork unitOfWork = new UnitOfWork())
            {
                unitOfWork.ItemsUser.AddOrUpdate(itemsUser);
                unitOfWork.Complete();
            }
        }

        //Question
        public List<Choice> GetChoicesByQuestion(Question question)
        {
            // The links are read first and the unit is closed; then one query per link fetches the
            // matching choice, so the choices come back in the order the links were read.
            List<Choice> choices = new List<Choice>();
            IEnumerable<QuestionChoice> questionChoices = null;
            using (var unitTraking = new UnitOfWork())
            {
                questionChoices = unitTraking.QuestionChoice.FindWithoutTracking(qc => qc.CodeQuestion == question.Code).ToList();
            }

            using (var unitTraking2 = new UnitOfWork())
            {
                foreach (var qc in questionChoices)
                {
                    choices.AddRange(unitTraking2.Choice.FindWithoutTracking(choice => choice.Id == qc.IdChoice));
                }
            }

            return choices;
        }
        public List<QuestionQuestionnaire> GetQuestionForQuestionnaire(int idQuestionnaire)
        {
            using (var unitTraking2 = new UnitOfWork())
            {
                return unitTraking2.QuestionQuestionnaireRepository.GetQuestionQuestionnairesByIdQuestionnaire(idQuestionnaire);
            }
        }

        //ContratSuppResultats
        public async Task<List<ContratSupp>> ObtenirContratsSuppByType(ContratSupp.ETypeContrat eTypeContrat)
        {
            List<ContratSupp> contrats = new List<ContratSupp>();
            try
            {
                using (var unitOfWork = new UnitOfWork())
                {
                    // On failure the list returned is the empty one created above, so callers
                    // never receive null.
                    contrats = await unitOfWork.ContratSupp.GetContratsSuppByTypeAsync(eTypeContrat);
                }
                return contrats;
            }
            catch (Exception ex)
            {
                // The log text is the message, the source and the stack trace, each on its own
                // line; for example, "Timeout", a new line, "EntityFramework", a new line, then
                // the trace.
                LogHelper.MessageWarning(string.Format("{1}{0}{3}{0}{2}", Environment.NewLine, ex.Message, ex.StackTrace, ex.Source));
                // The exception is also passed to the tracking helper as non-fatal, and the method
                // then returns normally.
                App.InsightHelper.TrackNonFatalExceptions(ex);
                return contrats;
            }
        }
        public void SauvegarderContratSupp(ContratSupp contratSupp)
        {
            try
            {
                using (var unitOfWork = new UnitOfWork())
                {
                    // AddEntity always inserts, so saving a contract that already exists fails at
                    // Complete and ends up in the catch block.
                    unitOfWork.ContratSupp.AddEntity(contratSupp);
                    unitOfWork.Complete();
                }
            }
            catch (Exception ex)
            {
                LogHelper.MessageWarning(string.Format("{1}{0}{3}{0}{2}", Environment.NewLine, ex.Message, ex.StackTrace, ex.Source));
                App.InsightHelper.TrackNonFatalExceptions(ex);
            }
        }

        public ContratSuppResultats ObtenirContratSuppResultat(long idHypothese, ContratSupp.ETypeContrat eTypeContrat)
        {
            try
            {
                ContratSuppResultats result = null;
                using (var unitOfWork = new UnitOfWork())
                {
                    var contratTrouve = unitOfWork.ContratSuppResultats.FindWithoutTracking(csr => csr.IdHypothese == idHypothese && csr.Type == eTypeContrat);
                    // The lookup is untracked, and null comes back both when no result exists for
                    // this hypothesis and type and when the query throws.
                    if (contratTrouve != null && contratTrouve.Any())
                    {
                        result = contratTrouve.FirstOrDefault();
                    }
                }
                return result;
            }
            catch (Exception ex)
            {
                LogHelper.MessageWarning(string.Format("{1}{0}{3}{0}{2}", Environment.NewLine, ex.Message, ex.StackTrace, ex.Source));
                App.InsightHelper.TrackNonFatalExceptions(ex);
                return null;
            }
        }
        public void SauvegarderContratSuppResultats(ContratSuppResultats contratSuppResultats)
        {
            try
            {
                using (var unitOfWork = new UnitOfWork())
                {
                    // A result is identified by its IdHypothese and Type; when that pair does not
                    // exist yet, the row is inserted, otherwise it is updated.
                    if (unitOfWork.ContratSuppResultats.FindWithoutTracking(csr => csr.IdHypothese == contratSuppResultats.IdHypothese && csr.Type == contratSuppResultats.Type).FirstOrDefault() == null)
                    {
                        // The new Id is the Id of the last row read plus one; for example, with a
                        // last row of Id 41 the new row gets 42, and with an empty table it gets
                        // 1.
                        var lastContratSuppRes = unitOfWork.ContratSuppResultats.GetAllAsNoTracking().LastOrDefault();
                        int lastIndex = 0;
                        if (lastContratSuppRes != null)
                            lastIndex = lastContratSuppRes.Id;

                        // This overwrites any Id the caller set before the insert.
                        contratSuppResultats.Id = lastIndex + 1;
                        unitOfWork.ContratSuppResultats.AddEntity(contratSuppResultats);
                    }
                    else
                        unitOfWork.ContratSuppResultats.Update(contratSuppResultats);
                    unitOfWork.Complete();
                }
            }
            catch (Exception ex)
            {
                LogHelper.MessageWarning(string.Format("{1}{0}{3}{0}{2}", Environment.NewLine, ex.Message, ex.StackTrace, ex.Source));
                App.InsightHelper.TrackNonFatalExceptions(ex);
            }
        }

        #region Update notification

        public IEnumerable<MajInfo> GetMajInfos(Version versionMaj)
        {
            var result = new List<MajInfo>();

            // UrlMajInfos is loaded as XML, with Version elements directly under its root; loading
            // problems are not caught here.
            XElement majInfoDocument = XElement.Load(UrlMajInfos);
            var versions = majInfoDocument.Elements("Version");

            foreach (var version in versions)
            {
                // Version equality compares every component, so a Numero of 1.2 does not match
                // 1.2.0 because the build part is unset in one of them; a Numero that does not
                // parse throws.
                if (versionMaj != Version.Parse((string)version.Element("Numero"))) continue;

                // A version with no Outils element, or a tool with no Infos element, is skipped
                // rather than treated as an error.
                var outils = version?.Element("Outils")?.Elements("Outil");
                if (outils == null) continue;

                foreach (var outil in outils)
                {
                    var infos = outil.Element("Infos")?.Elements("Info");
                    if (infos == null) continue;
                    foreach (var info in infos)
                    {
                        // One MajInfo is built for each Info element, carrying the name of the
                        // tool it belongs to.
                        MajInfo majInfo = new MajInfo
                        {
                            Outil = (string)outil.Element("nom")
                        };
                        FillMajInfosProperties(info, majInfo);
                        result.Add(majInfo);
                    }
                }
            }

            return result;
        }

        /// <summary>
        /// Each property is assigned only when its element holds text, so missing or empty elements
        /// leave the MajInfo defaults in place.
        /// </summary>
        private static void FillMajInfosProperties(XElement infoElement, MajInfo majInfo)
        {
            if (!string.IsNullOrEmpty((string)infoElement.Element("libelle")))
            {
                majInfo.Libelle = (string)infoElement.Element("libelle");
            }

            if (!string.IsNullOrEmpty((string)infoElement.Element("lien")))
            {
                majInfo.Link = (string)infoElement.Element("lien");
            }

            if (!string.IsNullOrEmpty((string)infoElement.Element("titreLien")))
            {
                // LinkTitle takes the titreLien text when that element has text.
                majInfo.LinkTitle = (string)infoElement.Element("titreLien");
            }
        }

        #endregion

        /// <summary>
        /// The caller may pass its own unit; without one, a new unit is created here, and all the
        /// results are updated and committed in a single Complete call.
        /// </summary>
        public void UpdateResultatHypotheseRange(List<ResultatHypothese> listResultatHypothese, UnitOfWork unitOfWork = null)
        {
            bool ownsUnitOfWork = unitOfWork == null;
            if (ownsUnitOfWork)
                unitOfWork = new UnitOfWork();

            try
            {
                unitOfWork.ResultatHypothese.UpdateRange(listResultatHypothese);
                unitOfWork.Complete();
            }
            finally
            {
                if (ownsUnitOfWork)
                    unitOfWork.Dispose();
            }
        }
    }
}
