/*
 * Answer variant bound to a hypothesis instead of a study: it adds the hypothesis id and link and
 * marks itself with TypeReponse Hypothese. Each constructor runs the matching Reponse constructor
 * and then overwrites the type, except the copy-with-id one, which keeps the source's type and Id.
 */
using Newtonsoft.Json;

namespace Welvovo.Model.Entity
{
    public class ReponseHypothese : Reponse
    {
        #region CONSTRUCTEURS
        public ReponseHypothese() : base()
        {
            TypeReponse = ETypeReponse.Hypothese;
        }

        public ReponseHypothese(Reponse reponse) : base(reponse)
        {
            TypeReponse = ETypeReponse.Hypothese;
        }

        public ReponseHypothese(int code, string valeur) : base(code, valeur)
        {
            TypeReponse = ETypeReponse.Hypothese;
        }

        public ReponseHypothese(int code, string valeur, int idClient) : base(code, valeur, idClient)
        {
            TypeReponse = ETypeReponse.Hypothese;
        }

        /// <summary>
        /// Runs Reponse's parameterless constructor, then copies Id and the source's TypeReponse,
        /// so a study answer passed in keeps type Etude; the study id and link are not copied.
        /// </summary>
        public ReponseHypothese(Reponse reponse, long idHypothese)
        {
            Id = reponse.Id;
            CodeQuestion = reponse.CodeQuestion;
            CodeQuestionNavigation = reponse.CodeQuestionNavigation;
            Valeur = reponse.Valeur;
            TypeReponse = reponse.TypeReponse;
            IdClient = reponse.IdClient;
            IdClientNavigation = reponse.IdClientNavigation;
            IdHypothese = idHypothese;
        }

        #endregion

        public long IdHypothese { get; set; }
        #region navigation
        [JsonIgnore]
        public virtual Hypothese IdHypotheseNavigation { get; set; }
        #endregion

        /// <summary>
        /// Pour Clone les réponses à l'affichage d'une étude
        /// </summary>
        /// <returns></returns>
        public new ReponseHypothese Clone()
        {
            return new ReponseHypothese()
            {
                CodeQuestion = CodeQuestion,
                IdClient = IdClient,
                CodeQuestionNavigation = CodeQuestionNavigation,
                IdClientNavigation = IdClientNavigation,
                IdHypothese = IdHypothese,
                IdHypotheseNavigation = IdHypotheseNavigation,
                Valeur = Valeur
            };
        }
    }
}
