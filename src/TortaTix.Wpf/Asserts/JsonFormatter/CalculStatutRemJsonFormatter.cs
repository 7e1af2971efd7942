/*
 * Builds the answer sets for a pay-status calculation, in one of two shapes chosen by the
 * constructor used. The study constructor fills JsonSituations with one entry per situation. Each
 * entry merges that situation's current hypothesis answers with the client's answers and the
 * study's answers. The hypothesis constructor instead fills the inherited LesReponses from the
 * client, the study and an optional hypothesis. Sources are combined with Union and a
 * SameQuestionReponseComparer, so when two answers compare equal, the one from the earlier source
 * is kept. Both paths copy the code 146 answer into code 668 on the hypothesis entity itself.
 */
using System;
using TortaTix.Wpf.Extensions;
using System.Collections.Generic;
using System.Linq;
using TortaTix.Wpf.Services.Interfaces;
using Welvovo.Model.Entity;
using Welvovo.Model.STATUTREM;

namespace TortaTix.Wpf.Asserts.JsonFormatter
{
    public class CalculStatutRemJsonFormatter:AbstractJsonFormatter
    {
        #region proprietes
        /// <summary>
        /// Récupère ou défini l'id de l'étude
        /// </summary>
        public Guid GuidEtude { get; set; }

        private DateTime? dateDeNaissance;
        public DateTime? DateDeNaissance
        {
            get
            {
                return dateDeNaissance;
            }

            set
            {
                dateDeNaissance = value;
            }
        }

        /// <summary>
        /// Récupère ou défini la contrainte sur la remuneration
        /// </summary>
        public EContrainteRemuneration ContrainteRemuneration { get; set; }

        /// <summary>
        /// Récupère ou défini la valeur de la rémunération
        /// </summary>
        public int RemunerationLibre { get; set; }
        
        /// <summary>
        /// Set only by the study constructor; after the hypothesis constructor it stays null. It
        /// always holds the current situation first, followed by the proposed one when that is
        /// present.
        /// </summary>
        public List<JsonSituation> JsonSituations { get; private set; }

        public bool EstSimulationComplete { get; set; }
        
        public bool EstRAPConnu { get; set; }
        
        #endregion
        
        /// <summary>
        /// Requires etude.EstSimulationComplete to hold a value, since .Value is read directly. A
        /// missing RemunerationLibre becomes 0. EstRAPConnu ends true only when
        /// MontantEnveloppeConnu is true, and stays false for null or false.
        /// </summary>
        public CalculStatutRemJsonFormatter(Client client, EtudeSrem etude, EContrainteRemuneration contrainteRemuneration,
            IDataService dataService)
        {
            ContrainteRemuneration = contrainteRemuneration;
            RemunerationLibre = etude.RemunerationLibre == null ? 0 : (int)etude.RemunerationLibre;
            EstSimulationComplete = etude.EstSimulationComplete.Value;
            EstRAPConnu = false;
            
            if (etude.MontantEnveloppeConnu != null)
            {
                if ((bool) etude.MontantEnveloppeConnu)
                {
                    EstRAPConnu = true;
                }
            }
            
            var jsonSituations = new List<JsonSituation>();
            var jsonSituationActuelle = new JsonSituation
            {
                FormeJuridiqueEtFiscalText = etude.SituationActuelle.FormeJuridiqueEtFiscalText,
                TypeSituation = ResultatStatutRem.ETypesSituation.ACTUELLE,
                LesReponses = ObtenirReponsesDepuisSituation(client, etude.SituationActuelle, etude, dataService)
            };
            jsonSituations.Add(jsonSituationActuelle);
            
            // The proposed situation is added only when its current hypothesis has at least one
            // answer; otherwise JsonSituations holds just the current situation.
            if (etude.SituationComparee.HypotheseEnCours.Reponses.Count != 0)
            {
                var jsonSituationComparee = new JsonSituation();
                var situationComparee = etude.SituationComparee;
                jsonSituationComparee.FormeJuridiqueEtFiscalText = situationComparee.FormeJuridiqueEtFiscalText;
                jsonSituationComparee.TypeSituation = ResultatStatutRem.ETypesSituation.COMPAREE;
                jsonSituationComparee.LesReponses = ObtenirReponsesDepuisSituation(client, situationComparee, etude, dataService);
                jsonSituations.Add(jsonSituationComparee);
            }
            JsonSituations = jsonSituations;
        }
                
