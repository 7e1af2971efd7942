/*
 * Counts missing insurance quarters per career year and sorts career years into scheme families.
 * GetNbreTrimestresLacunaires walks years grouped by an int key. It treats each year as four
 * quarters minus the quarters recorded across all of that year's entries, and adds the shortfall
 * to three caller-owned totals passed by ref. The static predicates EstRegimeMsa, EstRegimeLiberal
 * and EstRegimeAligne each test one career year by scheme acronym or attachment id. They are
 * independent, so a year may match more than one.
 */
using System.Collections.Generic;
using System.Linq;
using Welvovo.Model.Entity;
using Newtonsoft.Json;
using log4net;

namespace TortaTix.Wpf.Asserts.JsonFormatter
{
    public partial class CalculRetraiteJsonFormatter : AbstractJsonFormatter
    {

        /// <summary>
        /// The three totals are only ever added to, so callers must initialise them. Each group is
        /// one career year whose entries' Trimestres are summed.
        /// </summary>
        private void GetNbreTrimestresLacunaires(List<IGrouping<int, AnneeCarriere>> enumerable, ref int nbreTrimLacunairesTotauxFillonAlignes, ref int nbreTrimLacunairesTotauxFillonPL, ref int nbreTrimestresLacunairesFillonTotaux)
        {
            // Entries with these acronyms count towards the aligned total even when their scheme
            // group is not RegimesGeneraux.
            var regimeFillon = new List<string>()
            {
                "MATERNITE",
                "MALADIE",
                "INVALIDITE",
                "SERVICE",
                "CHOMAGE",
                "AF",
                "AVPF"
            };
            foreach (IEnumerable<AnneeCarriere> annee in enumerable)
            {
                var nbreTrimestresLacunaires = 4;
                var bAlignes = false;
                var bPL = false;
                foreach (AnneeCarriere ac1 in annee)
                {
                    // Reset for each entry until one matches, so after the inner loop the value
                    // reflects the whole year. Example: entries of 1 and 2 quarters give 4 - 3 = 1, and
                    // a year totalling 5 quarters gives -1, since the value is not clamped.
                    if (!bAlignes && !bPL)
                        nbreTrimestresLacunaires = 4;

                    if (ac1.Regime != null && (regimeFillon.Contains(ac1.Regime.Acronyme) || ac1.Regime.IdGroupeRegimes == EGroupeRegimes.RegimesGeneraux))
                    {
                        nbreTrimestresLacunaires = 4 - annee.Sum(x => x.Trimestres);
                        // The flag limits the aligned total to one addition per year even when
                        // several entries match. A second flag does the same for the
                        // liberal-profession total below.
                        if (!bAlignes)
                        {
                            nbreTrimLacunairesTotauxFillonAlignes += nbreTrimestresLacunaires;
                            bAlignes = true;
                        }
                    }

                    if (ac1.Regime != null && ac1.Regime.IdGroupeRegimes == EGroupeRegimes.RegimesDesSalaries && ac1.Regime.Acronyme != "CNBF")
                    {
                        nbreTrimestresLacunaires = 4 - annee.Sum(x => x.Trimestres);
                        if (!bPL)
                        {
                            nbreTrimLacunairesTotauxFillonPL += nbreTrimestresLacunaires;
                            bPL = true;
                        }
                    }
                }
                // Added once per year, so if no entry matched either condition the full 4
                // is added.
                nbreTrimestresLacunairesFillonTotaux = nbreTrimestresLacunairesFillonTotaux + nbreTrimestresLacunaires;
            }
        }

