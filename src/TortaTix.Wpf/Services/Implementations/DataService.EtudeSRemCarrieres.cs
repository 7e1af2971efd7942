/*
 * Saves a retirement study (EtudeSrem) to the database inside one transaction, in a fixed order:
 * first the study, then its study-level answers, then each scenario with its answers, attaching
 * the saved scenarios back onto the study's situations. Once the save is committed, the client's
 * copy of the study in the shared ListeClientsWithEtudes cache is replaced by the saved object;
 * removing an optimisation updates that cache in the same way. The career-year helpers do three
 * things: copy a client's past years from the study with the largest IdEtude, point navigation
 * properties at entities loaded through the current unit of work, and delete every stored year
 * that shares one client/scenario/study key. Deleting studies runs all deletions under a single
 * transaction and reports progress through SendMessageEvent. Save and delete durations are sent to
 * Application Insights.
 */
using TortaTix.Wpf.Datas.Core;
using TortaTix.Wpf.Helpers;
using TortaTix.Wpf.Navigation;
using Welvovo.Model.Entity;
using Welvovo.Model.STATUTREM;
using Microsoft.ApplicationInsights.DataContracts;
using Microsoft.EntityFrameworkCore;
using Microsoft.EntityFrameworkCore.Storage;
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Diagnostics;
using System.Linq;
using System.Threading.Tasks;
using static Welvovo.Model.Entity.ResultatStatutRem;