        /// <summary>
        /// Client answers come first, then the study's answers except those of type DateClient.
        /// When a hypothesis is given, its answers are put ahead of both. For answers the comparer
        /// treats as equal, the hypothesis value therefore wins, then the client's, then the
        /// study's.
        /// </summary>
        public CalculStatutRemJsonFormatter(IDataService dataService, Client client, Etude etude, Hypothese hypothese)
        {
            var sameQuestionReponseComparer = new SameQuestionReponseComparer();
            var reponsesClient = GetReponsesClient(client);
            LesReponses = reponsesClient.Union(etude.Reponses.Where(p =>p.TypeReponse != ETypeReponse.DateClient)  , sameQuestionReponseComparer).ToList();
           
            /// Script pour la moyenne des revenus nets avant impots depuis le TNS. Les questions 668 et 146 sont des doublons
            ///   base de données.
            if (hypothese != null)
            {
                var reponsesHypothese = hypothese.Reponses;
                //rem: C'est la même valeur pour les deux questions mais leurs code question est différent 
                var questionAssimile146 = reponsesHypothese.FirstOrDefault(p => p.CodeQuestion == 668);
                var questionMoyenne668 = reponsesHypothese.FirstOrDefault(p => p.CodeQuestion == 146);

                if (questionMoyenne668 != null && questionAssimile146 == null)
                {
                    hypothese.Reponses.Add(new ReponseHypothese(668, questionMoyenne668.Valeur));
                }
                else if (questionMoyenne668 != null && questionAssimile146 != null)
                {
                    questionAssimile146.Valeur = questionMoyenne668.Valeur;
                }
                
                // Putting the hypothesis answers on the left of Union lets them override client
                // and study answers already merged above.
                LesReponses = reponsesHypothese.Union(LesReponses, sameQuestionReponseComparer).ToList();
            }
            LesReponses = LesReponses.ConvertirReponses(dataService);           
        }
        
        
        /// <summary>
        /// Obtient les réponses d'une situation à partir de l'étude retraite et de l'étude srem
        /// </summary>
        /// <param name="situation"></param>
        /// <param name="etudeSrem"></param>
        /// <returns></returns>
        private List<Reponse> ObtenirReponsesDepuisSituation(Client client, Situation situation, EtudeSrem etudeSrem,
            IDataService dataService)
        {
            // Precedence for answers the comparer treats as equal follows the order of the two
            // Union calls below: hypothesis first, then client, then study.
            var sameQuestionReponseComparer = new SameQuestionReponseComparer();
            var reponsesClient = GetReponsesClient(client);
            
            /// Script pour la moyenne des revenus nets avant impots depuis le TNS. Les questions 668 et 146 sont des doublons
            ///   base de données.
            //rem: C'est la même valeur pour les deux questions mais leurs code question est différent 
            var questionAssimile146 =
                situation.HypotheseEnCours.Reponses.SingleOrDefault(qu => qu.CodeQuestion == 146);
            var questionMoyenne668 =
                situation.HypotheseEnCours.Reponses.SingleOrDefault(qu => qu.CodeQuestion == 668);
            
            // SingleOrDefault above throws if the hypothesis holds more than one answer with code
            // 146 or with code 668. With a 146 answer valued v and no 668 answer, a new 668 answer
            // valued v is added. With both present, the 668 answer is overwritten with v. With no
            // 146 answer nothing changes. Either way HypotheseEnCours is altered in place, before
            // the merge reads it.
            if (questionAssimile146 != null && questionMoyenne668 == null)
            {
                situation.HypotheseEnCours.Reponses.Add(new ReponseHypothese(668, questionAssimile146.Valeur));
            }
            else if (questionAssimile146 != null && questionMoyenne668 != null)
            {
                questionMoyenne668.Valeur = questionAssimile146.Valeur;
            }
            
            // Unlike the hypothesis constructor, study answers of type DateClient are not filtered
            // out here.
            var reponseRetraite = reponsesClient.Union(etudeSrem.Reponses
                , sameQuestionReponseComparer).ToList();
            
            var reponses = situation.HypotheseEnCours.Reponses.ToList().Union(reponseRetraite
                , sameQuestionReponseComparer).ToList();
            
 
            reponses = reponses.ConvertirReponses(dataService);
            return reponses;
        }
        
    }
}
