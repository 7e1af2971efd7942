/*
 * Tests RaldaviaWS against an in-process CRM server that reads its data from a JSON file written
 * by each test. StartServer writes products, accounts, contacts, opportunities and opportunity
 * lines to that file, takes the server address from Config.xml in the test output folder, and
 * starts the server; Dispose stops the server and deletes the file. Every test first calls
 * BuildRaldaviaWSAsync, which obtains the token and product list that the later calls use. Each
 * seed record is chosen so that one assertion depends on a single rule: duplicate product names,
 * inactive or other-category products, and ended, open or training opportunities. Tests in one
 * xUnit collection do not run in parallel, so they never contend for the one server address.
 */
using System;
using System.IO;
using System.Linq;
using System.Threading.Tasks;
using Newtonsoft.Json.Linq;
using TelviVelRaldavia;
using TelviVelRaldavia.Model;
using Xunit;

namespace Welvovo.Tests.Raldavia
{
    /// <summary>
    /// RaldaviaWS against the CRM stand-in (stubs/CrmServer), started on the address of Config.xml for each test.
    /// </summary>
    [Collection("CrmServer")]
    public class RaldaviaWSTests : IDisposable
    {
        /// <summary>
        /// Product ids as the server returns them; Rachat is not a GUID and appears only on an
        /// opportunity line, never as a product record.
        /// </summary>
        private const string StrategieRetraite = "66e10a4a-ad6e-11e6-846e-fa163e3d194a";
        private const string AuditPrevoyance = "0f52e102-b7cf-11e6-9693-fa163e3d194a";
        private const string LeClub = "9284014a-c077-11e6-a165-fa163e3d194a";
        private const string Rachat = "calculateur-rachat";

        /// <summary>
        /// xUnit creates a new instance for each test, so each test gets its own temporary data
        /// file.
        /// </summary>
        private readonly string _dataFile = Path.GetTempFileName();
        private CrmServer.Server _server;

