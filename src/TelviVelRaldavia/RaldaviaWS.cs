/*
 * Wraps a JSON REST API reached through HttpWebRequest. The constructor reads endpoint paths from
 * Config.xml. BuildRaldaviaWSAsync then fetches an OAuth token and fills the product dictionaries.
 * Each remote operation appends a configured path to _baseUrl, builds its JSON body by string
 * concatenation with JsonString for escaping, and sends it through CallAsync. CallAsync fetches a
 * token when none is held, refreshes it and repeats the call on HTTP 401, and returns null on 404
 * or 422. Higher-level methods chain accounts, contacts, won opportunities and opportunity lines,
 * summing line quantities per product name from an embedded XML resource. The results feed licence
 * counts, authorisation messages and a Model.Client.
 */
using Newtonsoft.Json;
using TelviVelRaldavia.Model;
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Net;
using System.Text;
using System.Threading.Tasks;
using System.Xml.Linq;
using log4net.Repository.Hierarchy;
using System.Xml;

namespace TelviVelRaldavia
{
    /// <summary>
    /// Instances keep mutable state between calls: Token, account, CodeClient, the product
    /// dictionaries, NomsContrats and the contract flags. The result of one method can therefore
    /// depend on which methods already ran on the same instance.
    /// </summary>
    public class RaldaviaWS
    {
        public WebProxy Proxy { get; set; }
        /// <summary>
        /// Every endpoint is formed by plain string concatenation of this prefix, a path field
        /// below and sometimes an id. Any separators must therefore already be present in the
        /// configured values.
        /// </summary>
        private string _baseUrl;
        private string _urlToken;
        private string _urlContacts;
        private string _urlAccountsFilter;
        private string _urlLinkProducts;
        private string _urlContactsFilter;
        private string _urlOpportunitiesFilter;
        private string _urlProducts;

        // url filter pour les lignes d'opportunités.
        private string _urlLineOpprotunityFilter;

        // url pour les comptes
        private string _urlAccounts;
        /// <summary>
        /// Sent as the username in the password-grant token request built by GetToken.
        /// </summary>
        private string _userNameForToken =>  "api.user";

        /// <summary>
        /// Set to true by FillTriRecords when a sell type lowercases to "pac initial", and never
        /// set back to false. RemplirClientAsync reads it before IsTypePac, so when both are set
        /// the StrategieRetraite count goes to Pac and not to PacPerformance2015.
        /// </summary>
        private bool IsPacInitial { get; set; } = false;
        /// <summary>
        /// Set to true by FillTriRecords when a sell type lowercases to exactly "pac". It is only
        /// consulted by RemplirClientAsync when IsPacInitial is false.
        /// </summary>
        public bool IsTypePac { get; set; } = false;
        /// <summary>
        /// Set to true by FillTriRecords when a sell type lowercases to "zoom_carriere". When it is
        /// false, RemplirClientAsync reports 0 for ZoomCarriere whatever the summed licence count
        /// is.
        /// </summary>
        public bool IsZoomCarriere { get; set; } = false;
        private string _passwordForToken => "YOUR_API_PASSWORD";

        /// <summary>
        /// Overwritten by getIdAccountsAsync with the last customer code looked up, so it follows
        /// the most recent lookup on this instance.
        /// </summary>
        public string CodeClient { get; set; }

        /// <summary>
        /// Le compte
        /// </summary>
        public AccountsRecords account { get; set; }

        /// <summary>
        /// Stays null until GetToken succeeds. CallAsync fetches a token when this is empty.
        /// CreateRequest sends it as an OAuth-Token query parameter for POST and as an oauth-token
        /// header for every other verb.
        /// </summary>
        public string Token { get; set; }
        /// <summary>
        /// Maps product name to product id, filled by FillDictionaryProduct. Because Dictionary.Add
        /// is used, a second FillDictionaryProductsIdAsync on the same instance throws
        /// ArgumentException on the first name already present.
        /// </summary>
        public Dictionary<string, string> ProductDictionary { get; set; } = new Dictionary<string, string>();
        /// <summary>
        /// Filled by FillDictionaryELogiciel_ProductId only for the product ids it recognises. Add
        /// throws if the same ELogiciel is added twice.
        /// </summary>
        public Dictionary<ELogiciel, string> DictionaryELogiciel_ProductId { get; set; } = new Dictionary<ELogiciel, string>();

        /// <summary>
        /// Le nombre de licences max pour les rapports
        /// </summary>
        public readonly int NbreLimiteRapports = 30;
        /// <summary>
        /// Accumulates the lowercased sell type of every opportunity that FillTriRecords inspects,
        /// with duplicates kept. Nothing shown clears it.
        /// </summary>
        public List<string> NomsContrats{ get; set; } = new List<string>();



        #region Name of WebApi

        /// <summary>
        /// Placed between a contact id and a product id to form the DELETE path used by
        /// RemovelinkProductAsync.
        /// </summary>
        private readonly string product_templates_link = "/link/product_templates_link/";
        /// <summary>
        /// This and the next path are the same "/link" suffix. The target relation is chosen by the
        /// link_name value in the POST body, not by the URL.
        /// </summary>
        private readonly string linkLinkContactToAccountAsync = "/link";
        private readonly string linkLinkContactToProduct = "/link";

        #endregion



