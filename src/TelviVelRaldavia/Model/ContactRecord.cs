/*
 * Contact record with an array wrapper. title_InString joins the titles as comma-separated JSON
 * string literals, and JsonIgnore keeps it out of serialization.
 */
using System.Collections.Generic;
using System.Linq;
using Newtonsoft.Json;

namespace TelviVelRaldavia.Model
{
    public class ContactRecord
    {
        public string id { get; set; }
        public string account_id { get; set; }
        public string first_name { get; set; }
        public string last_name { get; set; }
        public string prenom_utilisateur_c { get; set; }
        public string nom_utilisateur_c { get; set; }
        public string email1 { get; set; }
        public string email2 { get; set; }
        public string salutation { get; set; }
        /// <summary>
        /// Starts as an empty list. If it is set to null, title_InString treats it as empty and
        /// returns an empty string. For example, ["A","B"] gives "A","B" with the quotes kept.
        /// </summary>
        public List<string> title { get; set; } = new List<string>();

        /// <summary>
        /// Les fonctions du contact, chacune en chaîne JSON, séparées par des virgules (contenu d'un tableau JSON)
        /// </summary>
        [JsonIgnore]
        public string title_InString => string.Join(",", (title ?? new List<string>()).Select(t => JsonConvert.ToString(t)));
    }

    public class ObjectContactModel
    {
        public ContactRecord[] records { get; set; }
    }
}
