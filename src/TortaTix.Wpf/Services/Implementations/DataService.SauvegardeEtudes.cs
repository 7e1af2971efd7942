/*
 * Saves a study and the rows that hang off it through a UnitOfWork, with each method opening its
 * own unit and, for the main saves, a transaction on the study repository's context. The pattern
 * is the same throughout. Child collections are copied aside and cleared, and navigation
 * properties are nulled, so the parent row is written alone. The parent is saved to get its Id.
 * Each child is then linked back by foreign key and saved one by one. Only after commit is the
 * in-memory ListeClientsWithEtudes updated, and the boolean methods roll back, log and return
 * false on failure instead of throwing.
 */
using TortaTix.Wpf.Datas.Core;
using TortaTix.Wpf.Navigation;
using TortaTix.Wpf.Services.Interfaces;
using Welvovo.Model.Entity;
using Welvovo.Model.STATUTREM;
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Diagnostics;
using System.Linq;
using System.Threading.Tasks;
using Microsoft.ApplicationInsights.DataContracts;
using Microsoft.EntityFrameworkCore;
using Microsoft.EntityFrameworkCore.Storage;
using LogHelper = TortaTix.Wpf.Helpers.LogHelper;

namespace TortaTix.Wpf.Services.Implementations
{
    public sealed partial class DataService : IDataService
    {
        #region -- Etudes --
        /// <summary>
        /// The two flags choose what gets written. With avecCarriere true and avecHypotheses false,
        /// older career years are cleaned first, then the study's career years and Problematique
        /// answers are saved under the study. With avecHypotheses true and a current scenario
        /// present, that scenario is saved with its career years, its answers and its new results.
        /// Returns true only after commit and the cache refresh.
        /// </summary>
        public bool SauvegarderEtude(Etude etude, bool avecCarriere, bool avecHypotheses)
        {
            // The elapsed time is only sent to telemetry on the success path.
            Stopwatch sw = Stopwatch.StartNew();
            using (var uow = new UnitOfWork())
            {
                // Declared outside the try so the catch can roll back; it stays null if
                // BeginTransaction itself throws.
                IDbContextTransaction transaction = null;

                try
                {
                    // Every Complete call below runs inside this transaction until the Commit, so
                    // a failure part way leaves no partial study in the database.
                    transaction = uow.Etude.basewelvovoContext.Database.BeginTransaction();

                    // Starts empty rather than null, so the restore after commit hands the
                    // scenario an empty list when it had no results.
                    List<ResultatHypothese> resultaHypo = new List<ResultatHypothese>();

                    Client client = null;

                    // The client is captured before the navigation is nulled, so it can be put
                    // back on the in-memory study after commit.
                    if (etude.IdClientNavigation != null)
                    {
                        client = etude.IdClientNavigation;
                    }
                    else
                    {
                        client = ListeClientsWithEtudes[etude.IdClient];
                    }

                    // Previous career years are cleaned only when career years are saved without
                    // scenarios, so the new list replaces the old rows instead of piling up beside
                    // them.
                    if (avecCarriere && avecHypotheses == false)
                    {
                        NettoyerAnneeCarrieresPrecedentes(etude, uow);
                    }

                    ObservableCollection<AnneeCarriere> acListToPersist = null;
                    // Children are copied aside and cleared so AddOrUpdate on the study does not
                    // write them through the object graph; each is saved later with the study's
                    // Id.
                    if (avecCarriere && etude.AnneeCarrieres != null && etude.AnneeCarrieres.Any())
                    {
                        acListToPersist = new ObservableCollection<AnneeCarriere>(etude.AnneeCarrieres);
                        etude.AnneeCarrieres.Clear();
                    }

                    ObservableCollection<Reponse> reponsesListToPersist = null;
                    if (avecHypotheses == false && etude.Reponses != null && etude.Reponses.Any())
                    {
                        // Only answers of type Problematique are kept; any other answers are
                        // cleared with the collection and not written by this call.
                        reponsesListToPersist = new ObservableCollection<Reponse>(etude.Reponses.Where(rep => rep.TypeReponse == ETypeReponse.Problematique));
                        etude.Reponses.Clear();
                    }

                    ObservableCollection<Hypothese> hypotheseListToPersist = null;
                    if (avecHypotheses && etude.Hypothese != null && etude.Hypothese.Any())
                    {
                        // This copy is only used to put the list back on the study after commit;
                        // the scenarios in it are not saved here.
                        hypotheseListToPersist = new ObservableCollection<Hypothese>(etude.Hypothese.ToList());
                        etude.Hypothese.Clear();
                    }

                    // Related client and user objects are detached so only the foreign keys are
                    // written and the context does not try to insert or update those entities.
                    etude.IdClientNavigation = null;
                    etude.IdUtilisateurModificationNavigation = null;
                    etude.IdUtilisateurNavigation = null;
                    etude.IdUtilisateurModification = NavigationService.Instance.GetUser().Id; // user loggé dans l'application
                    etude.DateModification = DateTime.Now;
                    uow.Etude.AddOrUpdate(etude);
                    // After this Complete the study has its Id, which every child row below uses
                    // as its foreign key.
                    uow.Complete();

                    // gestion sauvegarde Hypothese en cours si elle existe bien
                    if (avecHypotheses && etude.HypotheseEnCours != null)
                    {
                        ObservableCollection<AnneeCarriere> acListToPersistH = null;
                        if (etude.HypotheseEnCours.AnneeCarrieres != null && etude.HypotheseEnCours.AnneeCarrieres.Any())
                        {
                            acListToPersistH = new ObservableCollection<AnneeCarriere>(etude.HypotheseEnCours.AnneeCarrieres);
                            etude.HypotheseEnCours.AnneeCarrieres.Clear();
                        }

                        ObservableCollection<ReponseHypothese> reponsesListToPersistH = null;
                        if (etude.HypotheseEnCours.Reponses != null && etude.HypotheseEnCours.Reponses.Any())
                        {
                            reponsesListToPersistH = new ObservableCollection<ReponseHypothese>(etude.HypotheseEnCours.Reponses);
                            etude.HypotheseEnCours.Reponses.Clear();
                        }
                        if (etude.HypotheseEnCours.ResultatHypothese != null && etude.HypotheseEnCours.ResultatHypothese.Any())
                        {
                            resultaHypo = new List<ResultatHypothese>(etude.HypotheseEnCours.ResultatHypothese);
                            etude.HypotheseEnCours.ResultatHypothese.Clear();
                        }

                        etude.HypotheseEnCours.IdClientNavigation = null;
                        etude.HypotheseEnCours.IdEtudeNavigation = null;
                        etude.HypotheseEnCours.IdUtilisateurModificationNavigation = null;
                        etude.HypotheseEnCours.IdUtilisateurModification = NavigationService.Instance.GetUser().Id; // user loggé dans l'application
                        // The scenario is saved before its children so its Id exists when they are
                        // linked to it.
                        uow.Hypothese.AddOrUpdate(etude.HypotheseEnCours);
                        uow.Complete();

                        if (acListToPersistH != null)
                        {
                            // update or add des années de carrieres
                            foreach (AnneeCarriere anneeCarriere in acListToPersistH)
                            {
                                anneeCarriere.IdClientNavigation = null;
                                anneeCarriere.IdEtudeNavigation = null;
                                anneeCarriere.IdHypotheseNavigation = null;
                                anneeCarriere.IdRegimeNavigation = null;
                                anneeCarriere.IdRegimeRattachementAutreSituationNavigation = null;

                                // Scenario career years are tied by IdHypothese; their IdEtude is
                                // left as it already was on the row.
                                anneeCarriere.IdHypothese = etude.HypotheseEnCours.Id; // on met bien l'id de notre hypotèse

                                uow.AnneeCarriere.AddOrUpdate(anneeCarriere);
                                uow.Complete();
                            }
                        }

                        if (reponsesListToPersistH != null)
                        {
                            // update or add des Réponses
                            foreach (ReponseHypothese reponse in reponsesListToPersistH)
                            {
                                reponse.CodeQuestionNavigation = null;
                                reponse.IdClientNavigation = null;
                                reponse.IdEtudeNavigation = null;
                                reponse.IdHypotheseNavigation = null;

                                reponse.IdEtude = etude.Id;
                                reponse.IdClient = etude.IdClient;
                                reponse.IdHypothese = etude.HypotheseEnCours.Id;

                                // Scenario answers go through the same Reponse repository as study
                                // answers, with IdHypothese set in addition to study and client.
                                uow.Reponse.AddOrUpdate(reponse);
                                uow.Complete();
                            }
                        }

                        if (resultaHypo != null)
                        {
                            // update or add des Résultats hypothèse et leurs rubriques
                            foreach (ResultatHypothese resultat in resultaHypo)
                            {
                                // A result with an Id other than 0 is skipped entirely, together
                                // with its line items, so only new results are inserted. Example:
                                // results with Ids null, 0 and 17 give two inserts.
                                if (resultat.Id != null && resultat.Id != 0)
                                {
                                    continue; // pas d'enregistrement si ID déjà renseignée
                                }
                                // The line items are copied before the result's collection is
                                // cleared. The result is then inserted alone, and the items are
                                // inserted afterwards with the Id it just received.
                                var rubriqueSave = resultat.Rubrique.ToList();
                                resultat.IdHypothese = etude.HypotheseEnCours.Id;
                                resultat.IdUtilisateurModification = etude.HypotheseEnCours.IdUtilisateurModification;
                                resultat.IdHypotheseNavigation = null;
                                resultat.IdUtilisateurModificationNavigation = null;
                                resultat.Rubrique.Clear();
                                uow.ResultatHypothese.AddOrUpdate(resultat);
                                uow.Complete();

                                foreach (Rubrique rubrique in rubriqueSave)
                                {
                                    rubrique.IdResultatHypotheseNavigation = null;
                                    rubrique.IdResultatHypothese = resultat.Id;
                                }
                                uow.Rubrique.AddRangeEntities(rubriqueSave);
                                uow.Complete();

                                // The line items are put back on the in-memory result so the
                                // caller still sees them after the save.
                                resultat.Rubrique = rubriqueSave;


                            }
                        }
                    }
                    else
                    {
                        if (acListToPersist != null)
                        {
                            // update or add des années de carrieres
                            foreach (AnneeCarriere anneeCarriere in acListToPersist)
                            {
                                anneeCarriere.IdClientNavigation = null;
                                anneeCarriere.IdEtudeNavigation = null;
                                anneeCarriere.IdHypotheseNavigation = null;
                                anneeCarriere.IdRegimeNavigation = null;
                                anneeCarriere.IdRegimeRattachementAutreSituationNavigation = null;
                                // Study-level career years are tied only by IdEtude; IdHypothese
                                // is not touched here.
                                anneeCarriere.IdEtude = etude.Id;

                                uow.AnneeCarriere.AddOrUpdate(anneeCarriere);
                                uow.Complete();
                            }
                        }
                        if (reponsesListToPersist != null)
                        {
                            // update or add des Réponses
                            foreach (Reponse reponse in reponsesListToPersist)
                            {
                                reponse.CodeQuestionNavigation = null;
                                reponse.IdClientNavigation = null;
                                reponse.IdEtudeNavigation = null;

                                reponse.IdEtude = etude.Id;
                                reponse.IdClient = etude.IdClient;

                                uow.Reponse.AddOrUpdate(reponse);
                                uow.Complete();
                            }
                        }

                    }

                    // Everything is committed at once here; any exception above skips this line
                    // and the catch rolls everything back.
                    transaction.Commit();

                    if (hypotheseListToPersist != null)
                    {
                        // The scenario list and results set aside earlier are restored onto the
                        // in-memory study now that the rows are saved.
                        etude.Hypothese = hypotheseListToPersist;
                        etude.HypotheseEnCours.ResultatHypothese = resultaHypo;
                    }
                    etude.IdClientNavigation = client;
                    // Only career years not tied to a scenario stay on the study, so
                    // scenario-level years do not show up as the study's own.
                    etude.AnneeCarrieres = new ObservableCollection<AnneeCarriere>(etude.AnneeCarrieres.Where(ac => ac.IdHypothese == null));
                    // Under the matching client, any cached study with the same Id is removed and
                    // the saved instance is appended. Example: a client with studies 5 and 7 who
                    // saves 7 ends up with 5 and the new 7, one entry per Id.
                    foreach (var cl in ListeClientsWithEtudes.Where(cl => cl.Key == etude.IdClient))
                    {
                        if (cl.Value.Etude.Any(obj => obj.Id == etude.Id))
                        {
                            Etude etudeRemoved = cl.Value.Etude.First(obj => obj.Id == etude.Id);
                            cl.Value.Etude.Remove(etudeRemoved);
                        }
                        cl.Value.Etude.Add(etude);
                    }

                    sw.Stop();
                    // The duration in seconds is sent with the event as its metric.
                    App.InsightHelper.TrackEvent(new EventTelemetry("DataService/SauvegarderEtude"), sw.Elapsed.TotalSeconds);
                    return true;
                }
                catch (Exception e)
                {
                    // The transaction is null when BeginTransaction is what failed, so there is
                    // nothing to roll back.
                    if (transaction != null)
                        transaction.Rollback();
                    // The format indexes give this layout: the header, a newline, the exception
                    // text immediately followed by its message, a newline, then the stack trace.
                    LogHelper.MessageWarning(string.Format("{1}{0}{3}{4}{0}{2}", Environment.NewLine, "-- Exception générale - lors de la création de l'UnitOfWork --", e.StackTrace, e.ToString(), e.Message));

                    App.InsightHelper.TrackNonFatalExceptions(e);
                    return false;
                }
            }
        }
        /// <summary>
        /// Saves the study with its Problematique answers, then the current scenario with its
        /// QuestionPourSimulation answers, then only the first result of that scenario and its line
        /// items, all in one transaction. The in-memory cache is refreshed after commit.
        /// </summary>
        public bool SauvegarderEtudeAuditPrevoyance(Etude etude, bool avecReponseHypothese)
        {
            Stopwatch sw = Stopwatch.StartNew();
            IDbContextTransaction transaction = null;
            bool isNewEtude = false;
            bool isNewResultat = false;
            // Starts true and becomes false only in the catch, so the final return reports whether
            // an exception occurred.
            bool successSave = true;

            Hypothese hypothese = null;
            List<ResultatHypothese> resultaHypo = null;
            List<Rubrique> rubriques = null;

            using (var uow = new UnitOfWork())
            {
                try
                {
                    transaction = uow.Etude.basewelvovoContext.Database.BeginTransaction(); // début de la transaction

                    // on sauvegarde les infos des hypothèses
                    hypothese = etude.HypotheseEnCours;
                    // etude.Reponses must not be null here; a null makes this line throw and the
                    // whole save roll back.
                    ObservableCollection<Reponse> reponsesListToPersist = new ObservableCollection<Reponse>(
                            etude.Reponses.Where(rep => rep.TypeReponse == ETypeReponse.Problematique));
                    // Line items are taken only from the first result, matching the single result
                    // that is saved below.
                    if (hypothese?.ResultatHypothese != null && hypothese.ResultatHypothese.Any())
                    {
                        resultaHypo = hypothese.ResultatHypothese.ToList();
                        if ((resultaHypo != null) && (resultaHypo.Any()))
                        {
                            // On gère pour l'instant un seul résultat par hypothèse
                            rubriques = resultaHypo[0].Rubrique.ToList();
                        }

                    }

                    // The scenario list and answers are cleared so the study row is saved alone;
                    // this method does not put the scenario list back afterwards.
                    etude.Hypothese?.Clear();
                    etude.Reponses.Clear();

                    // User and client are reloaded through the unit of work, and the client's
                    // stored Id is written back onto the study below.
                    User user = uow.User.Get(NavigationService.Instance.GetUser().Id);
                    Client client = uow.Client.Get(etude.IdClient);

                    // An Id of 0 marks a new study. That sets the creator instead of the modifier
                    // and raises the flag that NommerEtude receives.
                    if (etude.Id != 0)
                    {
                        etude.IdUtilisateurModification = user.Id; // user loggé dans l'application
                    }
                    else
                    {
                        //il s'agit d'une nouvelle étude 
                        isNewEtude = true;
                        etude.IdUtilisateur = NavigationService.Instance.GetUser().Id; // user loggé dans l'application
                    }

                    etude.IdClient = client.Id;

                    etude.DateModification = DateTime.Now;

                    uow.Etude.AddOrUpdate(etude);
                    uow.Complete();

                    // Called after Complete so a new study already has its generated Id, and it
                    // runs in the same unit and transaction.
                    NommerEtude(isNewEtude, etude, uow);

                    // update or add des Réponses
                    foreach (Reponse reponse in reponsesListToPersist)
                    {
                        reponse.CodeQuestionNavigation = null;
                        reponse.IdClientNavigation = null;
                        reponse.IdEtudeNavigation = null;
                        reponse.IdClient = client.Id;
                        reponse.IdEtude = etude.Id;
                        uow.Reponse.AddOrUpdate(reponse);
                        uow.Complete();
                    }

                    // réinitialisation de l'hypothèse en cours
                    if (hypothese != null)
                    {
                        hypothese.IdClient = client.Id;
                        hypothese.IdEtude = etude.Id;
                        hypothese.IdUtilisateurModification = user.Id; // user loggé dans l'application

                        hypothese.IdClientNavigation = null;
                        hypothese.IdEtudeNavigation = null;
                        hypothese.IdUtilisateurModificationNavigation = null;
                        // Only answers of type QuestionPourSimulation are kept; TypeReponse is
                        // cast to the enum before the comparison.
                        ObservableCollection<ReponseHypothese> reponsesHToPersist = new ObservableCollection<ReponseHypothese>(
                            hypothese.Reponses.Where(rep => (ETypeReponse)rep.TypeReponse == ETypeReponse.QuestionPourSimulation));

                        hypothese.Reponses.Clear();
                        // Results are cleared so the scenario row is saved alone; the first result
                        // is written separately once the scenario has its Id.
                        hypothese.ResultatHypothese.Clear();

                        // The last-calculation date is stamped at every save, not only when
                        // results change.
                        hypothese.DateDernierCalcul = DateTime.Now;

                        uow.Hypothese.AddOrUpdate(hypothese);
                        uow.Complete();

                        // update or add des Réponses
                        foreach (ReponseHypothese reponse in reponsesHToPersist)
                        {
                            reponse.CodeQuestionNavigation = null;
                            reponse.IdClientNavigation = null;
                            reponse.IdEtudeNavigation = null;
                            reponse.IdHypothese = hypothese.Id;
                            reponse.IdHypotheseNavigation = null;
                            reponse.IdClient = client.Id;
                            reponse.IdEtude = etude.Id;
                            uow.Reponse.AddOrUpdate(reponse);
                            uow.Complete();
                        }

                        if (resultaHypo != null)
                        {
                            // On gère pour l'instant un seul résultat par hypothèse
                            ResultatHypothese resultatHypo = resultaHypo.First();
                            // A result without an Id is new, and that decides whether its line
                            // items are inserted or updated. Example: Id null gives
                            // AddRangeEntities, while Id 42 gives UpdateAll on the same items.
                            if (! resultatHypo.Id.HasValue)
                            {
                                isNewResultat = true;
                            }
                            resultatHypo.IdHypothese = hypothese.Id;
                            resultatHypo.IdUtilisateurModification = user.Id;
                            resultatHypo.IdHypotheseNavigation = null;
                            resultatHypo.IdUtilisateurModificationNavigation = null;
                            // The result's items are cleared so it is saved alone; the copy taken
                            // earlier supplies the items, linked to the result's Id.
                            resultatHypo.Rubrique.Clear();
                            uow.ResultatHypothese.AddOrUpdate(resultatHypo);
                            uow.Complete();

                            // On met à jour les rubriques si elles ne sont pas nulles
                            if ((rubriques != null) && (rubriques.Any()))
                            {
                                foreach (Rubrique rubrique in rubriques)
                                {
                                    rubrique.IdResultatHypothese = resultatHypo.Id;
                                    rubrique.IdResultatHypotheseNavigation = null;
                                }

                                if (isNewResultat)
                                {
                                    uow.Rubrique.AddRangeEntities(rubriques);
                                }
                                else
                                {
                                    uow.Rubrique.UpdateAll(rubriques);
                                }
                                uow.Complete();
                            }
                        }
                    }

                    // Committed only after the study, answers, scenario, result and line items are
                    // all written.
                    transaction.Commit(); // Fin de la transaction

                    // on met à jour la liste des études en mémoire
                    foreach (var cl in ListeClientsWithEtudes.Where(cl => cl.Key == etude.IdClient))
                    {
                        if (cl.Value.Etude.Any(obj => obj.Id == etude.Id))
                        {
                            Etude etudeRemoved = cl.Value.Etude.First(obj => obj.Id == etude.Id);
                            cl.Value.Etude.Remove(etudeRemoved);
                        }
                        cl.Value.Etude.Add(etude);
                    }

                    // The same telemetry event is sent on both the success and the failure path.
                    App.InsightHelper.TrackEvent(new EventTelemetry("DataService/SauvegarderEtudeAuditPrevoyance"),
                        sw.Elapsed.TotalSeconds);
                    return successSave;
                }
                catch (Exception e)
                {
                    successSave = false;
                    if (transaction != null)
                        transaction.Rollback(); //en cas d'erreur on envoi un "undo" à la base 

                    LogHelper.MessageWarning(string.Format("{1}{0}{2}{0}{3}",
                        Environment.NewLine,
                        "-- Rollback de la transaction --",
                        e.Message,
                        e.StackTrace));

                    App.InsightHelper.TrackNonFatalExceptions(e);
                    App.InsightHelper.TrackEvent(new EventTelemetry("DataService/SauvegarderEtudeAuditPrevoyance"),
                        sw.Elapsed.TotalSeconds);
                }

                // Only reached after the catch, because the try block returns on its own.
                return successSave;
            }
        }