        /// <summary>
        /// SetConfig runs synchronously here, so construction fails if Config.xml or any expected
        /// node is missing. No token is requested yet.
        /// </summary>
        public RaldaviaWS()
        {
            account = new AccountsRecords();
            SetConfig();
        }
        /// <summary>
        /// Order matters only loosely: the token comes first, and FillDictionaryProductsIdAsync
        /// would also fetch one through CallAsync if it were missing. Any exception, including a
        /// missing config file, is written to the console and turns into a null result, so callers
        /// must check for null.
        /// </summary>
        public static async Task<RaldaviaWS> BuildRaldaviaWSAsync()
        {
            try
            {
                var raldaviaWS = new RaldaviaWS();

                await raldaviaWS.GetToken();
                await raldaviaWS.FillDictionaryProductsIdAsync();
                return raldaviaWS;
            }
            catch(Exception e)
            {
                Console.WriteLine(e.Message);
                return null;
            }
        }
        private void SetConfig()
        {
            // The file is resolved against the application's base directory, not the current
            // working directory.
            string pathFichierConfig = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Config.xml");
            XmlDocument doc = new XmlDocument();
            doc.Load(pathFichierConfig);

            XmlNode appSetxml = doc.SelectSingleNode("//appSettings");
            // XPath expressions starting with "//" search the whole document from its root, so
            // this and the following lookups are not limited to the appSettings node. A missing
            // element gives null and the InnerText access then throws NullReferenceException.
            XmlNode raldaviaUrl = appSetxml.SelectSingleNode("//raldaviaUrlV11");
            _baseUrl = raldaviaUrl.InnerText;
            _urlToken = appSetxml.SelectSingleNode("//tokenUrl").InnerText;
            _urlContacts = appSetxml.SelectSingleNode("//contactsUrl").InnerText;
            _urlAccounts = appSetxml.SelectSingleNode("//accountsUrl").InnerText;
            _urlAccountsFilter = appSetxml.SelectSingleNode("//accountsFilterUrl").InnerText;
            _urlLinkProducts = appSetxml.SelectSingleNode("//productsLinkUrl").InnerText;
            _urlContactsFilter = appSetxml.SelectSingleNode("//contactsFilterUrl").InnerText;
            _urlOpportunitiesFilter = appSetxml.SelectSingleNode("//opportunityFilterUrl").InnerText;
            _urlProducts = appSetxml.SelectSingleNode("//productsUrl").InnerText;
            _urlLineOpprotunityFilter = appSetxml.SelectSingleNode("//lineOpportunityFilterUrl").InnerText;
        }
        /// <summary>
        /// Requests an OAuth2 token with the password grant. When CallAsync returns null (HTTP 404
        /// or 422), Token keeps its previous value. When the response has no access_token, Token
        /// becomes null.
        /// </summary>
        private async Task GetToken()
        {
            #region request

            string url = _baseUrl + _urlToken;

            const string grantType = "password";
            const string clientId = "sugar";

            // Unlike the other request bodies, the credential values are concatenated directly
            // instead of going through JsonString.
            string jsonRequest = "{ \"grant_type\":\"" + grantType + "\" ,\"client_id\":\""
                                    + clientId + "\" ,\"client_secret\":\"" + "" + "\" ,\"username\" :\"" + _userNameForToken
                                    + "\",\"password\":\"" + _passwordForToken + "\" , \"platform\":\"base\" }";

            #endregion

            // isTokenCall stops CallAsync from fetching a token before this request, which would
            // otherwise call GetToken again from inside GetToken.
            string oauth2_token_response = await CallAsync(url, jsonRequest, "POST", isTokenCall: true);

            if (oauth2_token_response != null)
            {
                TokenObject tokenObject = JsonConvert.DeserializeObject<TokenObject>(oauth2_token_response);
                Token = tokenObject?.access_token;
            }
        }
        /// <summary>
        /// Builds contacts path + contactId + "/link/product_templates_link/" + productId. The
        /// empty body means CallAsync writes nothing before sending the DELETE.
        /// </summary>
        public async Task RemovelinkProductAsync(string contactId, string productId)
        {
            string url = _baseUrl + _urlContacts + contactId + product_templates_link + productId;
            await CallAsync(url, "", "DELETE");
        }
        /// <summary>
        /// Lie un contact à un compte
        /// </summary>
        /// <param name="contactId">Id du contact</param>
        /// <param name="accountId">Id du compte</param>
        public async Task LinkContactToAccountAsync(string contactId, string accountId)
        {
            //Debug des méthodes
            System.Diagnostics.Stopwatch stopwatch = System.Diagnostics.Stopwatch.StartNew();

            // accountId is quoted and escaped by JsonString. The relation name in link_name
            // selects the contact-to-account link on the generic "/link" endpoint.
            string requestJSon = "{\"link_name\": \"accounts_contacts__link\",\"ids\":[" + JsonString(accountId) + "]}";
            string url = _baseUrl + _urlContacts + contactId + linkLinkContactToAccountAsync;

            await CallAsync(url, requestJSon, "POST");

            stopwatch.Stop();
        }
        /// <summary>
        /// Links all given product ids to the contact in one POST, using the link_name
        /// product_templates_link. contact.id supplies the path segment, so contact must not be
        /// null.
        /// </summary>
        public async Task LinkContactToProduct(ContactRecord contact, List<string> productIdsList)
        {
            //Debug des méthodes
            System.Diagnostics.Stopwatch stopwatch = System.Diagnostics.Stopwatch.StartNew();

            // Builds the quoted, comma-separated id list. An empty list gives "ids":[] and the
            // POST is still sent.
            var constructStringProductIds = new StringBuilder();
            if (productIdsList.Any())
            {
                foreach (string productId in productIdsList)
                {
                    if (productId != productIdsList.Last())
                    {
                        constructStringProductIds.Append(JsonString(productId) + ",");
                    }
                    else
                    {
                        constructStringProductIds.Append(JsonString(productId));
                    }
                }
            }

            string requestJSon = "{\"link_name\": \"product_templates_link\",\"ids\":[" + constructStringProductIds.ToString() + "]}";
            string url = _baseUrl + _urlContacts + contact.id + linkLinkContactToProduct;
            await CallAsync(url, requestJSon, "POST");

            stopwatch.Stop();
        }
        /// <summary>
        /// Créé un contact dans Captivéa
        /// </summary>
        /// <param name="code_client">Le code client du contact</param>
        /// <param name="contact">objet de type ContactRecord à envoyé à Captivéa</param>
        /// <returns>Renvoi l'id du contact créé dans Captivéa</returns>
        public async Task<ContactRecord> CreateContactAsync(string code_client, ContactRecord contact)
        {
            //Debug des méthodes
            System.Diagnostics.Stopwatch stopwatch = System.Diagnostics.Stopwatch.StartNew();

            string record_reponse = "";
            #region request

            string requestJson =
                "{\"prenom_utilisateur_c\":" + JsonString(contact.prenom_utilisateur_c) + ",\"nom_utilisateur_c\":" + JsonString(contact.nom_utilisateur_c) +
                ",\"last_name\":" + JsonString(contact.nom_utilisateur_c) + ",\"first_name\":" + JsonString(contact.prenom_utilisateur_c) +
                ",\"email1\":" + JsonString(contact.email1) + ",\"title\":[" + contact.title_InString + "],\"account_id\":" + JsonString(contact.account_id) + "}";

            // Posting to the collection path, with no id appended, is what creates the record.
            string url = _baseUrl + _urlContacts;
            #endregion
            record_reponse = await CallAsync(url, requestJson, "POST");

            stopwatch.Stop();

            return JsonConvert.DeserializeObject<ContactRecord>(record_reponse);

        }
        /// <summary>
        /// Supprime un contact dans Captivéa
        /// </summary>
        /// <param name="idRaldavia">Le code client du contact</param>
        /// <returns>Renvoi l'id du contact supprimé dans Captivéa</returns>
        public async Task<string> RemoveContactAsync(string idRaldavia)
        {
            //Debug des méthodes
            System.Diagnostics.Stopwatch stopwatch = System.Diagnostics.Stopwatch.StartNew();

            string record_reponse = "";
            #region request

            string requestJson = "";
            string url = _baseUrl + _urlContacts + idRaldavia;
            #endregion
            record_reponse = await CallAsync(url, requestJson, "DELETE");

            stopwatch.Stop();

            return record_reponse;

        }

        /// <summary>
        /// Met à jour un contact
        /// </summary>
        /// <param name="contact">Objet de type ContactRecord à envoyé à Captivéa</param>
        /// <param name="fullUpdate">Paramètre par défaut à false, envoie uniquement les champs principaux, si true, envoi la totalité</param>
        /// <returns>Retourne la réponse reçu par Captivéa</returns>
        public async Task<string> UpdateContactAsync(ContactRecord contact, bool fullUpdate = false)
        {
            try
            {
                //Debug des méthodes
                System.Diagnostics.Stopwatch stopwatch = System.Diagnostics.Stopwatch.StartNew();

                string record_reponse = string.Empty;
                string requestJson = string.Empty;
                if (fullUpdate)
                {
                    requestJson = JsonConvert.SerializeObject(contact);
                }
                else
                {
                    // title_InString goes inside the brackets unescaped, as in CreateContactAsync;
                    // the other values pass through JsonString.
                    requestJson = "{\"prenom_utilisateur_c\":" + JsonString(contact.prenom_utilisateur_c) + ",\"nom_utilisateur_c\":" + JsonString(contact.nom_utilisateur_c) + ",\"email1\":" + JsonString(contact.email1) + ",\"title\":[" + contact.title_InString + "],\"salutation\":" + JsonString(contact.salutation) + ",\"account_id\":" + JsonString(contact.account_id) + "}";
                }

                string url = _baseUrl + _urlContacts + contact.id;

                record_reponse = await CallAsync(url, requestJson, "PUT");

                stopwatch.Stop();

                return record_reponse;
            }
            catch (Exception e)
            {
                Helper.LogHelper.MessageError(e);
                return null;
            }
        }

