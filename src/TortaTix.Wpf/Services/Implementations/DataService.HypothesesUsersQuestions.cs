/*
 * Deletes a scenario (Hypothese) together with its documents, answers, career years and result
 * items with their rubriques inside one database transaction. It also offers short read and write
 * operations on result items, rubriques, users, installed software and questionnaire screens.
 * Every public method opens its own UnitOfWork in a using block, so each call has its own unit of
 * work, disposed before the method returns. The SauvegarderUser and SauvegarderLogiciel overloads
 * that take a UnitOfWork reuse the caller's instance instead. The deleting methods log failures
 * and send them to telemetry rather than rethrowing, so callers learn of a failure only through a
 * false return, or not at all.
 */
using Welvovo.Model.Entity;
using Welvovo.Shared.Utils.RIS;
using Microsoft.EntityFrameworkCore;
using Microsoft.EntityFrameworkCore.Query;
using TortaTix.Wpf.Datas.Core;
using TortaTix.Wpf.Helpers;
using TortaTix.Wpf.Services.Interfaces;
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Linq;
using System.Threading.Tasks;
using System.Windows;

namespace TortaTix.Wpf.Services.Implementations
{
    public sealed partial class DataService : IDataService
    {
        #region Hypothèses

        /// <summary>
        /// Removes the scenario and every row hanging off it, children before parents, and returns
        /// true only when the commit and the cache lookup after it finish; any exception goes to
        /// the catch, is logged and tracked, and the method returns false.
        /// </summary>
        public bool SupprimerHypotheseInTransaction(Hypothese hypothese)
        {
            // on cherche dans le cache l'identifiant du client,
            // recupérer depuis la table des Hypotheses, car une fois supprime elle n'est plus présente 
            // donc on ne peut plus le récupérer a ce moment là

            bool isSucceed = false;

            #region Identifiant Client par Id Etude 

            var idClient = hypothese.IdClient;

            #endregion Identifiant Client par Id Etude 


            using (var unitOfWork = new UnitOfWork())
            {
                try
                {
                    // Every Complete call below runs inside this one transaction, so the many
                    // intermediate saves are kept or discarded together.
                    unitOfWork.Hypothese.BasewelvovoContext.Database.BeginTransaction();

                    // A null collection and an empty one are both skipped; the conditional keeps
                    // Any from being called on null.
                    if ((hypothese.Document != null ? hypothese.Document.Any() : false))
                    {
                        foreach (var doc in hypothese.Document)
                        {
                            // Navigation references are set to null before Delete so the document
                            // is removed on its own, without its client, study or scenario objects
                            // attached to it.
                            doc.IdClientNavigation = null;
                            doc.IdEtudeNavigation = null;
                            doc.IdHypotheseNavigation = null;
                            unitOfWork.Document.Delete(doc);
                            // Each deletion is saved as soon as it is issued, still inside the
                            // open transaction.
                            unitOfWork.Complete();
                        }

                        // Dropping the collection once its rows are deleted keeps the final Delete
                        // of the scenario from meeting these children again.
                        hypothese.Document = null;
                    }

                    // Answers follow the same pattern as documents, with the question navigation
                    // cleared as well.
                    if ((hypothese.Reponses != null ? hypothese.Reponses.Any() : false))
                    {
                        foreach (var rep in hypothese.Reponses)
                        {
                            rep.CodeQuestionNavigation = null;
                            rep.IdClientNavigation = null;
                            rep.IdEtudeNavigation = null;
                            rep.IdHypotheseNavigation = null;

                            unitOfWork.Reponse.Delete(rep);
                            unitOfWork.Complete();
                        }

                        hypothese.Reponses = null;
                    }

                    if ((hypothese.AnneeCarrieres != null ? hypothese.AnneeCarrieres.Any() : false))
                    {
                        foreach (var annneeCarriere in hypothese.AnneeCarrieres)
                        {
                            // For these reference navigations default is null, so the five links,
                            // including both regime references, are cleared before each career
                            // year is deleted.
                            annneeCarriere.IdHypotheseNavigation = default;
                            annneeCarriere.IdClientNavigation = default;
                            annneeCarriere.IdEtudeNavigation = default;
                            annneeCarriere.IdRegimeNavigation = default;
                            annneeCarriere.IdRegimeRattachementAutreSituationNavigation = default;

                            unitOfWork.AnneeCarriere.Delete(annneeCarriere);
                            unitOfWork.Complete();
                        }

                        hypothese.AnneeCarrieres = null;
                    }

                    // Results are removed in two levels: each result's rubriques first, then the
                    // result itself; the ResultatHypothese collection is only cleared further
                    // down.
                    if ((hypothese.ResultatHypothese != null ? hypothese.ResultatHypothese.Any() : false))
                    {
                        foreach (var resultatHypothese in hypothese.ResultatHypothese)
                        {
                            // Rubriques must go before their parent result, each saved
                            // individually.
                            if (resultatHypothese.Rubrique != null ? resultatHypothese.Rubrique.Any() : false)
                            {
                                foreach (var rubrique in resultatHypothese.Rubrique)
                                {
                                    rubrique.IdResultatHypotheseNavigation = null;
                                    unitOfWork.Rubrique.Delete(rubrique);
                                    unitOfWork.Complete();

                                }
                            }
                            // The collection is set to null even when it was already null or
                            // empty.
                            resultatHypothese.Rubrique = null;

                            resultatHypothese.IdHypotheseNavigation = null;
                            resultatHypothese.IdUtilisateurModificationNavigation = null;

                            unitOfWork.ResultatHypothese.Delete(resultatHypothese);
                            unitOfWork.Complete();
                        }
                    }


                    // All navigations and child collections of the scenario are cleared, including
                    // ResultatsContratSupp, which is not deleted above, so Delete acts on the
                    // scenario row alone.
                    hypothese.IdUtilisateurModificationNavigation = null;
                    hypothese.IdEtudeNavigation = null;
                    hypothese.IdClientNavigation = null;

                    hypothese.ResultatHypothese = null;
                    hypothese.Document = null;

                    hypothese.Reponses = null;
                    hypothese.ResultatsContratSupp = null;
                    hypothese.AnneeCarrieres = null;


                    unitOfWork.Hypothese.Delete(hypothese);

                    unitOfWork.Complete();
                    // The commit is reached only when every earlier save succeeded; any throw
                    // before this line jumps to the catch.
                    unitOfWork.Hypothese.BasewelvovoContext.Database.CommitTransaction();

                    //Suppression de l'hypothèse du cache pour éviter une erreur a la modification des travaux
                    if (ListeClientsWithEtudes[idClient].Etude.SelectMany(et => et.Hypothese).Any(hyp => hyp.Id == hypothese.Id))
                    {
                        var Hypotheseafficher = ListeClientsWithEtudes[idClient].Etude.SelectMany(et => et.Hypothese).First(hyp => hyp.Id == hypothese.Id);
                        var etudeCache = ListeClientsWithEtudes[idClient].Etude.First(et => et.Hypothese.Any(hyp => hyp.Id == hypothese.Id));
                        etudeCache.Hypothese.Remove(Hypotheseafficher);
                    }

                    // Reached only after the commit and the cache lookup above, so true means both
                    // completed without an exception.
                    isSucceed = true;
                }
                catch (Exception ex)
                {
                    // The rollback is followed by a warning that holds the exception message and
                    // stack trace, separated by line breaks, and by a non-fatal telemetry event.
                    unitOfWork.Etude.basewelvovoContext.Database.RollbackTransaction();
                    LogHelper.MessageWarning(string.Format("-- Rollback de la transaction --{0}{1}{0}{2}", Environment.NewLine, ex.Message, ex.StackTrace));
                    App.InsightHelper.TrackNonFatalExceptions(ex);
                }
            }
            return isSucceed;
        }

