/*
 * Defines a question: its label, format, help, whether it is required, its answer type and an
 * optional list id. Screen placements, answers, validation conditions, choice links and simulation
 * options all point at it. Five distinct Regime references also point at it, and each needs its
 * own inverse collection. The constructor creates every collection empty, so a new question can be
 * linked at once.
 */
using System.Collections.Generic;

namespace Welvovo.Model.Entity
{
    public class Question
    {
        public Question()
        {
            ConditionValidationQuestion = new HashSet<ConditionValidationQuestion>();
            EcranQuestions = new HashSet<EcranQuestions>();
            Reponse = new HashSet<Reponse>();
            QuestionRegLiquideNavigationRegimes = new HashSet<Regime>();
            QuestionRegComplLiquide1NavigationRegimes = new HashSet<Regime>();
            QuestionRegComplLiquide2NavigationRegimes = new HashSet<Regime>();
            QuestionMemeEmployeurNavigationRegimes = new HashSet<Regime>();
            QuestionAutreEmployeurNavigationRegimes = new HashSet<Regime>();
            QuestionChoices = new List<QuestionChoice>();
            OptionSimulations = new List<OptionSimulation>();
        }

        /// <summary>
        /// The numbers are set explicitly. Unless a converter is configured, Entity Framework Core
        /// stores these numbers, so changing or reusing one would change the meaning of saved
        /// questions.
        /// </summary>
        public enum ETypeReponse
        {
            Inconnu = 0,
            Oui_Non = 1,
            Nombre = 2,
            Texte = 3,
            Montant = 4,
            Jour = 5,
            Liste = 6,
            Test = 7,
            Pourcentage = 8,
            CaseACocher = 9,
            Tile = 10,
            Switch = 11,
            ListOption = 12,
            Booleen = 13,
            BooleenBulle = 14,
            CHOIXMULTIPLE = 15,
            ICOPIER = 16,
            Laconique = 17,
            ListeJuridique = 18,
            Numerique = 19,
            Radio = 20,
            TexteMemo = 21,
            SaisieNombre = 22,
            SaisieNombreEntier = 23,
            SaisieNombreDecimal = 24,
            TypeDateMontant = 25,
            TypeDateTaux = 26,
            REEL = 27,
        }

        public long Code { get; set; }
        public string Libelle { get; set; }
        public string Format { get; set; }
        public bool EstObligatoire { get; set; }
        public string Aide { get; set; }
        public ETypeReponse? TypeReponse { get; set; }
        public long? IdListe { get; set; }

        public virtual ICollection<ConditionValidationQuestion> ConditionValidationQuestion { get; set; }
        public virtual ICollection<EcranQuestions> EcranQuestions { get; set; }
        public virtual ICollection<Reponse> Reponse { get; set; }
        /// <summary>
        /// Each of these five collections is the inverse of a different Regime property that points
        /// at a question. A question used in several roles therefore shows up in several of them.
        /// </summary>
        public virtual ICollection<Regime> QuestionRegLiquideNavigationRegimes { get; set; }
        public virtual ICollection<Regime> QuestionRegComplLiquide1NavigationRegimes { get; set; }
        public virtual ICollection<Regime> QuestionRegComplLiquide2NavigationRegimes { get; set; }
        public virtual ICollection<Regime> QuestionMemeEmployeurNavigationRegimes { get; set; }
        public virtual ICollection<Regime> QuestionAutreEmployeurNavigationRegimes { get; set; }
        public virtual ICollection<QuestionChoice> QuestionChoices { get; set; }
        public virtual List<OptionSimulation> OptionSimulations { get; set; }
    }
}