        internal static bool EstRegimeMsa(AnneeCarriere ac)
        {
            if(ac.Regime != null)
            {
                // Any acronym beginning with MSA matches, as do the listed attachment ids, which are
                // also checked when Regime is not set.
                if (ac.Regime.Acronyme.StartsWith("MSA") || ac.IdRegimeRattachementAutreSituation == 28L || ac.IdRegimeRattachementAutreSituation == 29L || ac.IdRegimeRattachementAutreSituation == 30L || ac.IdRegimeRattachementAutreSituation == 31L || ac.IdRegimeRattachementAutreSituation == 32L || ac.IdRegimeRattachementAutreSituation == 33L || ac.IdRegimeRattachementAutreSituation == 36L)
                    return true;
                else
                    return false;
            }
            else
                return ac.IdRegimeRattachementAutreSituation == 28L || ac.IdRegimeRattachementAutreSituation == 29L || ac.IdRegimeRattachementAutreSituation == 30L || ac.IdRegimeRattachementAutreSituation == 31L || ac.IdRegimeRattachementAutreSituation == 32L || ac.IdRegimeRattachementAutreSituation == 33L || ac.IdRegimeRattachementAutreSituation == 36L;
        }

        internal static bool EstRegimeLiberal(AnneeCarriere ac)
        {
            if (ac.Regime != null)
            {
                // CNBF counts as liberal here, although the liberal-profession missing-quarter
                // count excludes it.
                if (ac.Regime.Acronyme == "CARCDSF-CD" || ac.Regime.Acronyme == "CARCDSF-SF" || ac.Regime.Acronyme == "CARMF" || ac.Regime.Acronyme == "CARPIMKO" || ac.Regime.Acronyme == "CARPV" || ac.Regime.Acronyme == "CAVAMAC" || ac.Regime.Acronyme == "CAVEC" || ac.Regime.Acronyme == "CAVOM" || ac.Regime.Acronyme == "CAVP" || ac.Regime.Acronyme == "CIPAV" || ac.Regime.Acronyme == "CNBF" || ac.Regime.Acronyme == "CPRN" || ac.IdRegimeRattachementAutreSituation ==3L || ac.IdRegimeRattachementAutreSituation ==4L || ac.IdRegimeRattachementAutreSituation ==5L || ac.IdRegimeRattachementAutreSituation ==6L || ac.IdRegimeRattachementAutreSituation ==13L || ac.IdRegimeRattachementAutreSituation ==16L || ac.IdRegimeRattachementAutreSituation ==21L || ac.IdRegimeRattachementAutreSituation ==22L || ac.IdRegimeRattachementAutreSituation ==23L || ac.IdRegimeRattachementAutreSituation ==24L || ac.IdRegimeRattachementAutreSituation ==26L || ac.IdRegimeRattachementAutreSituation ==27L)
                    return true;
                else
                    return false;
            }
            else
                return ac.IdRegimeRattachementAutreSituation ==3L || ac.IdRegimeRattachementAutreSituation ==4L || ac.IdRegimeRattachementAutreSituation ==5L || ac.IdRegimeRattachementAutreSituation ==6L || ac.IdRegimeRattachementAutreSituation ==13L || ac.IdRegimeRattachementAutreSituation ==16L || ac.IdRegimeRattachementAutreSituation ==21L || ac.IdRegimeRattachementAutreSituation ==22L || ac.IdRegimeRattachementAutreSituation ==23L || ac.IdRegimeRattachementAutreSituation ==24L || ac.IdRegimeRattachementAutreSituation ==26L || ac.IdRegimeRattachementAutreSituation ==27L;
        }

        internal static bool EstRegimeAligne(AnneeCarriere ac)
        {
            if(ac.Regime != null)
            {
                if (ac.Regime.Acronyme == "RG" || ac.Regime.Acronyme == "SSIART" || ac.Regime.Acronyme == "SSICO" || ac.Regime.Acronyme == "SA_MSA" || ac.IdRegimeRattachementAutreSituation ==18L || ac.IdRegimeRattachementAutreSituation == 19L || ac.IdRegimeRattachementAutreSituation == 1L || ac.IdRegimeRattachementAutreSituation == 2L)
                    return true;
                else
                    return false;
            }
            else
                return ac.IdRegimeRattachementAutreSituation == 18L || ac.IdRegimeRattachementAutreSituation == 19L || ac.IdRegimeRattachementAutreSituation == 1L || ac.IdRegimeRattachementAutreSituation == 2L;
        }
        
    }
}