        /// <summary>
        /// Delegates to the repository and returns the entity after the unit of work has been
        /// disposed.
        /// </summary>
        public ResultatHypothese GetResultatHypothese(int idResultat)
        {
            ResultatHypothese resultat;
            using (var unitOfWork = new UnitOfWork())
            {
                resultat = unitOfWork.ResultatHypothese.GetResultatHypothese(idResultat);
            }

            return resultat;
        }

        /// <summary>
        /// Permet de récupérer tous les résultats des hypothèses de toutes les études
        /// </summary>
        /// <returns> Tous les résultats des hypothèses de toutes les études</returns>
        public ObservableCollection<ResultatHypothese> GetAllResultatsHypothese()
        {
            using (var unitOfWork = new UnitOfWork())
            {
                // The collection is built while the unit of work is still open, so the data is
                // read before disposal.
                return new ObservableCollection<ResultatHypothese>(unitOfWork.ResultatHypothese.GetAll());
            }
        }

        /// <summary>
        /// Permet de récupérer les résultats des hypothèses en fonction des paramètres
        /// </summary>
        /// <param name="etude">Etude concernee </param>
        /// <param name="hypothese">Hypothese concernee</param>
        /// <returns>Les résultats des hypothèses en fonction des paramètres</returns>
        public ObservableCollection<ResultatHypothese> GetResultatHypotheses(Etude etude, Hypothese hypothese = null)
        {
            ObservableCollection<ResultatHypothese> resultats;
            // Both branches make the same repository call; when the scenario is null, the
            // repository receives the study alone with a null scenario.
            if (hypothese is null)
            {
                using (var unitOfWork = new UnitOfWork())
                {
                    resultats = new ObservableCollection<ResultatHypothese>(unitOfWork.ResultatHypothese.GetResultatsHypotheses(etude, null));
                }
            }
            else
            {
                using (var unitOfWork = new UnitOfWork())
                {
                    resultats = new ObservableCollection<ResultatHypothese>(unitOfWork.ResultatHypothese.GetResultatsHypotheses(etude, hypothese));
                }
            }

            return resultats;
        }

