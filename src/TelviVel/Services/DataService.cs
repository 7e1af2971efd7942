/*
 * Acts as the application's data gateway. It loads news lines, club offers and release notes as
 * XML from fixed publisher URLs, and checks that the Internet can be reached. It copies the
 * subscriber's account and licence rights from the CRM service into the shared
 * DorvoTor.ObjParametresClient and persists them. It also pushes every local user's
 * installation and per-tool usage dates back through a WCF service. The CRM client is built once
 * in the constructor and reused by both async methods, while the static user model and ASMX
 * service are shared by all instances.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Threading.Tasks;
using System.Xml.Linq;
using TelviVel.Model;
using ZendaTro;
using ZendaTro.Welvovo.Core;
using TelviVelRaldavia;
using TelviVelRaldavia.Model;
using TelviVel.ServiceWelvovoClients;
using TortaTix.Wpf.ServiceWelvovoClients;
using Version = System.Version;
using TelviVel.sitewelvovo;
using Microsoft.VisualBasic;
using System.Windows.Forms;
using System.Collections;
using System.IO;
using System.Net;
using TortaTix.Wpf.Model;

namespace TelviVel.Services
{
    /// <summary>
    /// Implements IDataService. The XML readers report a failed load by returning null or an empty
    /// list instead of throwing, so callers must check each result for both.
    /// </summary>
    public class DataService : IDataService
    {

        /// <summary>
        /// Static, so every DataService instance and every caller of GetUtilisateur gets the same
        /// UtilisateurModel object rather than a copy.
        /// </summary>
        private static UtilisateurModel theUser = new UtilisateurModel();
        /// <summary>
        /// Stays null until InitWS succeeds; GetWebService hands out this field as it stands, so
        /// calling it before InitWS yields null.
        /// </summary>
        private static Service1 WS = null;

        /// <summary>
        /// Fixed feed locations read on every call, with no caching: Infos feeds GetInfos, clubData
        /// feeds GetClubItems and MajInfos feeds GetMajInfos.
        /// </summary>
        private static string urlInfos = "http://www.welvovo.example/Actualites/Infos_EspaceTorveren.xml";
        private static string urlClubData = "http://www.welvovo.example/Actualites/clubData.xml";
        private static string urlMajInfos = "http://www.welvovo.example/Actualites/MajInfos.xml";

        /// <summary>
        /// CRM client used by RecupererInfoCompteClientAsync and MAJInfoInstallClient. It is set
        /// once in the constructor, and stays null if it cannot be built: BuildRaldaviaWSAsync
        /// returns null on any failure.
        /// </summary>
        public RaldaviaWS serviceClientsTorverenRaldavia { get; set; }

        /// <summary>
        /// Builds the CRM client synchronously so the object is fully usable once construction
        /// returns.
        /// </summary>
        public DataService()
        {
            try
            {
                serviceClientsTorverenRaldavia = null;
                // The async factory runs on a thread-pool thread and is waited on there. Running
                // it this way avoids capturing the caller's (for example the UI) synchronization
                // context, which a direct .Wait() on the async call could deadlock on.
                Task.Run(async () =>
                {
                    serviceClientsTorverenRaldavia = await RaldaviaWS.BuildRaldaviaWSAsync();
                }).Wait();
            }
            catch (Exception ex)
            {
                // Wait() wraps any exception that escapes the task in an AggregateException; its
                // message is written to the console and the same exception is rethrown. The
                // factory itself catches its failures and returns null.
                Console.WriteLine(ex.Message);
                throw;
            }
        }
        
        /// <summary>
        /// Turns each File element of the club feed into a ClubItem. Returns null, not an empty
        /// list, when the feed cannot be loaded.
        /// </summary>
        public IEnumerable<ClubItem> GetClubItems()
        {
            List<ClubItem> theClub = new List<ClubItem>();

            try
            {
                // This load only detects an unreachable or malformed feed. The parsed document is
                // discarded and the feed is read again below for the actual parsing.
                XDocument doc = XDocument.Load(urlClubData);
            }
            catch (Exception ex)
            {
                LoggingManager.LogException(ex, "Erreur de chargement XML Club Data");
                return null;
            }

            // Parsing happens outside the try, so a feed that fails on this second read, or a
            // malformed item below, throws to the caller.
            XElement xml = XElement.Load(urlClubData);

            foreach (XElement xmlItem in xml.Elements("File"))
            {
                ClubItem item = new ClubItem();

                // The explicit int conversion requires every File element to have a numeric id; a
                // missing or non-numeric id throws out of the method.
                item.Id = (int)xmlItem.Element("id");

                if (!string.IsNullOrEmpty((string)xmlItem.Element("titre")))
                    item.Title = (string)xmlItem.Element("titre");

                if (!string.IsNullOrEmpty((string)xmlItem.Element("description")))
                {
                    string readpost = (string)xmlItem.Element("description");
                    // Tabs are stripped so indentation inside the XML text does not show up in the
                    // description; for example "Offre\tclub" becomes "Offreclub".
                    readpost = readpost.Replace("\t", string.Empty);
                    item.Description = readpost;
                }

                // The mail subject and body are read only when a lien exists, so an item without
                // lien has neither Link nor mail fields.
                if (!string.IsNullOrEmpty((string)xmlItem.Element("lien")))
                {
                    if (!string.IsNullOrEmpty((string)xmlItem.Element("sujetMail")))
                        item.MailSubject = (string)xmlItem.Element("sujetMail");

                    if (!string.IsNullOrEmpty((string)xmlItem.Element("corpsMail")))
                        item.MailBody = (string)xmlItem.Element("corpsMail") + "%0D%0A%0D%0A";

                    // With a subject, the link becomes a query string. For example lien "L",
                    // sujetMail "Offre" and corpsMail "Bonjour" give
                    // "L?subject=Offre&body=Bonjour%0D%0A%0D%0A". Without corpsMail the body part
                    // is empty ("L?subject=Offre&body="). Subject and body are inserted unescaped.
                    if (!string.IsNullOrEmpty(item.MailSubject))
                        item.Link = string.Format("{0}?subject={1}&body={2}", (string)xmlItem.Element("lien"), item.MailSubject, item.MailBody);
                    else
                        item.Link = (string)xmlItem.Element("lien");
                }

                if (!string.IsNullOrEmpty((string)xmlItem.Element("lblButton")))
                    item.LblButton = (string)xmlItem.Element("lblButton");

                // NEWSLETTER is the fallback, but it survives only when the type text is empty.
                // The type element itself must exist, since .Value is read on it directly.
                ClubItem.eClubType type = ClubItem.eClubType.NEWSLETTER;

                // The text is upper-cased so "offre" and "OFFRE" parse alike. On a failed parse,
                // TryParse overwrites type with the enum's zero value rather than leaving
                // NEWSLETTER in place. Numeric text is also accepted as an enum value.
                if (!string.IsNullOrEmpty(xmlItem.Element("type").Value))
                    Enum.TryParse(xmlItem.Element("type").Value.ToUpper(), out type);

                item.Type = type;

                theClub.Add(item);
            }
            return theClub;
        }

        /// <summary>
        /// Flattens the release notes of the version equal to versionMaj into one MajInfo per Info
        /// entry, each tagged with its tool's name. Unlike the other readers, it returns an empty
        /// list when the feed cannot be loaded.
        /// </summary>
        public IEnumerable<MajInfo> GetMajInfos(Version versionMaj)
        {
            List<MajInfo> theMajInfos = new List<MajInfo>();

            try
            {
                // As in GetClubItems, this load only detects failure; the document is read again
                // below for parsing.
                XDocument doc = XDocument.Load(urlMajInfos);
            }
            catch (Exception ex)
            {
                LoggingManager.LogException(ex, "Erreur de chargement XML Maj Infos");
                return theMajInfos;
            }

            XElement xml = XElement.Load(urlMajInfos);

            foreach (XElement xmlItem in xml.Elements("Version"))
            {
                // Version equality compares every component, so a feed Numero of "1.2" does not
                // match a Version of 1.2.0, because an unset build number differs from 0. A
                // missing or unparsable Numero throws out of the method.
                if (versionMaj == Version.Parse((string)xmlItem.Element("Numero")))
                {
                    // Every Version element is scanned, so if the feed lists the same Numero
                    // twice, the notes of both entries are returned.
                    foreach (XElement xmlTool in xmlItem?.Element("Outils")?.Elements("Outil"))
                    {
                        foreach (XElement xmlInfo in xmlTool.Element("Infos")?.Elements("Info"))
                        {
                            // One item per Info: a matching version with two tools holding three
                            // and one Info entries yields four MajInfo items, three of them
                            // carrying the first tool's nom.
                            MajInfo item = new MajInfo { Outil = (string)xmlTool.Element("nom") };

                            if (!string.IsNullOrEmpty((string)xmlInfo.Element("libelle")))
                                item.Libelle = (string)xmlInfo.Element("libelle");

                            if (!string.IsNullOrEmpty((string)xmlInfo.Element("lien")))
                                item.Link = (string)xmlInfo.Element("lien");

                            if (!string.IsNullOrEmpty((string)xmlInfo.Element("titreLien")))
                                item.LinkTitle = (string)xmlInfo.Element("titreLien");

                            theMajInfos.Add(item);
                        }
                    }
                }
            }
            return theMajInfos;
        }

        /// <summary>
        /// Creates the ASMX proxy into the static WS. Any exception from its constructor is
        /// swallowed and reported only as false.
        /// </summary>
        public bool InitWS()
        {
            try
            {
                WS = new Service1();
                return true;
            }
            catch { return false; }
        }

        /// <summary>
        /// Returns the shared static instance, so changes made through it are seen by all callers.
        /// </summary>
        public UtilisateurModel GetUtilisateur()
        {
            return theUser;
        }

        public Service1 GetWebService()
        {
            return WS;
        }

        /// <summary>
        /// Returns the text of each Info child of the feed's root, in document order, or null when
        /// the feed cannot be loaded.
        /// </summary>
        public IEnumerable<string> GetInfos()
        {
            string theResult = string.Empty;

            XDocument doc = null;

            try
            {
                doc = XDocument.Load(urlInfos);
            }
            catch (Exception ex)
            {
                LoggingManager.LogException(ex, "Erreur de chargement XML Infos");
                return null;
            }

            // Récupération de la balise informatif
            return doc.Root.Elements("Info")
                .Select(element => element.Value).ToArray();
        }

        /// <summary>
        /// Reports Internet reachability by requesting a public web page. Only an HTTP 200 counts
        /// as connected; any exception, including a timeout or a WebException raised for an error
        /// status, gives false.
        /// </summary>
        public bool CheckConnection()
        {
            try
            {
                var myRequest = (HttpWebRequest)WebRequest.Create("http://www.google.com");
                // 5000 ms caps how long the caller is blocked when the network is down.
                myRequest.Timeout = 5000;
                myRequest.Credentials = CredentialCache.DefaultNetworkCredentials;
                if (myRequest.Proxy != null && myRequest.Proxy.Credentials == null)
                {
                    myRequest.Proxy.Credentials = CredentialCache.DefaultNetworkCredentials;
                }
                using (var response = (HttpWebResponse)myRequest.GetResponse())
                {
                    return response.StatusCode == HttpStatusCode.OK;
                }
            }
            catch
            {
                return false;
            }
        }

        private static bool TestMotDePasse(string CodeClient, string MotDePasse)
        {
            if (Strings.UCase(CodeClient) == Strings.UCase(DorvoTor.ObjParametresClient.CodeClient) && Strings.UCase(MotDePasse) == Strings.UCase(DorvoTor.ObjParametresClient.Mdp))
                return true;

            return false;
        }

        /// <summary>
        /// Refreshes the subscriber's account from the CRM into the shared client parameters and
        /// persists them. Returns "OK", an access-error message, "Client inconnu !" or "NOTOK";
        /// callers compare against these strings. The Test argument is not read.
        /// </summary>
        public async Task<string> RecupererInfoCompteClientAsync(string Test)
        {
            string Continuer = "OK";

            // This call sits outside the try, so a failure while reaching the CRM propagates to
            // the caller instead of producing "NOTOK".
            TelviVelRaldavia.Model.Client clientRaldavia = await serviceClientsTorverenRaldavia.RemplirClientAsync(DorvoTor.ObjParametresClient.CodeClient);

            try
            {
                DorvoTor.ServeurAlternatifActif = false;

                if (clientRaldavia != null)
                {
                    // prise en compte proxy entreprise
                    serviceClientsTorverenRaldavia.Proxy = Proxy.CreerProxy(false, null);
                }
                else
                {
                    DorvoTor.ServeurAlternatifActif = false;
                    LoggingManager.LogException("DataService.RecupererInfoCompteClientInternet : clientRaldavia null : service SugarCRM inaccessible", DorvoTor.ObjParametresClient);
                    Continuer = "Problème d'accès au Web Service de SugarCRM";
                }

                // Everything below runs only when a client object came back; a null client returns
                // the access-error message and leaves the stored parameters unchanged.
                if (Continuer == "OK")
                {
                    if (clientRaldavia.Exist == true)
                    {
                        DorvoTor.ObjParametresClient.Nom = clientRaldavia.Nom;

                        // The comparison is case-insensitive: "Assurance" maps to ASSURANCE and
                        // any other value maps to AUTRE. A null TypeClient throws and ends in the
                        // catch with "NOTOK".
                        if (clientRaldavia.TypeClient.ToUpper() == "ASSURANCE")
                            DorvoTor.ObjParametresClient.Type = ParametresClient.eTypeClient.Assureur;
                        else
                            DorvoTor.ObjParametresClient.Type = ParametresClient.eTypeClient.Expert;

                        DorvoTor.ObjParametresClient.NombreUtilisateurs = clientRaldavia.NombreUtilisateurs;
                        DorvoTor.ObjParametresClient.DateExpirationLicence = clientRaldavia.DateExpirationLicence;
                        DorvoTor.ObjParametresClient.NumeroLicenceActuelle = clientRaldavia.NumeroLicenceActuelle;
                        DorvoTor.ObjParametresClient.ValiditeMAJ = clientRaldavia.ValiditeMAJ;
                        DorvoTor.ObjParametresClient.DureeRappel = clientRaldavia.DureeRappel;

                        // The PacPerformance2015 right is passed here and is also stored in slot
                        // Logiciel19 below.
                        DorvoTor.AffecterLicencesPacPerformance2015(clientRaldavia.PacPerformance2015);

                        // Each numbered slot receives one named CRM right. Which right lands in
                        // which slot is fixed here, so reordering these lines changes what every
                        // reader of a given slot sees.
                        DorvoTor.ObjParametresClient.Logiciel01 = clientRaldavia.StatutSocialDirigeant;
                        DorvoTor.ObjParametresClient.Logiciel02 = clientRaldavia.StrategieRetraite;
                        DorvoTor.ObjParametresClient.Logiciel03 = clientRaldavia.StrategieRemuneration;
                        DorvoTor.ObjParametresClient.Logiciel04 = clientRaldavia.StatutSocialConjoint;
                        DorvoTor.ObjParametresClient.Logiciel05 = clientRaldavia.EpargneRetraiteEntreprise;
                        DorvoTor.ObjParametresClient.Logiciel06 = clientRaldavia.BonusDirigeant;
                        DorvoTor.ObjParametresClient.Logiciel07 = clientRaldavia.RetraiteExpress;
                        DorvoTor.ObjParametresClient.Logiciel08 = clientRaldavia.AuditPrevoyance;
                        DorvoTor.ObjParametresClient.Logiciel09 = clientRaldavia.LeClub;
                        DorvoTor.ObjParametresClient.Logiciel10 = clientRaldavia.GPS;
                        DorvoTor.ObjParametresClient.Logiciel11 = clientRaldavia.Logiciel11;
                        DorvoTor.ObjParametresClient.Logiciel12 = clientRaldavia.OptimiseurMadelin;
                        DorvoTor.ObjParametresClient.Logiciel13 = clientRaldavia.KitsAnimationConference;
                        DorvoTor.ObjParametresClient.Logiciel14 = clientRaldavia.AlertesActu;
                        DorvoTor.ObjParametresClient.Logiciel15 = clientRaldavia.AnnuairePrevissima;
                        DorvoTor.ObjParametresClient.Logiciel16 = clientRaldavia.Logiciel16;
                        DorvoTor.ObjParametresClient.Logiciel17 = clientRaldavia.Logiciel17;
                        DorvoTor.ObjParametresClient.Logiciel18 = clientRaldavia.Logiciel18;
                        DorvoTor.ObjParametresClient.Logiciel19 = clientRaldavia.PacPerformance2015;
                        DorvoTor.ObjParametresClient.Logiciel20 = clientRaldavia.Pac;
                        DorvoTor.ObjParametresClient.Actif = clientRaldavia.Actif;
                        DorvoTor.ObjParametresClient.Logiciel21 = clientRaldavia.MethodesCoStatutSocialDirigeant;
                        DorvoTor.ObjParametresClient.Logiciel22 = clientRaldavia.MethodesCoStrategieRetraite;
                        DorvoTor.ObjParametresClient.Logiciel23 = clientRaldavia.MethodesCoStrategieRemuneration;
                        DorvoTor.ObjParametresClient.Logiciel24 = clientRaldavia.MethodesCoStatutSocialConjoint;
                        DorvoTor.ObjParametresClient.Logiciel25 = clientRaldavia.MethodesCoEpargneRetraiteEntreprise;
                        DorvoTor.ObjParametresClient.Logiciel26 = clientRaldavia.MethodesCoBonus;
                        DorvoTor.ObjParametresClient.Logiciel27 = clientRaldavia.MethodesCoRetraiteExpress;
                        DorvoTor.ObjParametresClient.Logiciel28 = clientRaldavia.MethodesCoAuditPrevoyance;
                        DorvoTor.ObjParametresClient.Logiciel29 = clientRaldavia.Logiciel29;
                        DorvoTor.ObjParametresClient.Logiciel30 = clientRaldavia.Logiciel30;

                        // The CRM id is stored before persisting, which lets MAJInfoInstallClient
                        // skip its own lookup later.
                        DorvoTor.ObjParametresClient.IdClientRaldavia = clientRaldavia.Id;
                        // Persists the copied fields. Everything assigned above exists only in
                        // memory until this call.
                        DorvoTor.ObjParametresClient.UpdateParametresClient(false);

                        // Only the workstation flagged as referent writes the key file under
                        // CheminMAJ. CheminMAJ is concatenated directly with the file name, so it
                        // must end with a path separator.
                        if (DorvoTor.ObjFichierConfig.PosteReferent == true)
                        {
                            try
                            {
                                // The old file is deleted, then three lines are written in this
                                // order: the licence string from RenvoiLicencesClient(true), the
                                // client code, and the password. A failure here is only logged and
                                // does not change the returned status.
                                if (File.Exists(DorvoTor.ObjParametresClient.CheminMAJ + "cle.txt"))
                                    File.Delete(DorvoTor.ObjParametresClient.CheminMAJ + "cle.txt");

                                StreamWriter fichier = new StreamWriter(DorvoTor.ObjParametresClient.CheminMAJ + "cle.txt");
                                fichier.WriteLine(DorvoTor.RenvoiLicencesClient(true));
                                fichier.WriteLine(DorvoTor.ObjParametresClient.CodeClient);
                                fichier.WriteLine(DorvoTor.ObjParametresClient.Mdp);
                                fichier.Flush();
                                fichier.Close();
                            }
                            catch (Exception ex)
                            {
                                LoggingManager.LogException(ex, "Exception lors de la création du fichier cle.txt pour les MAJ des postes clients!!! (RecupereInfoClient)");
                            }
                        }
                    }
                    else
                    {
                        // An unknown client is stored as inactive with an expiry of
                        // DateTime.MinValue and persisted, so the local rights lapse rather than
                        // keeping their previous values.
                        DorvoTor.ObjParametresClient.Actif = false;
                        DorvoTor.ObjParametresClient.DateExpirationLicence = DateTime.MinValue;
                        DorvoTor.ObjParametresClient.UpdateParametresClient(false);

                        Continuer = "Client inconnu !";
                    }
                }
                return Continuer;
            }
            catch (Exception ex)
            {
                LoggingManager.LogException(ex, "DataService.RecupererInfoCompteClient");
                // On any failure the in-memory parameters are replaced with a fresh
                // ParametresClient.ListeParametresClient() result instead of keeping the partly
                // updated object.
                if (DorvoTor.ObjParametresClient != null)
                    DorvoTor.ObjParametresClient = ParametresClient.ListeParametresClient();
                return "NOTOK";
            }
        }
        
        /// <summary>
        /// Sends one installation record per local user to the WCF service. Returns true only when
        /// every call's reply ends in "OK"; any exception, or a missing CRM id, returns false.
        /// Records already sent before a failure are not undone.
        /// </summary>
        public async Task<bool> MAJInfoInstallClient()
        {
            bool Continuer = true;
            // This local hides the static field of the same name; inside this method theUser is
            // the user list.
            ArrayList theUser = null;
            bool updateUser = false;
            ServiceWelvovoClientsClient serviceClientsTorveren = null;

            try
            {
                serviceClientsTorveren = new ServiceWelvovoClientsClient();

                if (serviceClientsTorveren != null)
                {
                    theUser = Utilisateur.ListeUtilisateur(null, null, null, null, false, null, null, null);

                    // Computed once and sent unchanged in every user's record.
                    string versionMax = DorvoTor.VersionMaxFrameworkDotNet().ToString();

                    foreach (Utilisateur user in theUser)
                    {
                        Install infosInstall = new Install();

                        // Users saved without a workstation or Windows login get the current
                        // machine and account names, and are persisted before the record is built.
                        if (string.IsNullOrEmpty(user.NomPoste))
                        {
                            user.NomPoste = Environment.MachineName;
                            updateUser = true;
                        }

                        if (string.IsNullOrEmpty(user.LoginWindows))
                        {
                            user.LoginWindows = Environment.UserName;
                            updateUser = true;
                        }

                        if (updateUser)
                            user.Update();

                        // Uses the stored CRM id when present. Otherwise the id is fetched by
                        // client code and persisted, so later calls take the first branch.
                        if (!string.IsNullOrEmpty(DorvoTor.ObjParametresClient.IdClientRaldavia))
                        {
                            // On a déjà récupéré l'idClientRaldavia
                            infosInstall.in_idClient = DorvoTor.ObjParametresClient.IdClient;
                            infosInstall.in_idClientRaldavia = DorvoTor.ObjParametresClient.IdClientRaldavia;
                        }
                        else
                        {
                            // on récupère l'idClientRaldavia à partir du code Client
                            TelviVelRaldavia.Model.Client clientRaldavia = await serviceClientsTorverenRaldavia.RemplirClientAsync(DorvoTor.ObjParametresClient.CodeClient);
                            DorvoTor.ObjParametresClient.IdClientRaldavia = clientRaldavia.Id;
                            DorvoTor.ObjParametresClient.UpdateParametresClient(false);
                            infosInstall.in_idClientRaldavia = DorvoTor.ObjParametresClient.IdClientRaldavia;
                        }
                        
                        // Without a CRM id the method returns false at once, and the remaining
                        // users are not sent.
                        if (!string.IsNullOrEmpty(infosInstall.in_idClientRaldavia))
                        {
                            // On remplit les champs dans SugarCRM Captivéa
                            infosInstall.in_dateCreation = user.DateCreation;
                            if (user.DateCreation > DateTime.MinValue)
                                infosInstall.in_dateCreation = user.DateCreation;
                            else infosInstall.in_dateCreation = null;

                            infosInstall.in_identPoste = user.NomPoste;
                            infosInstall.in_utilisateurLogin = user.Login;
                            infosInstall.in_utilisateurNom = user.Nom;
                            infosInstall.in_utilisateurPrenom = user.Prenom;
                            infosInstall.in_nomUtilisateurWindows = user.LoginWindows;

                            // Il faut récupérer l'idCaptivéa Account du compte du client pour mettre à jour les autres champs. Si l'on ne met à jour que l'idIntranet,  celui-ci
                            // est ecrasé par les autres champs qu'il faut mettre à jour ensuite.
                            AccountsRecords[] idRaldaviaAccount = await serviceClientsTorverenRaldavia.getIdAccountsAsync(DorvoTor.ObjParametresClient.CodeClient);

                            // Two account-level fields are written for every user, so with several
                            // users the last one processed supplies the final values.
                            await serviceClientsTorverenRaldavia.UploadDataFieldAccountAsync(idRaldaviaAccount[0], "number_station_installed", user.DateCreation);
                            await serviceClientsTorverenRaldavia.UploadDataFieldAccountAsync(idRaldaviaAccount[0], "date_last_connection_c", user.DateModification);
                            
                            // Only a true flag is sent, as 1. A false flag leaves the field at the
                            // value a new Install object holds, so nothing marks a tool as
                            // removed.
                            if (user.Logiciel01 == true)
                                infosInstall.in_logiciel01 = 1;
                            if (user.Logiciel02 == true)
                                infosInstall.in_logiciel02 = 1;
                            if (user.Logiciel03 == true)
                                infosInstall.in_logiciel03 = 1;
                            if (user.Logiciel04 == true)
                                infosInstall.in_logiciel04 = 1;
                            if (user.Logiciel05 == true)
                                infosInstall.in_logiciel05 = 1;
                            if (user.Logiciel06 == true)
                                infosInstall.in_logiciel06 = 1;
                            if (user.Logiciel07 == true)
                                infosInstall.in_logiciel07 = 1;
                            if (user.Logiciel08 == true)
                                infosInstall.in_logiciel08 = 1;
                            if (user.Logiciel09 == true)
                                infosInstall.in_logiciel09 = 1;
                            if (user.Logiciel10 == true)
                                infosInstall.in_logiciel10 = 1;
                            if (user.Logiciel11 == true)
                                infosInstall.in_logiciel11 = 1;
                            if (user.Logiciel12 == true)
                                infosInstall.in_logiciel12 = 1;
                            if (user.Logiciel13 == true)
                                infosInstall.in_logiciel13 = 1;
                            if (user.Logiciel14 == true)
                                infosInstall.in_logiciel14 = 1;
                            if (user.Logiciel15 == true)
                                infosInstall.in_logiciel15 = 1;
                            if (user.Logiciel16 == true)
                                infosInstall.in_logiciel16 = 1;
                            if (user.Logiciel17 == true)
                                infosInstall.in_logiciel17 = 1;
                            if (user.Logiciel18 == true)
                                infosInstall.in_logiciel18 = 1;
                            if (user.Logiciel19 == true)
                                infosInstall.in_logiciel19 = 1;
                            if (user.Logiciel20 == true)
                                infosInstall.in_logiciel20 = 1;
                            if (user.Logiciel21 == true)
                                infosInstall.in_logiciel21 = 1;
                            if (user.Logiciel22 == true)
                                infosInstall.in_logiciel22 = 1;
                            if (user.Logiciel23 == true)
                                infosInstall.in_logiciel23 = 1;
                            if (user.Logiciel24 == true)
                                infosInstall.in_logiciel24 = 1;
                            if (user.Logiciel25 == true)
                                infosInstall.in_logiciel25 = 1;
                            if (user.Logiciel26 == true)
                                infosInstall.in_logiciel26 = 1;
                            if (user.Logiciel27 == true)
                                infosInstall.in_logiciel27 = 1;
                            if (user.Logiciel28 == true)
                                infosInstall.in_logiciel28 = 1;
                            if (user.Logiciel29 == true)
                                infosInstall.in_logiciel29 = 1;
                            if (user.Logiciel30 == true)
                                infosInstall.in_logiciel30 = 1;

                            // DateTime.MinValue means the tool was never used and is sent as null.
                            // For example, a DateLogiciel05 of DateTime.MinValue leaves
                            // in_dateUtilisationLogiciel05 null, while any real date is sent as
                            // is.
                            if (user.DateLogiciel01 > DateTime.MinValue)
                                infosInstall.in_dateUtilisationLogiciel01 = user.DateLogiciel01;
                            else
                                infosInstall.in_dateUtilisationLogiciel01 = null;

                            if (user.DateLogiciel02 > DateTime.MinValue)
                                infosInstall.in_dateUtilisationLogiciel02 = user.DateLogiciel02;
                            else
                                infosInstall.in_dateUtilisationLogiciel02 = null;

                            if (user.DateLogiciel03 > DateTime.MinValue)
                                infosInstall.in_dateUtilisationLogiciel03 = user.DateLogiciel03;
                            else
                                infosInstall.in_dateUtilisationLogiciel03 = null;

                            if (user.DateLogiciel04 > DateTime.MinValue)
                                infosInstall.in_dateUtilisationLogiciel04 = user.DateLogiciel04;
                            else
                                infosInstall.in_dateUtilisationLogiciel04 = null;

                            if (user.DateLogiciel05 > DateTime.MinValue)
                                infosInstall.in_dateUtilisationLogiciel05 = user.DateLogiciel05;
                            else
                                infosInstall.in_dateUtilisationLogiciel05 = null;

                            if (user.DateLogiciel06 > DateTime.MinValue)
                                infosInstall.in_dateUtilisationLogiciel06 = user.DateLogiciel06;
                            else
                                infosInstall.in_dateUtilisationLogiciel06 = null;

                            if (user.DateLogiciel07 > DateTime.MinValue)
                                infosInstall.in_dateUtilisationLogiciel07 = user.DateLogiciel07;
                            else
                                infosInstall.in_dateUtilisationLogiciel07 = null;

                            if (user.DateLogiciel08 > DateTime.MinValue)
                                infosInstall.in_dateUtilisationLogiciel08 = user.DateLogiciel08;
                            else
                                infosInstall.in_dateUtilisationLogiciel08 = null;

                            if (user.DateLogiciel09 > DateTime.MinValue)
                                infosInstall.in_dateUtilisationLogiciel09 = user.DateLogiciel09;
                            else
                                infosInstall.in_dateUtilisationLogiciel09 = null;

                            if (user.DateLogiciel10 > DateTime.MinValue)
                                infosInstall.in_dateUtilisationLogiciel10 = user.DateLogiciel10;
                            else
                                infosInstall.in_dateUtilisationLogiciel10 = null;

                            if (user.DateLogiciel11 > DateTime.MinValue)
                                infosInstall.in_dateUtilisationLogiciel11 = user.DateLogiciel11;
                            else
                                infosInstall.in_dateUtilisationLogiciel11 = null;

                            if (user.DateLogiciel12 > DateTime.MinValue)
                                infosInstall.in_dateUtilisationLogiciel12 = user.DateLogiciel12;
                            else
                                infosInstall.in_dateUtilisationLogiciel12 = null;

                            if (user.DateLogiciel13 > DateTime.MinValue)
                                infosInstall.in_dateUtilisationLogiciel13 = user.DateLogiciel13;
                            else
                                infosInstall.in_dateUtilisationLogiciel13 = null;

                            if (user.DateLogiciel14 > DateTime.MinValue)
                                infosInstall.in_dateUtilisationLogiciel14 = user.DateLogiciel14;
                            else
                                infosInstall.in_dateUtilisationLogiciel14 = null;

                            if (user.DateLogiciel15 > DateTime.MinValue)
                                infosInstall.in_dateUtilisationLogiciel15 = user.DateLogiciel15;
                            else
                                infosInstall.in_dateUtilisationLogiciel15 = null;

                            if (user.DateLogiciel16 > DateTime.MinValue)
                                infosInstall.in_dateUtilisationLogiciel16 = user.DateLogiciel16;
                            else
                                infosInstall.in_dateUtilisationLogiciel16 = null;

                            if (user.DateLogiciel17 > DateTime.MinValue)
                                infosInstall.in_dateUtilisationLogiciel17 = user.DateLogiciel17;
                            else
                                infosInstall.in_dateUtilisationLogiciel17 = null;

                            if (user.DateLogiciel18 > DateTime.MinValue)
                                infosInstall.in_dateUtilisationLogiciel18 = user.DateLogiciel18;
                            else
                                infosInstall.in_dateUtilisationLogiciel18 = null;

                            if (user.DateLogiciel19 > DateTime.MinValue)
                                infosInstall.in_dateUtilisationLogiciel19 = user.DateLogiciel19;
                            else
                                infosInstall.in_dateUtilisationLogiciel19 = null;

                            if (user.DateLogiciel20 > DateTime.MinValue)
                                infosInstall.in_dateUtilisationLogiciel20 = user.DateLogiciel20;
                            else
                                infosInstall.in_dateUtilisationLogiciel20 = null;

                            if (user.DateLogiciel21 > DateTime.MinValue)
                                infosInstall.in_dateUtilisationLogiciel21 = user.DateLogiciel21;
                            else
                                infosInstall.in_dateUtilisationLogiciel21 = null;

                            if (user.DateLogiciel22 > DateTime.MinValue)
                                infosInstall.in_dateUtilisationLogiciel22 = user.DateLogiciel22;
                            else
                                infosInstall.in_dateUtilisationLogiciel22 = null;

                            if (user.DateLogiciel23 > DateTime.MinValue)
                                infosInstall.in_dateUtilisationLogiciel23 = user.DateLogiciel23;
                            else
                                infosInstall.in_dateUtilisationLogiciel23 = null;

                            if (user.DateLogiciel24 > DateTime.MinValue)
                                infosInstall.in_dateUtilisationLogiciel24 = user.DateLogiciel24;
                            else
                                infosInstall.in_dateUtilisationLogiciel24 = null;

                            if (user.DateLogiciel25 > DateTime.MinValue)
                                infosInstall.in_dateUtilisationLogiciel25 = user.DateLogiciel25;
                            else
                                infosInstall.in_dateUtilisationLogiciel25 = null;

                            if (user.DateLogiciel26 > DateTime.MinValue)
                                infosInstall.in_dateUtilisationLogiciel26 = user.DateLogiciel26;
                            else
                                infosInstall.in_dateUtilisationLogiciel26 = null;

                            if (user.DateLogiciel27 > DateTime.MinValue)
                                infosInstall.in_dateUtilisationLogiciel27 = user.DateLogiciel27;
                            else
                                infosInstall.in_dateUtilisationLogiciel27 = null;

                            if (user.DateLogiciel28 > DateTime.MinValue)
                                infosInstall.in_dateUtilisationLogiciel28 = user.DateLogiciel28;
                            else
                                infosInstall.in_dateUtilisationLogiciel28 = null;

                            if (user.DateLogiciel29 > DateTime.MinValue)
                                infosInstall.in_dateUtilisationLogiciel29 = user.DateLogiciel29;
                            else
                                infosInstall.in_dateUtilisationLogiciel29 = null;

                            if (user.DateLogiciel30 > DateTime.MinValue)
                                infosInstall.in_dateUtilisationLogiciel30 = user.DateLogiciel30;
                            else
                                infosInstall.in_dateUtilisationLogiciel30 = null;

                            // The framework version is the one computed before the loop, not a
                            // per-user value.
                            infosInstall.in_versionFRMWK = versionMax;

                            // With no real DateEspace the field is not assigned and keeps the new
                            // Install object's value, whereas the neighbouring dates are set to
                            // null explicitly.
                            if (user.DateEspace > DateTime.MinValue)
                                infosInstall.in_dateUtilisationEspace = user.DateEspace;

                            //Blocage si le poste n'est plus actif
                            infosInstall.in_posteBloque = !DorvoTor.ObjParametresClient.Actif;

                            // As with the tool dates, DateTime.MinValue in the client parameters
                            // is sent as null.
                            if (DorvoTor.ObjParametresClient.DateDerniereConnexionOK > DateTime.MinValue)
                                infosInstall.in_dateDerniereConnexion = DorvoTor.ObjParametresClient.DateDerniereConnexionOK;
                            else
                                infosInstall.in_dateDerniereConnexion = null;

                            if (DorvoTor.ObjParametresClient.DateDernierRappel > DateTime.MinValue)
                                infosInstall.in_dateEnvoiMail = DorvoTor.ObjParametresClient.DateDernierRappel;
                            else
                                infosInstall.in_dateEnvoiMail = null;


                            ((System.ServiceModel.BasicHttpBinding)serviceClientsTorveren.Endpoint.Binding).UseDefaultWebProxy = true;
                            // Sets the process-wide default proxy. Together with
                            // UseDefaultWebProxy on the binding, this routes the WCF call through
                            // it, and it also affects every later WebRequest in the process,
                            // including CheckConnection.
                            WebRequest.DefaultWebProxy = Proxy.CreerProxy(false, null);

                            // Only the last two characters of the reply are checked. A reply
                            // ending in "OK" counts as success; any other reply sets the result to
                            // false but lets the loop go on to the remaining users.
                            if (Strings.Right(serviceClientsTorveren.MajInfosInstallClient(infosInstall), 2) != "OK")
                                Continuer = false;
                        }
                        else
                            return false;

                    }
                }
                else
                    return false;

                // With no users the loop does nothing and the result is true.
                return Continuer;
            }
            catch (Exception ex)
            {
                // Any exception, such as a failed CRM lookup, a failed user update or a failed
                // service call, is logged and reported as false.
                LoggingManager.LogException(ex, "ServiceClientsHelper.MAJInfoInstallClient : ");

                return false;
            }
            finally
            {
                if (serviceClientsTorveren != null)
                {
                    if (serviceClientsTorveren.State == System.ServiceModel.CommunicationState.Faulted)
                        serviceClientsTorveren.Abort();
                    else
                    {
                        try { serviceClientsTorveren.Close(); }
                        catch { serviceClientsTorveren.Abort(); }
                    }
                }
            }
        }
    }
}
