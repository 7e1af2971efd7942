/*
 * Holds one questionnaire answer as an entity: the question code, the answer text, and the client
 * and study it belongs to, with TypeReponse starting as Etude. The constructors fill only the
 * code, the value and sometimes the client, leaving links unset, while Clone copies every field
 * except Id.
 */
using Newtonsoft.Json;

namespace Welvovo.Model.Entity
{
    public class Reponse
    {
        #region CONSTRUCTEURS

        public Reponse()
        {
        }
        /// <summary>
        /// On construit la réponse sans passé de codeline 
        /// Pour éviter une boucle inifinie avec Lien dans la codeline en passant a une étude completée
        /// </summary>
        /// <param name="code"></param>
        /// <param name="valeur"></param>
        /// <param name="idClient"></param>
        public Reponse(int code, string valeur, int idClient)
        {
            IdClient = idClient;
            CodeQuestion = code;
            Valeur = valeur;
        }


        /// <summary>
        /// Copies only the question code and the value; Id, client, study and links keep their
        /// defaults, and TypeReponse stays Etude whatever the source held.
        /// </summary>
        public Reponse(Reponse reponse)
        {
            CodeQuestion = reponse.CodeQuestion;
            Valeur = reponse.Valeur;
        }
        /// <summary>
        /// On construit la réponse sans passé de codeline 
        /// Pour éviter une boucle inifinie avec Lien dans la codeline en passant a une étude completée
        /// </summary>
        /// <param name="code"></param>
        /// <param name="valeur"></param>
        public Reponse(int code, string valeur)
        {
            CodeQuestion = code;
            Valeur = valeur;
        }
        #endregion

        public long Id { get; set; }
        public long IdEtude { get; set; }
        /// <summary>
        /// JsonProperty marks the code and the value explicitly, while the three navigations below
        /// are left out of JSON.
        /// </summary>
        [JsonProperty]
        public long CodeQuestion { get; set; }
        [JsonProperty]
        public string Valeur { get; set; }
        public int IdClient { get; set; }
        [JsonIgnore]
        public virtual Question CodeQuestionNavigation { get; set; }
        [JsonIgnore]
        public virtual Client IdClientNavigation { get; set; }
        [JsonIgnore]
        public virtual Etude IdEtudeNavigation { get; set; }

        public ETypeReponse TypeReponse { get; set; } = ETypeReponse.Etude;

        /// <summary>
        /// Leaves Id at 0, so the copy carries none of the original's key, and shares the same
        /// question, client and study objects instead of copying them.
        /// </summary>
        public Reponse Clone()
        {
            return new Reponse()
            {
                CodeQuestion = CodeQuestion,
                IdClient = IdClient,
                CodeQuestionNavigation = CodeQuestionNavigation,
                IdClientNavigation = IdClientNavigation,
                IdEtude = IdEtude,
                IdEtudeNavigation = IdEtudeNavigation,
                TypeReponse = TypeReponse,
                Valeur = Valeur
            };
        }
    }
}