        /// <summary>
        ///  Récupère un Record Account à partir d'un code client
        /// </summary>
        /// <param name="code_client">Le code client</param>
        /// <returns>Liste de Record Account</returns>
        public async Task<AccountsRecords[]> getIdAccountsAsync(string code_client)
        {
            //Debug des méthodes
            System.Diagnostics.Stopwatch stopwatch = System.Diagnostics.Stopwatch.StartNew();
            var arrayTriRecords = new AccountsRecords[] { };
            CodeClient = code_client;

            // Example: code_client ABC gives {"filter":[{"customer_code":"ABC"}]}, posted to the
            // accounts filter endpoint.
            string requestJson = "{\"filter\":[{\"customer_code\":" + JsonString(code_client) + "}]}";
            string url = _baseUrl + _urlAccountsFilter;

            string record_response = await CallAsync(url, requestJson, "POST");
            if (string.IsNullOrEmpty(record_response)) return null;
            var accountObject = JsonConvert.DeserializeObject<ObjectAccountModel>(record_response);

            var triRecords = new List<AccountsRecords>();
            // Records are copied in the order the server returns them. Callers take the first one
            // as the customer's main account.
            foreach (var item in accountObject.records)
            {
                triRecords.Add(item);
            }

            stopwatch.Stop();

            //Si pas de résultat, la liste est vide, et sert à spam un message de résultat nulle
            if (triRecords.Count == 0) return arrayTriRecords;

            arrayTriRecords = triRecords.ToArray();
            return arrayTriRecords;
        }

        /// <summary>
        /// Récupère un Record Contact à partir d'un ID contact
        /// </summary>
        /// <param name="contact_id">L'Id du contact</param>
        /// <returns>Record contact</returns>
        public async Task<ContactRecord> getContactAsync(string contact_id)
        {
            //Debug des méthodes
            System.Diagnostics.Stopwatch stopwatch = System.Diagnostics.Stopwatch.StartNew();

            string requestJson = "";
            string url = _baseUrl + _urlContacts + contact_id;

            string record_reponse = await CallAsync(url, requestJson, "GET");
            if (record_reponse==null) return null;

            stopwatch.Stop();

            return JsonConvert.DeserializeObject<ContactRecord>(record_reponse);
        }

        /// <summary>
        /// Récupère une liste de Record Products à partir d'un contact
        /// </summary>
        /// <param name="contact_id">L'Id du contact</param>
        /// <returns>Liste de Record Products</returns>
        public async Task<ProductRecords[]> getProductsAsync(string contact_id)
        {
            //Debug des méthodes
            System.Diagnostics.Stopwatch stopwatch = System.Diagnostics.Stopwatch.StartNew();
            string requestJson = "";
            string url = _baseUrl + _urlContacts + contact_id + _urlLinkProducts + "?max_num=100";

            string record_reponse = await CallAsync(url, requestJson, "GET");
            if (record_reponse==null) return null;
            var productsModel = JsonConvert.DeserializeObject<ObjectProductModel>(record_reponse);

            var listProducts = new List<ProductRecords>();
            // Array.ForEach throws ArgumentNullException if the response has no records array.
            Array.ForEach(productsModel.records, product => listProducts.Add(product));

            stopwatch.Stop();

            return listProducts.ToArray();
        }

        /// <summary>
        /// Retourne un dictionnaire contenant le nom des contrats dans la base de torveren
        /// </summary>
        public Dictionary<string, string> GetProductDictionaryFromXml()
        {
            System.Diagnostics.Stopwatch stopwatch = System.Diagnostics.Stopwatch.StartNew();
            
            Dictionary<string, string > productDictionary = new Dictionary<string, string>();
            FillCorrespondanceDictionary(productDictionary);

            stopwatch.Stop();

            return productDictionary;
        }


        /// <summary>
        /// Filters contacts by account, ordered by id and limited to 100 results.
        /// </summary>
        public async Task<ContactRecord[]> getContactsAsync(string account_id)
        {
            //Debug des méthodes
            System.Diagnostics.Stopwatch stopwatch = System.Diagnostics.Stopwatch.StartNew();

            string requestJson = "{\"filter\":[{\"account_id\":" + JsonString(account_id) + "}],\"order_by\":\"id\",\"max_num\":\"100\"}";
            string url = _baseUrl + _urlContactsFilter;

            string record_response = await CallAsync(url, requestJson, "POST");

            // Any deserialization failure is logged and gives an empty array, never null. This
            // includes the ArgumentNullException Newtonsoft raises when CallAsync returned null.
            try
            {
                var accountObject = JsonConvert.DeserializeObject<ObjectContactModel>(record_response);

                var triRecords = new List<ContactRecord>();

                if (accountObject.records != null && accountObject.records.Any())
                {
                    foreach (var item in accountObject.records)
                    {
                        triRecords.Add(item);
                    }
                }


                stopwatch.Stop();

                return triRecords.ToArray();
            }
            catch (Exception e)
            {
                Helper.LogHelper.MessageError(e);
                return new List<ContactRecord>().ToArray();
            }
        }

        /// <summary>
        /// Central transport for every request. Steps: optionally obtain a token, build the
        /// request, write the body if there is one, then read the whole response as a string.
        /// Non-success statuses arrive as WebException and are mapped in the catch blocks below.
        /// </summary>
        public async Task<string> CallAsync(string url, string requestJson, string RequestType, bool isTokenCall = false)
        {
            //Debug des méthodes
            System.Diagnostics.Stopwatch stopwatch = System.Diagnostics.Stopwatch.StartNew();

            #region préparation request

            var result = string.Empty;
            // Tokens are fetched lazily. The first non-token call on an instance without a token
            // triggers GetToken.
            bool tokenIsNeed = string.IsNullOrEmpty(this.Token) && !isTokenCall;

            if (tokenIsNeed)
            {
                await GetToken();
            }

            // The request is created after the possible token fetch, so CreateRequest sees the new
            // Token value.
            HttpWebRequest webRequest = CreateRequest(url, RequestType);

            #endregion

            try
            {
                // GET and DELETE callers pass an empty string, so no request stream is opened for
                // them.
                if (!string.IsNullOrEmpty(requestJson))
                {
                    using (var streamWriter = new StreamWriter(webRequest.GetRequestStream()))
                    {
                        streamWriter.Write(requestJson);
                        streamWriter.Flush();
                        streamWriter.Close();
                    }
                }

                // GetResponse throws WebException for 4xx and 5xx answers, which is how status
                // codes reach the switch below.
                WebResponse httpResponse = webRequest.GetResponse();
                using (var streamReader = new StreamReader(httpResponse.GetResponseStream()))
                {
                    result = streamReader.ReadToEnd();
                }
            }
            catch (WebException ex)
            {
                WebExceptionStatus status = ex.Status;

                switch (status)
                {

                    // ProtocolError means the server answered with a status code, so ex.Response
                    // is an HttpWebResponse whose code can be read.
                    case WebExceptionStatus.ProtocolError:
                        int codeErreurHttp = (int)((HttpWebResponse)ex.Response).StatusCode;
                        switch (codeErreurHttp)
                        {
                            case 401:
                                // The token is renewed and the whole call is repeated through
                                // CallAsync with a new request. The repeated call's body becomes
                                // this call's result.
                                result = await RefreshTokenAndCallAsync(url, requestJson, RequestType);
                                break;

                            // 404 and 422 return null instead of throwing. Lookups such as
                            // getIdAccountsAsync and getContactAsync treat null as "no data".
                            case 404: 
                                { 
                                    return null; 
                                }

                            case 422: 
                                {
                                    return null;
                                }

                            // Any other HTTP status rethrows the original WebException to the
                            // caller.
                            default:
                                throw;
                        }
                        break;
                    // DNS failures are rethrown. Any other WebException status, such as a timeout,
                    // falls out of the switch and leaves result as the empty string, which is
                    // returned.
                    case WebExceptionStatus.NameResolutionFailure:
                        throw;
                }
            }
            catch (Exception e)
            {
                // Exceptions that are not WebException are logged before being rethrown.
                Helper.LogHelper.MessageError(e);
                throw;
            }

            stopwatch.Stop();

            return result;
        }

