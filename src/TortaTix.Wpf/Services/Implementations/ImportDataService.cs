/*
 * Reads client, study, answer and settings rows from an Access database through OLE DB and turns
 * them into entities, then saves the clients into the new store. FillDataSet is the only reader:
 * each Extract method asks it for one table, maps every row with a matching Remplir method and
 * stores the result in a public list or in Parametres. ImportDatas backs up the source file, then
 * runs ExtractClients and ImportClients inside one database transaction and records each old
 * client code against its new Id. ExtractReponses reads ListClients, so it needs ExtractClients
 * first and must run before ImportClients changes the clients' Id values.
 */
using Welvovo.Model.Entity;
using Welvovo.Model.STATUTREM;
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.OleDb;
using System.IO;
using System.Linq;
using System.Windows;
using TortaTix.Wpf.Datas.Core;
using TortaTix.Wpf.Helpers;
using TortaTix.Wpf.Services.Interfaces;

namespace TortaTix.Wpf.Services.Implementations
{
    public class ImportDataService : IImportDataService
    {
        #region Properties 

        /// <summary>
        /// Full path of the source Access file. FillDataSet puts it in the connection string and
        /// ImportDatas copies it, so it must be set before any extract or import.
        /// </summary>
        public string DbPath { get; set; }

        public bool OnContinue { get; set; }

        /// <summary>
        /// Starts as the first settings row returned by DataService, or null when there is none.
        /// ExtractParametresClient replaces it with an object that holds only the client code and
        /// mdp.
        /// </summary>
        public Parametres Parametres { get; set; }


        /// <summary>
        /// A new list is built on every read, so changes made to the returned list are not kept.
        /// </summary>
        public List<int> ListReponsesExclues =>
        new List<int>()
        {
            1407
        };

        public DataService DService { get; set; }

        public DialogService DialogService { get; set; }

        #endregion


        #region LIST STATUTREM

        /// <summary>
        /// Filled by ExtractClients. Each Client's Id holds the old cl_code until ImportClients
        /// saves the client and replaces the Id with the new key.
        /// </summary>
        public List<Client> ListClients { get; set; } = new List<Client>();
        public List<User> ListUsers { get; set; } = new List<User>();
        public List<Reponse> ListReponses { get; set; } = new List<Reponse>();
        public List<EtudeSrem> ListEtudes { get; set; } = new List<EtudeSrem>();
        public List<AnneeCarriere> ListAnneeCarriere { get; set; } = new List<AnneeCarriere>();
        #endregion


        #region Dico correspondance old/new

        /// <summary>
        /// Maps an old cl_code to the Id the saved client received. ImportClients fills it and
        /// GetNewId reads it.
        /// </summary>
        Dictionary<int, int> DicoCorrespondanceIdClient = new Dictionary<int, int>();
        /// <summary>
        /// Keyed by the pair (old study number, old client code) and read through GetNewIdEtude.
        /// </summary>
        Dictionary<Tuple<int, int>, int> DicoCorrespondanceIdEtude = new Dictionary<Tuple<int, int>, int>();

        #endregion

        /// <summary>
        /// Loads settings at once through DataService, so the application database must be
        /// reachable when the service is built. dbPath may be left null and set later through
        /// DbPath.
        /// </summary>
        public ImportDataService(string dbPath = null)
        {
            DbPath = dbPath;
            DService = new DataService();
            DialogService = new DialogService(); 
            Parametres = DService.GetParametres().FirstOrDefault();
        }

        /// <summary>
        /// Replaces ListClients rather than adding to it, so a second call does not duplicate
        /// clients. nbExtractClients counts every row the query returned, before cancelled and demo
        /// rows are dropped.
        /// </summary>
        public void ExtractClients()
        {
            DataSet ds = new DataSet();

            FillDataSet("Clients", ref ds);

            var listClient = new List<Client>();

            //nb extract client
            nbExtractClients = ds.Tables["Clients"].Rows.Count;

            // new client
            foreach (DataRow dr in ds.Tables["Clients"].Rows)
            {
                if (dr["cl_annulation"] != null && (bool)dr["cl_annulation"] == false)
                {
                    // The test is case-sensitive: "Demo Durand" is kept, while "DEMO SA" is
                    // skipped.
                    if (dr["cl_nom"].ToString().Contains("DEMO") == false)
                    {
                        var newClient = RemplirClientNew(dr);
                        listClient.Add(newClient);
                    }

                }
            }


            this.ListClients = listClient;
        }

