/*
 * Forwards account, contact and product operations to the RaldaviaWS CRM client, timing each call
 * with a Stopwatch and sending an event with the elapsed seconds to Application Insights. Most
 * methods are thin wrappers. GetLicencesRestantes does more: it builds a map from product id to
 * licence count for a customer's products and merges the remuneration products under one rule. It
 * then passes every contact of the account to the web service for decrementing. Lookups by
 * customer code feed the contact queries, which use the first account's id. Only
 * GetLicencesRestantes catches failures; in every other method they reach the caller.
 */
using System;
using System.Threading.Tasks;
using TelviVelRaldavia;
using TelviVelRaldavia.Model;
using System.Collections.Generic;
using System.Linq;
using TortaTix.Wpf.Helpers;
using TortaTix.Wpf.Services.Interfaces;
using Microsoft.ApplicationInsights.DataContracts;
using System.Diagnostics;

namespace TortaTix.Wpf.Services.Implementations
{
    public class CrmService : ICrmService
    {
        /// <summary>
        /// A single web-service client, supplied by the caller, is used by every method and is
        /// never replaced.
        /// </summary>
        private readonly RaldaviaWS _raldaviaWS;

        public int NbreRapportMax => _raldaviaWS.NbreLimiteRapports;

        Dictionary<string,string> ICrmService.ProductDictionary => _raldaviaWS.ProductDictionary;

        /// <summary>
        /// Only callers set and read this flag; nothing in this class changes it.
        /// </summary>
        public bool IsBusy { get; set; }

        public CrmService(RaldaviaWS raldaviaWS)
        {
            _raldaviaWS = raldaviaWS;
        }

        #region WebSevice