        /// <summary>
        /// All results are added first and then saved in one CompleteAsync, and both steps are
        /// awaited before the unit of work is disposed; an empty sequence adds nothing.
        /// </summary>
        public async Task SauvegarderResultatHypothese(IEnumerable<ResultatHypothese> resultatHypotheses)
        {
            using (var unitOfWork = new UnitOfWork())
            {
                await unitOfWork.ResultatHypothese.AddRangeAsync(resultatHypotheses);
                await unitOfWork.CompleteAsync();
            }
        }

        /// <summary>
        /// Each rubrique is stamped with the parent's Id before AddOrUpdate, so the result must
        /// already carry its database Id; all changes are saved in a single Complete, and a null
        /// Rubrique collection throws in the foreach.
        /// </summary>
        public void SauvegarderRubriques(ResultatHypothese resultatHypothese)
        {
            using (var unitOfWork = new UnitOfWork())
            {
                foreach (var rubrique in resultatHypothese.Rubrique)
                {
                    rubrique.IdResultatHypothese = resultatHypothese.Id;
                    unitOfWork.Rubrique.AddOrUpdate(rubrique);
                }
                unitOfWork.Complete();
            }
        }

        /// <summary>
        /// Sauvegarde d'une rubrique par son identifiant
        /// </summary>
        /// <param name="resultatHypotheseEnCours">Résultat d'hypothèse en cours</param>
        /// <param name="id">Identifiant de la rubrique à sauvegarder</param>
        public void SauvegarderRubriqueById(ResultatHypothese resultatHypotheseEnCours, int id)
        {
            using (var unitOfWork = new UnitOfWork())
            {
                // First throws when no rubrique with this id is in the in-memory collection; only
                // that rubrique is saved, and its IdResultatHypothese is not set here.
                var rubrique = resultatHypotheseEnCours.Rubrique.First(rub => rub.Id == id);
                unitOfWork.Rubrique.AddOrUpdate(rubrique);
                unitOfWork.Complete();
            }
        }

        /// <summary>
        /// Supprimer des résultats d'hypothèse existants avec leurs rubriques associées
        /// </summary>
        /// <param name="resultatHypotheses"></param>
        public void SupprimerResultatHypotheseAvecRubriques(IEnumerable<ResultatHypothese> resultatHypotheses)
        {
            try
            {
                using (var unitOfWork = new UnitOfWork())
                {
                    var rubriques = new List<Rubrique>();

                    foreach (var rh in resultatHypotheses)
                    {
                        // One query per result; the matches from every result are gathered into
                        // one list before the single DeleteRange.
                        rubriques.AddRange(unitOfWork.Rubrique.Find(obj => obj.IdResultatHypothese == rh.Id));
                    }

                    unitOfWork.Rubrique.DeleteRange(rubriques);

                    // The results to delete are looked up through this unit of work by comparing
                    // them with the objects passed in.
                    var resultatHypothesesToDelete = unitOfWork.ResultatHypothese.Find(obj => resultatHypotheses.Contains(obj));
                    unitOfWork.ResultatHypothese.DeleteRange(resultatHypothesesToDelete);
                    unitOfWork.Complete();
                }
            }
            catch (Exception ex)
            {

                LogHelper.MessageWarning(string.Format("-- Rollback de la transaction --{0}{1}{0}{2}", Environment.NewLine, ex.Message, ex.StackTrace));
                App.InsightHelper.TrackNonFatalExceptions(ex);
            }
        }