namespace TortaTix.Wpf.Services.Implementations
{
    /// <summary>
    /// Classe permettant de sauvegarder les données.
    /// </summary>
    public sealed partial class DataService : Interfaces.IDataService
    {
        /// <summary>
        /// Méthode qui sauvegarde en base, l'étude en paramètre.
        /// </summary>
        /// <param name="etude"></param>
        /// <returns></returns>
        public async Task<bool> SauvegarderEtudeSRem2(EtudeSrem etude)
        {
            // Stays false unless every step up to and including the cache update completes; any
            // exception is caught below and turned into a false result rather than thrown to the
            // caller.
            bool saveOK = false;
            Stopwatch stopwatch = Stopwatch.StartNew();
            using (var unitOfWork = new UnitOfWork())
            {
                // Declared outside the try so the catch block can roll it back; it is still null
                // if opening the transaction throws, which the null check there handles.
                IDbContextTransaction transaction = null;
                try
                {
                    // The transaction is opened on the context reached through the Etude
                    // repository, and every save below uses this same unit of work, so they are
                    // committed or rolled back together.
                    transaction = await unitOfWork.Etude.basewelvovoContext.Database.BeginTransactionAsync();

                    // The modifying user is read again through the unit of work, using the Id of
                    // the user held by the navigation service; its Id is stamped on the study
                    // below.
                    User user = unitOfWork.User.Get(NavigationService.Instance.GetUser().Id);

                    // The current situation's scenario is always saved; each of the other three is
                    // added only when it holds data.
                    ObservableCollection<Hypothese> listhypothese = new ObservableCollection<Hypothese>
                    {
                        etude.SituationActuelle.HypotheseEnCours
                    };
                    // The compared scenario is tested on its answers, while the two optimised ones
                    // below are tested on their results, so an optimised scenario with answers but
                    // no result is not saved.
                    if (etude.SituationComparee.HypotheseEnCours.Reponses.Any())
                    {
                        listhypothese.Add(etude.SituationComparee.HypotheseEnCours);
                    }
                    if (etude.SituationOptimisee.HypotheseEnCours.ResultatHypothese.Any())
                    {
                        listhypothese.Add(etude.SituationOptimisee.HypotheseEnCours);
                    }
                    if (etude.SituationCompareeOptimisee.HypotheseEnCours.ResultatHypothese.Any())
                    {
                        listhypothese.Add(etude.SituationCompareeOptimisee.HypotheseEnCours);
                    }

                    //On enlève les anciennes hypothèse pour éviter tout conflit
                    ((Etude)etude).Hypothese.Clear();
                    // Only answers of type Etude stay on the study; scenario answers are saved
                    // through each scenario further down. Example: a study carrying three Etude
                    // answers and two of another type is saved with three.
                    if (((Etude)etude).Reponses != null && ((Etude)etude).Reponses.Any())
                    {
                        ObservableCollection<Reponse> reponses = new ObservableCollection<Reponse>(((Etude)etude).Reponses.Where(p => p.TypeReponse == ETypeReponse.Etude));
                        ((Etude)etude).Reponses = reponses;
                    }
                    ((Etude)etude).IdUtilisateurModification = user.Id;
                    ((Etude)etude).DateModification = DateTime.Now;

                    //On sauvegarde en premier l'étude avec les réponses actualisées
                    await unitOfWork.Etude.AddOrUpdateAsync((Etude)etude);
                    // The study is saved first so that its Id can be copied into the IdEtude of
                    // its answers and scenarios in the loops below.
                    await unitOfWork.CompleteAsync();
                    //On créé les nouvelles réponses globals s'il n'y a pas d'ID encore
                    foreach (Reponse reponse in ((Etude)etude).Reponses)
                    {
                        // Each study answer gets the study's client and Id, whether it is new or
                        // already stored.
                        reponse.IdClient = ((Etude)etude).IdClient;
                        reponse.IdEtude = ((Etude)etude).Id;
                        await unitOfWork.Reponse.AddOrUpdateAsync(reponse);
                    }
                    await unitOfWork.CompleteAsync();

                    //On créé toutes les hypothèses et on les ajoutes à l'étude
                    foreach (Hypothese hypothese in listhypothese)
                    {
                        // Each scenario and each of its answers get the saved study's Id and
                        // client before being saved; CompleteAsync runs once per scenario.
                        hypothese.IdEtude = ((Etude)etude).Id;
                        hypothese.IdClient = ((Etude)etude).IdClient;
                        await unitOfWork.Hypothese.AddOrUpdateAsync(hypothese);
                        foreach (ReponseHypothese reponsehypotehese in hypothese.Reponses)
                        {
                            reponsehypotehese.IdEtude = ((Etude)etude).Id;
                            reponsehypotehese.IdClient = ((Etude)etude).IdClient;
                            await unitOfWork.Reponse.AddOrUpdateAsync(reponsehypotehese);
                        }
                        await unitOfWork.CompleteAsync();

                        // The study's scenario list was cleared above, so each saved scenario is
                        // put back onto it here, at most one per situation type, and also becomes
                        // its situation's current scenario. A scenario whose type matches no case
                        // is saved but not re-attached.
                        switch (hypothese.TypeSituation)
                        {
                            case ETypesSituation.ACTUELLE:
                                etude.SituationActuelle.HypotheseEnCours = hypothese;
                                if (((Etude)etude).Hypothese.FirstOrDefault(p => p.TypeSituation == ETypesSituation.ACTUELLE) == null)
                                {
                                    ((Etude)etude).Hypothese.Add(hypothese);
                                }
                                break;
                            case ETypesSituation.OPTIMISEE:
                                etude.SituationOptimisee.HypotheseEnCours = hypothese;
                                if (((Etude)etude).Hypothese.FirstOrDefault(p => p.TypeSituation == ETypesSituation.OPTIMISEE) == null)
                                {
                                    ((Etude)etude).Hypothese.Add(hypothese);
                                }
                                break;
                            case ETypesSituation.COMPAREE:
                                etude.SituationComparee.HypotheseEnCours = hypothese;
                                if (((Etude)etude).Hypothese.FirstOrDefault(p => p.TypeSituation == ETypesSituation.COMPAREE) == null)
                                {
                                    ((Etude)etude).Hypothese.Add(hypothese);
                                }
                                break;
                            case ETypesSituation.COMPAREEOPTIMISEE:
                                etude.SituationCompareeOptimisee.HypotheseEnCours = hypothese;
                                if (((Etude)etude).Hypothese.FirstOrDefault(p => p.TypeSituation == ETypesSituation.COMPAREEOPTIMISEE) == null)
                                {
                                    ((Etude)etude).Hypothese.Add(hypothese);
                                }
                                break;
                        }
                    }
                    // The commit comes before the cache update, so the cache only receives a study
                    // whose save has been committed.
                    await transaction.CommitAsync();

                    // Any copy of this study already in the client's cached list, matched by Id,
                    // is removed before the saved object is added, so the client lists the study
                    // once.
                    foreach (KeyValuePair<int, Client> client in ListeClientsWithEtudes.Where(cl => cl.Key == ((Etude)etude).IdClient))
                    {
                        if (client.Value.Etude.Any(obj => obj.Id == ((Etude)etude).Id))
                        {
                            Etude removeEtude = client.Value.Etude.First(obj => obj.Id == ((Etude)etude).Id);
                            client.Value.Etude.Remove(removeEtude);
                        }
                        client.Value.Etude.Add((Etude)etude);
                    }
                    // Reports the seconds elapsed since the start of the method, which covers the
                    // transaction, the commit and the cache update.
                    App.InsightHelper.TrackEvent(new EventTelemetry($"{nameof(DataService)}/SauvegarderEtude"), stopwatch.Elapsed.TotalSeconds);
                    saveOK = true;
                }
                catch (Exception ex)
                {
                    // Rolling back undoes every save made by this call, including the study and
                    // answers saved before the failing step.
                    if (transaction != null)
                    {
                        await transaction.RollbackAsync();
                    }
                    // The exception, its message and its stack trace are logged as a warning and
                    // also reported as non-fatal; the method then returns false.
                    LogHelper.MessageWarning($"{"-- Exception générale - lors de la création de l'UnitOfWork --"}{Environment.NewLine}" + ex + ex.Message + $"{Environment.NewLine}{ex.StackTrace}");
                    App.InsightHelper.TrackNonFatalExceptions(ex);
                    saveOK = false;
                }
                return saveOK;
            }
        }

        /// <inheritdoc />
        public void SauvegarderEtudeCarriere(Etude etude, int idClient, UnitOfWork unitOfWork)
        {
            // Works on the caller's unit of work and never completes it, so the caller decides
            // when these changes are saved; any exception is logged and then rethrown.
            try
            {
                if (etude.AnneeCarrieres != null)
                {
                    foreach (AnneeCarriere ac in etude.AnneeCarrieres)
                    {
                        // Only years before the current calendar year are saved, after their links
                        // are reset; current and future years are not saved and only lose their
                        // scenario link. Example: during year N, year N-1 is saved but year N is
                        // not.
                        if (ac.Annee < DateTime.Now.Year)
                        {
                            NettoyerLiaisonsAnneeCarriere(ac, idClient, etude, unitOfWork);
                            unitOfWork.AnneeCarriere.AddOrUpdate(ac);
                        }
                        else
                        {
                            if (ac.IdHypotheseNavigation != null)
                            {
                                ac.IdHypotheseNavigation = null;
                            }
                        }
                    }
                }
            }
            catch (Exception e)
            {
                LogHelper.MessageWarning($"{"-- SauvegarderEtudeCarriere --"}{Environment.NewLine}" + e + e.Message + $"{Environment.NewLine}{e.StackTrace}");
                throw;
            }
        }

        /// <summary>
        /// Replaces each navigation that is already set with the matching entity loaded through the
        /// given unit of work, using the year's own Id fields; navigations that are unset stay
        /// unset. The scenario navigation is always cleared, and an IdClient of 0 is filled in from
        /// idClient.
        /// </summary>
        private void NettoyerLiaisonsAnneeCarriere(AnneeCarriere ac, int idClient, Etude etude, UnitOfWork unitOfWork)
        {
            if (ac.IdClient == 0)
            {
                ac.IdClient = idClient;
            }
            if (ac.IdClientNavigation != null)
            {
                ac.IdClientNavigation = unitOfWork.Client.Get(idClient);
            }
            if (ac.IdRegimeNavigation != null)
            {
                // The regime is looked up by the year's own IdRegime, not by anything held in the
                // previous navigation object.
                ac.IdRegimeNavigation = unitOfWork.Regime.Get(ac.IdRegime);
            }
            if (ac.IdEtudeNavigation != null)
            {
                ac.IdEtudeNavigation = unitOfWork.Etude.Get(etude.Id);
            }
            if (ac.IdHypotheseNavigation != null)
            {
                ac.IdHypotheseNavigation = null;
            }
            if (ac.IdRegimeRattachementAutreSituationNavigation != null)
            {
                ac.IdRegimeRattachementAutreSituationNavigation = unitOfWork.Regime.Get(ac.IdRegimeRattachementAutreSituation);
            }
        }

        /// <summary>
        /// Méthode qui permet de nommer l'étude suite à sa création.
        /// </summary>
        /// <param name="creation"></param>
        /// <param name="etude"></param>
        /// <param name="unitOfWork"></param>
        private void NommerEtude(bool creation, Etude etude, UnitOfWork unitOfWork)
        {
            // Does nothing unless creation is true. The label is built as MissionId_IdClient_Id,
            // so mission 12, client 5 and study 40 give "12_5_40". Because the label includes the
            // study's Id, it should be set only once that Id is known. The study is saved and
            // completed at once, and exceptions are logged and rethrown.
            if (creation)
            {
                try
                {
                    etude.Libelle = etude.MissionId.ToString() + "_" + etude.IdClient.ToString() + "_" + etude.Id.ToString();
                    unitOfWork.Etude.AddOrUpdate(etude);
                    unitOfWork.Complete();
                }
                catch (Exception e)
                {
                    LogHelper.MessageInfo("Pb dans NommerEtude");
                    LogHelper.MessageError(e);
                    throw;
                }
            }

        }

        /// <summary>
        /// Méthode permettant de nettoyer dans la base, l'information relative aux années carrières.
        /// </summary>
        /// <param name="etude"></param>
        /// <param name="unitOfWork"></param>
        private void NettoyerAnneeCarrieresPrecedentes(Etude etude, UnitOfWork unitOfWork)
        {
            // Only the first year's key (client, scenario, study) is used. Every stored year with
            // that same key is deleted, whether or not it appears in the list, and years in the
            // list with other keys are ignored. A null or empty list does nothing.
            if (etude.AnneeCarrieres != null && etude.AnneeCarrieres.Count > 0)
            {
                AnneeCarriere firstAnneeCarriere = etude.AnneeCarrieres[0];
                List<AnneeCarriere> anneeCarrieresSupp =
                    unitOfWork.AnneeCarriere.Find(obj => obj.IdClient == firstAnneeCarriere.IdClient && obj.IdHypothese == firstAnneeCarriere.IdHypothese && obj.IdEtude == firstAnneeCarriere.IdEtude).ToList();
                foreach (AnneeCarriere anneeCarr in anneeCarrieresSupp)
                {
                    anneeCarr.IdRegimeNavigation = unitOfWork.Regime.Get(anneeCarr.IdRegime);
                    unitOfWork.AnneeCarriere.Delete(anneeCarr);
                }
                // A single Complete runs after all the deletions, so they are saved together on
                // the caller's unit of work.
                unitOfWork.Complete();
            }
        }
        /// <summary>
        /// Permet de faire la suppression des années carrieres en fonction des années carrieres du client/etude/hypothese
        /// </summary>
        /// <param name="anneeCarrieresToDelete"></param>
        public void NettoyerAnneeCarrieres(List<AnneeCarriere> anneeCarrieresToDelete)
        {
            // Runs the same deletion as NettoyerAnneeCarrieresPrecedentes on the list the caller
            // passes in, but with its own unit of work, which is completed and disposed here.
            using (var unitOfWork = new UnitOfWork())
            {
                if (anneeCarrieresToDelete != null && anneeCarrieresToDelete.Count > 0)
                {
                    AnneeCarriere firstAnneeCarriere = anneeCarrieresToDelete[0];
                    List<AnneeCarriere> anneeCarrieresSupp =
                        unitOfWork.AnneeCarriere.Find(obj => obj.IdClient == firstAnneeCarriere.IdClient && obj.IdHypothese == firstAnneeCarriere.IdHypothese && obj.IdEtude == firstAnneeCarriere.IdEtude).ToList();
                    foreach (AnneeCarriere anneeCarr in anneeCarrieresSupp)
                    {
                        anneeCarr.IdRegimeNavigation = unitOfWork.Regime.Get(anneeCarr.IdRegime);
                        unitOfWork.AnneeCarriere.Delete(anneeCarr);
                    }
                    unitOfWork.Complete();
                }
            }
        }

        /// <summary>
        /// Returns true when no scenario has any result, and when the study has no scenarios at
        /// all; a single scenario with one result makes it false.
        /// </summary>
        private bool IsEtudeSansCalcul(Etude etude)
        {
            if (etude.Hypothese != null && etude.Hypothese.Count != 0)
            {
                return etude.Hypothese.All(hyp => hyp.ResultatHypothese.Count == 0);
            }
            return true; // marche aussi si etude.Hypothese == null
        }

        /// <summary>
        /// Permet de récupérer la carrière en fonction du type de carrière.
        /// </summary>
        public ObservableCollection<AnneeCarriere> GetCarriere(Etude etude, ETypeCarriere typeCarriere, long? idHypothese = null, bool chargementEtude = false)
        {
            ObservableCollection<AnneeCarriere> anneeCarriereObservable = new ObservableCollection<AnneeCarriere>();
            using (var unitOfWork = new UnitOfWork())
            {
                int anneeEnCours = DateTime.Now.Year;
                // When a study that is not being loaded has no computed scenario, its years are
                // copied from the client's earlier study; in every other case they are read
                // through a predicate chosen by career type.
                if (!chargementEtude && IsEtudeSansCalcul(etude)) // on cherche à recopier des années carrières
                {
                    // Past years are those with Annee from 0 up to the year before the current
                    // one, across all of the client's studies, and they are read without tracking.
                    var anneeCarrierePasse = unitOfWork.AnneeCarriere.FindWithoutTracking(ac => (ac.IdClient == etude.IdClient && ac.Annee >= 0 && ac.Annee < anneeEnCours));
                    if (anneeCarrierePasse.Any())
                    {
                        // Only years from the largest IdEtude are copied. Example: past years
                        // stored under studies 3 and 7 give copies of study 7's years only.
                        long? maxEtudeId = anneeCarrierePasse.Max(ac => ac.IdEtude);
                        // New objects are built field by field. They carry this study's Id but
                        // keep the source's IdHypothese, and any property not listed keeps its
                        // default value.
                        anneeCarriereObservable = new ObservableCollection<AnneeCarriere>(
                            anneeCarrierePasse
                                .Where(ac => ac.IdClient == etude.IdClient && ac.IdEtude == maxEtudeId)
                                .Select(ac => new AnneeCarriere
                                {
                                    Annee = ac.Annee,
                                    DateDebut = ac.DateDebut,
                                    DateFin = ac.DateFin,
                                    Employeur = ac.Employeur,
                                    EstCadre = ac.EstCadre,
                                    IdEtude = etude.Id,
                                    IdRegime = ac.IdRegime,
                                    Monnaie = ac.Monnaie,
                                    IdClient = ac.IdClient,
                                    IdHypothese = ac.IdHypothese,
                                    PointsAgircTB = ac.PointsAgircTB,
                                    PointsAgircTC = ac.PointsAgircTC,
                                    PointsArrco = ac.PointsArrco,
                                    PointsAutres = ac.PointsAutres,
                                    PointsAgircArrco = ac.PointsAgircArrco,
                                    PointsIrcantec = ac.PointsIrcantec,
                                    PossedePotentiellementTrimestresAssimiles = ac.PossedePotentiellementTrimestresAssimiles,
                                    Regime = ac.Regime,
                                    RevenuRevalorise = ac.RevenuRevalorise,
                                    RevenusAnnuel = ac.RevenusAnnuel,
                                    Trimestres = ac.Trimestres,
                                    TypeCarriere = ac.TypeCarriere,
                                    EstTrimestresSaisieManuelle = ac.EstTrimestresSaisieManuelle,
                                    IdRegimeRattachementAutreSituation = ac.IdRegimeRattachementAutreSituation
                                }));
                    }
                }
                else
                {
                    // The filter comes from CarriereHelper, built from the career type, the study,
                    // the optional scenario Id and the current year.
                    var predicate = CarriereHelper.GetCarriereByType(typeCarriere, etude, idHypothese, anneeEnCours);
                    anneeCarriereObservable = new ObservableCollection<AnneeCarriere>(unitOfWork.AnneeCarriere.Find(predicate));
                }

                // On both paths, every returned year gets its regime loaded, this study's Id and
                // no study navigation. When nothing matches, the result is an empty collection,
                // never null.
                foreach (AnneeCarriere ac in anneeCarriereObservable)
                {
                    ac.Regime = unitOfWork.Regime.Get(ac.IdRegime);
                    ac.IdEtude = etude.Id;
                    ac.IdEtudeNavigation = null;
                }
                return anneeCarriereObservable;
            }
        }

        /// <summary>
        /// Méthode permettant de supprimer une liste d'étude.
        /// </summary>
        /// <param name="etudes"></param>
        public void SupprimerEtudes(List<Etude> etudes)
        {
            Stopwatch stopwatch = Stopwatch.StartNew();
            IDbContextTransaction transaction = null;
            try
            {
                using (var unitOfWork = new UnitOfWork())
                {
                    transaction = unitOfWork.Etude.basewelvovoContext.Database.BeginTransaction();
                    SupprimerEtudes(etudes, unitOfWork);
                    // A single commit after all the deletions, so the studies are deleted
                    // together; when an exception occurs, the catch rolls back instead.
                    transaction?.Commit();
                }
                stopwatch.Stop();
                App.InsightHelper.TrackEvent(new EventTelemetry($"{nameof(DataService)}/{nameof(SupprimerEtudes)}"), stopwatch.Elapsed.TotalSeconds);
            }
            catch (Exception ex)
            {
                // The exception is logged and reported as non-fatal but not rethrown, so the
                // caller gets no sign of failure and no telemetry duration is sent.
                transaction?.Rollback();
                LogHelper.MessageError(ex);
                App.InsightHelper.TrackNonFatalExceptions(ex);
            }
        }

        /// <summary>
        /// Deletes the studies through the caller's unit of work, inside the caller's transaction.
        /// </summary>
        private void SupprimerEtudes(List<Etude> etudes, UnitOfWork unitOfWork)
        {
            // Counts from 1 for the progress message; the second of three studies reports
            // "2/3".
            int i = 1;
            // ToList loops over a copy, so changes made to etudes during the loop do not
            // change which studies are visited.
            foreach (Etude etude in etudes.ToList())
            {
                // A progress message is sent only when a handler is attached.
                if (SendMessageEvent != null)
                {
                    SendMessageEvent("Suppression de l'étude " + i.ToString() + "/" + etudes.Count.ToString());
                }
                FaireSuppressionEtude(etude, unitOfWork);
                i++;
            }
        }

        /// <summary>
        /// Méthode permettant de supprimer l'optimisation de la retraite.
        /// </summary>
        /// <param name="etude"></param>
        public async Task<bool> SupprimerOptimisationStatutRem(EtudeSrem etude)
        {
            // Deletes the stored optimised and compared-optimised scenarios, resets both
            // situations, removes those scenarios from the study's list and refreshes the client
            // cache. Returns false if any exception occurs, true otherwise.
            try
            {
                using (var unitOfWork = new UnitOfWork())
                {
                    // Each scenario is looked up without tracking by the Id of its situation's
                    // current scenario; if it is not found, that delete is skipped. Each delete is
                    // completed on its own, and there is no transaction.
                    Hypothese hypo = unitOfWork.Hypothese.FindWithoutTracking((int)etude.SituationOptimisee.HypotheseEnCours.Id);
                    if (hypo != null)
                    {
                        unitOfWork.Hypothese.Delete(hypo);
                        await unitOfWork.CompleteAsync();
                    }
                    Hypothese hypoTemp = unitOfWork.Hypothese.FindWithoutTracking((int)etude.SituationCompareeOptimisee.HypotheseEnCours.Id);
                    if (hypoTemp != null)
                    {
                        unitOfWork.Hypothese.Delete(hypoTemp);
                        await unitOfWork.CompleteAsync();
                    }

                    // Both optimised situations are replaced by new empty Situation objects, which
                    // drops the current scenarios the study held for them.
                    etude.SituationOptimisee = new Situation();
                    etude.SituationCompareeOptimisee = new Situation();

                    // In the study's in-memory scenario list, the first scenario of each optimised
                    // type is looked up and then removed.
                    Hypothese optimi = ((Etude)etude).Hypothese.FirstOrDefault(p => p.TypeSituation == ETypesSituation.OPTIMISEE);
                    Hypothese compareeoptimi = ((Etude)etude).Hypothese.FirstOrDefault(p => p.TypeSituation == ETypesSituation.COMPAREEOPTIMISEE);
                    ((Etude)etude).Hypothese.Remove(optimi);
                    ((Etude)etude).Hypothese.Remove(compareeoptimi);
                }
                // The same cache refresh as after a save: any cached copy of this study is removed
                // and the updated object is added.
                foreach (KeyValuePair<int, Client> client in ListeClientsWithEtudes.Where(cl => cl.Key == ((Etude)etude).IdClient))
                {
                    if (client.Value.Etude.Any(obj => obj.Id == ((Etude)etude).Id))
                    {
                        Etude removeEtude = client.Value.Etude.First(obj => obj.Id == ((Etude)etude).Id);
                        client.Value.Etude.Remove(removeEtude);
                    }
                    client.Value.Etude.Add((Etude)etude);
                }
            }
            catch (Exception ex)
            {
                LogHelper.MessageError(ex);
                App.InsightHelper.TrackNonFatalExceptions(ex);
                return false;
            }
            return true;
        }
    }
}
