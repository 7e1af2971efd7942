/*
 * Turns a stored answer into display text by looking up its question and choosing a formatting
 * rule from the question's answer type. An empty span element stands in for anything missing,
 * untyped or failing. The other public methods merge answers by question code. Two of them copy
 * incoming values into a study's or a scenario's answers, updating matching entries in place. The
 * third adds an integer onto an existing answer in a scenario answer list, or appends a new
 * answer.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using TortaTix.Wpf.Services.Interfaces;
using Welvovo.Model.Entity;

namespace TortaTix.Wpf.Helpers
{
    /// <summary>
    /// La classe ReponseHelper permet de gérer tous les traitements liés aux réponses.
    /// </summary>
    public static class ReponseHelper
    {
        /// <summary>
        /// Permet de retourner la valeur d'une réponse en fonction de son type.
        /// </summary>
        /// <param name="_dataService">Le service d'accès aux données.</param>
        /// <param name="reponse">La réponse concernée par le traitement.</param>
        /// <returns>La valeur de la réponse en fonction de son type.</returns>
        public static string ObtenirReponsesEnFonctionDuType(IDataService _dataService, Reponse reponse)
        {
            // Any exception thrown by the data service or by the conversions below is caught and
            // turned into the empty span, so the caller always receives a string.
            try
            {
                Question question = _dataService.GetQuestion(reponse.CodeQuestion);
                // A question with no answer type has no formatting rule, so the empty span is
                // returned before the switch is reached.
                if (!question.TypeReponse.HasValue)
                {
                    return "<span></span>";
                }
                switch (question.TypeReponse.Value)
                {
                    case Question.ETypeReponse.Inconnu:
                        return GetReponsesTypeInconnu(reponse);

                    case Question.ETypeReponse.Booleen:
                        return BooleenHelper.GetBooleenOuiNon(reponse.Valeur);

                    case Question.ETypeReponse.Nombre:
                        // Integer answers still go through a decimal conversion, so the custom
                        // format keeps up to two decimals and drops trailing zeros; every group of
                        // thousands takes the culture's separator, as amounts do.
                        return ConversionHelper.ConvertStringToDec(reponse.Valeur).ToString("#,##0.##");

                    case Question.ETypeReponse.Texte:
                        return GetReponsesTypeTexte(reponse);

                    case Question.ETypeReponse.Montant:
                        // Money answers give the empty span when the value is empty, otherwise the
                        // amount is formatted as currency.
                        return NewMethod(reponse);

                    case Question.ETypeReponse.Jour:
                        if (!DateTime.TryParse(reponse.Valeur, out DateTime resultDate))
                        {
                            return "<span></span>";
                        }
                        return resultDate.ToShortDateString();

                    case Question.ETypeReponse.Liste:
                        // The question's IdListe selects which list of labelled items is loaded
                        // for the lookup below.
                        var reprList = _dataService.GetTypeReponseListeByIdListe(Convert.ToInt64(question.IdListe));
                        if (!string.IsNullOrEmpty(reponse.Valeur))
                        {
                            // The stored value is parsed as an integer and matched against
                            // IdDansLaListe, so a value of "3" returns the Libelle of the item
                            // whose IdDansLaListe is 3. When no item matches, an empty string is
                            // returned rather than the span.
                            var resultType = reprList.FirstOrDefault(rep => rep.IdDansLaListe == ConversionHelper.ConvertStringToInt(reponse.Valeur));
                            var result = string.Empty;
                            if (resultType != null)
                            {
                                result = resultType.Libelle;
                            }

                            return result;
                        }

                        // A list question with an empty value leaves the switch here and reaches
                        // the empty span returned after it.
                        break;
                    case Question.ETypeReponse.Test:
                        return GetReponsesTypeTest(reponse);
                    case Question.ETypeReponse.Pourcentage:
                        decimal pourcentage = ConversionHelper.ConvertStringToDec(reponse.Valeur);
                        // Percentages always show two decimals, and the percent sign is appended
                        // after formatting.
                        return pourcentage.ToString("# ##0.00") + "%";
                    case Question.ETypeReponse.Oui_Non:
                        return BooleenHelper.GetBooleenOuiNon(reponse.Valeur);
                    default:
                        return "<span></span>";
                }

                return "<span></span>";
            }
            catch (Exception)
            {
                return "<span></span>";
            }
        }

        /// <summary>
        /// Retourne la valeur test en fonction de la réponse dans le cas où la réponse est null.
        /// </summary>
        /// <param name="reponse">La réponse concernée.</param>
        /// <returns>La valeur test en fonction de la réponse dans le cas où la réponse est null.</returns>
        private static string GetReponsesTypeTest(Reponse reponse)
        {
            // Test answers are returned as stored, with only a null or empty value replaced by the
            // empty span.
            var answer = string.IsNullOrEmpty(reponse.Valeur) ? "<span></span>" : reponse.Valeur;

            return answer;
        }

        /// <summary>
        /// Retourne la valeur argent en fonction de la réponse.
        /// </summary>
        /// <param name="reponse">La réponse concernée.</param>
        /// <returns>La valeur argent en fonction de la réponse.</returns>
        private static string NewMethod(Reponse reponse)
        {
            if (!string.IsNullOrEmpty(reponse.Valeur))
            {
                // C0 formats with the current culture's currency pattern and no decimals, so
                // 1234.56 is shown as the currency text for 1235.
                return ConversionHelper.ConvertStringToDec(reponse.Valeur).ToString("C0");
            }

            return "<span></span>";
        }

        /// <summary>
        /// Retourne la valeur texte en fonction de la valeur de la réponse.
        /// </summary>
        /// <param name="reponse">La réponse concernée.</param>
        /// <returns>La réponse texte en fonction de la valeur de la réponse.</returns>
        private static string GetReponsesTypeTexte(Reponse reponse)
        {
            // Text answers pass through unchanged, with only a null or empty value replaced by the
            // empty span.
            var answer = string.IsNullOrEmpty(reponse.Valeur) ? "<span></span>" : reponse.Valeur;

            return answer;
        }

        /// <summary>
        /// Retourne la valeur inconnu en fonction de la valeur de la réponse.
        /// </summary>
        /// <param name="reponse">La réponse concernée.</param>
        /// <returns>La valeur inconnu en fonction de la valeur de la réponse.</returns>
        private static string GetReponsesTypeInconnu(Reponse reponse)
        {
            // Answers of unknown type are shown as their raw stored value, or as the empty span
            // when that value is null or empty.
            var answer = string.IsNullOrEmpty(reponse.Valeur) ? "<span></span>" : reponse.Valeur;

            return answer;
        }

        /// <summary>
        /// Permet de mettre à jour ou d'ajouter une réponse dans une étude.
        /// </summary>
        /// <param name="result">Le résultat de la requête concernant les réponses.</param>
        /// <param name="etude">L'étude concernée par le traitement.</param>
        public static void MettreAJourOuAjouterReponseEtude(List<Reponse> result, Etude etude)
        {
            // Merging is keyed on CodeQuestion. A matching answer already in the study keeps its
            // object and only receives the new Valeur, while an unmatched incoming answer object
            // is itself added. If result holds two answers with the same code, the first is added
            // and the second then overwrites its Valeur, so the last one wins.
            foreach (Reponse reponse in result)
            {
                if (etude.Reponses.Any(rep => rep.CodeQuestion == reponse.CodeQuestion))
                {
                    etude.Reponses.First(rep => rep.CodeQuestion == reponse.CodeQuestion).Valeur = reponse.Valeur;
                }
                else
                {
                    etude.Reponses.Add(reponse);
                }
            }
        }

        /// <summary>
        /// Permet de mettre à jour ou d'ajouter une réponse dans une hypothèse.
        /// </summary>
        /// <param name="result">Le résultat de la requête concernant les réponses.</param>
        /// <param name="hypothese">L'hypothèse concernée par le traitement.</param>
        public static void MettreAJourOuAjouterReponseHypothese(List<ReponseHypothese> result, Hypothese hypothese)
        {
            // This is the same merge as for studies, applied to a scenario's answers, and existing
            // entries are updated in place rather than replaced.
            foreach (ReponseHypothese reponse in result)
            {
                if (hypothese.Reponses.Any(rep => rep.CodeQuestion == reponse.CodeQuestion))
                {
                    hypothese.Reponses.First(rep => rep.CodeQuestion == reponse.CodeQuestion).Valeur = reponse.Valeur;
                }
                else
                {
                    hypothese.Reponses.Add(reponse);
                }
            }
        }

        /// <summary>
        /// Permet de créer une réponse.
        /// </summary>
        /// <param name="result">Le résultat de la requête concernant les réponses.</param>
        /// <param name="codeQuestion">Le code de la question.</param>
        /// <param name="valeur">La valeur de la réponse.</param>
        public static void CreerOuAjouterEntierReponseHypothese(List<ReponseHypothese> result, int codeQuestion, int valeur)
        {
            // Only the passed list is changed. An existing answer for the code is parsed as an
            // integer and increased, so a stored "3" with valeur 2 becomes "5"; otherwise a new
            // answer holding valeur is appended.
            if (result.Any(r => r.CodeQuestion == codeQuestion))
            {
                int valInitiale = ConversionHelper.ConvertStringToInt(result.First(r => r.CodeQuestion == codeQuestion).Valeur);
                result.First(r => r.CodeQuestion == codeQuestion).Valeur = (valInitiale + valeur).ToString();
                return;
            }

            result.Add(new ReponseHypothese(codeQuestion, Convert.ToString(valeur)));
        }
    }
}