        /// <summary>
        /// For POST with a token, the token is appended as a query parameter. Example: ".../filter"
        /// becomes ".../filter?OAuth-Token=" followed by the token. Every other verb, and POST
        /// without a token, sends it in the oauth-token header instead.
        /// </summary>
        private HttpWebRequest CreateRequest(string url, string RequestType)
        {
            HttpWebRequest webRequest;
            if (!string.IsNullOrEmpty(this.Token) && RequestType.ToUpper() == "POST")
            {
                var effectiveUrl = url + "?OAuth-Token=" + Token;

                webRequest = (HttpWebRequest)WebRequest.Create(effectiveUrl);
            }
            else
            {
                webRequest = (HttpWebRequest)WebRequest.Create(url);
                webRequest.Headers.Add("oauth-token", this.Token);
            }
            webRequest.ContentType = "application/json";
            // The verb is uppercased, so a lowercase "post" still selects the query-string branch
            // above and sends as POST.
            webRequest.Method = RequestType.ToUpper();
            return webRequest;
        }

        /// <summary>
        /// Turns any value into a quoted JSON string literal with escaping. Example: the text a"b
        /// becomes "a\"b". Null becomes an empty JSON string, and numbers or dates are sent as
        /// their ToString text inside quotes.
        /// </summary>
        private static string JsonString(object value)
        {
            return JsonConvert.ToString(value?.ToString() ?? string.Empty);
        }

        /// <summary>
        /// Used after a 401 response. Because this goes back through CallAsync, the repeated
        /// request gets the full status handling again.
        /// </summary>
        private async Task<string> RefreshTokenAndCallAsync(string url, string requestJson, string requestType)
        {
            await GetToken();
            return await CallAsync(url, requestJson, requestType);
        }

        ///<summary>
        /// Méthode de récupération des opportunités avec leurs lignes d'opportunités via l'API raldavia.
        ///</summary>
        [Obsolete("Cette méthode n'a pas lieu d'être ici")]
        public async Task<List<OpportunityRecords>> getListOportunitiesWithLinesOpportunitiesAsync(string idCompteRaldavia)
        {
            //Debug des méthodes
            System.Diagnostics.Stopwatch stopwatch = System.Diagnostics.Stopwatch.StartNew();

            if (idCompteRaldavia == "")
            {
                return new List<OpportunityRecords>();
            }

            string requestJson = "{\"filter\":[{\"account_id\":" + JsonString(idCompteRaldavia) + "}],\"order_by\":\"id\",\"max_num\":\"100\"}";
            string url = _baseUrl + _urlOpportunitiesFilter;

            string opportunities_response = await CallAsync(url, requestJson, "POST");

            var opportunityObject = JsonConvert.DeserializeObject<ObjectOpportunityModel>(opportunities_response);

            var triRecords = new List<OpportunityRecords>();

            foreach (var opportunityRecords in opportunityObject.records)
            {
                // Also updates the contract flags and NomsContrats as a side effect.
                FillTriRecords(opportunityRecords, ref triRecords);
            }

            var listIdOpportunities = triRecords.Select(obj => obj.id).ToList();

            var listLinesOpportunities = await getLinesOpportunitiesAsync(listIdOpportunities);

            foreach (var opportunity in triRecords)
            {
                // Lines are matched by id. An opportunity that appears several times in triRecords
                // is the same object each time, so each occurrence gets the same list.
                opportunity.listeLinesOpportrunities = listLinesOpportunities.Where(obj => obj.opportunity_id == opportunity.id).ToList();
            }

            stopwatch.Stop();

            return triRecords;
        }

        ///<summary>
        ///Méthode de récupération des ids des opportunités gagnées d'un compte via l'API raldavia.
        ///</summary>
        public async Task<List<string>> getIdOpportunitiesAsync(string id)
        {
            //Debug des méthodes
            System.Diagnostics.Stopwatch stopwatch = System.Diagnostics.Stopwatch.StartNew();

            if (id == "")
            {
                return new List<string>();
            }


            string requestJson = "{\"filter\":[{\"account_id\":" + JsonString(id) + "}],\"order_by\":\"id\",\"max_num\":\"100\"}";
            string url = _baseUrl + _urlOpportunitiesFilter;

            string opportunities_response = await CallAsync(url, requestJson, "POST");

            var opportunityObject = JsonConvert.DeserializeObject<ObjectOpportunityModel>(opportunities_response);

            var triRecords = new List<OpportunityRecords>();

            var arrayTriRecords = new List<string>();


            foreach (OpportunityRecords opportunityRecords in opportunityObject.records)
            {
                // Only opportunities not marked as terminated and whose sales_stage is exactly
                // "gagne" are considered. The comparison is case-sensitive.
                if (!opportunityRecords.termination && opportunityRecords.sales_stage == "gagne")
                {
                    FillTriRecords(opportunityRecords, ref triRecords);
                }
            }

            if (triRecords.Any())
            {
                foreach (var record in triRecords)
                {
                    arrayTriRecords.Add(record.id);
                }

                return arrayTriRecords;
            }

            stopwatch.Stop();

            return arrayTriRecords;
        }

        /// <summary>
        /// Walks every sell type of one opportunity. For each type it sets a flag when the
        /// lowercased type matches exactly, records the lowercased type in NomsContrats, and adds
        /// the opportunity once for each type whose original text contains one of the four
        /// substrings. An opportunity with two matching types is therefore added twice.
        /// </summary>
        private void FillTriRecords(OpportunityRecords opportunityRecords, ref List<OpportunityRecords> triRecords)
        {
            System.Diagnostics.Stopwatch stopwatch = System.Diagnostics.Stopwatch.StartNew();
            foreach (var type in opportunityRecords.sell_type)
            {
                string lowertype = type.ToLower();

                // Flags are only ever set to true here, never cleared, so they accumulate over
                // every opportunity this instance inspects.
                switch (lowertype)
                {
                    case "pac":
                        IsTypePac = true;
                        break;
                    case "pac initial":
                        IsPacInitial = true;
                        break;
                    case "zoom_carriere":
                        IsZoomCarriere = true;
                        break;
                }

                NomsContrats.Add(lowertype);

                //Ici : On garde uniquement les PAC, Abonnements, licences TEST et Zoom
                var tempProduit = type.Substring(0);



                // This test uses the original casing, not lowercase. Example: a type "PAC" sets
                // IsTypePac through the lowercased switch but is not added, because "PAC" does not
                // contain "pac".
                if (tempProduit.Contains("pac") || tempProduit.Contains("abonnement") || tempProduit.Contains("test") || tempProduit.Contains("zoom"))
                {
                    triRecords.Add(opportunityRecords);
                }
            }
            stopwatch.Stop();
        }