        /// <summary>
        /// Supprimer un résultat d'hypothèse existant avec ses rubriques associées
        /// </summary>
        /// <param name="resultatHypothese"></param>
        /// <returns></returns>
        public bool SupprimerUnResultatHypotheseAvecRubriques(ResultatHypothese resultatHypothese)
        {
            try
            {
                using (var unitOfWork = new UnitOfWork())
                {
                    unitOfWork.ResultatHypothese.basewelvovoContext.Database.BeginTransaction();
                    unitOfWork.Rubrique.DeleteRange(resultatHypothese.Rubrique);
                    unitOfWork.ResultatHypothese.Delete(resultatHypothese);
                    unitOfWork.Complete();
                    unitOfWork.ResultatHypothese.basewelvovoContext.Database.CommitTransaction();
                    return true;
                }
            }
            catch (Exception ex)
            {
                using (var unitOfWork = new UnitOfWork())
                {
                    unitOfWork.ResultatHypothese.basewelvovoContext.Database.CurrentTransaction?.Rollback();
                }

                LogHelper.MessageWarning(string.Format("-- Rollback de la transaction --{0}{1}{0}{2}", Environment.NewLine, ex.Message, ex.StackTrace));
                App.InsightHelper.TrackNonFatalExceptions(ex);
            }

            return false;
        }

        /// <summary>
        /// Récupérer une rubrique par son identifiant
        /// </summary>
        /// <param name="idRubrique">Identifiant de la rubrique</param>
        /// <returns>Rubrique correspondante</returns>
        public Rubrique GetRubrique(int idRubrique)
        {
            using (var unitOfWork = new UnitOfWork())
            {
                return unitOfWork.Rubrique.Get(idRubrique);
            }
        }

        /// <summary>
        /// Both the rubrique id and the parent result id must match; FirstOrDefault yields null
        /// when nothing matches.
        /// </summary>
        public Rubrique GetRubriqueByResultatHypotheseId(int idRubrique, long idRh)
        {
            using (var unitOfWork = new UnitOfWork())
            {
                return unitOfWork.Rubrique.Find(rub => rub.Id == idRubrique && rub.IdResultatHypothese == idRh).FirstOrDefault();
            }
        }

        /// <summary>
        /// Récupérer les rubriques par l'identifiant du résultat hypothèse
        /// </summary>
        /// <param name="idResultatHypothese">Identifiant du résultat d'hypothèse</param>
        /// <returns>Liste des rubriques correspondantes</returns>
        public List<Rubrique> GetRubriques(long idResultatHypothese)
        {
            List<Rubrique> rubriques;
            using (var unitOfWork = new UnitOfWork())
            {
                // Read without tracking and materialised with ToList before disposal; the list is
                // empty when the result has no rubriques.
                rubriques = unitOfWork.Rubrique.FindWithoutTracking(rub => rub.IdResultatHypothese == idResultatHypothese).ToList();
            }

            return rubriques;
        } 

        #endregion