        /// <summary>
        /// Email, last name and first name are required. If any of them is null or empty, the
        /// method returns null at once, without calling the service or sending telemetry.
        /// </summary>
        public async Task<ContactRecord> CreateContact(string code_client, ContactRecord contact)
        {
            Stopwatch executeStopwatch = Stopwatch.StartNew();

            if (string.IsNullOrEmpty(contact.email1) ||string.IsNullOrEmpty(contact.nom_utilisateur_c) || string.IsNullOrEmpty(contact.prenom_utilisateur_c))
            {
                return null;
            }
            var contactCreate = await _raldaviaWS.CreateContactAsync(code_client, contact);
            
            executeStopwatch.Stop();
            var eventTelemetry = new EventTelemetry("CrmService/CreateContact");
            // Telemetry is sent only when the call completes; an exception skips it.
            App.InsightHelper.TrackEvent(eventTelemetry,executeStopwatch.Elapsed.TotalSeconds);
            return contactCreate;
        }
        public async Task<ContactRecord> GetContact(string contact_id)
        {
            Stopwatch executeStopwatch = Stopwatch.StartNew();
            var contactRecord = await _raldaviaWS.getContactAsync(contact_id);
            executeStopwatch.Stop();
            var eventTelemetry = new EventTelemetry("CrmService/GetContact");
            App.InsightHelper.TrackEvent(eventTelemetry,executeStopwatch.Elapsed.TotalSeconds);
            return contactRecord;
        }
        public async Task<ProductRecords[]> GetProductsAsync(string id_contact)
        {
            Stopwatch executeStopwatch = Stopwatch.StartNew();

            var productRecords = await _raldaviaWS.getProductsAsync(id_contact);
            
            executeStopwatch.Stop();
            var eventTelemetry = new EventTelemetry("CrmService/GetProductsAsync");
            App.InsightHelper.TrackEvent(eventTelemetry,executeStopwatch.Elapsed.TotalSeconds);
            return productRecords;
        }
        /// <summary>
        /// Only the first matching account is used, converted with ToString. An empty array throws
        /// IndexOutOfRangeException, which is not caught here.
        /// </summary>
        public async Task<string> GetIdAccount(string code_client)
        {
            Stopwatch executeStopwatch = Stopwatch.StartNew();

            var IdAccount = await _raldaviaWS.getIdAccountsAsync(code_client);

            executeStopwatch.Stop();
            var eventTelemetry = new EventTelemetry("CrmService/GetIdAccount");
            App.InsightHelper.TrackEvent(eventTelemetry,executeStopwatch.Elapsed.TotalSeconds);
            return IdAccount[0].ToString();
        }
        /// <summary>
        /// Returns a map from product id to remaining licences for a customer code, or null when
        /// any step throws.
        /// </summary>
        public async Task<Dictionary<string, int>> GetLicencesRestantes(string codeTorveren)
        {
            try
            {
                Stopwatch executeStopwatch = Stopwatch.StartNew();

                // Product names from the client are turned into ids by searching the values of
                // this id-to-name map, so each lookup scans the whole map.
                Dictionary<string, string> dicoProductId_ProductName = _raldaviaWS.GetDictionaryProductsId_ProductsName();
                Dictionary<string, int> dicoProducts_Licences = await _raldaviaWS.GetDictionaryProductsClientAsync(codeTorveren); // Dico product name : nombre de licences
                Dictionary<string, int> dicoProductId_Licences = new Dictionary<string, int>(); // Dico product Id : nombre de licences
                foreach (var product in dicoProducts_Licences)
                {
                    // StatutRem gets the largest of three counts: its own, StrategieRemuneration's
                    // and StatutSocialDirigeant's. For example, counts of 3, 5 and 2 give 5
                    // licences. The two other products are still added under their own ids by the
                    // else branch.
                    if (product.Key == "StatutRem")
                    {
                        // RF 01 : Conserver le nombre le plus élevé (entre RémSalariée VS StatutRéserveDirigeant )
                        string productIdRemunerationSalariee = dicoProductId_ProductName.FirstOrDefault(obj => obj.Value == product.Key).Key;
                        // On a dictionary, FirstOrDefault yields a pair with a null key when
                        // nothing matches, and the check below relies on that to detect a missing
                        // product.
                        var statutRemSalaireDirigeant = dicoProducts_Licences.FirstOrDefault(obj => obj.Key == "StrategieRemuneration");
                        var statutReserverDirigeant = dicoProducts_Licences.FirstOrDefault(obj => obj.Key == "StatutSocialDirigeant");

                        int licencesMax = 0;
                        // If either product is missing, licencesMax stays 0 and StatutRem keeps
                        // its own count; for example, 3 with only StrategieRemuneration at 5 still
                        // gives 3.
                        if (statutRemSalaireDirigeant.Key != null && statutReserverDirigeant.Key != null)
                        {
                            licencesMax = statutRemSalaireDirigeant.Value >= statutReserverDirigeant.Value ? statutRemSalaireDirigeant.Value : statutReserverDirigeant.Value;
                        }

                        int licences = product.Value > licencesMax ? product.Value : licencesMax;
                        dicoProductId_Licences.Add(productIdRemunerationSalariee, licences);
                    }
                    else
                    {
                        // A product name absent from the id map gives a null key, and Add then
                        // throws ArgumentNullException. Two names mapping to the same id make Add
                        // throw on the duplicate key. Both cases end in the catch, which returns
                        // null.
                        string productId = dicoProductId_ProductName.FirstOrDefault(obj => obj.Value == product.Key).Key;
                        int licences = product.Value;
                        dicoProductId_Licences.Add(productId, licences);
                    }
                }

                // on récupère le Contact
                var accountsRecords = await _raldaviaWS.getIdAccountsAsync(codeTorveren);
                // Only the first account found for the customer code is used to list contacts.
                var contacts = await _raldaviaWS.getContactsAsync(accountsRecords.FirstOrDefault().id);
                foreach (var contact in contacts)
                {
                    // Contacts are handled one at a time, each awaited before the next, and the
                    // same map is passed every time.
                    await _raldaviaWS.DecrementLicenceAsync(contact,dicoProductId_Licences);
                }

                executeStopwatch.Stop();
                var eventTelemetry = new EventTelemetry("CrmService/GetLicencesRestantes");
                App.InsightHelper.TrackEvent(eventTelemetry,executeStopwatch.Elapsed.TotalSeconds);

                return dicoProductId_Licences;
            }
            catch (Exception e)
            {
                // The failure is only logged here: it is not tracked as a non-fatal exception, and
                // no timing event is sent.
                LogHelper.MessageError(e);
                return null;
            }
        }
        public async Task LinkContactToProduct(ContactRecord contact, List<string> product_id)
        {
            Stopwatch executeStopwatch = Stopwatch.StartNew();
            // UnlinkUser reaches this same web-service call with an empty product list.
            await _raldaviaWS.LinkContactToProduct(contact,product_id);
            var eventTelemetry = new EventTelemetry("CrmService/LinkContactToProduct");
            App.InsightHelper.TrackEvent(eventTelemetry,executeStopwatch.Elapsed.TotalSeconds);
        }
        public async Task<string> RemoveContact(string contact_id)
        {
            Stopwatch executeStopwatch = Stopwatch.StartNew();
            
            var result = await _raldaviaWS.RemoveContactAsync(contact_id);

            executeStopwatch.Stop();
            var eventTelemetry = new EventTelemetry("CrmService/RemoveContact");
            App.InsightHelper.TrackEvent(eventTelemetry,executeStopwatch.Elapsed.TotalSeconds);
            return result;
        }
        public async Task<string> UpdateContactAsync(ContactRecord contact, bool fullUpdate = false)
        {
            Stopwatch executeStopwatch = Stopwatch.StartNew();
            // fullUpdate defaults to false and is passed through unchanged.
            var result = await _raldaviaWS.UpdateContactAsync(contact, fullUpdate);

            executeStopwatch.Stop();
            var eventTelemetry = new EventTelemetry("CrmService/UpdateContactAsync");
            App.InsightHelper.TrackEvent(eventTelemetry,executeStopwatch.Elapsed.TotalSeconds);
            return result;
        }

