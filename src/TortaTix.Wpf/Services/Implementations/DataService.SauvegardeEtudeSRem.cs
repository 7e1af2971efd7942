/*
 * Saves a client's retirement study with one of two routes. The public SauvegarderEtudeSRem opens
 * its own unit of work and one transaction. It deletes the study's stored results, rubrics and
 * report tables, then rewrites the study, its modified answers, its hypotheses with their answers
 * and results, and its tables. After a commit it restores the in-memory collections and updates
 * the cached client list. Throughout, child collections are detached before their parent is saved
 * and put back afterwards, so each child row can reference the parent's generated Id. The two
 * private async helpers write situation results and report tables into a caller's unit of work
 * with a single save each, and they signal failure by returning false.
 */
using TortaTix.Wpf.Datas.Core;
using TortaTix.Wpf.Extensions;
using TortaTix.Wpf.Helpers;
using TortaTix.Wpf.Navigation;
using TortaTix.Wpf.Services.Interfaces;
using Welvovo.Model;
using Welvovo.Model.Entity;
using static Welvovo.Model.Entity.ResultatStatutRem;
using Welvovo.Model.STATUTREM;
using log4net;
using Microsoft.ApplicationInsights;
using Microsoft.ApplicationInsights.DataContracts;
using Microsoft.EntityFrameworkCore;
using Microsoft.EntityFrameworkCore.ChangeTracking;
using Microsoft.EntityFrameworkCore.ChangeTracking.Internal;
using Microsoft.EntityFrameworkCore.Storage;
using CommunityToolkit.Mvvm.ComponentModel;
using Microsoft.VisualBasic.Devices;
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;
using System;
using System.Collections.Concurrent;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Diagnostics;
using System.IO.Compression;
using System.Linq;
using System.Linq.Expressions;
using System.Management;
using System.Net.Http;
using System.Runtime.CompilerServices;
using System.ServiceModel;
using System.Threading.Tasks;
using System.Windows;
using System.Windows.Forms;
using System.Windows.Input;
using System.Web.Services;
using System.Web.Services.Protocols;

namespace TortaTix.Wpf.Services.Implementations
{
    public sealed partial class DataService : IDataService
    {
        #region Méthodes