        /// <summary>
        /// The default password matches the seeded API user; any other value makes the server
        /// refuse the token.
        /// </summary>
        private void StartServer(string apiPassword = "YOUR_API_PASSWORD")
        {
            // Products include a newer record with the same name ("later-copy"), an inactive
            // product and one in the Services category; acc-2 has no expiry date; con-2 is seeded
            // before con-1; opp-ended is terminated, opp-open is still open, opp-training is a
            // training sale, and opp-other belongs to acc-2.
            var data = new JObject
            {
                ["users"] = new JArray(new JObject { ["username"] = "api.user", ["password"] = apiPassword }),
                ["links"] = new JObject { ["product_templates_link"] = "Products" },
                ["Products"] = new JArray(
                    Product(StrategieRetraite, "Stratégie Retraite", true, "2016-11-18T10:00:00", "Logiciels"),
                    Product("later-copy", "Stratégie Retraite", true, "2019-01-01T10:00:00", "Logiciels"),
                    Product(AuditPrevoyance, "Audit Prévoyance", true, "2016-12-01T10:00:00", "Logiciels"),
                    Product(LeClub, "Le Club", true, "2016-12-13T10:00:00", "Outils complémentaires"),
                    Product("old-product", "Ancien outil", false, "2010-01-01T10:00:00", "Logiciels"),
                    Product("a-service", "Formation", true, "2016-01-01T10:00:00", "Services")),
                ["Accounts"] = new JArray(
                    new JObject
                    {
                        ["id"] = "acc-1", ["customer_code"] = "C0001", ["name"] = "Cabinet Martin", ["password_torveren_space"] = "pw1",
                        ["licence_expiration_date"] = "2030-12-31T00:00:00", ["current_subscription"] = true, ["licence_number"] = "L-1",
                        ["date_last_connection_c"] = "2026-01-10T09:00:00"
                    },
                    new JObject
                    {
                        ["id"] = "acc-2", ["customer_code"] = "C0002", ["name"] = "Cabinet Durand", ["password_torveren_space"] = "pw2",
                        ["current_subscription"] = true, ["licence_number"] = "L-2"
                    }),
                ["Contacts"] = new JArray(
                    Contact("con-2", "acc-1", "Bernard", StrategieRetraite, AuditPrevoyance),
                    Contact("con-1", "acc-1", "Anne", StrategieRetraite),
                    Contact("con-3", "acc-2", "Claire")),
                ["Opportunities"] = new JArray(
                    Opportunity("opp-won", "acc-1", false, "gagne", "abonnement"),
                    Opportunity("opp-ended", "acc-1", true, "gagne", "abonnement"),
                    Opportunity("opp-open", "acc-1", false, "en_cours", "abonnement"),
                    Opportunity("opp-training", "acc-1", false, "gagne", "formation"),
                    Opportunity("opp-other", "acc-2", false, "gagne", "abonnement")),
                ["OpportunityLines"] = new JArray(
                    Line("opp-won", StrategieRetraite, 3),
                    Line("opp-won", AuditPrevoyance, 2),
                    Line("opp-ended", StrategieRetraite, 10),
                    Line("opp-open", AuditPrevoyance, 10),
                    Line("opp-other", LeClub, 7),
                    Line("opp-other", Rachat, 1))
            };
            File.WriteAllText(_dataFile, data.ToString());
            // The data file path is passed beside the configuration, so the server serves the data
            // written just above.
            _server = CrmServer.Server.FromConfig(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Config.xml"), _dataFile);
            _server.Start();
        }

        public void Dispose()
        {
            // _server stays null if StartServer fails before it is assigned, hence the null check.
            _server?.Stop();
            File.Delete(_dataFile);
        }

        [Fact]
        public async Task BuildGetsATokenAndTheActiveProducts()
        {
            StartServer();
            RaldaviaWS ws = await RaldaviaWS.BuildRaldaviaWSAsync();

            Assert.False(string.IsNullOrEmpty(ws.Token));
            // active products of the two categories, the oldest record of a name
            Assert.Equal(StrategieRetraite, ws.ProductDictionary["Stratégie Retraite"]);
            // Three keys remain: the inactive product and the Services one are dropped, and
            // "later-copy" does not add a fourth key, because its name is already present.
            Assert.Equal(new[] { "Audit Prévoyance", "Le Club", "Stratégie Retraite" }, ws.ProductDictionary.Keys.OrderBy(k => k));
            Assert.Equal(StrategieRetraite, ws.DictionaryELogiciel_ProductId[ELogiciel.StrategieRetraite]);
            Assert.Equal(LeClub, ws.DictionaryELogiciel_ProductId[ELogiciel.LeClub]);
        }

        [Fact]
        public async Task RefusedTokenGivesNoClient()
        {
            StartServer(apiPassword: "another password");

            // With the password refused, the builder returns null instead of throwing.
            Assert.Null(await RaldaviaWS.BuildRaldaviaWSAsync());
        }

        [Fact]
        public async Task ExpiredTokenIsRenewedAndTheCallRepeated()
        {
            StartServer();
            RaldaviaWS ws = await RaldaviaWS.BuildRaldaviaWSAsync();
            // The server does not know this token, so the first request fails; the assertions
            // below require a new token and a repeated call that succeeds.
            ws.Token = "expired";

            AccountsRecords[] accounts = await ws.getIdAccountsAsync("C0001");

            Assert.Equal("acc-1", Assert.Single(accounts).id);
            Assert.NotEqual("expired", ws.Token);
        }

        [Fact]
        public async Task AccountsAreFilteredByCustomerCode()
        {
            StartServer();
            RaldaviaWS ws = await RaldaviaWS.BuildRaldaviaWSAsync();

            AccountsRecords account = Assert.Single(await ws.getIdAccountsAsync("C0002"));
            Assert.Equal("Cabinet Durand", account.name);
            // An unknown customer code gives an empty array, not null.
            Assert.Empty(await ws.getIdAccountsAsync("C9999"));
        }

        [Fact]
        public async Task ContactsOfAnAccountAndTheProductsLinkedToAContact()
        {
            StartServer();
            RaldaviaWS ws = await RaldaviaWS.BuildRaldaviaWSAsync();

            ContactRecord[] contacts = await ws.getContactsAsync("acc-1");
            // The seed lists con-2 first, so the expected order is not the seed order.
            Assert.Equal(new[] { "con-1", "con-2" }, contacts.Select(c => c.id));
            Assert.Equal(new[] { "utilisateur" }, contacts[0].title);

            ProductRecords[] products = await ws.getProductsAsync("con-2");
            // con-2 is linked to two products; they are sorted because the returned order is not
            // part of the check.
            Assert.Equal(new[] { AuditPrevoyance, StrategieRetraite }, products.Select(p => p.id).OrderBy(i => i));
        }

        [Fact]
        public async Task OpportunitiesOfAnAccountComeWithTheirLines()
        {
            StartServer();
            RaldaviaWS ws = await RaldaviaWS.BuildRaldaviaWSAsync();

#pragma warning disable CS0618
            var opportunities = await ws.getListOportunitiesWithLinesOpportunitiesAsync("acc-1");
#pragma warning restore CS0618

            // subscriptions only (not the training sale), each with its own lines
            Assert.Equal(new[] { "opp-ended", "opp-open", "opp-won" }, opportunities.Select(o => o.id));
            // The expected ids keep the terminated and the open subscriptions and drop
            // opp-training (formation) and opp-other (acc-2).
            var won = opportunities.Single(o => o.id == "opp-won");
            // opp-won has two lines, with quantities 3 and 2.
            Assert.Equal(new[] { 2, 3 }, won.listeLinesOpportrunities.Select(l => l.quantity).OrderBy(q => q));
            Assert.All(won.listeLinesOpportrunities, l => Assert.Equal("opp-won", l.opportunity_id));
        }

        [Fact]
        public async Task ClientLicencesCountOnlyWonRunningSubscriptions()
        {
            StartServer();
            RaldaviaWS ws = await RaldaviaWS.BuildRaldaviaWSAsync();

            Client client = await ws.RemplirClientAsync("C0001");

            Assert.True(client.Exist);
            Assert.True(client.Actif);
            Assert.Equal("Cabinet Martin", client.Nom);
            Assert.Equal(new DateTime(2030, 12, 31), client.DateExpirationLicence);
            // Only opp-won counts: its Stratégie Retraite line gives 3 and its Audit line gives 2;
            // the 10 on opp-ended (terminated) and the 10 on opp-open (en_cours) are excluded, and
            // Le Club appears only on acc-2's opportunity, so it counts 0.
            Assert.Equal(3, client.StrategieRetraite);
            Assert.Equal(2, client.AuditPrevoyance);
            Assert.Equal(0, client.LeClub);
            Assert.Equal(2, client.Contacts.Length);

            // An unknown code still returns a client, with Exist false.
            Assert.False((await ws.RemplirClientAsync("C9999")).Exist);
        }

        [Fact]
        public async Task CalculatorNeedsTheAccountPasswordAndALicence()
        {
            StartServer();
            RaldaviaWS ws = await RaldaviaWS.BuildRaldaviaWSAsync();

            // C0002 and pw2 match acc-2, whose Rachat licence comes from the opp-other line with
            // quantity 1; acc-2 has no line for OptimiseurPerp, and pw1 is acc-1's password.
            Assert.Equal("OK", await ws.UtilisationCalculateursAutoriseeAsync("C0002", "pw2", RaldaviaWS.ECalculateurs.Rachat));
            Assert.StartsWith("Vous n'avez pas de licence", await ws.UtilisationCalculateursAutoriseeAsync("C0002", "pw2", RaldaviaWS.ECalculateurs.OptimiseurPerp));
            Assert.StartsWith("Erreur de mot de passe", await ws.UtilisationCalculateursAutoriseeAsync("C0002", "pw1", RaldaviaWS.ECalculateurs.Rachat));
        }

        [Fact]
        public async Task AccountUpdateKeepsTheLatestConnectionDate()
        {
            StartServer();
            RaldaviaWS ws = await RaldaviaWS.BuildRaldaviaWSAsync();
            AccountsRecords account = (await ws.getIdAccountsAsync("C0001"))[0];

            // 1 December 2026 is later than the seeded 10 January 2026, so this date is sent.
            await ws.UploadDataFieldAccountAsync(account, "date_last_connection_c", new DateTime(2026, 12, 1, 8, 30, 0));
            Assert.Equal(new DateTime(2026, 12, 1, 8, 30, 0), (await ws.getIdAccountsAsync("C0001"))[0].date_last_connection_c);

            // an older date than the one the account holds is not sent
            await ws.UploadDataFieldAccountAsync(account, "date_last_connection_c", new DateTime(2025, 1, 1));
            Assert.Equal(new DateTime(2026, 12, 1, 8, 30, 0), (await ws.getIdAccountsAsync("C0001"))[0].date_last_connection_c);

            // A field that is not a date is written as given.
            await ws.UploadDataFieldAccountAsync(account, "licence_number", "L-9");
            Assert.Equal("L-9", (await ws.getIdAccountsAsync("C0001"))[0].licence_number);
        }

        [Fact]
        public async Task ContactIsCreatedLinkedToProductsUpdatedAndRemoved()
        {
            StartServer();
            RaldaviaWS ws = await RaldaviaWS.BuildRaldaviaWSAsync();
            var contact = new ContactRecord
            {
                account_id = "acc-2", prenom_utilisateur_c = "Paul", nom_utilisateur_c = "Roux", email1 = "paul@example.org", title = { "utilisateur" }
            };

            ContactRecord created = await ws.CreateContactAsync("C0002", contact);
            Assert.False(string.IsNullOrEmpty(created.id));
            Assert.Equal(new[] { "utilisateur" }, created.title);
            // acc-2 held only con-3, so the new contact brings the count to two.
            Assert.Equal(2, (await ws.getContactsAsync("acc-2")).Length);

            await ws.LinkContactToProduct(created, new System.Collections.Generic.List<string> { StrategieRetraite, LeClub });
            await ws.RemovelinkProductAsync(created.id, StrategieRetraite);
            // Linking two products and unlinking one leaves only Le Club.
            Assert.Equal(new[] { LeClub }, (await ws.getProductsAsync(created.id)).Select(p => p.id));

            created.email1 = "paul.roux@example.org";
            await ws.UpdateContactAsync(created);
            Assert.Equal("paul.roux@example.org", (await ws.getContactAsync(created.id)).email1);

            await ws.RemoveContactAsync(created.id);
            // A removed contact reads back as null.
            Assert.Null(await ws.getContactAsync(created.id));
        }

        private static JObject Product(string id, string name, bool active, string date, string category) =>
            new JObject { ["id"] = id, ["name"] = name, ["active"] = active, ["date_entered"] = date, ["category_name"] = category };

        /// <summary>
        /// The product ids go under product_templates_link, the link name mapped to Products in the
        /// seed's links object.
        /// </summary>
        private static JObject Contact(string id, string accountId, string firstName, params string[] products) =>
            new JObject
            {
                ["id"] = id, ["account_id"] = accountId, ["first_name"] = firstName, ["prenom_utilisateur_c"] = firstName,
                ["title"] = new JArray("utilisateur"), ["product_templates_link"] = new JArray(products)
            };

        private static JObject Opportunity(string id, string accountId, bool termination, string stage, string sellType) =>
            new JObject { ["id"] = id, ["account_id"] = accountId, ["termination"] = termination, ["sales_stage"] = stage, ["sell_type"] = new JArray(sellType) };

        /// <summary>
        /// Each line gets a new GUID, so lines that share an opportunity and a product still have
        /// distinct ids.
        /// </summary>
        private static JObject Line(string opportunityId, string productId, int quantity) =>
            new JObject { ["id"] = Guid.NewGuid().ToString(), ["opportunity_id"] = opportunityId, ["product_id"] = productId, ["quantity"] = quantity };
    }
}