        #region User
        /// <summary>
        /// Récupérer la liste des utilisateurs
        /// </summary>
        /// <returns></returns>
        public ObservableCollection<User> GetUsers()
        {
            // After loading, each user gets a display title made of the upper-cased last name
            // followed by the first name, e.g. Nom "nom" and Prenom "Prenom" give "NOM Prenom"; a
            // null Nom throws at ToUpper.
            IEnumerable<User> users;
            using (var unitOfWork = new UnitOfWork())
            {
                users = unitOfWork.User.GetUsers();
            }

            users.ToList().ForEach(user => user.BigTitre = $"{user.Nom.ToUpper()} {user.Prenom}");

            return new ObservableCollection<User>(users);
        }
        /// <summary>
        /// Récupérer un utilisateur
        /// </summary>
        /// <param name="user">L'utilisateur a récupérer</param>
        /// <returns>L'utilisateur</returns>
        public User GetUser(User user)
        {
            using (var unitOfWork = new UnitOfWork())
            {
                return unitOfWork.User.GetUser(user);
            }
        }
        /// <summary>
        /// Vérifier l'existance d'un utilisateur
        /// </summary>
        /// <param name="login">L'identifiant de l'utilisateur</param>
        /// <param name="mdp">Le mot de passe de l'utilisateur</param>
        /// <param name="mdpMemorise">Le mot de passe mémorisé</param>
        /// <param name="SaveMdp">Etat indicateur de la sauvegarde du mot de passe</param>
        /// <returns>Un utilisateur s'il existe , null sinon</returns>
        public User GetUserIfExist(string login, string mdp, string mdpMemorise = "", bool SaveMdp = false)
        {
            // The first user whose login matches and whose stored hash passes
            // EncryptHelper.ValidatePassword is returned. Thanks to the && short-circuit,
            // validation runs only for matching logins. mdpMemorise and SaveMdp are only
            // forwarded, and null is returned when nothing matches or when any exception occurs.
            try
            {
                User user = null;
                using (var unitOfWork = new UnitOfWork())
                {
                    user = unitOfWork.User.GetUsers().FirstOrDefault(
                        obj => obj.Login == login &&
                        EncryptHelper.ValidatePassword(mdp, obj.Mdp, mdpMemorise, SaveMdp)
                    );
                }

                return user;
            }
            catch (Exception exception)
            {
                App.InsightHelper.TrackNonFatalExceptions(exception);

                return null;
            }
        }

        /// <summary>
        /// Supprimer un utilisateur
        /// </summary>
        /// <param name="user">L'utilisateur à supprimer</param>
        public void SupprimerUser(User user)
        {
            // Only the user row is deleted here; the user's Logiciel rows are not touched by this
            // method.
            using (var unitOfWork = new UnitOfWork())
            {
                unitOfWork.User.Delete(user);
                unitOfWork.Complete();
            }
        }

        /// <summary>
        /// Sauvegarder un utilisateur
        /// </summary>
        /// <param name="user">L'utilisateur à sauvegarder</param>
        /// <param name="isLogicielSaved">Etat indiquant si le logiciel est sauvegardé</param>
        /// <param name="isPasswordModified">Etat indiquant si le mot de passe est modifié</param>
        public void SauvegarderUser(User user, bool isLogicielSaved, bool isPasswordModified = false)
        {
            // The software rows are rewritten before the user is saved, both on the same unit of
            // work; no transaction wraps the two steps, and each calls Complete on its own.
            using (var unitOfWork = new UnitOfWork())
            {
                if (isLogicielSaved)
                {
                    SauvegarderLogiciel(user, unitOfWork);
                }

                SauvegarderUser(user, unitOfWork, isPasswordModified);
            }
        }

        /// <summary>
        /// The flag is also set on the object passed in, so the caller's instance holds the new
        /// mode after the save.
        /// </summary>
        public void SaveIsDarkModeForUser(User user, bool isModeDark)
        {
            using (var unitOfWork = new UnitOfWork())
            {
                user.IsDarkMode = isModeDark;
                unitOfWork.User.AddOrUpdate(user);
                unitOfWork.Complete();
            }
        }

        /// <summary>
        /// The password is hashed only when the flag is set; otherwise Mdp is stored as it stands,
        /// and calling with true on a value that is already hashed would hash it a second time.
        /// </summary>
        public void SauvegarderUser(User user, UnitOfWork unitOfWork, bool isPasswordModified = false)
        {
            if (isPasswordModified)
            {
                user.Mdp = EncryptHelper.HashPassword(user.Mdp);
            }

            unitOfWork.User.AddOrUpdate(user);

            unitOfWork.Complete();
        }

        /// <summary>
        /// Sauvegarder les logiciels d'un utilisateur
        /// </summary>
        /// <param name="user"></param>
        /// <param name="unitOfWork"></param>
        public void SauvegarderLogiciel(User user, UnitOfWork unitOfWork)
        {
            foreach (var logiciel in unitOfWork.Logiciel.GetAll().Where(obj => obj.IdUtilisateur == user.Id))
            {
                unitOfWork.Logiciel.Delete(logiciel);
                unitOfWork.Complete();
            }

            foreach (var logiciel in user.Logiciel)
            {
                logiciel.IdUtilisateur = user.Id;
                logiciel.NombreRapportsMax = user.Logiciel.FirstOrDefault(log => log.Nom == logiciel.Nom)?.NombreRapportsMax ?? 0;
                unitOfWork.Logiciel.AddOrUpdate(logiciel); 

                unitOfWork.Complete();
            }
        }

