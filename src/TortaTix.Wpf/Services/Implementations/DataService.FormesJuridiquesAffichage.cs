/*
 * Provides the desktop tool's data access by opening a short-lived UnitOfWork per call and closing
 * it before returning, so no database context is shared between methods. Writes follow one of two
 * patterns: a repository call followed by Complete, or, for the cover image only, an explicit
 * transaction around that pair. Reads finish their queries inside the using block with ToList or
 * FirstOrDefault, because the context is disposed right after. Step checkmarks travel as nullable
 * booleans in the code and as 1, 0 or null in the store, and a single pair of methods converts
 * between the two forms.
 */
using TortaTix.Wpf.Datas.Core;
using TortaTix.Wpf.Helpers;
using TortaTix.Wpf.Properties;
using TortaTix.Wpf.Services.Interfaces;
using Welvovo.Model.Entity;
using Microsoft.EntityFrameworkCore;
using Microsoft.EntityFrameworkCore.Storage;
using Newtonsoft.Json;
using Syncfusion.DocIO;
using Syncfusion.DocIO.DLS;
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Linq;
using System.Windows;
using Clipboard = System.Windows.Clipboard;

namespace TortaTix.Wpf.Services.Implementations
{
    public sealed partial class DataService : IDataService
    {
        /// <summary>
        /// Read once from application settings when the type is first used, so changing the setting
        /// later in the session does not update this value.
        /// </summary>
        private static string UrlMajInfos = Settings.Default.FileInfosPath;

        public delegate void SendMessageDelegate(string message);

        #region private methods

        /// <summary>
        /// Deletes the stored rows for a fixed set of question codes and removes the matching items
        /// from the caller's collection. Items with any other code stay in both places. Errors are
        /// logged and swallowed, not rethrown, so callers get no signal that the delete failed.
        /// </summary>
        public void SupprimerReponsesRachat(ObservableCollection<ReponseHypothese> reponses)
        {
            try
            {
                // Items to drop are collected here and removed after the loop, because removing
                // from the ObservableCollection while enumerating it with foreach would throw.
                var listeAsupprimer = new List<ReponseHypothese>();

                using (var db = new UnitOfWork())
                {
                    foreach (var rep in reponses)
                    {
                        switch (rep.CodeQuestion)
                        {
                            case 1469:
                            case 1472:
                            case 1473:
                            case 1724:
                            case 1811:
                            case 1883:
                            case 1884:
                            case 1885:
                            case 1886:
                            case 1887:
                            case 1888:
                            case 1889:
                            case 1890:
                            case 1891:
                            case 1892:
                            case 1893:
                            case 1894:
                            case 1895:
                            case 1896:
                            case 1897:
                            case 1898:
                            case 1899:
                            case 1900:
                            case 1901:
                            case 1904:
                            case 1905:
                            case 1906:
                            case 1907:
                            case 1909:

                                // An item is removed from the collection even when no stored row
                                // exists, for example an answer that was never saved. Only rows
                                // that are found get a Delete call.
                                var repositoryReponseEntity = db.Reponse.FindReponse(rep.Id);

                                listeAsupprimer.Add(rep);

                                if (repositoryReponseEntity != null)
                                {
                                    db.Reponse.Delete(repositoryReponseEntity);
                                }

                                break;
                            default:
                                break;
                        }
                    }
                    // All deletes go in one Complete call, after the whole collection has been
                    // walked.
                    db.Complete();
                    listeAsupprimer.ForEach(rep => reponses.Remove(rep));
                }
            }
            catch (Exception ex)
            {
                LogHelper.MessageInfo("Erreur dans DataService.cs -  public void SupprimerReponsesRachat(List<Reponse> reponses, Etude etude)");
                LogHelper.MessageError(ex);
            }
        }

        /// <summary>
        /// Passes the whole list to the repository in one UpdateRange call and saves it once.
        /// Unlike the delete above, a failure is logged and then rethrown to the caller.
        /// </summary>
        public void SauvegarderReponsesEtude(List<Reponse> reponses)
        {
            using (UnitOfWork _unitOfWorkSauvegarde = new UnitOfWork())
            {
                try
                {
                    _unitOfWorkSauvegarde.Reponse.UpdateRange(reponses);
                    _unitOfWorkSauvegarde.Complete();
                }
                catch (Exception ex)
                {
                    LogHelper.MessageError(ex);
                    throw;
                }
            }
        }

        #endregion //private methods

        #region interface methods

        #region avis courtier