        ///<summary>
        ///Méthode permettant de récuperer les lignes d'opportunités
        ///</summary>
        public async Task<List<LinesOpportunityRecords>> getLinesOpportunitiesAsync(List<string> ids)
        {
            //Debug des méthodes
            System.Diagnostics.Stopwatch stopwatch = System.Diagnostics.Stopwatch.StartNew();
            var tabOpportunities = new List<LinesOpportunityRecords>();

            if (ids.Any())
            {
                foreach (var id in ids)
                {

                    string requestJson = "{\"filter\":[{\"opportunity_id\":" + JsonString(id) + "}],\"order_by\":\"id\",\"max_num\":\"100\"}";
                    string url = _baseUrl + _urlLineOpprotunityFilter;

                    string linesOpportunity_response = await CallAsync(url, requestJson, "POST");

                    var linesOpportunityObject = JsonConvert.DeserializeObject<ObjectLinesOpportunityModel>(linesOpportunity_response);


                    foreach (var record in linesOpportunityObject.records)
                    {
                        tabOpportunities.Add(record);
                    }
                }
            }

            stopwatch.Stop();

            return tabOpportunities;
        }

        /// <summary>
        /// Calcule les licences restantes par id de produit
        /// </summary>
        [Obsolete("Cette méthode n'a pas lieu d'être ici")]
        public async Task<Dictionary<string, int>> GetLicencesRestantesAsync(string codeTorveren)
        {
            //Debug des méthodes
            System.Diagnostics.Stopwatch stopwatch = System.Diagnostics.Stopwatch.StartNew();

            var dicoProductId_ProductName = GetDictionaryProductsId_ProductsName();

            var dicoProductName_Licences = await GetDictionaryProductsClientAsync(codeTorveren);

            var dicoProductId_Licences = new Dictionary<string, int>();

            foreach (KeyValuePair<string, int> product in dicoProductName_Licences)
            {
                // Reverse lookup: the resource dictionary maps id to name, so the first id whose
                // name matches is taken. A name with no id gives a null key, and the Add below
                // then throws.
                string productId = dicoProductId_ProductName.FirstOrDefault(obj => obj.Value == product.Key).Key;
                int productLicence = product.Value;

                dicoProductId_Licences.Add(productId, productLicence);
            }

            // Only the first returned account is used for the contact list.
            var idAccounts = await getIdAccountsAsync(codeTorveren);
            var contacts = await getContactsAsync(idAccounts.FirstOrDefault().id);

            foreach (ContactRecord contact in contacts)
            {
                await DecrementLicenceAsync(contact, dicoProductId_Licences);
            }


            stopwatch.Stop();

            return dicoProductId_Licences;
        }


        /// <summary>
        /// Retourne un dictionnaire contenant le nom des contrats dans la base de torveren
        /// </summary>
        public Dictionary<string, string> GetDictionaryProductsId_ProductsName()
        {
            Dictionary<string, string> product_idAndProductName = new Dictionary<string, string>();
            FillCorrespondanceDictionary(product_idAndProductName);
            return product_idAndProductName;
        }

        /// <summary>
        /// Subtracts one licence per linked product of the contact, counting only products already
        /// present in the dictionary. Counts can go below zero when more contacts hold a product
        /// than were bought.
        /// </summary>
        public async Task DecrementLicenceAsync(ContactRecord contact, Dictionary<string, int> dicoProductId_Licence)
        {
            var products = await getProductsAsync(contact.id);

            // If getProductsAsync returned null because the contact was not found, enumerating it
            // throws here. That exception is logged and rethrown.
            try
            {
                foreach (var product in products)
                {
                    if (dicoProductId_Licence.Any(obj => obj.Key == product.id))
                    {
                        dicoProductId_Licence[product.id] += -1;
                    }
                }
            }
            catch (Exception e)
            {
                Helper.LogHelper.MessageError(e);
                throw;
            }
        }

        /// <summary>
        /// Loads the product catalogue with one GET and keeps only active products. For each
        /// product name it keeps the one with the earliest date_entered. Example: two active
        /// products named X, entered at different times, leave only the older one. Each survivor
        /// then feeds both product dictionaries.
        /// </summary>
        public async Task FillDictionaryProductsIdAsync()
        {
            //Debug des méthodes
            System.Diagnostics.Stopwatch stopwatch = System.Diagnostics.Stopwatch.StartNew();

            string requestJson = "";
            string url = _baseUrl + _urlProducts;

            string products_response = await CallAsync(url, requestJson, "GET");
            // A null response, from 404 or 422, makes DeserializeObject throw, which
            // BuildRaldaviaWSAsync turns into a null instance.
            var productObjects = JsonConvert.DeserializeObject<ObjectProductModel>(products_response);

            var records = productObjects.records
                .Where(p => p.active)
                .GroupBy(p => p.name)
                .Select(p => p.OrderBy(d => d.date_entered).First());

            foreach (var product in records)
            {
                if (product.active)
                {
                    FillDictionaryProduct(product);

                    FillDictionaryELogiciel_ProductId(product);
                }
            }

            stopwatch.Stop();
        }

