/*
 * Declares answer persistence keyed by client, by question with hypothesis or study, and by
 * choice, plus edits and removals. Id types vary: GetReponseByIdClient takes an int, the question
 * and date lookups take long, and GetReponseByIds takes nullable ints, so callers may need casts.
 * GetQuestionReponses defaults to the Client screen and no study when its last two arguments are
 * omitted. The static import of ParametresCollection lets those names appear unqualified.
 */
using System.Collections.Generic;
using Welvovo.Model.Entity;
using System;
using static Welvovo.Model.Entity.ParametresCollection;


namespace TortaTix.Wpf.Datas.Interfaces
{
    public interface IReponseRepository : IRepository<Reponse>
    {

        BaseWelvovoContext baseWelvovoContext { get; }

        /// <summary>
        /// Takes an int client id, so a long client id used elsewhere in this interface must be
        /// cast before calling.
        /// </summary>
        List<Reponse> GetReponseByIdClient(int idClient);

        /// <summary>
        /// Retourne une réponse en fonction du couple question/hypothèse
        /// </summary>
        /// <param name="question"></param>
        /// <param name="hypothese"></param>
        /// <returns></returns>
        Reponse GetReponseByQuestionHypothese(Hypothese hypothese, Question question);

        /// <summary>
        /// Retourne une réponse en fonction du couple question/étude
        /// </summary>
        /// <param name="question"></param>
        /// <param name="etude"></param>
        /// <returns></returns>
        Reponse GetReponseByQuestionEtude(Etude etude, Question question);

        /// <summary>
        /// Retourne une valeur de reponse possible pour la liste déroulante
        /// </summary>
        /// <param name="typeReponseListe"></param>
        /// <param name="codeSyntaxeRapport"></param>
        /// <returns></returns>
        string GetValeurReponsePossible(TypeReponseListe typeReponseListe, string codeSyntaxeRapport);

        /// <summary>
        /// Retourne la liste des questions répondues par le client et sa réponse
        /// </summary>
        /// <param name="idClient">id du client</param>
        /// <param name="ecranDe">Écran à partir duquel on doit récupérer les réponses</param>
        /// <param name="etudeId">id de l'étude</param>
        /// <returns></returns>
        List<QuestionReponses> GetQuestionReponses(long idClient, Screens ecranDe = Client, long? etudeId = null);


        /// <summary>
        /// Permet d'obtenir la date de naissance du client grâce à la question 58
        /// </summary>
        /// <param name="idClient">id du client</param>
        /// <returns>la date de naissance a sous le format string</returns>
        List<Reponse> GetReponsePourQuestionDateClient(long idClient);


        /// <summary>
        /// //recupère la réponse associé à l'id du choix d'une question
        /// </summary>
        /// <param name="idChoix"></param>
        /// <returns></returns>
        DateTime? GetDateByReponseId(long idChoix);

        /// <summary>
        /// Modifie un réponse dans l'entity framework context
        /// </summary>
        /// <param name="choice"></param>
        void EditReponse(Reponse reponse);


        /// <summary>
        /// Takes the whole Reponse entity rather than an id, like EditReponse and EditReponseChoix.
        /// </summary>
        void SupprimerReponseChoix(Reponse reponse);

        /// <summary>
        /// retourne l'objet reponse correspondant au couple questionId/HypoteseId 
        /// </summary>
        /// <param name="QuestionId"></param>
        /// <param name="HypotheseId"></param>
        /// <returns></returns>
        Reponse GetReponseByIds(int? QuestionId, int? HypotheseId);

        /// <summary>
        /// Sits beside EditReponse with the same signature; nothing in this interface states how
        /// the two differ, so check the implementation before choosing one.
        /// </summary>
        void EditReponseChoix(Reponse reponse);
    }
}