        /// <summary>
        /// Does nothing when the path is unchanged, so no transaction is opened for a value that is
        /// already set. Otherwise it sets the user's path, then updates and saves inside a
        /// transaction taken from the client repository's context.
        /// </summary>
        public void SauvegarderImageDeGarde(User user, string path)
        {
            if (user.PathImageDeGarde != path)
            {
                IDbContextTransaction transaction = null;
                using (var db = new UnitOfWork())
                {
                    transaction = db.Client.basewelvovoContext.Database.BeginTransaction();
                    try
                    {
                        user.PathImageDeGarde = path;
                        db.User.Update(user);
                        db.Complete();
                        transaction.Commit();
                    }
                    catch (DbUpdateConcurrencyException)
                    {
                        // On a concurrency conflict the user is reloaded from the store and the
                        // new path is applied again on top of the fresh values before the commit.
                        transaction.Rollback();
                        transaction.Dispose();
                        db.User.Reload(user);
                        user.PathImageDeGarde = path;
                        db.User.Update(user);
                        transaction = db.Client.basewelvovoContext.Database.BeginTransaction();
                        db.Complete();
                        transaction.Commit();
                    }
                    catch (Exception ex)
                    {
                        // Any other error rolls back, is logged and is rethrown. The user object
                        // still holds the new path, since it was assigned before the save was
                        // attempted.
                        transaction.Rollback();
                        LogHelper.MessageError(ex);
                        throw;
                    }
                }
            }
        }

        public Notation GetNotationByUserAndMission(int userId, int mission)
        {
            using (var db = new UnitOfWork())
            {
                return db.Notation.GetNotationByUserAndMission(userId, mission);
            }
        }

        /// <summary>
        /// Whether this adds or updates is decided by the repository's AddOrUpdate. This method
        /// only saves the result.
        /// </summary>
        public void SauvegarderNotation(Notation notation)
        {
            using (var db = new UnitOfWork())
            {
                db.Notation.AddOrUpdate(notation);
                db.Complete();
            }
        }

        #endregion avis courtier

        #region Forme juridique bis
        /// <summary>
        /// Returns null when the repository finds no pairing of this legal form and tax regime.
        /// </summary>
        public FormeJuridiqueTypeReponsesList GetFormeJuridiqueEtRegimeFiscal(int idFormeJuridique, long trlRegimeFiscal)
        {
            FormeJuridiqueTypeReponsesList formeJuridiqueTypeReponse = null;
            using (var db = new UnitOfWork())
            {
                formeJuridiqueTypeReponse = db.FormeJuridiqueTypeReponseList.GetFormeJuridiqueEtRegimeFiscal(idFormeJuridique, trlRegimeFiscal);
            }
            return formeJuridiqueTypeReponse;
        }

        /// <summary>
        /// The Include calls load the legal form, its own list entry and its tax regime entry in
        /// the same query. Those navigations are therefore already filled when the context is
        /// disposed at the end of the using block.
        /// </summary>
        public List<FormeJuridiqueTypeReponsesList> FormesJuridiquesAvecRegimeFiscauxById(int idFormeJuridique)
        {
            using (var db = new UnitOfWork())
            {
                return db.FormeJuridiqueTypeReponseList.basewelvovoContext.FormeJuridiqueTypeReponsesList
                 .Where(formeJuridique => formeJuridique.IdFormeJuridique == idFormeJuridique)
                 .Include(u => u.ObjFormeJuridique)
                 .Include(u => u.ObjFormeJuridiqueTypeReponsesList)
                 .Include(u => u.ObjRegimeFiscalTypeReponsesList)
                 .ToList();
            }
        }

        /// <summary>
        /// Matches on the position inside the legal-form list, not on the legal form's id. Returns
        /// null when nothing matches, and the first match when several rows share the value.
        /// </summary>
        public FormeJuridiqueTypeReponsesList FormesJuridiquesAvecRegimeFiscauxByIdDeListeFormeJuridique(int idDansLaListeFormeJuridique)
        {
            using (var db = new UnitOfWork())
            {
                return db.FormeJuridiqueTypeReponseList.basewelvovoContext.FormeJuridiqueTypeReponsesList
                 .Where(formeJuridique => formeJuridique.IdDansLaListeFormeJuridique == idDansLaListeFormeJuridique)
                 .Include(u => u.ObjFormeJuridique)
                 .Include(u => u.ObjFormeJuridiqueTypeReponsesList)
                 .Include(u => u.ObjRegimeFiscalTypeReponsesList)
                 .FirstOrDefault();
            }
        }

        /// <summary>
        /// Loads every pairing with the same three navigations as the by-id query, so results from
        /// either method can be handled the same way.
        /// </summary>
        public List<FormeJuridiqueTypeReponsesList> AllFormeJuridiqueEtRegimeFiscal()
        {
            using (var db = new UnitOfWork())
            {
                return db.FormeJuridiqueTypeReponseList.basewelvovoContext.FormeJuridiqueTypeReponsesList
                                  .Include(fj => fj.ObjFormeJuridique)
                                  .Include(fj => fj.ObjFormeJuridiqueTypeReponsesList)
                                  .Include(fj => fj.ObjRegimeFiscalTypeReponsesList)
                                  .ToList();
            }
        }

        public FormeJuridique GetFormeJuridiqueByAcronyme(string acronyme)
        {
            using (var db = new UnitOfWork())
            {
                return db.FormeJuridique.GetFormeJuridiqueByAcronyme(acronyme);
            }
        }