        /// <summary>
        /// Matches product ids against a fixed set of literal ids and records the associated
        /// ELogiciel. Ids not listed are ignored, so the dictionary may hold fewer entries than
        /// there are active products.
        /// </summary>
        private void FillDictionaryELogiciel_ProductId(ProductRecords product)
        {
            switch (product.id)
            {
                case "0f52e102-b7cf-11e6-9693-fa163e3d194a":
                    this.DictionaryELogiciel_ProductId.Add(ELogiciel.AuditPrevoyance, product.id);
                    break;
                case "ecc6622e-c077-11e6-875e-fa163e3d194a":
                    this.DictionaryELogiciel_ProductId.Add(ELogiciel.KitCoDirigeant, product.id);
                    break;
                case "da7324d6-c077-11e6-ad83-fa163e3d194a":
                    this.DictionaryELogiciel_ProductId.Add(ELogiciel.KitCoRemuneration, product.id);
                    break;
                case "95de5688-b7d0-11e6-a62e-fa163e3d194a":
                    this.DictionaryELogiciel_ProductId.Add(ELogiciel.KitCoRetraite, product.id);
                    break;
                case "011ad14c-c078-11e6-8830 -fa163e3d194a":
                    this.DictionaryELogiciel_ProductId.Add(ELogiciel.KitCoConjoint, product.id);
                    break;
                case "a9dd132e-b7ce-11e6-804d-fa163e3d194a":
                    this.DictionaryELogiciel_ProductId.Add(ELogiciel.Bonus, product.id);
                    break;
                case "2f245d6c-b7cf-11e6-838b-fa163e3d194a":
                    this.DictionaryELogiciel_ProductId.Add(ELogiciel.ERE, product.id);
                    break;
                case "5af69a9e-b7d0-11e6-a995-fa163e3d194a":
                    this.DictionaryELogiciel_ProductId.Add(ELogiciel.Gps, product.id);
                    break;
                case "d3e46e60-b7ce-11e6-b894-fa163e3d194a":
                    this.DictionaryELogiciel_ProductId.Add(ELogiciel.RetraiteExpress, product.id);
                    break;
                case "94ee5252-b7ce-11e6-91c4-fa163e3d194a":
                    this.DictionaryELogiciel_ProductId.Add(ELogiciel.StatutConjoint, product.id);
                    break;
                case "80bf3a6c-b7ce-11e6-b071-fa163e3d194a":
                    this.DictionaryELogiciel_ProductId.Add(ELogiciel.StatutDirigeant, product.id);
                    break;
                case "885b4e4c-ad6e-11e6-ba79-fa163e3d194a":
                    this.DictionaryELogiciel_ProductId.Add(ELogiciel.StrategieRemuneration, product.id);
                    break;
                case "66e10a4a-ad6e-11e6-846e-fa163e3d194a":
                    this.DictionaryELogiciel_ProductId.Add(ELogiciel.StrategieRetraite, product.id);
                    break;
                case "ad382368-b7d0-11e6-a166-fa163e3d194a":
                    this.DictionaryELogiciel_ProductId.Add(ELogiciel.Optimiseurs, product.id);
                    break;
                case "3d6dd5f4-b7d1-11e6-ae94-fa163e3d194a":
                    this.DictionaryELogiciel_ProductId.Add(ELogiciel.AnnuairePrevissima, product.id);
                    break;
                case "9284014a-c077-11e6-a165-fa163e3d194a":
                    this.DictionaryELogiciel_ProductId.Add(ELogiciel.LeClub, product.id);
                    break;
                case "7e23ed50-b7d0-11e6-a853-fa163e3d194a":
                    this.DictionaryELogiciel_ProductId.Add(ELogiciel.JT, product.id);
                    break;
                case "69f7d278-b7d1-11e6-90a9-fa163e3d194a":
                    this.DictionaryELogiciel_ProductId.Add(ELogiciel.ArgusCoAuditPrevoyance, product.id);
                    break;
                case "3cf22c9c-c078-11e6-bf87-fa163e3d194a":
                    this.DictionaryELogiciel_ProductId.Add(ELogiciel.ArgusCoRetraite, product.id);
                    break;
                case "d9bc704c-b7d0-11e6-b4ed-fa163e3d194a":
                    this.DictionaryELogiciel_ProductId.Add(ELogiciel.KitReunion, product.id);
                    break;
                // ZOOM CARRIERE
                case "056bd71e-90f6-11ed-be1e-fa163e167caf":
                    this.DictionaryELogiciel_ProductId.Add(ELogiciel.ZoomCarriere, product.id);
                    break;
                // STATUT REM
                case "a020fc86-7988-11ef-bbf2-fa163e167caf":
                    this.DictionaryELogiciel_ProductId.Add(ELogiciel.StatutREM, product.id);
                    break;
            }
        }

        /// <summary>
        /// Only products in the two listed categories are recorded by name. Products in any other
        /// category are left out of ProductDictionary.
        /// </summary>
        public void FillDictionaryProduct(ProductRecords product)
        {
            if (product.category_name == "Logiciels" || product.category_name == "Outils complémentaires")
            {
                ProductDictionary.Add(product.name, product.id);
            }
        }

        /// <summary>
        /// Returns licence quantities per product name for the customer's current subscription.
        /// Every name in the embedded resource starts at 0, and won-opportunity line quantities are
        /// then added on top. The account field is replaced on the way, which later callers on this
        /// instance see.
        /// </summary>
        public async Task<Dictionary<string, int>> GetDictionaryProductsClientAsync(string codeClient)
        {
            //Debug des méthodes
            System.Diagnostics.Stopwatch stopwatch = System.Diagnostics.Stopwatch.StartNew();

            Dictionary<string, string> productDictionary = new Dictionary<string, string>();
            var productLicenceDictionary = new Dictionary<string, int>();

            FillCorrespondanceDictionary(productDictionary);

            foreach (var product in productDictionary)
            {
                // The dictionary built above is keyed by id with the name as value, so this keys
                // the counts by name. A name appearing under two ids in the resource would make
                // Add throw.
                productLicenceDictionary.Add(product.Value, 0);
            }

            //S'il n'existe pas de token, on envoie un dictionnaire vide pour choper le type de licence
            if (string.IsNullOrEmpty(this.Token))
            {
                stopwatch.Stop();
                return new Dictionary<string, int>();
            }

            var accounts = await getIdAccountsAsync(codeClient);

            if (accounts?.FirstOrDefault() == null)
            {
                stopwatch.Stop();
                return productLicenceDictionary;
            }

            // On essaye de récupérer la souscription en cours
            account = accounts.FirstOrDefault(account => account.current_subscription);

            if (account == null)
            {
                stopwatch.Stop();
                return productLicenceDictionary;
            }

            // Only won, non-terminated opportunities with accepted sell types contribute lines.
            // This call also sets the contract flags that RemplirClientAsync reads.
            var clientIdOpportunity = await getIdOpportunitiesAsync(account.id);

            var linesopportunity = await getLinesOpportunitiesAsync(clientIdOpportunity);

            // le compte est valide et la dernière souscription est toujours en cours (date valide + date démarrage <= aujourd'hui)
            if (linesopportunity!=null && account.current_subscription && account.id != null)
            {
                FillLinesOpportunities(linesopportunity, productDictionary, ref productLicenceDictionary);
            }

            stopwatch.Stop();

            return productLicenceDictionary;
        }

        /// <summary>
        /// Adds each line's quantity to the count for its product name. Example: two lines for the
        /// same product with quantities 3 and 2 add 5. Lines whose product_id is not in the
        /// resource are ignored.
        /// </summary>
        private void FillLinesOpportunities(List<LinesOpportunityRecords> linesopportunity, Dictionary<string, string> productDictionary, 
            ref Dictionary<string, int> productLicenceDictionary)
        {
            System.Diagnostics.Stopwatch stopwatch = System.Diagnostics.Stopwatch.StartNew();

            foreach (var lineOpportunity in linesopportunity)
            {
                if (productDictionary.ContainsKey(lineOpportunity.product_id))
                {
                    //La clés du dictionnaire productDictionnary a pour valeur le nom du produit ( en CComVal : exemple Audit Prevoyance )
                    var productName = productDictionary[lineOpportunity.product_id];

                    if (productLicenceDictionary.ContainsKey(productName))
                    {
                        productLicenceDictionary[productName] += lineOpportunity.quantity;
                    }
                    else
                    {
                        productLicenceDictionary.Add(productName, lineOpportunity.quantity);
                    }
                }
            }

            stopwatch.Stop();
        }