        /// <summary>
        /// Every row overwrites Parametres, so only the values from the last row read remain.
        /// </summary>
        public void ExtractParametresClient()
        {
            DataSet ds = new DataSet();
            FillDataSet("ParametresClient", ref ds);

            foreach (DataRow dr in ds.Tables["ParametresClient"].Rows)
            {
                RemplirParametresNew(dr);
            }
        }

        /// <summary>
        /// Loads the report table once as tuples of study number, client code and report code, then
        /// hands it to RemplirEtudeNew for each study. Studies that come back null are left out of
        /// ListEtudes.
        /// </summary>
        public void ExtractEtudes()
        {
            DataSet ds = new DataSet();
            FillDataSet("Etudes", ref ds);


            DataSet dsEtudeRapport = new DataSet();
            FillDataSet("EtudeRapport", ref dsEtudeRapport);


            nbExtractEtudes = ds.Tables["Etudes"].Rows.Count;
            System.Collections.Generic.List<Tuple<int, string, string>> listRapportEtude =
                new System.Collections.Generic.List<Tuple<int, string, string>>();
            foreach (DataRow dr in dsEtudeRapport.Tables["EtudeRapport"].Rows)
            {
                listRapportEtude.Add(new Tuple<int, string, string>(dr.Field<int>("ER_numEtude")
                    , dr.Field<string>("ER_codeClient")
                    , dr.Field<string>("ER_codeFiche")));
            }

            List<EtudeSrem> newEtudesToImport = new List<EtudeSrem>();
            foreach (DataRow dr in ds.Tables["Etudes"].Rows)
            {
                var etude = RemplirEtudeNew(dr, listRapportEtude);
                if (etude != null)
                {
                    newEtudesToImport.Add(etude);
                }
            }
            this.ListEtudes = newEtudesToImport;
        }
        /// <summary>
        /// Adds to ListReponses without clearing it. The marital-status step matches answers on the
        /// old client code held in client.Id, so it only finds them while ListClients still holds
        /// clients that have not been saved.
        /// </summary>
        public void ExtractReponses()
        {
            DataSet ds = new DataSet();
            FillDataSet("Reponses", ref ds);

            nbExtractReponses = ds.Tables["Reponses"].Rows.Count;

            foreach (DataRow dr in ds.Tables["Reponses"].Rows)
            {
                var newrep = RemplirReponsesNew(dr);
                this.ListReponses.Add(newrep);
            }

            foreach (Client client in ListClients)
            {
                // Only the first answer to question 34 for a client is used. Clients without such
                // an answer keep the Celibataire value set by RemplirClientNew.
                if (ListReponses.Any(rep => rep.CodeQuestion == 34 && rep.IdClient == client.Id))
                {
                    switch (ListReponses.First(rep => rep.CodeQuestion == 34 && rep.IdClient == client.Id).Valeur)
                    {
                        case "Marié(e)":
                            client.SituationMatrimoniale = ESituationMatrimoniale.Marié;
                            break;
                        case "Pacsé(e)":
                            client.SituationMatrimoniale = ESituationMatrimoniale.Pacsé;
                            break;
                        case "Divorcé(e)":
                            client.SituationMatrimoniale = ESituationMatrimoniale.Divorcé;
                            break;
                        case "Seul(e)":
                            client.SituationMatrimoniale = ESituationMatrimoniale.Seul;
                            break;
                        // Any other text, including an empty answer, falls back to Celibataire,
                        // the same as "Seul(e)".
                        default:
                            client.SituationMatrimoniale = ESituationMatrimoniale.Seul;
                            break;
                    }
                }
            }


        }

