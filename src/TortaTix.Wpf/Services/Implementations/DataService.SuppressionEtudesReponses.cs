/*
 * Removes a client's studies, hypotheses, answers and computed results from the database, and
 * prepares answers and hypotheses for new studies. Each public method opens its own UnitOfWork,
 * queues deletions child-first, and commits through Complete or CompleteAsync. After a successful
 * commit it updates the shared in-memory ListeClientsWithEtudes cache so that screens reading it
 * match the database. The deleting methods catch every exception, log it, and send it to
 * Application Insights instead of throwing. SupprimerHypothese is the exception and lets errors
 * propagate. SupprimerEtude wraps the study deletion in an explicit database transaction.
 */
using TortaTix.Wpf.Datas.Core;
using TortaTix.Wpf.Helpers;
using TortaTix.Wpf.Services.Interfaces;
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
    public sealed partial class DataService : IDataService
    {
        /// <summary>
        /// Clears the computed results of a study but keeps the study itself. It returns true on
        /// success and false after logging an exception. Rows already committed by earlier
        /// CompleteAsync calls stay deleted when a later step fails.
        /// </summary>
        public async Task<bool> SupprimerResultatStatutRem(EtudeSrem etude)
        {
            try
            {
                using (var unitOfWork = new UnitOfWork())
                {
                    foreach (var h in etude.Hypothese)
                    {
                        // For each hypothesis, the existing results are read first so that their
                        // rubriques can be deleted before the result rows that they reference
                        // through IdResultatHypothese.
                        var resultatsHypotheseExistant = unitOfWork.ResultatHypothese.FindWithoutTracking(h);
                        var rubriqueASupprimer = resultatsHypotheseExistant
                            .SelectMany(rh => rh.Rubrique);
                        await unitOfWork.Rubrique.DeleteRangeAsync(rubriqueASupprimer);

                        await unitOfWork.ResultatHypothese.DeleteRangeAsync(resultatsHypotheseExistant);

                        await unitOfWork.CompleteAsync();

                        // Replaces the in-memory list so that the hypothesis object no longer
                        // carries result entities whose rows have just been deleted.
                        h.ResultatHypothese = new List<ResultatHypothese>();

                        // Remarkable points and disposable-income points, with their optimum
                        // points, are removed only for hypotheses of type Salarie. Other
                        // hypotheses keep theirs.
                        if (h.TypeSituation == ETypesSituation.Salarie)
                        {
                            var pointRemarquableExistant =
                                unitOfWork.PointRemarquable.FindWithoutTracking(h);

                            var pointOptimumPointRemarquable = pointRemarquableExistant
                                .Select(p =>
                                    p.PointOptimum);

                            // Deletion is skipped when the hypothesis has no remarkable points,
                            // which leaves the projection of optimum points unused.
                            if (pointRemarquableExistant != null && pointRemarquableExistant.Any())
                            {
                                await unitOfWork.PointRemarquable.DeleteRangeAsync(pointRemarquableExistant);
                                await unitOfWork.PointOptimum.DeleteRangeAsync(pointOptimumPointRemarquable);
                            }

                            var pointRevenuDisponible = unitOfWork.PointRevenuDisponible.FindWithoutTracking(h);

                            // Disposable-income points are handled like remarkable points: the
                            // point rows are queued first, then the optimum point attached to each
                            // of them.
                            if (pointRevenuDisponible != null && pointRevenuDisponible.Any())
                            {
                                var pointOptimumRevenuDisponible = pointRevenuDisponible
                                    .Select(p =>
                                        p.PointOptimum);

                                await unitOfWork.PointRevenuDisponible.DeleteRangeAsync(pointRevenuDisponible);
                                await unitOfWork.PointOptimum.DeleteRangeAsync(pointOptimumRevenuDisponible);
                            }
                        }
                    }


                    await unitOfWork.CompleteAsync();

                    // Report tables are purged only when the study object has a loaded
                    // TableauRapports collection. Rows are read from the database by IdEtude
                    // rather than taken from that collection.
                    if (etude.TableauRapports != null)
                    {
                        var tableauRapportExistant = unitOfWork.TableauRapport.basewelvovoContext.TableauRapport
                            .AsNoTracking()
                            .Where(tab => tab.IdEtude == etude.Id)
                            .Include(tr => tr.ElementLignes)
                            .ThenInclude(el => el.ValeurLignes)
                            .ToList();

                        // Value lines, then element lines, then tables are deleted, so the
                        // innermost rows go first.
                        var elementLigneASupprimer = tableauRapportExistant.SelectMany(p => p.ElementLignes);
                        var valeurLigneASupprimer = elementLigneASupprimer.SelectMany(p => p.ValeurLignes);

                        await unitOfWork.ValeurLigne.DeleteRangeAsync(valeurLigneASupprimer);
                        await unitOfWork.ElementLigne.DeleteRangeAsync(elementLigneASupprimer);
                        await unitOfWork.TableauRapport.DeleteRangeAsync(tableauRapportExistant);

                        await unitOfWork.CompleteAsync();
                        // Empties the in-memory collection so that the study object matches the
                        // purged rows.
                        etude.TableauRapports.Clear();
                    }
                }

                // Replaces the cached copy of the study with the instance passed in. For example,
                // if the client's cached studies have Ids 3 and 7 and etude.Id is 7, the old 7 is
                // removed and the new object is appended after 3. If no cached copy exists, the
                // study is still appended.
                foreach (var clientEtude in ListeClientsWithEtudes.Where(cl => cl.Key == etude.IdClient))
                {
                    if (clientEtude.Value.Etude.Any(obj => obj.Id == etude.Id))
                    {
                        var etudeToDelete = clientEtude.Value.Etude.First(obj => obj.Id == etude.Id);
                        clientEtude.Value.Etude.Remove(etudeToDelete);
                    }

                    clientEtude.Value.Etude.Add(etude);
                }
            }
            catch (Exception e)
            {
                LogHelper.MessageError(e);
                App.InsightHelper.TrackNonFatalExceptions(e);
                return false;
            }

            return true;
        }

        /// <summary>
        /// Deletes answers that exist in the database. Answers with Id 0 have never been saved, so
        /// they are skipped both when references are cleared and when the delete is queued. Returns
        /// false after logging if an exception occurs.
        /// </summary>
        public bool SupprimerReponses(List<Reponse> reponsesASupprimer)
        {
            try
            {
                using (var unitOfWork = new UnitOfWork())
                {
                    foreach (var rep in reponsesASupprimer)
                    {
                        if (rep.Id != 0)
                        {
                            // Client, study, question and, for hypothesis answers, hypothesis
                            // references are cleared on the caller's objects so that only the
                            // answer entities themselves are handed to DeleteRange. The caller's
                            // objects are changed by this.
                            rep.IdClientNavigation = null;
                            rep.IdEtudeNavigation = null;
                            rep.CodeQuestionNavigation = null;

                            if (rep is ReponseHypothese)
                            {
                                var hypo = (ReponseHypothese) rep;
                                hypo.IdHypotheseNavigation = null;
                            }
                        }
                    }

                    unitOfWork.Reponse.DeleteRange(reponsesASupprimer.Where(rep => rep.Id != 0));
                    unitOfWork.Complete();
                }
            }
            catch (Exception e)
            {
                LogHelper.MessageError(e);
                App.InsightHelper.TrackNonFatalExceptions(e);
                return false;
            }

            return true;
        }


        /// <summary>
        /// Runs FaireSuppressionEtude inside a database transaction that is opened on the same
        /// context as the unit of work. The progress message is raised before any deletion starts.
        /// </summary>
        public void SupprimerEtude(Etude etude)
        {
            IDbContextTransaction dbContextTransaction = null;

            try
            {
                using (var unitOfWork = new UnitOfWork())
                {
                    dbContextTransaction = unitOfWork.Etude.basewelvovoContext.Database.BeginTransaction();

                    SendMessageEvent?.Invoke("Suppression de l'étude");

                    FaireSuppressionEtude(etude, unitOfWork);

                    dbContextTransaction?.Commit();
                }
            }
            catch (Exception e)
            {
                // Rollback runs only for exceptions that escape FaireSuppressionEtude, which
                // catches and logs its own errors. A failure inside it therefore returns normally
                // and reaches Commit.
                dbContextTransaction?.Rollback();
                LogHelper.MessageError(e);
                App.InsightHelper.TrackNonFatalExceptions(e);
            }
        }


        /// <summary>
        /// Queues the deletion of the study's whole graph, working from the leaves up. First come,
        /// for each hypothesis, rubriques, results, supplementary-contract results, documents and
        /// career years. Then come the study's documents, answers, career years and hypotheses, and
        /// finally the study. One Complete call persists everything. Navigation references are set
        /// to null before each DeleteRange, and every collection is cleared afterwards so that the
        /// object graph matches the database.
        /// </summary>
        private void FaireSuppressionEtude(Etude etude, UnitOfWork unitOfWork)
        {
            var watch = Stopwatch.StartNew();

            try
            {
                if (etude.Hypothese
                    .Any())
                {
                    foreach (var hypo in etude.Hypothese)
                    {
                        foreach (var resultatHypothese in hypo.ResultatHypothese)
                        {
                            // Uses the rubriques already loaded on the result when there are any.
                            // Otherwise it queries the Rubrique table by result Id, so that
                            // rubriques that were never loaded are deleted too.
                            if (resultatHypothese.Rubrique.Any())
                            {
                                foreach (var rubrique in resultatHypothese.Rubrique)
                                {
                                    rubrique.IdResultatHypotheseNavigation = null;
                                }

                                unitOfWork.Rubrique.DeleteRange(resultatHypothese.Rubrique);
                            }
                            else
                            {
                                var rubriquesToDelete = unitOfWork.Rubrique.basewelvovoContext.Rubrique
                                    .Where(rub => rub.IdResultatHypothese == resultatHypothese.Id);
                                unitOfWork.Rubrique.DeleteRange(rubriquesToDelete);
                            }

                            resultatHypothese.Rubrique.Clear();
                            resultatHypothese.IdHypotheseNavigation = null;
                            resultatHypothese.IdUtilisateurModificationNavigation = null;
                        }

                        // Results are queued for deletion only after their rubriques, which
                        // reference them, have been queued.
                        unitOfWork.ResultatHypothese.DeleteRange(hypo.ResultatHypothese);
                        hypo.ResultatHypothese.Clear();

                        if (hypo.ResultatsContratSupp != null)
                        {
                            foreach (var supp in hypo.ResultatsContratSupp)
                            {
                                supp.IdHypotheseNavigation = null;
                            }

                            unitOfWork.ContratSuppResultats.DeleteRange(hypo.ResultatsContratSupp);
                            hypo.ResultatsContratSupp.Clear();
                        }

                        // A hypothesis document is processed only when the collection is non-null
                        // and has at least one item. Study-level documents are handled the same
                        // way further down.
                        if (hypo.Document != null && hypo.Document.Any())
                        {
                            foreach (var doc in hypo.Document)
                            {
                                doc.IdHypotheseNavigation = null;
                                doc.IdEtudeNavigation = null;
                                doc.IdClientNavigation = null;
                            }

                            unitOfWork.Document.DeleteRange(hypo.Document);
                            hypo.Document.Clear();
                        }

                        if (hypo.AnneeCarrieres != null)
                        {
                            foreach (var carriere in hypo.AnneeCarrieres)
                            {
                                carriere.IdClientNavigation = null;
                                carriere.IdEtudeNavigation = null;
                                carriere.IdHypotheseNavigation = null;
                                carriere.IdRegimeNavigation = null;
                                carriere.IdRegimeRattachementAutreSituationNavigation = null;
                            }

                            unitOfWork.AnneeCarriere.DeleteRange(hypo.AnneeCarrieres);
                            hypo.AnneeCarrieres.Clear();
                        }
                    }
                }

                if (etude.Document != null && etude.Document.Any())
                {
                    foreach (var doc in etude.Document)
                    {
                        doc.IdClientNavigation = null;
                        doc.IdEtudeNavigation = null;
                        doc.IdHypotheseNavigation = null;
                    }

                    unitOfWork.Document.DeleteRange(etude.Document);
                    etude.Document.Clear();
                }

                if (etude.Reponses.Any())
                {
                    foreach (var rep in etude.Reponses)
                    {
                        rep.IdClientNavigation = null;
                        rep.IdEtudeNavigation = null;
                        rep.CodeQuestionNavigation = null;
                        if (rep is ReponseHypothese)
                        {
                            var hypo = (ReponseHypothese) rep;
                            hypo.IdHypotheseNavigation = null;
                        }
                    }

                    unitOfWork.Reponse.DeleteRange(etude.Reponses);
                    etude.Reponses.Clear();
                }

                if (etude.AnneeCarrieres.Any())
                {
                    foreach (var carriere in etude.AnneeCarrieres)
                    {
                        carriere.IdClientNavigation = null;
                        carriere.IdEtudeNavigation = null;
                        carriere.IdHypotheseNavigation = null;
                        carriere.IdRegimeNavigation = null;
                        carriere.IdRegimeRattachementAutreSituationNavigation = null;
                    }

                    unitOfWork.AnneeCarriere.DeleteRange(etude.AnneeCarrieres);
                    etude.AnneeCarrieres.Clear();
                }

                if (etude.Hypothese.Any())
                {
                    foreach (var hypo in etude.Hypothese)
                    {
                        hypo.IdClientNavigation = null;
                        hypo.IdEtudeNavigation = null;
                        hypo.IdUtilisateurModificationNavigation = null;

                        // The hypothesis's answer list is only emptied in memory here. The answer
                        // rows removed in this method are those of etude.Reponses.
                        hypo.Reponses.Clear();
                    }

                    unitOfWork.Hypothese.DeleteRange(etude.Hypothese);
                    etude.Hypothese.Clear();
                }

                etude.IdClientNavigation = null;
                etude.IdUtilisateurModificationNavigation = null;
                etude.IdUtilisateurNavigation = null;

                unitOfWork.Etude.Delete(etude);

                // This is the single save for all the deletions queued above. When called from
                // SupprimerEtude, it runs inside that method's transaction.
                unitOfWork.Complete();

                // Removes the deleted study from the owning client's cached list. The loop stops
                // after the first removal, so only one cached entry per Id is dropped.
                foreach (var clientEtude in ListeClientsWithEtudes)
                {
                    if (clientEtude.Key != etude.IdClient) continue;

                    if (clientEtude.Value.Etude.Any(obj => obj.Id == etude.Id))
                    {
                        var etudeToDelete = clientEtude.Value.Etude.First(obj => obj.Id == etude.Id);
                        clientEtude.Value.Etude.Remove(etudeToDelete);

                        break;
                    }
                }

                watch.Stop();

                // Elapsed seconds are reported only when the deletion completed. The exception
                // path records no timing event.
                var trackEventEvenementDonnees = new EventTelemetry("DataService/SupprimerEtude");
                App.InsightHelper.TrackEvent(trackEventEvenementDonnees, watch.Elapsed.TotalSeconds);
            }
            catch (Exception e)
            {
                LogHelper.MessageError(e);
                App.InsightHelper.TrackNonFatalExceptions(e);
            }
        }

        /// <summary>
        /// Builds the starting answers for a study. If the study already has answers, only the
        /// financial ones are kept. Otherwise the answers are copied from the client's latest
        /// cached study whose mission is DonneesPatrimoniales. If neither source has any, the
        /// returned collection is empty.
        /// </summary>
        public ObservableCollection<Reponse> GetNewEtudeReponses(Etude etude)
        {
            using (var unitOfWork = new UnitOfWork())
            {
                var reponses = new List<Reponse>();

                // Cas de la première étude
                if (etude.Reponses.Any())
                {
                    reponses = etude.Reponses.Where(r => r.TypeReponse == ETypeReponse.Financiere).ToList();
                }
                // Cas des études suivantes
                else
                {
                    // The client entry is found by comparing the cached value's Id with
                    // etude.IdClient. LastOrDefault picks the most recently added matching study.
                    var dernierEtude = ListeClientsWithEtudes
                        .LastOrDefault(obj => obj.Value.Id == etude.IdClient).Value.Etude.LastOrDefault(
                            x => x.MissionId == EMission.DonneesPatrimoniales);

                    if (dernierEtude != null)
                    {
                        reponses = unitOfWork.Reponse.GetLastReponsesEtude(dernierEtude);

                        // IdEtude is reset to 0 so that the copied answers no longer point at the
                        // earlier study.
                        reponses.ForEach(obj => obj.IdEtude = 0);
                    }
                }

                return new ObservableCollection<Reponse>(reponses);
            }
        }

        /// <summary>
        /// Creates an unsaved hypothesis whose dates all start from the first day of the client's
        /// birth month plus one month. For someone born on the 15th of March of year Y, the early
        /// minimum date is the 1st of April of Y+58, the legal date and the start are the 1st of
        /// April of Y+62, and TauxPlein and the end are the 1st of April of Y+67. A December birth
        /// rolls into January of the following year. Reading DateDeNaissance.Value throws
        /// InvalidOperationException when the birth date is null.
        /// </summary>
        public Hypothese GetNewHypothese(Client client, Etude etude)
        {
            var dateNaissance = client.DateDeNaissance.Value;

            var nouvelleHypothese = new Hypothese()
            {
                IdClient = client.Id,
                IdEtude = etude.Id,

                TauxPlein = new DateTime(dateNaissance.Year, dateNaissance.Month, 1).AddYears(67).AddMonths(1),
                DateDepartRetraiteLegale = new DateTime(dateNaissance.Year, dateNaissance.Month, 1).AddYears(62)
                    .AddMonths(1),
                DateDepartAnticipeMinimale = new DateTime(dateNaissance.Year, dateNaissance.Month, 1).AddYears(58)
                    .AddMonths(1),
                DateDebutHypothese = new DateTime(dateNaissance.Year, dateNaissance.Month, 1).AddYears(62)
                    .AddMonths(1),
                DateFinHypothese = new DateTime(dateNaissance.Year, dateNaissance.Month, 1).AddYears(67)
                    .AddMonths(1),
            };

            return nouvelleHypothese;
        }

        public ObservableCollection<Hypothese> GetAllHypotheses()
        {
            using (var unitOfWork = new UnitOfWork())
            {
                // The ObservableCollection constructor copies the items while the unit of work is
                // still open, before it is disposed.
                return new ObservableCollection<Hypothese>(unitOfWork.Hypothese.GetAll());
            }
        }

        /// <summary>
        /// Loads a study's hypotheses, then fills each one with its results, its answers for the
        /// study's client, and its hypothesis-type career years. This issues separate queries for
        /// every hypothesis.
        /// </summary>
        public ObservableCollection<Hypothese> GetHypotheses(Etude etude)
        {
            ObservableCollection<Hypothese> hypotheseRetournee;

            using (var unitOfWork = new UnitOfWork())
            {
                hypotheseRetournee = new ObservableCollection<Hypothese>(
                    unitOfWork.Hypothese.GetHypothesesByIdEtude(etude.Id));

                foreach (var hypothese in hypotheseRetournee)
                {
                    hypothese.ResultatHypothese =
                        unitOfWork.ResultatHypothese.GetResultatsHypotheses(etude, hypothese);

                    hypothese.Reponses = unitOfWork.Reponse.GetReponsesHypothese(etude.IdClient, hypothese.Id);

                    hypothese.AnneeCarrieres = GetCarriere(etude, ETypeCarriere.Hypothese, hypothese.Id, true);
                }
            }

            return hypotheseRetournee;
        }


        /// <summary>
        /// Deletes a hypothesis together with its answers, results with rubriques, and career
        /// years, then commits and removes it from the cache. Unlike the other deleting methods, it
        /// catches nothing, so errors reach the caller.
        /// </summary>
        public void SupprimerHypothese(Hypothese hypothese)
        {
            // The client Id is read before deletion because it is later used to index the cache.
            var idClient = hypothese.IdClient;

            using (var unitOfWork = new UnitOfWork())
            {
                unitOfWork.Reponse.SupprimerReponsesHypothese(hypothese);
                // Results and rubriques are removed by a separate method that does not receive
                // this unit of work.
                SupprimerResultatHypotheseAvecRubriques(hypothese.ResultatHypothese);
                unitOfWork.AnneeCarriere.SupprimerAnneeCarriereByHypothese(hypothese);
                unitOfWork.Hypothese.SupprimerHypothese(hypothese);

                unitOfWork.Complete();

                // Searches all of the client's cached studies for a hypothesis with the same Id.
                // It then removes that cached instance from the study whose list contains it.
                if (ListeClientsWithEtudes[idClient].Etude
                    .SelectMany(et => et.Hypothese)
                    .Any(hyp => hyp.Id == hypothese.Id))
                {
                    var hypotheseASupprimer = ListeClientsWithEtudes[idClient].Etude
                        .SelectMany(et => et.Hypothese)
                        .First(hyp => hyp.Id == hypothese.Id);

                    ListeClientsWithEtudes[idClient].Etude
                        .First(et => et.Hypothese.Contains(hypotheseASupprimer))
                        .Hypothese
                        .Remove(hypotheseASupprimer);
                }
            }
        }
    }
}
