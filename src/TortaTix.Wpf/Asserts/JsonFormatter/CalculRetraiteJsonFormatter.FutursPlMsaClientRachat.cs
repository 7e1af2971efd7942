/*
 * Turns a client's career years into question-answer pairs for the calculation engine. The two
 * private builders total quarters per fund code over career years up to the retirement date.
 * GetReponsesClient adds birth data on top of the base answers, and SetRubriques replaces the
 * sections to compute. The buy-back method looks at recent past years, decides whether the Madelin
 * case can apply, and counts missing quarters. It keeps each computed answer only where no earlier
 * answer exists or the earlier one agrees.
 */
#region Using Directives

using System;
using System.Collections.Generic;
using System.Linq;
using Welvovo.Model.Entity;
using TortaTix.Wpf.Helpers;

#endregion Using Directives

namespace TortaTix.Wpf.Asserts.JsonFormatter
{
    public partial class CalculRetraiteJsonFormatter : AbstractJsonFormatter
    {
        /// <summary>
        /// Gets the reponses releve de carrieres regimes a rattrapage.
        /// </summary>
        private List<ReponseHypothese> GetReponsesReleveDeCarriereTrimestresFutursPL(
            List<AnneeCarriere> listeAnneeCarriereJusquaDateDepartRetraite)
        {
            // Each answer sums Trimestres over the years whose Regime acronym or
            // IdRegimeRattachementAutreSituation matches one fund. A year can therefore count
            // toward several codes, and a fund with no matching year yields "0". Code 1057 takes
            // every year passing ConditionPL or one of the listed situation ids, then drops any
            // year whose acronym is CNBF. Situation id 21 is not in that list. Every entry must
            // carry a Regime, since its acronym is read before the situation id.
            return new List<ReponseHypothese>
                       {
                           new ReponseHypothese(1022, listeAnneeCarriereJusquaDateDepartRetraite.Where(ac => ac.Regime.Acronyme == "CARCDSF-CD" || ac.Regime.Acronyme == "CARCDSF-SF" || ac.IdRegimeRattachementAutreSituation == 27 || ac.IdRegimeRattachementAutreSituation == 16).Sum(ac => ac.Trimestres).ToString()),
                           new ReponseHypothese(1024, listeAnneeCarriereJusquaDateDepartRetraite.Where(ac => ac.Regime.Acronyme == "CARMF" || ac.IdRegimeRattachementAutreSituation == 6).Sum(ac => ac.Trimestres).ToString()),
                           new ReponseHypothese(1027, listeAnneeCarriereJusquaDateDepartRetraite.Where(ac => ac.Regime.Acronyme == "CARPIMKO" || ac.IdRegimeRattachementAutreSituation == 4).Sum(ac => ac.Trimestres).ToString()),
                           new ReponseHypothese(1029, listeAnneeCarriereJusquaDateDepartRetraite.Where(ac => ac.Regime.Acronyme == "CARPV" || ac.IdRegimeRattachementAutreSituation == 24).Sum(ac => ac.Trimestres).ToString()),
                           new ReponseHypothese(1036, listeAnneeCarriereJusquaDateDepartRetraite.Where(ac => ac.Regime.Acronyme == "CAVAMAC" || ac.IdRegimeRattachementAutreSituation == 26).Sum(ac => ac.Trimestres).ToString()),
                           new ReponseHypothese(1039, listeAnneeCarriereJusquaDateDepartRetraite.Where(ac => ac.Regime.Acronyme == "CAVEC" || ac.IdRegimeRattachementAutreSituation == 5).Sum(ac => ac.Trimestres).ToString()),
                           new ReponseHypothese(1042, listeAnneeCarriereJusquaDateDepartRetraite.Where(ac => ac.Regime.Acronyme == "CAVOM" || ac.IdRegimeRattachementAutreSituation == 13).Sum(ac => ac.Trimestres).ToString()),
                           new ReponseHypothese(1050, listeAnneeCarriereJusquaDateDepartRetraite.Where(ac => ac.Regime.Acronyme == "CAVP" || ac.IdRegimeRattachementAutreSituation == 23).Sum(ac => ac.Trimestres).ToString()),
                           new ReponseHypothese(1048, listeAnneeCarriereJusquaDateDepartRetraite.Where(ac => ac.Regime.Acronyme == "CIPAV" || ac.IdRegimeRattachementAutreSituation == 3 || ac.Regime.Acronyme == "MICROCIPAV" || ac.IdRegimeRattachementAutreSituation == 37).Sum(ac => ac.Trimestres).ToString()),
                           new ReponseHypothese(1046, listeAnneeCarriereJusquaDateDepartRetraite.Where(ac => ac.Regime.Acronyme == "CNBF" || ac.IdRegimeRattachementAutreSituation == 21).Sum(ac => ac.Trimestres).ToString()),
                           new ReponseHypothese(1044, listeAnneeCarriereJusquaDateDepartRetraite.Where(ac => ac.Regime.Acronyme == "CPRN" || ac.IdRegimeRattachementAutreSituation == 22).Sum(ac => ac.Trimestres).ToString()),
                           new ReponseHypothese(1057, listeAnneeCarriereJusquaDateDepartRetraite.Where(ac => (ConditionPL(ac) || ac.IdRegimeRattachementAutreSituation == 3 || ac.IdRegimeRattachementAutreSituation == 4 || ac.IdRegimeRattachementAutreSituation == 5 || ac.IdRegimeRattachementAutreSituation == 6 || ac.IdRegimeRattachementAutreSituation == 13 || ac.IdRegimeRattachementAutreSituation == 16 || ac.IdRegimeRattachementAutreSituation == 22 || ac.IdRegimeRattachementAutreSituation == 23 || ac.IdRegimeRattachementAutreSituation == 24 || ac.IdRegimeRattachementAutreSituation == 26 || ac.IdRegimeRattachementAutreSituation == 27 || ac.IdRegimeRattachementAutreSituation == 37) && ac.Regime.Acronyme != "CNBF").Sum(ac => ac.Trimestres).ToString())
                       };
        }

