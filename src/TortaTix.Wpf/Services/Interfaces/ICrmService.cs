/*
 * Declares the CRM calls for contacts, accounts and products. Contacts are created under a client
 * code, read, updated, removed, and linked to or unlinked from products and accounts. Product ids
 * are mapped to ELogiciel values through dictionaries, one of them read from XML. Remaining
 * licences come back as counts per string key.
 */
using System.Collections.Generic;
using System.Threading.Tasks;
using CsvHelper;
using CsvHelper.Configuration;
using TelviVelRaldavia;
using TelviVelRaldavia.Model;


namespace TortaTix.Wpf.Services.Interfaces
{
    /// <summary>
    /// Interface du service de gestion du CRM
    /// </summary>
    public interface ICrmService
    {
        Dictionary<string, string> ProductDictionary { get; }
        int NbreRapportMax { get; }

        Task<string> RemoveContact(string contact_id);
        Task<ContactRecord> CreateContact(string code_client, ContactRecord contact);
        Task LinkContactToProduct(ContactRecord contact, List<string> product_id);
        Dictionary<ELogiciel, string> GetDicoElogiciel_ProductId();
        Task<ContactRecord> GetContact(string contact_id);
        Task<ContactRecord[]> GetContactsFromCodeWelvovo(string code_client);
        Task<AccountsRecords[]> GetIdAccounts(string code_client);
        Task<ProductRecords[]> GetProductsAsync(string id_contact);
        /// <summary>
        /// fullUpdate defaults to false, so a full update must be requested explicitly.
        /// </summary>
        Task<string> UpdateContactAsync(ContactRecord contact, bool fullUpdate = false);

        Dictionary<string, string> GetProductDictionaryFromXml();
        Dictionary<ELogiciel, string> GetDictionaryELogiciel_ProductId();
        Task RemoveLinkProduct(string contactId, string productId);
        Task<Dictionary<string, int>> GetLicencesRestantes(string codeTorveren);

        Task LinkContactToAccount(string contactId, string accountId);
        Task UploadDataFieldAccountAsync(AccountsRecords accountId, string dataNameField, object dataValue);
        Task<AccountsRecords[]> getIdAccountsAsync(string codeWelvovo);
        Task UnlinkUser(string idRaldavia);

    }
}