        /// <summary>
        /// Loads the study by Id, sets MontantPass and saves asynchronously, with no explicit
        /// transaction, no cache refresh and no catch, so exceptions reach the caller.
        /// </summary>
        public async Task SauvegarderPass(long etudeId, int montantPass)
        {
            using (var uow = new UnitOfWork())
            {
                var etude = uow.Etude.GetEtudeById(etudeId);
                etude.MontantPass = montantPass;
                await uow.CompleteAsync();
            }
        }

        /// <summary>
        /// Saves the SREM result and then the table in one transaction. It commits only when both
        /// helpers return true and rolls back otherwise. The cache is refreshed only after a
        /// commit.
        /// </summary>
        public async Task<bool> SauvegarderTableauEtResultatStatutRem(EtudeSrem etude)
        {
            var sauvegardeOk = false;

            using (var uow = new UnitOfWork())
            {
                // The transaction is begun outside the try, so a failure to open it reaches the
                // caller and is not logged here.
                var transaction =
                    await uow.Etude.basewelvovoContext.Database.BeginTransactionAsync();

                try
                {
                    // The result is saved before the table; both run on the same unit of work and
                    // therefore inside this transaction.
                    var sauvergardeResultat = await SauvegarderResultatSREM(etude, uow);
                    var sauvegardeTableau = await SauvegarderTableauSREM(etude, uow);

                    if (sauvergardeResultat == true && sauvegardeTableau == true)
                    {
                        await transaction.CommitAsync();

                        sauvegardeOk = true;
                        foreach (var cl in ListeClientsWithEtudes.Where(cl => cl.Key == etude.IdClient))
                        {
                            if (cl.Value.Etude.Any(obj => obj.Id == etude.Id))
                            {
                                Etude etudeRemoved = cl.Value.Etude.First(obj => obj.Id == etude.Id);
                                cl.Value.Etude.Remove(etudeRemoved);
                            }
                            cl.Value.Etude.Add(etude);
                        }
                    }
                    else
                    {
                        // A false from either helper rolls back quietly: nothing is logged and the
                        // method returns false.
                        await transaction.RollbackAsync();
                        sauvegardeOk = false;
                    }
                }
                catch (Exception ex)
                {
                    // il y a eu une erreur, rollback transaction
                    await transaction.RollbackAsync();
                    sauvegardeOk = false;
                    // The local time is put at the start of the message, followed by the method
                    // name, the exception message and the stack trace.
                    Helpers.LogHelper.MessageWarning(
                        "[" + DateTime.Now + "] Erreur dans la fonction : SauvegarderTableauEtResultatStatutRem du DataService.cs"
                        + Environment.NewLine + ex.Message + Environment.NewLine + ex.StackTrace);
                }
            }

            // Still false on a rollback or an exception; true only after a commit.
            return sauvegardeOk;
        }

        #endregion

    }
}
