using System;
using System.IO;
using System.Linq;
using Microsoft.EntityFrameworkCore;
using Welvovo.Model.Entity;
using Xunit;

namespace Welvovo.Tests.Model
{
    public class ModelStoreTests
    {
        static ModelStoreTests()
        {
            SQLitePCL.raw.SetProvider(new SQLitePCL.SQLite3Provider_e_sqlite3());
        }

        // Client, User and Etude hold System.Windows.Visibility (PresentationCore): under Mono the stand-in in
        // stubs/PresentationCore is copied beside the tests.
        [Fact]
        public void ContextCreatesDatabaseAndReadsBackClientWithStudyAndAnswers()
        {
            string dbPath = Path.Combine(Path.GetTempPath(), "welvovo-" + Guid.NewGuid().ToString("N") + ".sqlite");
            try
            {
                using (var db = new BaseWelvovoContext(dbPath, ""))
                {
                    Assert.True(db.Database.EnsureCreated());
                    db.Question.Add(new Question { Code = 101, Libelle = "Année de naissance" });
                    db.Question.Add(new Question { Code = 102, Libelle = "Statut" });
                    var client = new Client { Nom = "Martin", Prenom = "Claire", DateDeNaissance = new DateTime(1965, 3, 14) };
                    db.Client.Add(client);
                    db.SaveChanges();

                    var etude = new Etude { Libelle = "Retraite 2030", IdClient = client.Id, DateModification = new DateTime(2024, 5, 2) };
                    etude.Reponses.Add(new Reponse { CodeQuestion = 101, Valeur = "1965", IdClient = client.Id });
                    etude.Reponses.Add(new Reponse { CodeQuestion = 102, Valeur = "Cadre", IdClient = client.Id });
                    db.Etude.Add(etude);
                    db.SaveChanges();
                }

                using (var db = new BaseWelvovoContext(dbPath, ""))
                {
                    var client = db.Client.Include(c => c.Etude).ThenInclude(e => e.Reponses).Single();
                    Assert.Equal("Martin", client.Nom);
                    var etude = client.Etude.Single();
                    Assert.Equal("Retraite 2030", etude.Libelle);
                    Assert.Equal(new[] { "1965", "Cadre" }, etude.Reponses.OrderBy(r => r.CodeQuestion).Select(r => r.Valeur));
                }
            }
            finally
            {
                File.Delete(dbPath);
            }
        }
    }
}