        #region Sauvegarde Etude SREM
        /// <summary>
        /// Méthode de sauvegarde de l'Etude
        /// </summary>
        /// <param name="etude">Etude à sauvegarder</param>
        /// <returns></returns>
        private async Task<bool> SauvegarderResultatSREM(EtudeSrem etude, UnitOfWork unitOfWork)
        {
            try
            {
                // Loads the current user's record through the caller's unit of work; its Id is
                // stamped as the modifier on every new hypothesis.
                var userModif = unitOfWork.User.Get<int>(NavigationService.Instance.GetUser().Id);
                // The current situation is always saved, and each of the other three only when its
                // current hypothesis has at least one result. For example, a compared situation
                // with zero results is skipped.
                var situations = new List<Situation>() { etude.SituationActuelle };
                if (etude.SituationOptimisee.HypotheseEnCours.ResultatHypothese.Count != 0)
                {
                    situations.Add(etude.SituationOptimisee);
                }

                if (etude.SituationComparee.HypotheseEnCours.ResultatHypothese.Count != 0)
                {
                    situations.Add(etude.SituationComparee);
                }

                if (etude.SituationCompareeOptimisee.HypotheseEnCours.ResultatHypothese.Count != 0)
                {
                    situations.Add(etude.SituationCompareeOptimisee);
                }


                foreach (var situation in situations)
                {
                    // Id 0 marks a hypothesis not yet stored: it is linked to the client, study
                    // and user, saved, and added to the study's hypothesis list. A stored
                    // hypothesis keeps its row, and only its first result is written back.
                    if (situation.HypotheseEnCours.Id == 0)
                    {
                        situation.HypotheseEnCours.IdClient = etude.IdClient;
                        situation.HypotheseEnCours.IdEtude = etude.Id;
                        situation.HypotheseEnCours.IdUtilisateurModification = userModif.Id;
                        await unitOfWork.Hypothese.AddOrUpdateAsync(situation.HypotheseEnCours);
                        etude.Hypothese.Add(situation.HypotheseEnCours);
                    }
                    else
                    {
                        if (situation.HypotheseEnCours.ResultatHypothese.Any())
                        {
                            // Links the first result to its hypothesis and copies the hypothesis's
                            // modifier Id onto it; any further results in the collection are not
                            // written by this branch.
                            situation.HypotheseEnCours.ResultatHypothese.FirstOrDefault().IdHypothese =
                                situation.HypotheseEnCours.Id;
                            situation.HypotheseEnCours.ResultatHypothese.FirstOrDefault()
                                .IdUtilisateurModification = situation.HypotheseEnCours.IdUtilisateurModification;
                            await unitOfWork.ResultatHypothese.AddOrUpdateAsync(
                                situation.HypotheseEnCours.ResultatHypothese.FirstOrDefault());
                        }
                    }

                    // Puts the situation back into the study slot named by its type. A null type
                    // leaves the slots unchanged, and a type that differs from the slot it was
                    // read from moves it into that other slot.
                    if (situation.HypotheseEnCours.TypeSituation != null)
                        switch (situation.HypotheseEnCours.TypeSituation)
                        {
                            case ETypesSituation.ACTUELLE:
                                etude.SituationActuelle = situation;
                                break;
                            case ETypesSituation.OPTIMISEE:
                                etude.SituationOptimisee = situation;
                                break;
                            case ETypesSituation.COMPAREE:
                                etude.SituationComparee = situation;
                                break;
                            case ETypesSituation.COMPAREEOPTIMISEE:
                                etude.SituationCompareeOptimisee = situation;
                                break;
                        }
                }

                // All additions are written in one save at the end. On any exception the message
                // and stack are logged as a warning and false is returned, with no rollback done
                // in this method.
                await unitOfWork.CompleteAsync();
                return true;
            }
            catch (Exception exception)
            {
                LogHelper.MessageWarning("[" + DateTime.Now + "] Erreur dans la fonction : SauvegarderResultatSREM du DataService.cs" +
                                Environment.NewLine + exception.Message + Environment.NewLine +
                                exception.StackTrace);
                return false;
            }
        }