        public Dictionary<ELogiciel,string > GetDictionaryELogiciel_ProductId()
        {
            // Returns the same property as GetDicoElogiciel_ProductId.
            return _raldaviaWS.DictionaryELogiciel_ProductId;
        }

        #endregion WebService

        public async Task<AccountsRecords[]> GetIdAccounts(string code_client)
        {
            Stopwatch executeStopwatch = Stopwatch.StartNew();

            AccountsRecords[] accountsRecords = await _raldaviaWS.getIdAccountsAsync(code_client);

            executeStopwatch.Stop();
            var eventTelemetry = new EventTelemetry("CrmService/GetIdAccounts");
            App.InsightHelper.TrackEvent(eventTelemetry,executeStopwatch.Elapsed.TotalSeconds);
            return accountsRecords;
        }

        public async Task<ContactRecord[]> GetContactsFromCodeWelvovo(string code_client)
        {
            Stopwatch executeStopwatch = Stopwatch.StartNew();
            var account = await _raldaviaWS.getIdAccountsAsync(code_client);
            // Takes the first account for the customer code and returns its contacts; an empty
            // account array throws IndexOutOfRangeException here.
            var contact = await _raldaviaWS.getContactsAsync(account[0].id);

            executeStopwatch.Stop();
            var eventTelemetry = new EventTelemetry("CrmService/GetContactsFromCodeWelvovo");
            App.InsightHelper.TrackEvent(eventTelemetry,executeStopwatch.Elapsed.TotalSeconds);
            return contact;
        }
        public Dictionary<string, string> GetProductDictionaryFromXml()
        {
            return _raldaviaWS.GetProductDictionaryFromXml();
        }

        public Dictionary<ELogiciel, string> GetDicoElogiciel_ProductId()
        {
            return _raldaviaWS.DictionaryELogiciel_ProductId;
        }



        public async Task RemoveLinkProduct(string contactId, string productId)
        {
            Stopwatch executeStopwatch = Stopwatch.StartNew();

            await _raldaviaWS.RemovelinkProductAsync(contactId, productId);

            executeStopwatch.Stop();
            var eventTelemetry = new EventTelemetry("CrmService/RemoveLinkProduct");
            App.InsightHelper.TrackEvent(eventTelemetry,executeStopwatch.Elapsed.TotalSeconds);
        }
        public async Task LinkContactToAccount(string contactId, string accountId)
        {
            Stopwatch executeStopwatch = Stopwatch.StartNew();

            await _raldaviaWS.LinkContactToAccountAsync(contactId, accountId);

            executeStopwatch.Stop();
            var eventTelemetry = new EventTelemetry("CrmService/LinkContactToAccount");
            App.InsightHelper.TrackEvent(eventTelemetry,executeStopwatch.Elapsed.TotalSeconds);
        }
        public async Task<AccountsRecords[]> getIdAccountsAsync(string codeWelvovo)
        {
            Stopwatch executeStopwatch = Stopwatch.StartNew();

            var result = await _raldaviaWS.getIdAccountsAsync(codeWelvovo);

            executeStopwatch.Stop();
            var eventTelemetry = new EventTelemetry("CrmService/getIdAccountsAsync");
            App.InsightHelper.TrackEvent(eventTelemetry,executeStopwatch.Elapsed.TotalSeconds);
            return result;
        }

        public async Task UnlinkUser(string idRaldavia)
        {
            // Waits on the contact lookup synchronously through Result, then links the contact to
            // an empty product list; no timing event is sent.
            var contact_raldavia = _raldaviaWS.getContactAsync(idRaldavia).Result;
            await _raldaviaWS.LinkContactToProduct(contact_raldavia, new List<string>());
        }

        public async Task UploadDataFieldAccountAsync(AccountsRecords accountId, string dataNameField, object dataValue)
        {
            // dataValue must be a boxed DateTime; any other type, or null, makes the cast throw
            // before the service is called.
            await _raldaviaWS.UploadDataFieldAccountAsync(accountId, dataNameField, (DateTime) dataValue);
        }
    }
}