        /// <summary>
        /// Chooses the query from the table name, then fills a table of that same name in ds.
        /// Unknown names fall back to selecting every column. The adapter opens and closes the
        /// connection itself during Fill, and the using blocks dispose all three objects even when
        /// Fill throws.
        /// </summary>
        private void FillDataSet(string tableName, ref DataSet ds)

        {
            string mySelectQuery = "select * from " + tableName;

            if (tableName == "ParametresClient")
            {
                mySelectQuery = "select pc_codeClient, pc_mdp, pc_idClientRaldavia " + " from " + tableName;
            }

            if (tableName == "Clients")
            {
                // Only clients with at least one SLIDES or RAP_OPT report are read. DISTINCT keeps
                // a client with several such reports to a single row.
                mySelectQuery = "SELECT DISTINCT Clients.* " +
                                        "FROM Clients " +
                                        "INNER JOIN EtudeRapport " +
                                        "ON Clients.cl_code = EtudeRapport.ER_codeClient " +
                                        "WHERE EtudeRapport.ER_codeFiche = 'SLIDES' " +
                                        "OR EtudeRapport.ER_codeFiche = 'RAP_OPT' ";
            }

            if (tableName == "Etudes")
            {
                // The join uses both the client code and the study number, the same pair that keys
                // DicoCorrespondanceIdEtude, with DISTINCT again keeping one row per study.
                mySelectQuery = "SELECT DISTINCT Etudes.* " +
                                        "FROM Etudes " +
                                        "INNER JOIN EtudeRapport " +
                                        "ON Etudes.et_codeClient = EtudeRapport.ER_codeClient " +
                                        "AND Etudes.et_numero = EtudeRapport.ER_numEtude " +
                                        "WHERE EtudeRapport.ER_codeFiche = 'SLIDES' " +
                                        "OR EtudeRapport.ER_codeFiche = 'RAP_OPT'";
            }
            if (tableName == "Reponses")
            {
                mySelectQuery = "SELECT * FROM Reponses";
            }
            if (tableName == "EtudeRapport")
            {
                mySelectQuery = "select ER_numEtude, ER_codeFiche, ER_codeClient" +
                                        " FROM " +
                                        "EtudeRapport";
            }

            // Uses the ACE OLE DB provider, so the Access database engine must be installed with
            // the same bitness as the running process.
            using (OleDbConnection cnn = new OleDbConnection("Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" + DbPath + ";Jet OLEDB:Database Password=<database-password>; "))
            {
                using (OleDbCommand objCommand = new OleDbCommand(mySelectQuery, cnn))
                {
                    using (OleDbDataAdapter objAdapter1 = new OleDbDataAdapter(objCommand))
                    {
                        objAdapter1.Fill(ds, tableName);
                    }
                }
            }
        }


        /// <summary>
        /// DBNull cells turn into empty strings through ToString.
        /// </summary>
        private void RemplirParametresNew(DataRow parametresOld)
        {
            var newParametres = new Parametres()
            {
                CodeClientWelvovo = parametresOld["pc_codeClient"]?.ToString(), //codeClient
                MdpWelvovo = parametresOld["pc_mdp"]?.ToString() // Mdp
            };

            this.Parametres = newParametres;

        }
        /// <summary>
        /// Returns null when the study number converts to -1 or when no report gives the study a
        /// mission.
        /// </summary>
        private EtudeSrem RemplirEtudeNew(DataRow etudeDataRow, System.Collections.Generic.List<Tuple<int, string, string>> listRapportEtude = null)
        {

            DataSet dsEtudeRapport = new DataSet();
            FillDataSet("EtudeRapport", ref dsEtudeRapport);
            var etudeNew = new EtudeSrem()
            {
                IdClient = ConversionHelper.ConvertStringToInt(etudeDataRow["et_codeClient"].ToString()),
                Id = ConversionHelper.ConvertStringToInt(etudeDataRow["et_numero"].ToString()),
            };
            if (etudeNew.Id == -1)
            {
                return null;
            }

            // The match compares ER_numEtude with the study number and ER_codeClient with the
            // converted client code turned back into text.
            if (listRapportEtude.Any(obj => obj.Item1 == (int)etudeNew.Id && obj.Item2 == etudeNew.IdClient.ToString()))
            {
                FillMissionType(listRapportEtude, etudeNew);         
            }
            // A study whose MissionId is still None after the report lookup is dropped here.
            if(etudeNew.MissionId == EMission.None)
            {
                return null;
            }
            return etudeNew;
        }