        /// <summary>
        /// Returns the software rows of all users, not only those of one user.
        /// </summary>
        public ObservableCollection<Logiciel> GetLogociels()
        {
            IEnumerable<Logiciel> logiciels;
            using (var unitOfWork = new UnitOfWork())
            {
                logiciels = unitOfWork.Logiciel.GetAll();
            }

            return new ObservableCollection<Logiciel>(logiciels);
        } 

        #endregion

        #region Questions

        /// <summary>
        /// Récupérer la liste des questions
        /// </summary>
        /// <returns></returns>
        public List<Question> GetQuestions()
        {
            // Returns every question; the list is produced by the repository before the unit of
            // work is disposed.
            using (var unitOfWork = new UnitOfWork())
            {
                return unitOfWork.Question.GetAll();
            }
        }

        public Question GetQuestion(long codeQuestion)
        {
            using (var unitOfWork = new UnitOfWork())
            {
                return unitOfWork.Question.GetQuestion(codeQuestion);
            }
        }

        /// <summary>
        /// Récupération d'une catégorie de question par son identifiant
        /// </summary>
        /// <param name="idCategorie">Identifiant de catégorie</param>
        /// <returns>Catégorie de question correspondante</returns>
        public CategorieQuestion GetCategorieQuestion(int idCategorie)
        {
            using (var unitOfWork = new UnitOfWork())
            {
                return unitOfWork.CategorieQuestion.Get(idCategorie);
            }
        }

        /// <summary>
        /// Récupérer une liste d'écran de question en fonction du code d'écran
        /// </summary>
        /// <param name="codeEcran"></param>
        /// <returns></returns>
        public List<EcranQuestions> GetEcranQuestionsByCodeEcran(string codeEcran)
        {
            using (var unitOfWork = new UnitOfWork())
            {
                // The query stays deferred here, and the include method receives it by ref so that
                // it can replace it with a version that loads the categories.
                var ecranQuestions = unitOfWork.EcranQuestions.GetAllQueryable();
                unitOfWork.CategorieQuestion.IncludeCategorieForEcranQuestions(ref ecranQuestions);
                // The screen filter is added after the include, so the matching rows keep their
                // loaded category; ToList runs the query inside the using block, and the result is
                // empty when no screen has this code.
                ecranQuestions = ecranQuestions.Where(obj => obj.CodeEcran == codeEcran);
                return ecranQuestions.ToList();
            }
        }

        public EcranQuestions GetEcranById(long id)
        {
            using (var unitOfWork = new UnitOfWork())
            {
                return unitOfWork.EcranQuestions.Get(id);
            }
        }

        public List<EcranQuestions> GetEcranQuestionsByCategorieAndCodeEcran(int idCategorie, string codeEcran)
        {
            using (var unitOfWork = new UnitOfWork())
            {
                // Both the screen code and the category code must match; unlike
                // GetEcranQuestionsByCodeEcran, no category include is applied here.
                return unitOfWork
                    .EcranQuestions
                    .Find(eq => eq.CodeEcran == codeEcran && eq.CodeCategorie == idCategorie)
                    .ToList();
            }
        }

        /// <summary>
        /// Récupérer tous les écrans de question
        /// </summary>
        /// <returns></returns>
        public List<EcranQuestions> GetEcranQuestions()
        {
            // AddRange enumerates the query inside the using block, so every screen with its
            // category is read before the unit of work is disposed.
            var ecranQuestionsq = new List<EcranQuestions>();
            using (var unitOfWork = new UnitOfWork())
            {
                var ecranQuestions = unitOfWork.EcranQuestions.GetAllQueryable();
                unitOfWork.CategorieQuestion.IncludeCategorieForEcranQuestions(ref ecranQuestions);
                ecranQuestionsq.AddRange(ecranQuestions.AsEnumerable());
            }
            return ecranQuestionsq;
        }

        #endregion
    }
}