        public FormeJuridique GetFormeJuridiqueById(int id)
        {
            using (var db = new UnitOfWork())
            {
                // The lookup by id goes through the repository method that also fetches the
                // possible tax regimes. The lookup by acronym above uses a different repository
                // method.
                return db.FormeJuridique.GetFormeJuridiqueAvecRegimeFiscauxPossique(id);
            }
        }

        public List<FormeJuridique> GetAllFormesJuridiques()
        {
            using (var db = new UnitOfWork())
            {
                return db.FormeJuridique.GetAllFormesJuridiques().ToList();
            }
        }

        public List<SpecificitesParFormeJuridique> GetSpecificiteParFormeJuridiques(int idFormeJuridique)
        {
            using (var db = new UnitOfWork())
            {
                return db.SpecificitesParFormeJuridique.GetSpecificitesByFormeJuridique(idFormeJuridique).ToList();
            }
        }


        #endregion Forme juridique

        #region Choix Casse pour 3 ecrans
        /// <summary>
        /// Finds the display choice saved for one user on one screen, keyed by the screen name
        /// string.
        /// </summary>
        public ChoixAffichageUser GetChoixAffichageUserByUserAndEcran(int userId, string NomEcran)
        {
            using (var db = new UnitOfWork())
            {
                return db.ChoixAffichageUser.GetChoixAffichageUserByUserAndEcran(userId, NomEcran);
            }
        }

        public void SauvegarderChoixAffichageUser(ChoixAffichageUser choixAffichageUser)
        {
            using (var db = new UnitOfWork())
            {
                db.ChoixAffichageUser.AddOrUpdate(choixAffichageUser);
                db.Complete();
            }
        }
        #endregion Choix Casse pour 3 ecrans

        #region Navigation Horizontale - Coche

        /// <summary>
        /// Converts the stored checkmark into three states: 1 gives true, 0 gives false, and null,
        /// any other value or no row at all gives null. Only the first matching row is read. The
        /// query does not track entities because nothing is written back.
        /// </summary>
        public bool? GetCocheForStepItem(long idEtude, int idStep, string codeEcran)
        {
            using (var db = new UnitOfWork())
            {
                var coches = db.StepItemCocheRepository.FindWithoutTracking(stepcoche => stepcoche.IdStep == idStep && stepcoche.IdEtude == idEtude && stepcoche.CodeEcran == codeEcran);
                bool? resutat = null;
                if (coches != null && coches.Any())
                {
                    switch (coches.First().Coche)
                    {
                        case 1:
                            resutat = true;
                            break;
                        case 0:
                            resutat = false;
                            break;
                        default:
                            break;
                    }
                }
                return resutat;
            }
        }

        /// <summary>
        /// Sauvegarde la valeur de la coche (check) pour l'étape de l'écran de l'étude
        /// </summary>
        public bool SaveStepItemCoche(long idEtude, int idStep, string codeEcran, bool? cocheValue)
        {
            using (var db = new UnitOfWork())
            {
                // The reverse of the read mapping: true is stored as 1, false as 0, and null
                // clears the stored value to null.
                int? bdValueCoche = null;
                if (cocheValue.HasValue && cocheValue.Value == true)
                {
                    bdValueCoche = 1;
                }
                else if (cocheValue.HasValue && cocheValue.Value == false)
                {
                    bdValueCoche = 0;
                }

                // This lookup uses the tracking Find, so the row it returns can be changed and
                // passed to Update within the same context. When no row exists for this study,
                // step and screen, a new one is added, which makes this an upsert.
                var curStep = db.StepItemCocheRepository.Find(op => op.IdEtude.Equals(idEtude) && op.IdStep.Equals(idStep) && op.CodeEcran.Equals(codeEcran)).FirstOrDefault();
                if (curStep != null)
                {
                    curStep.Coche = bdValueCoche;
                    db.StepItemCocheRepository.Update(curStep);
                }
                else
                {
                    var newStep = new StepItemCoche
                    {
                        IdEtude = idEtude,
                        IdStep = idStep,
                        CodeEcran = codeEcran,
                        Coche = bdValueCoche
                    };
                    db.StepItemCocheRepository.AddEntity(newStep);
                }
                db.Complete();
                // The method always returns true once Complete succeeds. Database errors are not
                // caught here and reach the caller.
                return true;
            }
        }

        #endregion Navigation Horizontale - Coche               

        #region PlaceTest Retraite

        public List<TableauRapport> GetTableauRapportByIdEtude(long idEtude)
        {
            List<TableauRapport> result = null;
            using (var db = new UnitOfWork())
            {
                // The list is taken inside the using block and returned after the unit of work is
                // disposed.
                result = db.TableauRapport.GetTableauRapportByIdEtude(idEtude);
            }
            return result;
        }

        #endregion PlaceTest Retraite

        #region Visibilité CTA

        public Visibility GetCTAVisibility()
        {
            // Only a status equal to false collapses the call-to-action. Every other result makes
            // it visible.
            if (GetCTAStatus() == false)
            {
                return Visibility.Collapsed;
            }
            return Visibility.Visible;
        }

        #endregion Fin CTA Casse
        #endregion //interface methods
    }
}
