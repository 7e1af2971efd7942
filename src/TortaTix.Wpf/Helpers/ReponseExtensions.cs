/*
 * Prepares answers for the calculation by rewriting numeric ones as invariant-culture text, using
 * IDataService to look up each answer's question type.
 */
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using TortaTix.Wpf.Helpers;
using TortaTix.Wpf.Services.Interfaces;
using Welvovo.Model.Entity;

namespace TortaTix.Wpf.Extensions
{
    public static class ReponseExtensions
    {
        /// <summary>
        /// Copie des réponses pour le calcul : les nombres, montants et pourcentages saisis (1 234,56)
        /// partent au format invariant (1234.56) ; les autres réponses restent telles quelles.
        /// </summary>
        public static List<Reponse> ConvertirReponses(this IEnumerable<Reponse> reponses, IDataService dataService)
        {
            // ToList runs the projection at once, so GetQuestion is called once per answer during
            // this call.
            return reponses.Select(reponse =>
            {
                var copie = new Reponse(reponse);
                // An unknown code makes GetQuestion's result null, so ?. yields null, no case
                // matches, and the value is kept as entered.
                switch (dataService.GetQuestion(reponse.CodeQuestion)?.TypeReponse)
                {
                    case Question.ETypeReponse.Nombre:
                    case Question.ETypeReponse.Numerique:
                    case Question.ETypeReponse.Montant:
                    case Question.ETypeReponse.Pourcentage:
                        // Blank values are left alone. Text that does not parse becomes "0",
                        // because ConvertStringToDouble returns 0, so "abc" leaves as "0".
                        if (!string.IsNullOrWhiteSpace(copie.Valeur))
                            copie.Valeur = copie.Valeur.ConvertStringToDouble().ToString(CultureInfo.InvariantCulture);
                        break;
                }
                return copie;
            }).ToList();
        }
    }
}
