/*
 * Base for formatters holding coded answers and sections to compute; GetReponsesClient builds a
 * client's first answers, which subclasses merge with others.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Welvovo.Model.Entity;
using TortaTix.Wpf.Helpers;

namespace TortaTix.Wpf.Asserts.JsonFormatter
{
    public abstract class AbstractJsonFormatter
    {
        public ICollection<Reponse> LesReponses { get; set; }
        
        public List<RubriqueACalculer> LesRubriquesACalculer { get; set; } = new List<RubriqueACalculer>();

        public void SetRubriques(List<int> rubriques)
        {
            try
            {
                // Cleared first so each call replaces the sections; a null list throws, is logged
                // and leaves it empty.
                LesRubriquesACalculer.Clear();
                rubriques.Select(r => new RubriqueACalculer(r)).ToList().ForEach(LesRubriquesACalculer.Add);
            }
            catch (Exception e)
            {
                LogHelper.MessageInfo("Pb dans CalculRetraiteJsonFormatter.SetRubriques()");
                LogHelper.MessageError(e);
            }
            
        }

        /// <summary>
        /// Birth date, title and marital status are read unchecked and must be set; enums go out as
        /// integer text.
        /// </summary>
        public virtual List<Reponse> GetReponsesClient(Client client)
        {
            var listeReponse = new List<Reponse>();
            var ddn = client.DateDeNaissance.Value;
            listeReponse.Add(new Reponse(336, ((int)client.Titre.Value).ToString()));
            bool hasEnfants = false;
            // A missing flag counts as false; a set flag's text is never empty, so this test
            // always passes.
            if (client.HasEnfants.HasValue)
            {
                if (!string.IsNullOrEmpty(client.HasEnfants.ToString()))
                {
                    hasEnfants = client.HasEnfants.Value;
                }
            }
            listeReponse.Add(new Reponse(374, hasEnfants.ToString()));
            listeReponse.Add(new Reponse(34, ((int)client.SituationMatrimoniale.Value).ToString()));
            // Birth date is split unpadded, e.g. 1975-03-07 gives 1975, 3 and 7.
            listeReponse.Add(new Reponse(711, ddn.Year.ToString()));
            listeReponse.Add(new Reponse(710, ddn.Month.ToString()));
            listeReponse.Add(new Reponse(1816, ddn.Day.ToString()));
            return listeReponse;
        }
    }
}