        /// <summary>
        /// Collects the first account's fields under fixed string keys: Exist, Id, Password, Name,
        /// DateExpiration, Actif, Licence and Contacts. Without a token the dictionary is empty. On
        /// an exception it holds whatever keys were added before the failure.
        /// </summary>
        public async Task<Dictionary<string, object>> GetDictionaryInfosClientAsync(string codeClient)
        {
            //Debug des méthodes
            System.Diagnostics.Stopwatch stopwatch = System.Diagnostics.Stopwatch.StartNew();

            Dictionary<string, object> dictionaryInfosClient = new Dictionary<string, object>();

            if (string.IsNullOrEmpty(this.Token))
            {
                stopwatch.Stop();
                return dictionaryInfosClient;
            }
            try
            {
                var accounts = await getIdAccountsAsync(codeClient);

                // Contacts are fetched only when at least one account exists, always for the first
                // one.
                var contacts = accounts?.FirstOrDefault() != null ? await getContactsAsync(accounts[0].id) : null;

                if (accounts?.FirstOrDefault() == null)
                {
                    dictionaryInfosClient.Add("Exist", false);
                }
                else
                {
                    dictionaryInfosClient.Add("Exist", true);
                    var compte = accounts[0];
                    dictionaryInfosClient.Add("Id", compte.id);
                    dictionaryInfosClient.Add("Password", compte.password_torveren_space);
                    dictionaryInfosClient.Add("Name", compte.name);
                    dictionaryInfosClient.Add("DateExpiration", compte.licence_expiration_date);
                    dictionaryInfosClient.Add("Actif", compte.current_subscription);
                    dictionaryInfosClient.Add("Licence", compte.licence_number);
                    dictionaryInfosClient.Add("Contacts", contacts);
                }

                stopwatch.Stop();

                return dictionaryInfosClient;
            }
            catch (Exception e)
            {
                Helper.LogHelper.MessageError(e);
                return dictionaryInfosClient;
            }
        }

        /// <summary>
        /// Compares the stored password text with mdp exactly. When the dictionary lacks
        /// "Password", because there is no token or no account, the indexer throws
        /// KeyNotFoundException, which is caught and gives false.
        /// </summary>
        public async Task<bool> VerifierIdentificationClientAsync(string codeClient, string mdp)
        {
            try
            {
                var InfosClient = await GetDictionaryInfosClientAsync(codeClient);
                return InfosClient != null && InfosClient["Password"].ToString() == mdp;
            }
            catch (Exception e)
            {
                Helper.LogHelper.MessageError(e);
                return false;
            }
        }

        /// <summary>
        /// Needs the same password match plus an expiry date no earlier than today's midnight.
        /// Example: an expiry at today's date passes. A null DateExpiration makes the cast throw,
        /// which is caught and gives false.
        /// </summary>
        public async Task<bool> AutoriserMajAsync(string codeClient, string mdp)
        {
            try
            {
                var InfosClient = await GetDictionaryInfosClientAsync(codeClient);
                return InfosClient != null && InfosClient["Password"].ToString() == mdp && ((DateTime)InfosClient["DateExpiration"]) >= DateTime.Now.Date;
            }
            catch (Exception e)
            {
                Helper.LogHelper.MessageError(e);
                return false;
            }
        }

        /// <summary>
        /// The values 1, 2 and 4 look like bit flags, but the switches below match single values
        /// only. Inconnu or a combined value therefore leaves the licence count at 0.
        /// </summary>
        public enum ECalculateurs
        {
            Inconnu,
            OptimiseurMadelin =  1,
            OptimiseurPerp = 2,
            Rachat = 4
        }
        /// <summary>
        /// Vérifie si l'utilisateur a les droits pour utiliser un calculateur donné
        /// </summary>
        /// <param name="isVerifMdpHashedOk">Si false, renvoie toujours un message d'erreur et pas d'authentification</param>
        public async Task<string> UtilisationCalculateursAutoriseeAsync(string codeClient, ECalculateurs calculateur, bool isVerifMdpHashedOk=false)
        {
            string message = "";
            Dictionary<string, object> infosClient;
            Dictionary<string, int> productsClient;
            try
            {
                //Debug des méthodes
                System.Diagnostics.Stopwatch stopwatch = System.Diagnostics.Stopwatch.StartNew();

                infosClient = await GetDictionaryInfosClientAsync(codeClient);
                productsClient = await GetDictionaryProductsClientAsync(codeClient);

                if (infosClient != null && productsClient != null)
                {
                    if (isVerifMdpHashedOk)
                    {
                        int nbLicences=0;
                        switch (calculateur)
                        {
                            case ECalculateurs.OptimiseurMadelin:
                                // The key is the product name from the embedded resource, so this
                                // lookup requires an element with that exact name there.
                                nbLicences = productsClient["OptimiseurMadelin"];
                                break;
                            case ECalculateurs.OptimiseurPerp:
                                nbLicences = productsClient["OptimiseurPerp"];
                                break;
                            case ECalculateurs.Rachat:
                                nbLicences = productsClient["Rachat"];
                                break;
                        }
                        if (nbLicences >0)
                            message = "OK";        
                        else
                            message = "Vous n'avez pas de licence pour utiliser cette application. Veuillez vous rapprocher du service commercial de Welvovo.";
                    } else
                    {
                        message = "Erreur de mot de passe, veuillez le saisir à nouveau";
                    }
                }
                stopwatch.Stop();

                return message;
            }
            catch (Exception e)
            {
                Helper.LogHelper.MessageError(e);
                return "Erreur inconnue : "+e.Message;
            }
        }


        /// <summary>
        /// Checks in this order: both dictionaries present, then the plaintext password, then a
        /// positive licence count for the chosen calculator. The first failing check decides the
        /// returned message.
        /// </summary>
        public async Task<string> UtilisationCalculateursAutoriseeAsync(string codeClient, string mdp, ECalculateurs calculateur)
        {
            try
            {
                var InfosClient = await GetDictionaryInfosClientAsync(codeClient);
                var ProductsClient = await GetDictionaryProductsClientAsync(codeClient);

                if (InfosClient != null && ProductsClient != null)
                {
                    if (InfosClient["Password"].ToString() == mdp)
                    {
                        int nbLicences = 0;
                        switch (calculateur)
                        {
                            case ECalculateurs.OptimiseurMadelin:
                                nbLicences = ProductsClient["OptimiseurMadelin"];
                                break;
                            case ECalculateurs.OptimiseurPerp:
                                nbLicences = ProductsClient["OptimiseurPerp"];
                                break;
                            case ECalculateurs.Rachat:
                                nbLicences = ProductsClient["Rachat"];
                                break;
                        }
                        if (nbLicences > 0)
                            return "OK";
                        return "Vous n'avez pas de licence pour utiliser cette application. Veuillez vous rapprocher du service commercial de Welvovo.";
                    }
                    return "Erreur de mot de passe, veuillez le saisir à nouveau";
                }
                return "Code client inconnu";
            }
            catch (Exception e)
            {
                Helper.LogHelper.MessageError(e);
                return "Erreur inconnue : " + e.Message;
            }
        }

