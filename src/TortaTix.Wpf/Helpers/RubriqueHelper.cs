/*
 * Turns a Rubrique into the text shown on screen, choosing a format from its result type and, for
 * some rubriques, from its Id. It also merges fresh rubriques into a study's current hypothesis.
 * ObtenirValeurRubrique is the display entry point and hands the percentage, decimal and text
 * cases to the private helpers below. Parsing goes through ConversionHelper, and failures are
 * logged through LogHelper before being rethrown. ConvertResultsAPToRubriques turns audit results
 * into rubriques, which MettreAJourOuAjouterRubriqueHypotheseEnCours can then merge into the
 * study's current hypothesis.
 */
using Welvovo.Model.Entity;
using HtmlAgilityPack;
using System;
using System.Collections.Generic;
using System.Linq;

namespace TortaTix.Wpf.Helpers
{
    public static class RubriqueHelper
    {
        /// <summary>
        /// Serivce permettant de récupérer la valeur d'une rubrique à afficher en IHM
        /// </summary>
        /// <param name="_dataService">Instance de DataService</param>
        /// <param name="rubrique">Rebriquer pour laquelle il l'on veut récupérer la valeur</param>
        /// <returns></returns>
        public static string ObtenirValeurRubrique(TortaTix.Wpf.Services.Interfaces.IDataService _dataService, Rubrique rubrique)
        {
            // Any exception raised while converting is logged and rethrown with a bare throw, so
            // callers still get the original stack trace.
            try
            {
                // This fallback is returned when TypeResultat is null, when the type has no case
                // below, or when a Commentaire, Montant, Ref or Texte rubrique has nothing to
                // show. It is an empty span rather than an empty string.
                string resultat = "<span></span>";

                if (rubrique.TypeResultat.HasValue)
                {
                    switch (rubrique.TypeResultat.Value)
                    {
                        case ETypeResultat.Commentaire:

                            if (!string.IsNullOrEmpty(rubrique.Valeur))
                            {
                                resultat = rubrique.Valeur;
                            }
                            break;
                        case ETypeResultat.Euros:

                            if (!string.IsNullOrEmpty(rubrique.Valeur))
                            {
                                // C0 is the current culture's currency format with no decimals, so
                                // 1234.56 is shown as 1235 with the culture's grouping and
                                // currency symbol.
                                resultat = ConversionHelper.ConvertStringToDec(rubrique.Valeur).ToString("C0");

                            }
                            break;
                        case ETypeResultat.Pourcentage:

                            // The value is stored as a fraction: 0.125 becomes 12.5 here and is
                            // then shown with a percent sign. Unlike Montant, there is no empty
                            // check before converting.
                            decimal resultatPourcentage = ConversionHelper.ConvertStringToDec(rubrique.Valeur) * 100;

                            resultat = GetResultatSelonRubrique(rubrique, resultatPourcentage);

                            break;
                        case ETypeResultat.Quantite:

                            resultat = ConversionHelper.ConvertStringToInt(rubrique.Valeur).ToString("N0");

                            break;
                        case ETypeResultat.Float:

                            resultat = TraiterDecimalesSelonRubriques(rubrique);

                            break;
                        case ETypeResultat.Texte:

                            if (!string.IsNullOrEmpty(rubrique.Commentaire))
                            {
                                resultat = GetValeurSelonTypeTexte(rubrique);
                            }
                            break;
                        case ETypeResultat.Date:

                            // This uses the short date pattern of the current culture.
                            resultat = ConversionHelper.ConvertStringToDate(rubrique.Valeur).ToShortDateString();

                            break;
                        case ETypeResultat.Booleen:

                            resultat = BooleenHelper.GetBooleenOuiNon(rubrique.Valeur);

                            break;
                        case ETypeResultat.Ref:

                            if (!string.IsNullOrEmpty(rubrique.Valeur))
                            {
                                resultat = rubrique.Valeur;
                            }
                            break;
                        case ETypeResultat.NombreRounded:

                            // Truncate drops the fraction toward zero before formatting, so 12.9
                            // shows as 12 and -12.9 as -12, whereas N0 on its own would round 12.9
                            // up to 13.
                            resultat = Math.Truncate(ConversionHelper.ConvertStringToDec(rubrique.Valeur)).ToString("N0");

                            break;
                    }
                }

                return resultat;
            }
            catch (Exception ex)
            {
                LogHelper.MessageError(ex);
                throw;
            }
        }