        /// <summary>
        /// Uses only the first report found for the study. The checks run in order and each match
        /// overwrites the previous one, so later checks win: "RAP_OPT" first matches "AP_"
        /// (AnalyseDePatrimoine), then "OPT", and ends as RapportOptimisation. A code that matches
        /// no check leaves MissionId unchanged.
        /// </summary>
        private static void FillMissionType(System.Collections.Generic.List<Tuple<int, string, string>> listRapportEtude, Etude etudeNew)
        {
            var rapport = listRapportEtude.FirstOrDefault(obj => obj.Item1 == (int)etudeNew.Id && obj.Item2 == etudeNew.IdClient.ToString()).Item3;
            if (rapport.Contains("AP_") || rapport.Contains("_AP"))
            {
                etudeNew.MissionId = EMission.AnalyseDePatrimoine;
            }
            if (rapport.Contains("RETRAI") || rapport.Contains("BR_") || rapport.Contains("BRCE") || rapport.Contains("RET"))
            {
                etudeNew.MissionId = EMission.RetraiteIndividuelleOuCollective;
            }
            if (rapport.Contains("BONUS"))
            {
                etudeNew.MissionId = EMission.PriseDeRetraiteAnticipee;
            }
            if (rapport.Contains("CONJ"))
            {
                etudeNew.MissionId = EMission.DroitsConjugauxConcubins;
            }
            if (rapport.Contains("ERE"))
            {
                etudeNew.MissionId = EMission.RetraiteMadelin;
            }
            if (rapport.Contains("SLIDES") || rapport.Contains("OPT"))
            {
                etudeNew.MissionId = EMission.RapportOptimisation;
            }
            if (rapport.Contains("EXP"))
            {
                etudeNew.MissionId = EMission.ExpatriationEtFiscaliteInternationale;
            }
        }

        /// <summary>
        /// Builds a Client from one Clients row. Id receives the old cl_code so that answers and
        /// the id map can be linked to it later.
        /// </summary>
        private Client RemplirClientNew(DataRow clientDataRow)
        {
            // An empty cl_dateNaissance becomes the current date and time. Otherwise the cell must
            // hold a DateTime for the cast to succeed.
            var clientNew = new Client()
            {
                Nom = clientDataRow["cl_nom"] == null ? "" : clientDataRow["cl_nom"].ToString(),
                Prenom = clientDataRow["cl_prenom"] == null ? "" : clientDataRow["cl_prenom"].ToString(),
                DateDeNaissance = clientDataRow["cl_dateNaissance"].ToString() == string.Empty
                    ? DateTime.Now
                    : (DateTime)clientDataRow["cl_dateNaissance"]

            };
            if (clientDataRow["cl_telephone"].ToString() != string.Empty)
            {
                clientNew.Telephone = clientDataRow["cl_telephone"].ToString();
            }
            if (clientDataRow["cl_email"].ToString() != string.Empty)
            {
                clientNew.Mail = clientDataRow["cl_email"].ToString();
            }

            if (clientDataRow["cl_portable"].ToString() != string.Empty)
            {
                clientNew.Telephone = clientDataRow["cl_portable"].ToString();
            }

            // "Mlle" maps to Madame, and an empty or unknown civility defaults to Monsieur.
            switch (clientDataRow["cl_civilite"].ToString())
            {
                case "M.":
                    clientNew.Titre = ETitre.Mr;
                    break;
                case "Mme":
                    clientNew.Titre = ETitre.Mme;
                    break;
                case "Mlle":
                    clientNew.Titre = ETitre.Mme;
                    break;
                default:
                    clientNew.Titre = ETitre.Mr;
                    break;
            }

            clientNew.RaisonSociale = clientDataRow["cl_societe"].ToString();
            // These are defaults. ExtractReponses later sets SituationMatrimoniale when an answer
            // to question 34 exists.
            clientNew.SituationMatrimoniale = ESituationMatrimoniale.Seul;
            clientNew.HasEnfants = false;

            // 0 gives Homme, 1 gives Femme, and any other value gives Homme.
            switch (Convert.ToInt32(clientDataRow["cl_sexe"]))
            {
                case 0:
                    clientNew.Genre = EGenre.Homme;
                    break;
                case 1:
                    clientNew.Genre = EGenre.Femme;
                    break;
                default:
                    clientNew.Genre = EGenre.Homme;
                    break;
            }

            // Kept as the old code: ImportClients reads it as the key for
            // DicoCorrespondanceIdClient before setting it to 0.
            clientNew.Id = ConversionHelper.ConvertStringToInt(clientDataRow["cl_code"].ToString());

            clientNew.IdUtilisateurModification = 2; // admin utilisateur, mis a quelque chose pour que ca ne plante pas car champs non null

            // The city is looked up through DataService by postal code and city name, and empty
            // cells are passed as empty strings.
            var adresse = new AdresseClient()
            {
                Ville = DService.GetVille(clientDataRow["cl_codePostal"].ToString() != string.Empty ? clientDataRow["cl_codePostal"].ToString() : ""
                , clientDataRow["cl_ville"].ToString() != string.Empty ? clientDataRow["cl_ville"].ToString() : ""),
                Champ1 = clientDataRow["cl_adresse"].ToString() != string.Empty ? clientDataRow["cl_adresse"].ToString() : "",
            };

            clientNew.AdresseClient.Add(adresse);
            return clientNew;
        }