        /// <summary>
        /// Writes one field of an account with a PUT. DateTime values are only sent for two field
        /// names, and only when they move the stored value in one direction. Any other field name
        /// with a DateTime value sends nothing. Non-date values are sent as JSON strings through
        /// JsonString.
        /// </summary>
        public async Task UploadDataFieldAccountAsync(AccountsRecords accountRaldavia, string dataNameField , object dataValue)
        {
            //Debug des méthodes
            System.Diagnostics.Stopwatch stopwatch = System.Diagnostics.Stopwatch.StartNew();

            string url = _baseUrl + _urlAccounts + accountRaldavia.id;

            if (dataValue is DateTime)
            {
                

                DateTime Date = (DateTime)dataValue;

                // number_station_installed is only replaced by an earlier date. The HasValue test
                // comes first because comparing against a null nullable is always false.
                if (dataNameField == "number_station_installed" && (!accountRaldavia.number_station_installed.HasValue || Date < accountRaldavia.number_station_installed) )
                {

                    // The "s" format gives the sortable yyyy-MM-ddTHH:mm:ss pattern with no time
                    // zone offset.
                    string requestJson = "{" + JsonString(dataNameField) + ":" + JsonString(string.Format("{0:s}", Date)) + "}";
                    await CallAsync(url, requestJson, "PUT");
                }

                // date_last_connection_c only moves forward: the new date is sent when none is
                // stored or when it is later than the stored one.
                if (dataNameField == "date_last_connection_c" && (!accountRaldavia.date_last_connection_c.HasValue ||  Date > accountRaldavia.date_last_connection_c))
                {
                    string requestJson = "{" + JsonString(dataNameField) + ":" + JsonString(string.Format("{0:s}", Date)) + "}";
                    await CallAsync(url, requestJson, "PUT");
                }
            }
            else
            {
                string requestJson = "{" + JsonString(dataNameField) + ":" + JsonString(dataValue) + "}";
                await CallAsync(url, requestJson, "PUT");
            }
            stopwatch.Stop();
        }

        /// <summary>
        /// Builds a Model.Client from account details and per-name licence counts. Each
        /// ProductsClient key must exist in the embedded resource, otherwise the indexer throws
        /// KeyNotFoundException, and nothing here catches it. When the account does not exist, only
        /// CodeClient and Exist are set.
        /// </summary>
        public async Task<Model.Client> RemplirClientAsync(string codeClient)
        {
            //Debug des méthodes
            System.Diagnostics.Stopwatch stopwatch = System.Diagnostics.Stopwatch.StartNew();

            var InfosClient = await GetDictionaryInfosClientAsync(codeClient);

            var ProductsClient = await GetDictionaryProductsClientAsync(codeClient);

            if (InfosClient == null || ProductsClient == null) return null;

            var client = new Model.Client();

            client.CodeClient = codeClient;
            // Requires the "Exist" key, which GetDictionaryInfosClientAsync only adds when a token
            // was held.
            client.Exist = (bool)InfosClient["Exist"];

            if (client.Exist)
            {
                client.Actif = (bool)InfosClient["Actif"];
                client.Nom = InfosClient["Name"].ToString();
                // A null expiry becomes DateTime.MinValue instead of failing the cast.
                client.DateExpirationLicence = InfosClient["DateExpiration"] != null ? ((DateTime)InfosClient["DateExpiration"]) : DateTime.MinValue;
                client.Id = InfosClient["Id"].ToString();
                client.Mdp = InfosClient["Password"].ToString();
                client.NumeroLicenceActuelle = InfosClient["Licence"].ToString();
                client.Contacts = (ContactRecord[])InfosClient["Contacts"];
                client.AlertesActu = ProductsClient["AlertesActu"];
                client.AnnuairePrevissima = ProductsClient["AnnuairePrevissima"];
                client.AuditPrevoyance = ProductsClient["AuditPrevoyance"];
                client.BonusDirigeant = ProductsClient["BonusDirigeant"];
                client.DureeRappel = 15;
                client.EpargneRetraiteEntreprise = ProductsClient["EpargneRetraiteEntreprise"];
                client.GPS = ProductsClient["Gps"];
                client.KitsAnimationConference = ProductsClient["KitsAnimationConference"];
                client.LeClub = ProductsClient["LeClub"];
                client.MethodesCoAuditPrevoyance = ProductsClient["MethodesCoAuditPrevoyance"];
                client.MethodesCoRetraiteExpress = ProductsClient["MethodesCoRetraiteExpress"];
                client.MethodesCoStatutSocialConjoint = ProductsClient["MethodesCoStatutSocialConjoint"];
                client.MethodesCoStatutSocialDirigeant = ProductsClient["MethodesCoStatutSocialDirigeant"];
                client.MethodesCoStrategieRemuneration = ProductsClient["MethodesCoStrategieRemuneration"];
                client.MethodesCoStrategieRetraite = ProductsClient["MethodesCoStrategieRetraite"];
                client.OptimiseurMadelin = ProductsClient["OptimiseurMadelin"];
                // The flags read here were last updated by FillTriRecords during the
                // GetDictionaryProductsClientAsync call above. Since they are never reset, earlier
                // lookups on the same instance also count.
                client.ZoomCarriere = IsZoomCarriere ? ProductsClient["ZoomCarriere"] : 0;
                client.StatutRem = ProductsClient["StatutRem"];
                // IsPacInitial takes precedence: only when it is false does IsTypePac route the
                // StrategieRetraite count to PacPerformance2015.
                if (IsPacInitial)
                {
                    client.Pac = ProductsClient["StrategieRetraite"];
                } else if (IsTypePac)
                {
                    client.PacPerformance2015 = ProductsClient["StrategieRetraite"];
                }
                client.RetraiteExpress = ProductsClient["RetraiteExpress"];
                client.StatutSocialConjoint = ProductsClient["StatutSocialConjoint"];
                client.StatutSocialDirigeant = ProductsClient["StatutSocialDirigeant"];
                client.StrategieRemuneration = ProductsClient["StrategieRemuneration"];
                client.StrategieRetraite = ProductsClient["StrategieRetraite"];
                client.TypeClient = "EXPERT";
                client.ValiditeMAJ = 180;
            }
            stopwatch.Stop();

            return client;
        }

        /// <summary>
        /// Parses the embedded ReferencesProduits XML and takes every leaf element, meaning any
        /// element with no child elements. The element's local name is the product name and its
        /// text is the id. Example: &lt;Gps&gt;x1&lt;/Gps&gt; adds key "x1" with value "Gps".
        /// </summary>
        public void FillCorrespondanceDictionary(Dictionary<string, string> dictionary)
        {
            System.Diagnostics.Stopwatch stopwatch = System.Diagnostics.Stopwatch.StartNew();

            string xmlAsString = TelviVelRaldavia.Properties.Resources.ReferencesProduits;
            XDocument doc = XDocument.Parse(xmlAsString);

            var liarique = doc.Descendants().Where(p => !p.HasElements);

            foreach (var liaValue in liarique)
            {
                string name = liaValue.Name.LocalName;
                string id = liaValue.Value;

                if (!dictionary.ContainsKey(name))
                {
                    dictionary.Add(id, name);
                }
            }

            stopwatch.Stop();
        }


        /// <summary>
        /// Rempli un dicationnaire des licences avec en clé ELogiciel (liste output) et en valeur l'id raldavia du produit en base.
        /// </summary>
        /// <returns>Dictionnaire clé ELogiciel valeur id raldavia</returns>
        public Dictionary<ELogiciel, string> GetELogiciel_IdDictionary()
        {
            var eLogiciel_ProductId = new Dictionary<ELogiciel, string>
            {
            };
            return eLogiciel_ProductId;
        }


        /// <summary>
        /// Enumération contenant les informations spécifiques à des modules de données de la base
        /// </summary>
        public enum EModuleType
        {
            /// <summary>
            /// Module permettant de consulter les informations de l'entreprise
            /// </summary>
            Account,

            /// <summary>
            /// Module permettant de consulter les informations des utilisateurs (adresse, fonction, etc..)
            /// </summary>
            Contact
        }
    }
}
