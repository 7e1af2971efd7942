/*
 * Builds the answer set for a protection calculation by merging, in rising priority, study
 * answers, client profile answers and hypothesis answers, each keyed by question code. A
 * disabled-child answer also triggers an extra health-state answer.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Welvovo.Model.Entity;

namespace TortaTix.Wpf.Asserts.JsonFormatter
{
    public class CalculPrevoyanceJsonFormatter : AbstractJsonFormatter
    {
        public Guid GuidEtude { get; set; }

        public DateTime? DateDeNaissance { get; set; }

        public CalculPrevoyanceJsonFormatter(Client client, Etude etude, Hypothese hypothese)
        {
            // Union keeps the first entry per question code, so client answers override study
            // answers for the same code.
            var comparer = new SameQuestionReponseComparer();
            var reponsesClient = GetReponsesClient(client);
            // On récupère les questions réponses correspondantes à la situation de la page setup
            LesReponses = reponsesClient.Union(etude.Reponses, comparer).ToList();
            
            // On rajoute dans les reponses celles de l'hypothèse si elles existent
            if (hypothese != null && hypothese.Reponses != null && hypothese.Reponses.Any())
            {
                var reponseHypothese = GetReponseHypothese(hypothese);
                // Hypothesis answers come first so they override; ReponseHypothese must derive
                // from Reponse for this union to compile.
                LesReponses = reponseHypothese.Union(LesReponses, comparer).ToList();
            }

            // Si enfant est handicapé, on regarde l'état de santé actuel
            var hasEnfantHandicape = LesReponses.FirstOrDefault(r => r.CodeQuestion == 146L);
            // Value 3 on question 146 adds 1171 set to 1 unless question 1171 is already answered.
            if (hasEnfantHandicape != null && hasEnfantHandicape.Valeur == "3")
            {
                LesReponses = LesReponses.Union(new[] { new Reponse(1171, "1") }, comparer).ToList();
            }
        }

        private List<ReponseHypothese> GetReponseHypothese(Hypothese hypothese)
        {
            return hypothese.Reponses.ToList();
        }
    }

    /// <summary>
    /// Equality and hash both use only the question code, keeping them consistent for Union.
    /// </summary>
    public class SameQuestionReponseComparer : IEqualityComparer<Reponse>
    {
        public bool Equals(Reponse x, Reponse y)
        {
            return x.CodeQuestion == y.CodeQuestion;
        }

        public int GetHashCode(Reponse obj)
        {
            return obj.CodeQuestion.GetHashCode();
        }
    }
    
    public class SameQuestionReponseHypotheseComparer : IEqualityComparer<ReponseHypothese>
    {
        public bool Equals(ReponseHypothese x, ReponseHypothese y)
        {
            return x.CodeQuestion == y.CodeQuestion;
        }

        public int GetHashCode(ReponseHypothese obj)
        {
            return obj.CodeQuestion.GetHashCode();
        }
    }
}