        /// <summary>
        /// Each answer keeps the old client code and study number, and TypeReponse is always
        /// ETypeReponse.test.
        /// </summary>
        private Reponse RemplirReponsesNew(DataRow reponseDataRow)
        {
            var newReponse = new Reponse()
            {
                CodeQuestion = Convert.ToInt32(reponseDataRow["rp_codeQuestion"]),
                IdClient = Convert.ToInt32(reponseDataRow["rp_codeClient"]),
                IdEtude = Convert.ToInt32(reponseDataRow["rp_numeroEtude"]),
                TypeReponse = ETypeReponse.test,
                Valeur = reponseDataRow["rp_reponse"].ToString()
            };
            return newReponse;
        }

        private enum ETypeAnneeCarriere
        {
            Releves,
            Periodes
        }



        /// <summary>
        /// Row counts from each step. Only nbImportClients reaches the user, in the success
        /// message.
        /// </summary>
        private int nbExtractClients;
        private int nbExtractEtudes;
        private int nbExtractReponses;
        private int nbImportClients;


        /// <summary>
        /// Copies the source file to the same path plus "-old", overwriting any earlier copy,
        /// before reading anything. Extraction and saving share one transaction. The success
        /// message is shown before the commit. Any exception rolls back every client saved so far,
        /// is logged and is rethrown to the caller.
        /// </summary>
        public void ImportDatas()
        {
            string oldDbPath = this.DbPath + "-old";
            File.Copy(DbPath, oldDbPath, true);

            using (UnitOfWork unitOfWork = new UnitOfWork())
            {
                try
                {

                    unitOfWork.User.basewelvovoContext.Database.BeginTransaction();

                    // A executer en premier car l'id des nouveaux elements import dependent des id des utilisateur deja entre
                    this.ExtractClients();
                    this.ImportClients(unitOfWork);
                    LogHelper.MessageInfo("Import des clients STATUREM réalisé");

                    DialogService.ShowMessageBox(null, "L'import des clients s'est achevé avec succès. \n Nombres de clients importés : " + this.nbImportClients,
                        "Import des clients", MessageBoxButton.OK, MessageBoxImage.Information, MessageBoxResult.None);
                    unitOfWork.User.basewelvovoContext.Database.CommitTransaction();
                }
                catch (Exception ex)
                {
                    unitOfWork.User.basewelvovoContext.Database.RollbackTransaction();

                    App.InsightHelper.TrackNonFatalExceptions(ex);
                    LogHelper.MessageError(ex);
                    throw;
                }
            }

        }

