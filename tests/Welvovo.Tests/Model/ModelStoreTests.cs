/*
 * Tests the Welvovo EF Core context against a new SQLite file for each test. The tests create the
 * schema, save clients, studies, answers, hypotheses, results and rubriques through the context
 * and the repositories, then read them back in a fresh context, so the values come from the file
 * and not from the change tracker. Each database test builds its own temporary path and deletes
 * the file in finally, whether the assertions pass or not. One test checks the property-change
 * event of Situation and uses no database.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using Microsoft.EntityFrameworkCore;
using TortaTix.Wpf.Datas;
using Welvovo.Model.Entity;
using Xunit;

namespace Welvovo.Tests.Model
{
    public class ModelStoreTests
    {
        /// <summary>
        /// A static constructor runs once, before the first test of the class, so the SQLite native
        /// binding is set before any context opens a connection.
        /// </summary>
        static ModelStoreTests()
        {
            SQLitePCL.raw.SetProvider(new SQLitePCL.SQLite3Provider_e_sqlite3());
        }

        // Client, User and Etude hold System.Windows.Visibility (PresentationCore): under Mono the stand-in in
        // stubs/PresentationCore is copied beside the tests.
        [Fact]
        public void ContextCreatesDatabaseAndReadsBackClientWithStudyAndAnswers()
        {
            // The "N" format gives 32 hex digits with no hyphens, so each test writes to its own
            // file and never sees rows left by another test.
            string dbPath = Path.Combine(Path.GetTempPath(), "welvovo-" + Guid.NewGuid().ToString("N") + ".sqlite");
            try
            {
                using (var db = new BaseWelvovoContext(dbPath, ""))
                {
                    // EnsureCreated returns true only when it had to build the database, which a
                    // new path always requires.
                    Assert.True(db.Database.EnsureCreated());
                    db.Question.Add(new Question { Code = 101, Libelle = "Année de naissance" });
                    db.Question.Add(new Question { Code = 102, Libelle = "Statut" });
                    var client = new Client { Nom = "Martin", Prenom = "Claire", DateDeNaissance = new DateTime(1965, 3, 14) };
                    db.Client.Add(client);
                    // Saving here lets the client's generated key be read from client.Id, which
                    // the study's IdClient takes just below.
                    db.SaveChanges();

                    var etude = new Etude { Libelle = "Retraite 2030", IdClient = client.Id, DateModification = new DateTime(2024, 5, 2) };
                    // The answers travel in the study's collection and are inserted by the same
                    // SaveChanges as the study; their codes match the two questions added above.
                    etude.Reponses.Add(new Reponse { CodeQuestion = 101, Valeur = "1965", IdClient = client.Id });
                    etude.Reponses.Add(new Reponse { CodeQuestion = 102, Valeur = "Cadre", IdClient = client.Id });
                    db.Etude.Add(etude);
                    db.SaveChanges();
                }

                // A second context tracks nothing, so Include and ThenInclude must load the study
                // and its answers from the file.
                using (var db = new BaseWelvovoContext(dbPath, ""))
                {
                    var client = db.Client.Include(c => c.Etude).ThenInclude(e => e.Reponses).Single();
                    Assert.Equal("Martin", client.Nom);
                    var etude = client.Etude.Single();
                    Assert.Equal("Retraite 2030", etude.Libelle);
                    // Ordering by question code fixes the order of the loaded collection: 101
                    // gives "1965" and 102 gives "Cadre".
                    Assert.Equal(new[] { "1965", "Cadre" }, etude.Reponses.OrderBy(r => r.CodeQuestion).Select(r => r.Valeur));
                }
            }
            finally
            {
                File.Delete(dbPath);
            }
        }

        // Rachat calculation: the hypothesis answer RachatCalculViewModel adds (Liste) is saved, read back as
        // DataService.GetHypotheses reads it, and saved again.
        [Fact]
        public void RachatHypothesisAnswerKeptThroughSaveReadAndSaveAgain()
        {
            string dbPath = Path.Combine(Path.GetTempPath(), "welvovo-" + Guid.NewGuid().ToString("N") + ".sqlite");
            try
            {
                // The hypothesis is built outside any context, so later saves receive a detached
                // object.
                var hypothese = new Hypothese();
                using (var db = new BaseWelvovoContext(dbPath, ""))
                {
                    db.Database.EnsureCreated();
                    db.Question.Add(new Question { Code = 1811 });
                    // The client is created through the navigation property, and SaveChanges fills
                    // in etude.IdClient and etude.Id, which the hypothesis then copies.
                    var etude = new Etude { IdClientNavigation = new Client { Nom = "Martin", DateDeNaissance = new DateTime(1965, 3, 14) } };
                    db.Etude.Add(etude);
                    db.SaveChanges();
                    hypothese.IdClient = etude.IdClient;
                    hypothese.IdEtude = etude.Id;
                }
                // The answer has no key yet, so the first save has to insert it.
                hypothese.Reponses.Add(new ReponseHypothese { CodeQuestion = 1811, TypeReponse = ETypeReponse.Liste, Valeur = "0" });

                SauvegarderHypothese(dbPath, hypothese);
                using (var db = new BaseWelvovoContext(dbPath, ""))
                    Assert.Equal("0", new ReponseRepository(db).GetReponsesHypothese(hypothese.IdClient, hypothese.Id).Single().Valeur);
                // SauvegarderHypothese clears the hypothesis's answers, so this second call saves
                // only the hypothesis; the check below needs the stored answer to survive that
                // update.
                SauvegarderHypothese(dbPath, hypothese);
                using (var db = new BaseWelvovoContext(dbPath, ""))
                    Assert.Equal(1811, new ReponseRepository(db).GetReponsesHypothese(hypothese.IdClient, hypothese.Id).Single().CodeQuestion);
            }
            finally
            {
                File.Delete(dbPath);
            }
        }

        // Transferred client import (OutilsViewModel.EnregistrementDonneesHypotheses): a hypothesis result is added
        // with its rubriques, which then go through the rubrique repository's AddRange, and all is saved.
        [Fact]
        public void ImportedHypothesisResultSavedWithItsRubriques()
        {
            string dbPath = Path.Combine(Path.GetTempPath(), "welvovo-" + Guid.NewGuid().ToString("N") + ".sqlite");
            try
            {
                // Only the key leaves the first context, so the result below is linked by foreign
                // key rather than by a tracked object.
                long idHypothese;
                using (var db = new BaseWelvovoContext(dbPath, ""))
                {
                    db.Database.EnsureCreated();
                    var etude = new Etude { IdClientNavigation = new Client { Nom = "Martin", DateDeNaissance = new DateTime(1965, 3, 14) } };
                    db.Etude.Add(etude);
                    db.SaveChanges();
                    var hypothese = new Hypothese { IdClient = etude.IdClient, IdEtude = etude.Id };
                    db.Hypothese.Add(hypothese);
                    db.SaveChanges();
                    idHypothese = hypothese.Id;
                }

                using (var db = new BaseWelvovoContext(dbPath, ""))
                {
                    var resultat = new ResultatHypothese { IdHypothese = idHypothese, DateDepartRetraite = new DateTime(2030, 4, 1) };
                    resultat.Rubrique.Add(new Rubrique { Id = 1, CodeRubriqueWelvovo = "PENSION", Valeur = "1850", TypeRubrique = ETypeRubrique.Principale });
                    new ResultatHypotheseRepository(db).AddEntity(resultat);
                    // The same rubrique object is handed to AddRange after the result that holds
                    // it has been added, and the check below passes only if this produces a single
                    // row linked to the result.
                    new RubriqueRepository(db).AddRange(resultat.Rubrique);
                    db.SaveChanges();
                }

                using (var db = new BaseWelvovoContext(dbPath, ""))
                    Assert.Equal("1850", db.Rubrique.Single(r => r.IdResultatHypothese != null).Valeur);
            }
            finally
            {
                File.Delete(dbPath);
            }
        }

        // Deleting a study's results (ResultatHypotheseRepository.SupprimerResultatsHypothese, as a unit of work
        // joins it): the results of another study's hypothesis stay.
        [Fact]
        public void DeletingStudyResultsKeepsOtherStudysResults()
        {
            string dbPath = Path.Combine(Path.GetTempPath(), "welvovo-" + Guid.NewGuid().ToString("N") + ".sqlite");
            try
            {
                // The studies are kept outside the context so that the keys filled in by
                // SaveChanges can be used in later contexts.
                var etudes = new List<Etude>();
                using (var db = new BaseWelvovoContext(dbPath, ""))
                {
                    db.Database.EnsureCreated();
                    var client = new Client { Nom = "Martin", DateDeNaissance = new DateTime(1965, 3, 14) };
                    foreach (var libelle in new[] { "Retraite 2030", "Retraite 2032" })
                    {
                        var etude = new Etude { Libelle = libelle, IdClientNavigation = client };
                        var hypothese = new Hypothese { IdClientNavigation = client, IdEtudeNavigation = etude };
                        // Only the result is added; EF follows its navigations to insert the
                        // hypothesis, the study and the shared client, which gives two studies
                        // with one result each.
                        db.ResultatHypothese.Add(new ResultatHypothese { IdHypotheseNavigation = hypothese, DateDepartRetraite = new DateTime(2030, 4, 1) });
                        etudes.Add(etude);
                    }
                    db.SaveChanges();
                }

                using (var db = new BaseWelvovoContext(dbPath, ""))
                {
                    // Confirming that the first study has exactly one result makes the check after
                    // the deletion meaningful.
                    Assert.Single(new ResultatHypotheseRepository(db).GetResultatsHypotheses(etudes[0]));
                    // No SaveChanges follows, so the check below passes only if the repository
                    // call writes the deletion itself.
                    new ResultatHypotheseRepository(db).SupprimerResultatsHypothese(etudes[0]);
                }

                using (var db = new BaseWelvovoContext(dbPath, ""))
                    Assert.Equal(etudes[1].Id, db.ResultatHypothese.Include(r => r.IdHypotheseNavigation).Single().IdHypotheseNavigation.IdEtude);
            }
            finally
            {
                File.Delete(dbPath);
            }
        }

        // Director's status (SREM): a view bound to the chosen legal form reads the new one when told of the change.
        [Fact]
        public void SituationNotifiesTheLegalFormOnceSet()
        {
            var situation = new Welvovo.Model.STATUTREM.Situation();
            var sarl = new FormeJuridique { Acronyme = "SARL" };
            FormeJuridique lue = null;
            // The handler reads the property while the event is being raised, so the new value
            // must already be stored by then; if the event came earlier, or never came, lue would
            // stay null.
            situation.PropertyChanged += (s, e) => lue = situation.FormeJuridiqueChoisie;
            situation.FormeJuridiqueChoisie = sarl;
            Assert.Same(sarl, lue);
        }

        // The hypothesis part of DataService.SauvegarderEtude on a unit of work's context: the hypothesis saved alone,
        // then each of its answers linked to it and saved through the answer repository.
        static void SauvegarderHypothese(string dbPath, Hypothese hypothese)
        {
            using (var db = new BaseWelvovoContext(dbPath, ""))
            {
                // The answers are copied and then removed from the hypothesis, so AddOrUpdate
                // saves the hypothesis alone, and each answer can take the hypothesis key, which
                // exists only after the next SaveChanges.
                var reponses = new List<ReponseHypothese>(hypothese.Reponses);
                hypothese.Reponses.Clear();
                new HypotheseRepository(db).AddOrUpdate(hypothese);
                db.SaveChanges();
                foreach (var reponse in reponses)
                {
                    reponse.IdEtude = hypothese.IdEtude;
                    reponse.IdClient = hypothese.IdClient;
                    // The three keys tie the answer to the study, the client and the hypothesis,
                    // which is how GetReponsesHypothese later finds it.
                    reponse.IdHypothese = hypothese.Id;
                    new ReponseRepository(db).AddOrUpdate(reponse);
                    db.SaveChanges();
                }
            }
        }
    }
}