        /// <summary>
        /// Gets the reponses releve de carrieres MSA (à prendre en compte spécifiquement pour les non-salariés agricoles).
        /// </summary>
        private List<ReponseHypothese> GetReponsesReleveDeCarriereTrimestresFutursMSA(
            List<AnneeCarriere> listeAnneeCarriereJusquaDateDepartRetraite)
        {
            List<ReponseHypothese> rponses = new List<ReponseHypothese>();
            // The non-salaried agricultural total is computed once and sent unchanged under both
            // 1040 and 1059.
            var resNonSal = listeAnneeCarriereJusquaDateDepartRetraite.Where(ac => ac.Regime.Acronyme == "MSA" || ac.Regime.Acronyme == "MSA_AF" || ac.Regime.Acronyme == "MSA_AF1821" || ac.Regime.Acronyme == "MSA_CC_P" || ac.IdRegimeRattachementAutreSituation == 28 || ac.IdRegimeRattachementAutreSituation == 29 || ac.IdRegimeRattachementAutreSituation == 30 || ac.IdRegimeRattachementAutreSituation == 32).Sum(ac => ac.Trimestres);
            rponses.Add(new ReponseHypothese(1040, resNonSal.ToString()));
            rponses.Add(new ReponseHypothese(1059, resNonSal.ToString()));
            // Unlike the other answers, 1815 counts matching entries and multiplies by four rather
            // than summing Trimestres. For example, three matching entries give "12" whatever
            // quarters they hold.
            rponses.Add(new ReponseHypothese(1815, (listeAnneeCarriereJusquaDateDepartRetraite.Where(ac => ac.Regime.Acronyme == "MSA_CC_S" || ac.Regime.Acronyme == "MSA_CES" || ac.IdRegimeRattachementAutreSituation == 33 || ac.IdRegimeRattachementAutreSituation == 36).Count() * 4).ToString()));
            return rponses;
        }

        /// <summary>
        /// Gets the reponses client.
        /// </summary>
        /// <param name="client">The client.</param>
        /// <returns>Les Réponses du client.</returns>
        public override List<Reponse> GetReponsesClient(Client client)
        {
            // The base answers come first, and this override only adds to the returned list.
            List<Reponse> reponses = base.GetReponsesClient(client);

            // DateDeNaissance is set only when the client has a birth date; otherwise this method
            // leaves it as it was.
            if (client.DateDeNaissance.HasValue)
            {
                DateDeNaissance = client.DateDeNaissance.Value;
            }

            if (client.DateDeNaissanceConjoint.HasValue)
            {
                // Only the spouse's birth year is sent, as answer 1283, and nothing is added when
                // that date is absent.
                reponses.Add(new Reponse(1283, client.DateDeNaissanceConjoint.Value.Year.ToString()));
            }

            return reponses;
        }