        /// <summary>
        /// Dictionary.Add throws if the same study and client pair is added twice.
        /// </summary>
        private void FillDicoCorrespondanceIdEtude(int oldIdEtude, int oldIdClient, int newIdEtude, ref Dictionary<Tuple<int, int>, int> Dico)
        {
            Dico.Add(new Tuple<int, int>(oldIdEtude, oldIdClient), newIdEtude);
        }

        /// <summary>
        /// Returns 0 when idOld has no entry, because FirstOrDefault yields a default pair, so 0
        /// means the client was not imported. Scans the entries one by one instead of using the key
        /// lookup.
        /// </summary>
        private int GetNewId(int idOld, Dictionary<int, int> dico)
        {
            return dico.FirstOrDefault(obj => obj.Key == idOld).Value;
        }

        /// <summary>
        /// Reads the first settings row and throws when none exists. Returns true while
        /// ImportedDatas is false.
        /// </summary>
        public bool IsFirstImport() => !DService.GetParametres().First().ImportedDatas;

        /// <summary>
        /// Returns 0 when the pair is missing, the same way GetNewId does.
        /// </summary>
        private int GetNewIdEtude(int idEtudeOld, int idClientOld, Dictionary<Tuple<int, int>, int> dico)
        {
            return dico.FirstOrDefault(obj => obj.Key.Item1 == idEtudeOld && obj.Key.Item2 == idClientOld).Value;
        }

        /// <summary>
        /// Skips clients already stored and saves the rest with Id reset to 0 so that a new key is
        /// assigned, then maps the old code to the Id read back from the client. Only newly saved
        /// clients count toward nbImportClients. If two clients share an old code, Dictionary.Add
        /// throws and the whole import rolls back.
        /// </summary>
        private void ImportClients(UnitOfWork unitOfWork)
        {
            var listClientImported = new List<Client>();
            foreach (Client client in this.ListClients)
            {
                if (!ClientExist(client))
                {
                    var oldId = client.Id;
                    client.Id = 0;
                    DService.SauvegarderClient(client, unitOfWork);
                    var newId = client.Id;
                    listClientImported.Add(client);
                    FillDicoCorrespondanceIdClient(oldItemId: oldId, newItemId: newId, dictionary: ref DicoCorrespondanceIdClient);
                }
            }
            this.nbImportClients = listClientImported.Count();
        }

        private void FillDicoCorrespondanceIdClient(int oldItemId, int newItemId, ref Dictionary<int, int> dictionary)
        {
            dictionary.Add(oldItemId, newItemId);
        }

        /// <summary>
        /// A client counts as present when a stored client has exactly the same Nom, Prenom and
        /// DateDeNaissance. Phone, mail and address play no part. All clients are fetched again on
        /// every call.
        /// </summary>
        private bool ClientExist(Client client)
        {
            bool ClientExist = false;

            var listclients = DService.GetClients();

            if (listclients.Any(cl => cl.Nom == client.Nom && cl.Prenom == client.Prenom && cl.DateDeNaissance == client.DateDeNaissance))
            {
                ClientExist = true;
            }

            return ClientExist;
        }


        /// <summary>
        /// Treats two answers as the same when their question, study and client match, whatever
        /// their Valeur.
        /// </summary>
        public class DistinctReponseEtudeComparer : IEqualityComparer<Reponse>
        {
            public bool Equals(Reponse x, Reponse y)
            {
                return
                    x.CodeQuestion == y.CodeQuestion &&
                    x.IdEtude == y.IdEtude &&
                    x.IdClient == y.IdClient;
            }

            /// <summary>
            /// The XOR of the three hashes stays equal for answers that Equals calls equal. For
            /// ints GetHashCode is the value itself, so question 5, study 5, client 7 gives 5^5^7 =
            /// 7 and collides with (0, 0, 7), which only slows lookups.
            /// </summary>
            public int GetHashCode(Reponse obj)
            {
                return obj.CodeQuestion.GetHashCode() ^
                       obj.IdEtude.GetHashCode() ^
                       obj.IdClient.GetHashCode();
            }
        }
    }
}