        /// <summary>
        /// Receives a value already multiplied by 100 and only varies the decimals by Id. For
        /// example, 12.5 is written with three decimals (12.500%) for Id 469627 and with two
        /// (12.50%) for every other Id.
        /// </summary>
        private static string GetResultatSelonRubrique(Rubrique rubrique, decimal resultat)
        {
            var pourcentage = string.Empty;

            if (rubrique.Id == 469627)
            {
                pourcentage = resultat.ToString("# ##0.000") + "%";
            }
            else
            {
                pourcentage = resultat.ToString("# ##0.00") + "%";
            }

            return pourcentage;
        }

        /// <summary>
        /// The listed Ids show up to four decimals and all others up to two. The # placeholders
        /// drop trailing zeros, so 2.123456 is rounded to 2.1235 for a listed Id and to 2.12
        /// otherwise, while 2.5 stays 2.5 in both cases.
        /// </summary>
        private static string TraiterDecimalesSelonRubriques(Rubrique rubrique)
        {
            string resultat;
            switch (rubrique.Id)
            {
                case 119485:
                case 119535:
                case 119837:
                case 159509:
                case 159596:
                case 159641:
                case 173351:
                case 173360:
                case 175532:
                case 258756:
                case 261502:
                case 328652:
                case 361290:
                case 448166:
                case 468339:
                case 468340:
                case 468369:
                case 468372:
                case 468808:
                case 468810:
                case 468811:
                case 468823:
                case 468825:
                case 468827:
                case 468839:
                case 468840:
                case 469205:
                case 469230:
                case 469250:
                case 469251:
                case 469252:
                case 469255:
                case 469258:
                case 469521:
                case 469894:
                case 469921:
                case 470024:
                case 508715:
                case 508993:
                case 509344:
                case 543679:
                    resultat = ConversionHelper.ConvertStringToDec(rubrique.Valeur).ToString("# ##0.####");
                    break;
                default:
                    resultat = ConversionHelper.ConvertStringToDec(rubrique.Valeur).ToString("# ##0.##");
                    break;
            }
            return resultat;
        }

        /// <summary>
        /// Returns Commentaire unchanged except for four Ids, whose Commentaire is treated as RTF
        /// and converted to HTML with RtfPipe. For two of those Ids the literal "0" is passed
        /// through as is instead of being converted. The caller only gets here when Commentaire is
        /// not empty.
        /// </summary>
        private static string GetValeurSelonTypeTexte(Rubrique rubrique)
        {
            var resultat = rubrique.Commentaire;

            if (rubrique.Id == 468194 ||
               rubrique.Id == 468167 ||
               rubrique.Id == 467759 ||
               rubrique.Id == 469514)
            {
                if ((rubrique.Id == 467759 ||
                   rubrique.Id == 469514) &&
                   rubrique.Commentaire == "0")
                {
                    resultat = rubrique.Commentaire;
                }
                else
                {
                    resultat = RtfPipe.Rtf.ToHtml(rubrique.Commentaire);
                }
            }
            return resultat;
        }

        /// <summary>
        /// Mettre à jour ou ajouter la rubrique dans l'hypothèse en cours
        /// </summary>
        /// <param name="rubriques"></param>
        /// <param name="etude"></param>
        public static void MettreAJourOuAjouterRubriqueHypotheseEnCours(List<Rubrique> rubriques, Etude etude)
        {
            foreach (var rubrique in rubriques)
            {
                //Si la rubrique existe dans le résultat, on l'update, sinon on l'ajoute.
                if (etude.HypotheseEnCours.ResultatHypothese.First().Rubrique.Any(rub => rub.Id == rubrique.Id))
                {
                    etude.HypotheseEnCours.ResultatHypothese.First().Rubrique.First(rub => rub.Id == rubrique.Id).Valeur = rubrique.Valeur;
                }
                else
                {
                    etude.HypotheseEnCours.ResultatHypothese.First().Rubrique.Add(rubrique);
                }
            }
        }

        /// <summary>
        /// Maps each audit result field by field and keeps the input order. Type is always set to
        /// 1, a null DruTyperesultat becomes (ETypeResultat)0, and an empty list gives an empty
        /// list.
        /// </summary>
        public static List<Rubrique> ConvertResultsAPToRubriques(this List<ResultatAuditPrevoyance> resultsAP)
        {
            var rubriques = new List<Rubrique>();
            foreach (var resultAP in resultsAP)
            {
                rubriques.Add(new Rubrique() { Id = resultAP.DruCode, CodeRubriqueWelvovo = resultAP.DruCodeWelvovo, Commentaire = resultAP.DruCommentaire, Libelle = resultAP.DruLibelle, Valeur = resultAP.Resultat, Type = 1, TypeResultat = (ETypeResultat)(resultAP.DruTyperesultat ?? 0) });
            }
            return rubriques;
        }
    }
}