        public void SetRubriques(List<int> rubriques)
        {
            try
            {
                // Clearing first makes each call a replacement rather than an append. Duplicate
                // codes in rubriques become separate Rubrique entries.
                this.LesRubriquesACalculer.Clear();
                rubriques.Select(r => new RubriqueACalculer(r)).ToList().ForEach(this.LesRubriquesACalculer.Add);
            }
            catch (Exception e)
            {
                // Errors are logged and swallowed. A null rubriques throws in Select after the
                // Clear, so the sections end up empty and the caller is not told.
                LogHelper.MessageInfo("Pb dans CalculRetraiteJsonFormatter.SetRubriques()");
                LogHelper.MessageError(e);
            }
        }

        /// <summary>
        /// Returns a new list and never changes reponses or anneesCarriere. anneesCarriere must not
        /// be null, because the copy below throws on null.
        /// </summary>
        public List<ReponseHypothese> AddReponsesNbretrimestresLacunairesPourRachat(List<AnneeCarriere> anneesCarriere, List<ReponseHypothese> reponses = null)
        {
            List<ReponseHypothese> reponseHyptheses = new List<ReponseHypothese>();
            List<AnneeCarriere> anneeCarrieres = new List<AnneeCarriere>(anneesCarriere);

            // On conserve uniquement les 6 dernieres années passées pour le calcul Regime général
            List<AnneeCarriere> ac6DernieresAnnees = TortaTix.Wpf.Helpers.CarriereHelper.GetAnneeCarrierePasseeWhithTrimManquants(anneesCarriere);

            int nbreTrimestresLacunairesMadelin = 0;

            // Est-ce que le cas d'éligibilité au CGTE Madelin est possible pour le prospect ? -> ensemble non vide
            bool isMadelinPossible = true;

            // Keeps years strictly between the current year minus six and the current year: with
            // current year N that is N-5 through N-1, five years, each grouped with all its
            // entries. The query is lazy and is enumerated again inside
            // AjoutTrimsLacunairesMadelin, which reads DateTime.Now again.
            var ac6DernieresAnneesGroupees = anneeCarrieres.Where(ac => ac.Annee < DateTime.Now.Year && ac.Annee > (DateTime.Now.Year - 6)).GroupBy(ac => ac.Annee);

            foreach (var annees in ac6DernieresAnneesGroupees)
            {
                // The flag starts true and can only turn false. With no recent years it stays
                // true, and the Madelin count then runs over an empty set and stays 0.
                isMadelinPossible = TestIsMadelinPossible(isMadelinPossible, annees);
            }

            if (isMadelinPossible)
            {
                nbreTrimestresLacunairesMadelin = AjoutTrimsLacunairesMadelin(nbreTrimestresLacunairesMadelin, ac6DernieresAnneesGroupees);
            }

            int nbreTrimestresLacunairesSalaries = 0;
            int anneesAvec8Trimestres = 0;
            int anneesAvec7Trimestres = 0;

            // The three counters start at zero and are filled by reference from the helper's year
            // list, not from the five-year grouping above.
            GetNbreTrimestresLacunaires(ac6DernieresAnnees.GroupBy(ac => ac.Annee).ToList(), ref nbreTrimestresLacunairesSalaries, ref anneesAvec8Trimestres, ref anneesAvec7Trimestres);

            // The three counts are capped at 12 before being sent as text; for example, 15 becomes
            // "12". The Madelin count below has no cap.
            ReponseHypothese reponsePourLesSalaries6Trimestres = new ReponseHypothese { CodeQuestion = 1724, Valeur = nbreTrimestresLacunairesSalaries > 12 ? "12" : nbreTrimestresLacunairesSalaries.ToString() };
            ReponseHypothese reponsePourLes7Trimestres = new ReponseHypothese { CodeQuestion = 1896, Valeur = anneesAvec7Trimestres > 12 ? "12" : anneesAvec7Trimestres.ToString() };
            ReponseHypothese reponsePourLes8Trimestres = new ReponseHypothese { CodeQuestion = 1904, Valeur = anneesAvec8Trimestres > 12 ? "12" : anneesAvec8Trimestres.ToString() };
            ReponseHypothese reponseMadelin = new ReponseHypothese { CodeQuestion = 1473, Valeur = nbreTrimestresLacunairesMadelin.ToString() };

            // Each computed answer is kept only when reponses has no answer with that code, that
            // answer's Valeur is null, or it equals the computed text. For example, an earlier
            // 1724 of "8" against a computed "6" leaves 1724 out. Output order is 1724, 1904,
            // 1473, 1896.
            ReponseHypothese reponseSalarie = reponses != null ? reponses.FirstOrDefault(rep => rep.CodeQuestion == 1724) : null;

            if (reponseSalarie?.Valeur == null || reponsePourLesSalaries6Trimestres.Valeur == reponseSalarie.Valeur)
                reponseHyptheses.Add(reponsePourLesSalaries6Trimestres);

            ReponseHypothese reponses8Trimestres = reponses != null ? reponses.FirstOrDefault(rep => rep.CodeQuestion == 1904) : null;

            if (reponses8Trimestres?.Valeur == null || reponsePourLes8Trimestres.Valeur == reponses8Trimestres.Valeur)
                reponseHyptheses.Add(reponsePourLes8Trimestres);

            ReponseHypothese reponseTNSMadelin = reponses != null ? reponses.FirstOrDefault(rep => rep.CodeQuestion == 1473) : null;

            if (reponseTNSMadelin?.Valeur == null || reponseMadelin.Valeur == reponseTNSMadelin.Valeur)
                reponseHyptheses.Add(reponseMadelin);

            ReponseHypothese reponses7Trimestres = reponses != null ? reponses.FirstOrDefault(rep => rep.CodeQuestion == 1896) : null;

            if (reponses7Trimestres?.Valeur == null || reponsePourLes7Trimestres.Valeur == reponses7Trimestres.Valeur)
                reponseHyptheses.Add(reponsePourLes7Trimestres);

            return reponseHyptheses;
        }