        /// <summary>
        /// Méthode de sauvegarde de l'Etude
        /// </summary>
        /// <param name="etudeSrem">Etude à sauvegarder</param>
        /// <returns></returns>
        private async Task<bool> SauvegarderTableauSREM(EtudeSrem etudeSrem, UnitOfWork unitOfWork)
        {
            try
            {
                // For each table, its lines are copied out and the collection emptied, so adding
                // the table does not also add the lines. The lines are then added with the table's
                // Id, and the copy is put back at the end.
                foreach (var tableau in etudeSrem.TableauRapports)
                {
                    var lignes = new List<ElementLigne>(tableau.ElementLignes);
                    tableau.ElementLignes.Clear();

                    tableau.IdEtude = etudeSrem.Id;
                    await unitOfWork.TableauRapport.AddAsync(tableau);

                    var valeurLigneASave = new List<ValeurLigne>();

                    foreach (var ligne in lignes)
                    {
                        // A line whose values are null gets an empty list, so after the save it
                        // holds a non-null, empty ValeurLignes collection.
                        var valeurs = new List<ValeurLigne>();
                        if (ligne.ValeurLignes != null)
                        {
                            valeurs = new List<ValeurLigne>(ligne.ValeurLignes);
                            ligne.ValeurLignes.Clear();
                        }

                        ligne.IdTableauRapport = tableau.Id;
                        await unitOfWork.ElementLigne.AddAsync(ligne);
                        // The values are reattached to the line in memory and gathered, so all
                        // values of one table are added in a single range call.
                        ligne.ValeurLignes = valeurs;
                        valeurLigneASave.AddRange(valeurs);
                    }
                    await unitOfWork.ValeurLigne.AddRangeAsync(valeurLigneASave);

                    tableau.ElementLignes = lignes;
                }

                // One save covers every table; failures are logged and reported as false, as in
                // the results helper.
                await unitOfWork.CompleteAsync();
                return true;
            }
            catch (Exception exception)
            {
                LogHelper.MessageWarning("[" + DateTime.Now + "] Erreur dans la fonction : SauvegarderTableauSREM du DataService.cs" +
                                 Environment.NewLine + exception.Message + Environment.NewLine +
                                 exception.StackTrace);
                return false;
            }
        }
        public bool SauvegarderEtudeSRem(EtudeSrem etude)
        {
            // Stays false unless every step up to the telemetry call succeeds.
            var ret = false;
            // Times the whole save; the elapsed time is sent to telemetry in seconds only on
            // success.
            var stopwatch = Stopwatch.StartNew();
            // Faire un unit of work local pour ne pas interférer avec le unit of work du DataService
            using (UnitOfWork unitOfWork = new UnitOfWork())
            {
                // Kept null until the transaction starts, so the catch block skips the rollback
                // when BeginTransaction itself throws.
                IDbContextTransaction contextTransaction = null;
                try
                {
                    // Every Complete call below runs inside this one database transaction, so all
                    // deletions and rewrites are committed or rolled back together.
                    contextTransaction = unitOfWork.Etude.basewelvovoContext.Database.BeginTransaction();
                    Client clientEnCours = null;
                    // The client is kept aside because the study's client navigation is cleared
                    // before saving and restored after the commit. Without a loaded navigation,
                    // the client is read from the in-memory client list by the study's client Id.
                    if (etude.IdClientNavigation != null)
                    {
                        clientEnCours = etude.IdClientNavigation;
                    }
                    else
                    {
                        // On récupère le client pour l'instant associé à l'étude pour le réaffecter dans le cas où une RT ou une AS serait modifiée 
                        clientEnCours = ListeClientsWithEtudes[etude.IdClient];
                    }
                    var userModif = unitOfWork.User.Get<int>(NavigationService.Instance.GetUser().Id);


                    // Same selection as in the results helper, except that the compared situation
                    // is included when its hypothesis has answers rather than results.
                    var situations = new List<Situation>() { etude.SituationActuelle };
                    if (etude.SituationOptimisee.HypotheseEnCours.ResultatHypothese.Count != 0)
                    {
                        situations.Add(etude.SituationOptimisee);
                    }

                    if (etude.SituationComparee.HypotheseEnCours.Reponses.Count != 0)
                    {
                        situations.Add(etude.SituationComparee);
                    }

                    if (etude.SituationCompareeOptimisee.HypotheseEnCours.ResultatHypothese.Count != 0)
                    {
                        situations.Add(etude.SituationCompareeOptimisee);
                    }

                    #region Suppresion des resultats hypotheses, rubriques des hypotheses de l'etude

                    // Removes the stored results of every hypothesis of the study, rubrics first
                    // and then the result rows. A save follows each hypothesis that had any
                    // results.
                    foreach (var hypothese in etude.Hypothese)
                    {
                        var resultatHypothese = unitOfWork.ResultatHypothese.FindWithoutTracking(hypothese);
                        if (resultatHypothese
                                .ToList()
                                .Count > 0)
                        {
                            var rubriques = resultatHypothese.SelectMany(rh => rh.Rubrique);
                            unitOfWork.Rubrique.DeleteRange(rubriques);
                            foreach (var reshypo in resultatHypothese)
                            {
                                unitOfWork.ResultatHypothese.Delete(reshypo);
                            }

                            unitOfWork.Complete();
                        }
                    }

                    // The in-memory list is emptied here and rebuilt from the saved hypotheses
                    // after the commit.
                    etude.Hypothese.Clear();

                    #endregion Suppresion des resultats hypotheses, rubriques des hypotheses de l'etude

                    #region Suppression des tableaux de l'etude

                    ObservableCollection<TableauRapport> tableaux = null;
                    if (etude.TableauRapports != null)
                    {
                        // A copy of the in-memory tables is taken before the study's collection
                        // can be cleared, so they can be reinserted after the stored ones are
                        // deleted.
                        tableaux = new ObservableCollection<TableauRapport>(etude.TableauRapports);
                        // Reads the study's stored tables untracked, with their lines and values.
                        // Deletion then goes values, lines, tables, so no child row is left
                        // pointing at a deleted parent.
                        var lstTableauRapports = unitOfWork.TableauRapport.basewelvovoContext.TableauRapport
                            .AsNoTracking()
                            .Where(tab => tab.IdEtude == etude.Id)
                            .Include(tr => tr.ElementLignes)
                            .ThenInclude(el => el.ValeurLignes)
                            .ToList();
                        if (lstTableauRapports.Any())
                        {
                            var lignes = lstTableauRapports.SelectMany(p => p.ElementLignes);
                            var valeurs = lignes.SelectMany(p => p.ValeurLignes);

                            unitOfWork.ValeurLigne.DeleteRange(valeurs);
                            unitOfWork.ElementLigne.DeleteRange(lignes);
                            unitOfWork.TableauRapport.DeleteRange(lstTableauRapports);
                            unitOfWork.Complete();
                        }

                        // Cleared whether or not stored tables existed; the copy in
                        // tableaux is what gets saved below.
                        etude.TableauRapports.Clear();
                    }

                    #endregion Suppression des tableaux de l'etude

                    #region suppresion des reponses et des hypotheses de l'etude existant en bdd

                    // enlève les reponses modifiées de la situation actuelle
                    ObservableCollection<Hypothese> hypotheses = new ObservableCollection<Hypothese>();
                    ObservableCollection<Reponse> reponses = null;
                    if (etude.Reponses != null && etude.Reponses.Any())
                    {
                        // Only answers of type Modifiee are kept for saving, and the study's
                        // answer collection is cleared so the study row is written without its
                        // answers. reponses stays null when the study has no answers.
                        reponses = new ObservableCollection<Reponse>(etude.Reponses.Where(p => p.TypeReponse == Welvovo.Model.Entity.ETypeReponse.Modifiee));
                        etude.Reponses.Clear();
                    }

                    // Client and user navigations are cleared so the study update does not also
                    // process those related objects; the client is put back after the commit.
                    etude.IdClientNavigation = null;
                    etude.IdUtilisateurModificationNavigation = null;
                    etude.IdUtilisateurNavigation = null;
                    etude.IdUtilisateurModification = userModif.Id;
                    etude.DateModification = DateTime.Now;
                    unitOfWork.Etude.AddOrUpdate(etude);
                    // Saves the study row before any answer or hypothesis, so that the rows
                    // written next can carry the study's Id.
                    unitOfWork.Complete();

                    #endregion suppresion des reponses et des hypotheses de l'etude existant en bdd

                    #region Sauvegarde des nouvelle reponse (modifiees) et des nouvelles hypotheses

                    // Each modified answer is linked to the study and client by Id, with its
                    // navigations cleared, and saved one at a time.
                    if (reponses != null && reponses.Any())
                    {
                        foreach (var reponse in reponses)
                        {
                            reponse.CodeQuestionNavigation = null;
                            reponse.IdClientNavigation = null;
                            reponse.IdEtudeNavigation = null;
                            reponse.IdEtude = etude.Id;
                            reponse.IdClient = clientEnCours.Id;
                            unitOfWork.Reponse.AddOrUpdate(reponse);
                            unitOfWork.Complete();
                        }
                    }
                    foreach (var situation in situations)
                    {
                        #region Hypotheses

                        // Each hypothesis is stamped with the client, the study and the current
                        // user, and its navigations are cleared before it is saved.
                        situation.HypotheseEnCours.IdClient = clientEnCours.Id;
                        situation.HypotheseEnCours.IdEtude = etude.Id;
                        situation.HypotheseEnCours.IdUtilisateurModification = userModif.Id;
                        situation.HypotheseEnCours.IdClientNavigation = null;
                        situation.HypotheseEnCours.IdEtudeNavigation = null;
                        situation.HypotheseEnCours.IdUtilisateurModificationNavigation = null;
                        // Answers and results are copied out and removed from the hypothesis so it
                        // is saved alone. After the Complete below, the hypothesis carries the Id
                        // that the children reference.
                        var reponsesHypothesesEnCours = new ObservableCollection<ReponseHypothese>(situation.HypotheseEnCours.Reponses);
                        situation.HypotheseEnCours.Reponses.Clear();
                        var resultatHypotheseEnCours = new List<ResultatHypothese>(situation.HypotheseEnCours.ResultatHypothese);
                        situation.HypotheseEnCours.ResultatHypothese.Clear();
                        situation.HypotheseEnCours.DateDernierCalcul = DateTime.Now;

                        unitOfWork.Hypothese.AddOrUpdate(situation.HypotheseEnCours);
                        unitOfWork.Complete();
                        hypotheses.Add(situation.HypotheseEnCours);

                        // Each answer of the hypothesis is linked to the study, the client and the
                        // hypothesis just saved, then saved through the answer repository.
                        if (reponsesHypothesesEnCours.Any())
                        {
                            foreach (var reponseHypothese in reponsesHypothesesEnCours)
                            {
                                reponseHypothese.CodeQuestionNavigation = null;
                                reponseHypothese.IdClientNavigation = null;
                                reponseHypothese.IdEtudeNavigation = null;
                                reponseHypothese.IdHypotheseNavigation = null;
                                reponseHypothese.IdEtude = etude.Id;
                                reponseHypothese.IdClient = clientEnCours.Id;
                                reponseHypothese.IdHypothese = situation.HypotheseEnCours.Id;
                                unitOfWork.Reponse.AddOrUpdate(reponseHypothese);
                                unitOfWork.Complete();
                            }
                        }
                        // The answers are put back on the hypothesis in memory whether or not any
                        // were saved.
                        situation.HypotheseEnCours.Reponses = reponsesHypothesesEnCours;

                        #endregion Hypotheses

                        #region Resultat Hypotheses

                        // Results are added with their rubrics detached. The rubrics of all
                        // results of this hypothesis are gathered, added in one range call and
                        // written with one save.
                        if (resultatHypotheseEnCours.Any())
                        {
                            List<Rubrique> rubriques = new List<Rubrique>();
                            foreach (var resteng in resultatHypotheseEnCours)
                            {
                                var rubriquesTemp = new List<Rubrique>(resteng.Rubrique);
                                resteng.Rubrique.Clear();
                                resteng.IdHypothese = situation.HypotheseEnCours.Id;
                                resteng.IdUtilisateurModification = situation.HypotheseEnCours.IdUtilisateurModification;
                                resteng.IdHypotheseNavigation = null;
                                resteng.IdUtilisateurModificationNavigation = null;

                                unitOfWork.ResultatHypothese.AddEntity(resteng);
                                rubriques.AddRange(rubriquesTemp);
                                resteng.Rubrique = rubriquesTemp.ToList();
                            }

                            unitOfWork.Rubrique.AddRangeEntities(rubriques);
                            unitOfWork.Complete();

                            // Assigned back only when there were results; otherwise the hypothesis
                            // keeps the empty collection left by the Clear above.
                            situation.HypotheseEnCours.ResultatHypothese = resultatHypotheseEnCours;
                        }

                        #endregion Resultat Hypotheses

                        #region Typage situations
                        // Stores the saved situation in the study slot matching its type, as in
                        // the results helper.
                        if (situation.HypotheseEnCours.TypeSituation != null)
                            switch (situation.HypotheseEnCours.TypeSituation)
                            {
                                case ETypesSituation.ACTUELLE:
                                    etude.SituationActuelle = situation;
                                    break;
                                case ETypesSituation.OPTIMISEE:
                                    etude.SituationOptimisee = situation;
                                    break;
                                case ETypesSituation.COMPAREE:
                                    etude.SituationComparee = situation;
                                    break;
                                case ETypesSituation.COMPAREEOPTIMISEE:
                                    etude.SituationCompareeOptimisee = situation;
                                    break;
                            }
                        #endregion
                    }
                    #endregion Sauvegarde des nouvelle reponse (modifiees) et des nouvelles hypotheses

                    #region Sauvegarde des tableaux de l'etude

                    // Uses the same detach, save and reattach steps as the table helper, but saves
                    // right after each table so its Id is set before its lines reference it.
                    if (tableaux != null)
                    {
                        foreach (var tableau in tableaux)
                        {
                            var lignes = new List<ElementLigne>(tableau.ElementLignes);
                            tableau.ElementLignes.Clear();

                            tableau.IdEtude = etude.Id;
                            unitOfWork.TableauRapport.AddEntity(tableau);
                            unitOfWork.Complete();

                            var valeurLigneASave = new List<ValeurLigne>();

                            foreach (var ligne in lignes)
                            {
                                var valeurs = new List<ValeurLigne>();
                                if (ligne.ValeurLignes != null)
                                {
                                    valeurs = new List<ValeurLigne>(ligne.ValeurLignes);
                                    ligne.ValeurLignes.Clear();
                                }

                                ligne.IdTableauRapport = tableau.Id;
                                unitOfWork.ElementLigne.AddEntity(ligne);
                                ligne.ValeurLignes = valeurs;
                                valeurLigneASave.AddRange(valeurs);
                            }

                            // All values of one table's lines are added in one call and saved
                            // together.
                            unitOfWork.ValeurLigne.AddRangeEntities(valeurLigneASave);
                            unitOfWork.Complete();

                            tableau.ElementLignes = lignes;
                        }
                    }

                    #endregion Sauvegarde des tableaux de l'etude

                    // Commits everything saved since BeginTransaction; the in-memory updates below
                    // run only after a successful commit.
                    contextTransaction.Commit();

                    // The study's hypothesis list becomes the hypotheses saved in this call.
                    if (hypotheses != null && hypotheses.Any())
                    {
                        etude.Hypothese = hypotheses;
                    }

                    // The study's answers are rebuilt from the modified answers plus the answers
                    // of the current situation's hypothesis. For example, 3 modified answers and 5
                    // hypothesis answers give a list of 8.
                    if (reponses != null && reponses.Any())
                    {
                        var reponsesEtude = reponses.ToList();
                        reponsesEtude.AddRange(etude.SituationActuelle.HypotheseEnCours.Reponses.ToList());
                        etude.Reponses = new ObservableCollection<Reponse>(reponsesEtude);
                    }

                    // Puts the client back on the study and replaces any cached study with the
                    // same Id in that client's study list, so the cache shows the saved version.
                    // If no cached copy exists, the study is simply added.
                    etude.IdClientNavigation = clientEnCours;
                    foreach (var cl in ListeClientsWithEtudes.Where(x => x.Key == clientEnCours.Id))
                    {
                        if (cl.Value.Etude.Any(obj => obj.Id == etude.Id))
                        {
                            var oldetude = cl.Value.Etude.First(obj => obj.Id == etude.Id);
                            cl.Value.Etude.Remove(oldetude);
                        }
                        cl.Value.Etude.Add(etude);
                    }

                    // Success is tracked with the elapsed seconds before ret is set.
                    App.InsightHelper.TrackEvent(new EventTelemetry("DataService/SauvegarderEtude"), stopwatch.Elapsed.TotalSeconds);
                    ret = true;
                }
                catch (Exception e)
                {
                    // Undoes every save made in the transaction, then logs the exception and
                    // reports it as non-fatal. The in-memory study may already have been altered
                    // by the steps that ran before the failure.
                    contextTransaction?.Rollback();
                    LogHelper.MessageWarning(string.Format("{1}{0}", Environment.NewLine,
                        $"-- Exception générale - lors de la création de l'UnitOfWork --")
                        + e + e.Message + Environment.NewLine + e.StackTrace);
                    App.InsightHelper.TrackNonFatalExceptions(e);
                    ret = false;
                }

                // The local unit of work is disposed when this return leaves the using block.
                return ret;
            }
        }
        #endregion Sauvegarde Etude SREM

        #endregion Méthodes
    }
}