        /// <summary>
        /// For each year that has at least one entry with IdRegime 1 or 2 and fewer than four
        /// quarters in total, adds the quarters missing to reach four. This filter ignores
        /// IdRegimeRattachementAutreSituation. Example: years holding 1 and 3 quarters add 3 + 1 =
        /// 4 to the starting count. A null grouping returns the count unchanged.
        /// </summary>
        private static int AjoutTrimsLacunairesMadelin(int nbreTrimestresLacunairesMadelin, IEnumerable<IGrouping<int, AnneeCarriere>> ac6DernieresAnneesGroupees)
        {
            var ac6DernieresAnneesAvec4TrimstresGrouppesParAnnee = ac6DernieresAnneesGroupees?.Where(gp => gp.Any(a => a.IdRegime == 1 || a.IdRegime == 2) && gp.Sum(a => a.Trimestres) < 4).ToList();
            if (ac6DernieresAnneesAvec4TrimstresGrouppesParAnnee?.Any() == true)
            {
                foreach (var gp in ac6DernieresAnneesAvec4TrimstresGrouppesParAnnee)
                {
                    // A year's total is at least zero only if no entry carries negative
                    // Trimestres; the filter already guarantees the sum is below four, so each
                    // year adds at least one.
                    nbreTrimestresLacunairesMadelin += 4 - gp.Sum(a => a.Trimestres);
                }
            }

            return nbreTrimestresLacunairesMadelin;
        }

        /// <summary>
        /// Only a year totalling exactly four quarters can clear the flag. It does so when any
        /// entry in that year has neither IdRegime 1 or 2 nor situation id 1 or 2. Years with any
        /// other total return the flag as received, so once false it stays false for the rest of
        /// the loop.
        /// </summary>
        private static bool TestIsMadelinPossible(bool isMadelinPossible, IGrouping<int, AnneeCarriere> annees)
        {
            if (annees.Sum(a => a.Trimestres) == 4)
            {
                if (annees.Any(a => !(a.IdRegime == 1 || a.IdRegime == 2 || a.IdRegimeRattachementAutreSituation == 1 || a.IdRegimeRattachementAutreSituation == 2)))
                    isMadelinPossible = false;
            }

            return isMadelinPossible;
        }
    }
}
