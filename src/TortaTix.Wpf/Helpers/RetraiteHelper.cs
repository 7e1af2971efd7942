/*
 * Turns a client's career years and study answers into quarter counts, retirement dates and age
 * labels. The quarter counts group AnneeCarriere entries by year and cap each year. They then
 * compare the result with a full career that runs from the first career year up to the current
 * year. The date methods either read a stored answer by question code, or build a
 * CalculRetraiteJsonFormatter and send it to the calculation web service. That formatter is built
 * from the study's answers, career years, current hypothesis and client, and the service's month
 * count is added to the first day of the birth month. The web-service date methods log any
 * exception and return DateTime.MinValue, which callers must read as no result, while the points
 * methods let exceptions propagate. Several methods read DateTime.Now, so their results move with
 * the current year.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Threading.Tasks;
using Welvovo.Model;
using Welvovo.Model.CalculPointsArccoAgirc;
using Welvovo.Model.Entity;
using Syncfusion.Data.Extensions;
using TortaTix.Wpf.Asserts.JsonFormatter;
using TortaTix.Wpf.Services;
using TortaTix.Wpf.Services.Interfaces;
using Client = Welvovo.Model.Entity.Client;
using Rubrique = Welvovo.Model.Entity.Rubrique;

namespace TortaTix.Wpf.Helpers
{
  public static class RetraiteHelper
    {
        /// <summary>
        /// Adds up quarters per year group. Every year except the career-end year is summed and
        /// capped at MAX_TRIMESTRE_PAR_ANNEE. For the career-end year only the first entry of its
        /// group counts, neither summed nor capped. An empty list gives 0.
        /// </summary>
        public static double GetTrimestresEcimes(DateTime dateFinCarriere, List<IGrouping<int, AnneeCarriere>> groupByAnnees)
        {
            var valReponse = 0;
            groupByAnnees.ForEach(obj =>
            {
                if (obj.Key != dateFinCarriere.Year)
                {

                    if (obj.Sum(obj2 => obj2.Trimestres) > EFConstantes.MAX_TRIMESTRE_PAR_ANNEE)
                    {
                        valReponse += EFConstantes.MAX_TRIMESTRE_PAR_ANNEE;
                        return;

                    }
                    valReponse += obj.Sum(obj2 => obj2.Trimestres);
                    return;
                }
                // Reached only for the group whose key equals dateFinCarriere.Year; other entries
                // of that year are ignored.
                valReponse += obj.First().Trimestres;
            });
            return valReponse;
        }

        /// <summary>
        /// Renvoie vrai si le client est assujetti a la LURA.
        /// </summary>
        public static bool EstClientLURA(int? anneeNaissanceClient)
        {
            // A null year gives false, because a lifted comparison with null is false.
            return anneeNaissanceClient >= 1953;

        }

        /// <summary>
        /// Renvoie vrai si le régime est un régime de type LURA.
        /// </summary>
        public static bool EstRegimeLURA(int idRegime)
        {
            return idRegime == 2 || idRegime == 1 || idRegime == 18 || idRegime == 19;
        }


        /// <summary>
        /// Starts from the per-year maximum. Only the year matching the current hypothesis's start
        /// year gets the last-year rule, and only when the study and its hypothesis are not null.
        /// ac itself must not be null.
        /// </summary>
        public static int CalculerNombreTrimestresMax(AnneeCarriere ac, Etude etudeEnCours)
        {
            var nombreTrimestresMax = EFConstantes.MAX_TRIMESTRE_PAR_ANNEE;
            if (etudeEnCours != null && etudeEnCours.HypotheseEnCours != null)
            {
                if (ac.Annee == etudeEnCours.HypotheseEnCours.DateDebutHypothese.Year)
                {
                    nombreTrimestresMax = CalculerNombreTrimestresMaxDerniereAnnee(etudeEnCours, ac);
                }
            }
            // This check runs after the last-year rule, so these regimes get 0 even in the
            // hypothesis start year. Regime?. lets entries without a Regime fall through to the
            // IdRegime tests.
            if ((ac.Regime?.Acronyme == "MSA_CC_S")
                || (ac.Regime?.Acronyme == "MSA_CES")
                || ac.IdRegime == 33
                || ac.IdRegime == 36)
            {
                nombreTrimestresMax = 0;
            }
            return nombreTrimestresMax;
        }



        /// <summary>
        /// Returns the full-career quarters, counted up to the current year, minus the quarters
        /// validated in years before the current year. When anneeMaxCarriere is given, later
        /// entries are dropped, but the full span still runs to the current year. Years after
        /// anneeMaxCarriere therefore count as wholly missing.
        /// </summary>
        public static int CalculerNbrDeTrimestresLacunairesCarriere(List<AnneeCarriere> anneesCarriere, int? anneeMaxCarriere = null)
        {
            var myCarriere = anneeMaxCarriere != null ? anneesCarriere.Where(ac => ac.Annee <= anneeMaxCarriere).ToList() : anneesCarriere;
            var nbreTrimestresCarriere = GetNbreTrimestresCarrierePleine(myCarriere);
            // Only years before the current one count, so quarters entered for the current or
            // future years never reduce the gap.
            var carriereGroupByAnnee = myCarriere.Where(ac => ac.Annee < DateTime.Now.Year).GroupBy(acg => acg
                .Annee); //Trimestre validés à la date d'aujourd'hui
            var nbreTrimestresValides = 0;
            foreach (var ac in carriereGroupByAnnee)
            {
                var acGroupTrimestres = 0;
                ac.ForEach(acTrim =>
                {
                    acGroupTrimestres += acTrim.Trimestres;
                });
                // Several entries for one year, for example 3 and 2, would give 5; they are capped
                // to 4, so one year never offsets another.
                if (acGroupTrimestres > 4)
                {
                    acGroupTrimestres = 4;
                }
                nbreTrimestresValides = nbreTrimestresValides + acGroupTrimestres;
            }

            // Validated years lie between the first career year and the current year and are
            // capped, so this difference is not negative.
            return (nbreTrimestresCarriere - nbreTrimestresValides);
        }

        /// <summary>
        /// Counts missing quarters only inside years that appear in the list; a year absent from
        /// the list adds nothing. Unlike CalculerNbrDeTrimestresLacunairesCarriere, the current and
        /// future years are included.
        /// </summary>
        public static int CalculerTrimestresLacunairesSansAnneesLacunaires(List<AnneeCarriere> anneesCarriere, int? anneeFin = null)
        {
            var carriere = anneeFin != null
                ? anneesCarriere.Where(ac => ac.Annee <= anneeFin).GroupBy(ac => ac.Annee)
                : anneesCarriere.GroupBy(ac => ac.Annee);
            var lacunaires = 0;
            foreach (var ac in carriere)
            {
                var trim = 0;
                ac.ForEach(acTrim => { trim += acTrim.Trimestres; });
                if (trim > 4)
                {
                    trim = 4;
                }
                // A year totalling 1 quarter adds 3, and a year totalling 5 is capped to 4 and
                // adds 0.
                lacunaires += 4 - trim;
            }

            return lacunaires;
        }

        private static int GetNbreTrimestresCarrierePleine(List<AnneeCarriere> anneeCarriere)
        {
            // Expects a non-empty list: FirstOrDefault on an empty list gives null, and reading
            // Annee then throws. A first year five years before the current one gives 5 ×
            // MAX_TRIMESTRE_PAR_ANNEE.
            var anneePremiereCarriere = anneeCarriere.OrderBy(ac => ac.Annee).FirstOrDefault().Annee;
            var nbreTrimestresCarriere = (DateTime.Now.Year - anneePremiereCarriere) * EFConstantes.MAX_TRIMESTRE_PAR_ANNEE;
            return nbreTrimestresCarriere;
        }

        /// <summary>
        /// Reads answer 987, the same question code that ObtenirDateDepartRetraite reads, and
        /// derives how many quarters the final year may hold.
        /// </summary>
        private static int CalculerNombreTrimestresMaxDerniereAnnee(Etude etude, AnneeCarriere acDepartRetraite)
        {
            var nombreTrimestresMax = EFConstantes.MAX_TRIMESTRE_PAR_ANNEE;
            string valeurDateDernierArretTrim =
                etude.HypotheseEnCours.GetReponse(987)
                    ?.Valeur;

            var dateDernierArretTrim = DateTime.MinValue;

            // The quarter count from the month applies only when the value parses and the regime's
            // group is not contained in FonctionnairesTitulaire. HasFlag(0) is always true, so a
            // group value of zero counts as contained.
            if (valeurDateDernierArretTrim != null && DateTime.TryParse(valeurDateDernierArretTrim, out dateDernierArretTrim)
                && acDepartRetraite.Regime != null && !EGroupeRegimes.FonctionnairesTitulaire.HasFlag(acDepartRetraite.Regime.IdGroupeRegimes))
            {
                nombreTrimestresMax = ObtenirNombreTrimestreCotisesMaxDerniereAnnee(dateDernierArretTrim.Month);
            }

            // A failed TryParse leaves MinValue, so this test runs only on a parsed date. For the
            // contained groups, only a 1 January date lowers the maximum, to 0; any other date
            // keeps the full maximum.
            if (dateDernierArretTrim != DateTime.MinValue && acDepartRetraite?.Regime != null &&
                (EGroupeRegimes.FonctionnairesTitulaire.HasFlag(acDepartRetraite.Regime.IdGroupeRegimes) && dateDernierArretTrim.Month == 1 && dateDernierArretTrim.Day == 1))
            {
                nombreTrimestresMax = 0;
            }

            return nombreTrimestresMax;
        }



        /// <summary>
        /// Counts the whole quarters that end before the given month. Months 1–3 give 0, 4–6 give
        /// 1, 7–9 give 2 and 10–12 give 3; for example, month 8 gives 2. Values above 12 give 3,
        /// and values below 1 give 0.
        /// </summary>
        public static int ObtenirNombreTrimestreCotisesMaxDerniereAnnee(int moisDeDepartEnRetraite)
        {
            int trimestreCotMax;
            if (moisDeDepartEnRetraite > 9)
            {
                trimestreCotMax = 3;
            }
            else if (moisDeDepartEnRetraite > 6)
            {
                trimestreCotMax = 2;
            }
            else if (moisDeDepartEnRetraite > 3)
            {
                trimestreCotMax = 1;
            }
            else
            {
                trimestreCotMax = 0;
            }

            return trimestreCotMax;
        }

        /// <summary>
        /// The service returns a number of months, which is added to the first day of the birth
        /// month.
        /// </summary>
        public static async Task<DateTime> CalculDateDepartTauxPlein(Etude etude, Welvovo.Model.Entity.Client client, IWebDataService webDataService, IDataWebApiService dataWebApiService)
        {
            try
            {
                var cheminUrlFormatter = new CalculRetraiteJsonFormatter(
                    etude.Reponses.ToList(),
                    etude.AnneeCarrieres.ToList(), etude.HypotheseEnCours, client, true, dataWebApiService.ValeurValidationTrimestreCotiseFutur, etudeEnCours: etude);

                var moisSuppTpl = await webDataService.CalculerTauxPlein(cheminUrlFormatter);

                // The day of birth is dropped. Someone born on the 20th of a month with a result
                // of n months gets the 1st of that month plus n months. A null DateDeNaissance
                // throws here and ends up in the catch.
                var dateDepartTl = new DateTime(client.DateDeNaissance.Value.Year, client.DateDeNaissance.Value.Month, 1);
                dateDepartTl = dateDepartTl.AddMonths(moisSuppTpl); //la date de départ Taux plein correspond à date depuis laquel on ajoute la période supplémentaire validée pour le taux plein

                return dateDepartTl;
            }
            catch (Exception ex)
            {
                // Any failure, from the service or from the date arithmetic, becomes
                // DateTime.MinValue rather than an exception.
                LogHelper.MessageError(ex);

                return DateTime.MinValue;
            }
        }

        /// <summary>
        /// Reads answer 1243 from the stored answers; a missing list, a missing answer or an
        /// unparsable value all give DateTime.MinValue.
        /// </summary>
        public static DateTime ObtenirDateDepartTauxPlein(ICollection<Reponse> reponses)
        {
            var dateDepartTauxPlein = DateTime.MinValue;
            Reponse repDepartTl = null;

            if (reponses != null)
            {
                if (reponses.Any(r => r.CodeQuestion == 1243))
                {
                    repDepartTl = reponses.First(r => r.CodeQuestion == 1243);
                }
            }

            if (repDepartTl != null)
            {
                DateTime.TryParse(repDepartTl.Valeur, out dateDepartTauxPlein);
            }

            return dateDepartTauxPlein;
        }

        /// <summary>
        /// Unlike the full-rate date, the service returns the date itself, so no month arithmetic
        /// is done here.
        /// </summary>
        public static async Task<DateTime> CalculDateDepartLegale(Welvovo.Model.Entity.Client client, Etude etude, IWebDataService webService, IDataWebApiService dataWebApiService)
        {
            try
            {
                var cheminUrlFormatter = new CalculRetraiteJsonFormatter(
                    etude.Reponses.ToList(),
                    etude.AnneeCarrieres.ToList(), etude.HypotheseEnCours, client, true, dataWebApiService.ValeurValidationTrimestreCotiseFutur, etudeEnCours: etude);

                return await webService.CalculerDepartLegale(cheminUrlFormatter);
            }
            catch (Exception ex)
            {
                LogHelper.MessageError(ex);

                return DateTime.MinValue;
            }
        }


        /// <summary>
        /// Same lookup as ObtenirDateDepartTauxPlein but for answer 987; only the first matching
        /// answer is read.
        /// </summary>
        public static DateTime ObtenirDateDepartRetraite(ICollection<Reponse> reponses)
        {
            var dateDepartRetraite = DateTime.MinValue;
            Reponse repDepartRetraite = null;

            if (reponses != null)
            {
                if (reponses.Any(r => r.CodeQuestion == 987))
                {
                    repDepartRetraite = reponses.First(r => r.CodeQuestion == 987);
                }
            }

            if (repDepartRetraite != null)
            {
                DateTime.TryParse(repDepartRetraite.Valeur, out dateDepartRetraite);
            }

            return dateDepartRetraite;
        }

        public static async Task<DateTime> ObtenirDateDepartAnticipe(Welvovo.Model.Entity.Client client, Etude etude, IWebDataService webService, IDataWebApiService dataWebApiService)
        {
            try
            {
                // This assignment mutates the hypothesis before the formatter is built from that
                // same object. It stays in place even if the service call then fails.
                etude.HypotheseEnCours.DateDepartAnticipeMinimale = etude.HypotheseEnCours.DateDepartRetraiteLegale;

                var cheminUrlFormatter = new CalculRetraiteJsonFormatter(
                            etude.Reponses.ToList(),
                            etude.AnneeCarrieres.ToList(), etude.HypotheseEnCours, client, true, dataWebApiService.ValeurValidationTrimestreCotiseFutur, etudeEnCours: etude);


                var nbreMoisDepartAnticipe = await webService.CalculerDepartAnticipe(cheminUrlFormatter);

                // Stores the month count as hypothesis answer 1522. A new answer is added when
                // none exists; otherwise only the first one found is overwritten.
                if (etude.Reponses != null)
                {
                    if (
                        !etude.HypotheseEnCours.Reponses.Any(obj => obj.CodeQuestion == 1522))
                    {
                        etude.HypotheseEnCours.Reponses.Add(new ReponseHypothese(1522, nbreMoisDepartAnticipe.ToString()));
                    }
                    else if (etude.HypotheseEnCours.Reponses.Any(obj => obj.CodeQuestion == 1522))
                    {
                        etude.HypotheseEnCours.Reponses.First(rep => rep.CodeQuestion == 1522).Valeur = nbreMoisDepartAnticipe.ToString();
                    }
                }

                // Same rule as the full-rate date: the 1st of the birth month plus the months
                // returned by the service.
                var dateDepartAnticipe = new DateTime(client.DateDeNaissance.Value.Year, client.DateDeNaissance.Value.Month, 1);
                return dateDepartAnticipe.AddMonths(nbreMoisDepartAnticipe);
            }
            catch (Exception ex)
            {
                LogHelper.MessageError(ex);

                return DateTime.MinValue;
            }
        }

        /// <summary>
        /// The income, year and cadre flag go to the formatter's answer list under codes 1433–1435,
        /// not into etude.Reponses. The bool is written as "True" or "False".
        /// </summary>
        public static async Task<ResultatCalculPointsAgircArcco> CalculerPointsArccoAgirc(Welvovo.Model.Entity.Client client, Etude etude, double revenu, int annee, bool estCadre, IWebDataService webService,IDataWebApiService dataWebApiService)
        {
            // double.ToString follows the current culture, so the decimal separator sent depends
            // on it.
            var reponseRevenu = new Reponse(1433, revenu.ToString());
            var reponseAnnee = new Reponse(1434, annee.ToString());
            var reponseEstCadre = new Reponse(1435, estCadre.ToString());

            var cheminUrlFormatter = new CalculRetraiteJsonFormatter(
                etude.Reponses.ToList(),
                etude.AnneeCarrieres.ToList(), etude.HypotheseEnCours, client, true, dataWebApiService.ValeurValidationTrimestreCotiseFutur, etudeEnCours: etude);
            
            cheminUrlFormatter.LesReponses.Add(reponseRevenu);
            cheminUrlFormatter.LesReponses.Add(reponseAnnee);
            cheminUrlFormatter.LesReponses.Add(reponseEstCadre);

            // There is no try/catch here, so service errors reach the caller.
            return await webService.CalculerPointsAgircArcco(cheminUrlFormatter);
        }

        /// <summary>
        /// Asks the service to validate a single rubric and reads the points from the first
        /// modification it returns. estSSI picks answer 1912 with rubric 511559, or answer 1914
        /// with rubric 511593. The year uses code 1434, the same as in CalculerPointsArccoAgirc.
        /// </summary>
        public static async Task<double> CalculerPointsSSIPL(Welvovo.Model.Entity.Client client, Etude etude, double revenu, int annee, bool estSSI, IWebDataService webService,IDataWebApiService dataWebApiService)
        {
            Reponse reponseRevenu = null;
            Reponse reponseRevenuPL = null;
            if (estSSI)
            {
                reponseRevenu = new Reponse(1912, revenu.ToString());
            }
            else
            {
                reponseRevenuPL = new Reponse(1914,revenu.ToString());
            }
            var reponseAnnee = new Reponse(1434, annee.ToString());
            

            var cheminUrlFormatter = new CalculRetraiteJsonFormatter(
                etude.Reponses.ToList(),
                etude.AnneeCarrieres.ToList(), etude.HypotheseEnCours, client, true, dataWebApiService.ValeurValidationTrimestreCotiseFutur, etudeEnCours: etude);
            
            // Only one of the two income answers is non-null, and this branch adds exactly that
            // one.
            if (estSSI)
            {
                cheminUrlFormatter.LesReponses.Add(reponseRevenu);
                cheminUrlFormatter.SetRubriques(new List<int>(){511559});
            }
            else
            {
                cheminUrlFormatter.LesReponses.Add(reponseRevenuPL);
                cheminUrlFormatter.SetRubriques(new List<int>(){511593});

            }
            cheminUrlFormatter.LesReponses.Add(reponseAnnee);

            var listeModifs = await webService.ValidateRubriques(cheminUrlFormatter);
            var modif =listeModifs.FirstOrDefault();

            // When no modification comes back the result is 0; otherwise the string value is
            // converted to a double.
            return modif == null ? 0 : ConversionHelper.ConvertStringToDouble(modif.Valeur);
        }

        public static DateTime CalculDateDepartPenibilite(DateTime dateNaissance)
        {
            DateTime dateDepartPenibilite;
            var DebAssVisPenib = 720;
            try
            {
                dateDepartPenibilite = new DateTime(dateNaissance.Year, dateNaissance.Month, 1);
                // Adding 721 months to the 1st of the birth month gives the first day of the month
                // after the 720-month point. A birth on any day of May gives the 1st of the month
                // 721 months after May 1st. The catch only matters when AddMonths goes past
                // DateTime.MaxValue.
                dateDepartPenibilite = dateDepartPenibilite.AddMonths((DebAssVisPenib + 1));
                return dateDepartPenibilite;
            }
            catch (Exception ex)
            {
                LogHelper.MessageError(ex);

                return DateTime.MinValue;
            }
        }

        /// <summary>
        /// Same arithmetic as CalculDateDepartPenibilite with 744: the 1st of the birth month plus
        /// 745 months.
        /// </summary>
        public static DateTime CalculDateDepartInvalidité(DateTime dateNaissance)
        {
            DateTime dateDepartInvalid;
            var debAssuranceInvalidite = 744;
            try
            {
                dateDepartInvalid = new DateTime(dateNaissance.Year, dateNaissance.Month, 1);
                dateDepartInvalid = dateDepartInvalid.AddMonths((debAssuranceInvalidite + 1));
                return dateDepartInvalid;
            }
            catch (Exception ex)
            {
                LogHelper.MessageError(ex);

                return DateTime.MinValue;
            }
        }


        /// <summary>
        /// Builds nbAnneesPension + 1 labels, from the youngest age to ageDepartTauxPlein, all with
        /// the same month part. For example, Annee 62, Mois 3 and nbAnneesPension 2 give "60 ans et
        /// 3 mois", "61 ans et 3 mois" and "62 ans et 3 mois".
        /// </summary>
        public static List<string> RenvoyerLibellesAgesPensionsRetraite(Age ageDepartTauxPlein, int nbAnneesPension)
        {
            var reponse = new List<string>();

            if (ageDepartTauxPlein.Annee != 0)
            {

                // A negative nbAnneesPension skips the loop and returns an empty list, as Annee 0
                // does.
                for (var i = nbAnneesPension; i >= 0; i--)
                {
                    if (ageDepartTauxPlein.Mois != 0)
                    {
                        reponse.Add($"{ageDepartTauxPlein.Annee - i} ans et {ageDepartTauxPlein.Mois} mois");
                    }
                    else
                    {
                        reponse.Add($"{ageDepartTauxPlein.Annee - i} ans");

                    }
                }
            }

            return reponse;
        }

        public static Age CalculerAgeTheorique(DateTime dateNaissance, DateTime dateAge)
        {
       return CalculerAge(dateNaissance, dateAge);
        }

        /// <summary>
        /// Counts whole years first, then whole months after the last birthday. Only the date parts
        /// are compared for the argument check, while the later comparisons use the full DateTime.
        /// </summary>
        public static Age CalculerAge(DateTime birthDate, DateTime dateAge)
        {
            if (birthDate.Date > dateAge.Date)
            {
                throw new ArgumentException("birthDate cannot be higher then dateAge", "birthDate");
            }
            int years = dateAge.Year - birthDate.Year;
            int months = 0;

            // Steps back one year when the birthday has not yet come in dateAge's year. AddYears
            // maps 29 February to 28 February in non-leap years.
            if (dateAge < birthDate.AddYears(years) && years != 0)
            {
                years--;
            }

            birthDate = birthDate.AddYears(years);

            // After the shift, birthDate is the last birthday. Months run either within the same
            // year or across the year end.
            if (birthDate.Year == dateAge.Year)
            {
                months += dateAge.Month - birthDate.Month;
            }
            else
            {
                months += 12 - birthDate.Month + dateAge.Month;
            }

            // Trace: born 15 March, dateAge 10 January five years later. The year count drops from
            // 5 to 4, and months = 12 - 3 + 1 = 10. Since 10 January is before 15 January, months
            // drops to 9, giving 4 years 9 months.
            if (dateAge < birthDate.AddMonths(months) && months != 0)
            {
                months--;
            }

            return new Age(){Annee = years,Mois = months};
        }

        /// <summary>
        /// Returns the first month (1, 4, 7 or 10) of the next calendar quarter. A date on the 1st
        /// of a quarter's first month returns that same month. For example, 15 February and 1
        /// February give 4, and 1 April gives 4. A result of 1 for a date from October on means
        /// January of the next year, which the caller must add.
        /// </summary>
        public static int ObtenirMoisDuPremierTrimestreCivilSuivantDateEnCours(DateTime dateEnCours)
        {
            var mois = dateEnCours.Month;

            if (dateEnCours.Day != 1)
            {
                switch (mois)
                {
                    case 1:
                    case 2:
                    case 3:
                        return 4;
                    case 4:
                    case 5:
                    case 6:
                        return 7;
                    case 7:
                    case 8:
                    case 9:
                        return 10;
                    case 10:
                    case 11:
                    case 12:
                        return 1;
                }
            }
            else
            {
                // On the 1st of a month, only the quarter's first month counts as already at a
                // quarter start; the 1st of February still moves on to April.
                switch (mois)
                {
                    case 2:
                    case 3:
                        return 4;
                    case 5:
                    case 6:
                        return 7;
                    case 8:
                    case 9:
                        return 10;
                    case 11:
                    case 12:
                        return 1;
                    case 1:
                    case 4:
                    case 7:
                    case 10:
                        return mois;
                }
            }

            return 1;
        }

        /// <summary>
        /// Counts gaps with the career cut after 2020, then takes away the quarters already counted
        /// by CalculerNbrDeTrimestresRachatMadelinPossible.
        /// </summary>
        internal static int CalculerNbrDeTrimestresRachatFillonPossible(List<AnneeCarriere> anneesCarriere)
        {
            if (!anneesCarriere.Any(ac => ac.Annee <= 2020))
            {
                return 0;
            }
            return CalculerNbrDeTrimestresLacunairesCarriere(anneesCarriere, 2020) -
                   CalculerNbrDeTrimestresRachatMadelinPossible(anneesCarriere);
        }

        /// <summary>
        /// Looks at the five years before the current one, for entries whose regime acronym
        /// contains SSICO or SSIART and that hold fewer than 4 quarters. A null list gives 0. Every
        /// entry must have a non-null Regime with an Acronyme.
        /// </summary>
        internal static int CalculerNbrDeTrimestresRachatMadelinPossible(List<AnneeCarriere> anneesCarriere)
        {
            var anneeCarriereSSINonRemplis = anneesCarriere?.Where(ac =>
                (ac.Regime.Acronyme.Contains("SSICO") || ac.Regime.Acronyme.Contains("SSIART"))
                && (ac.Annee > DateTime.Now.Year - 6) && (ac.Annee <= DateTime.Now.Year - 1) &&
                (ac.Trimestres < 4)).ToList();
            var retrimestres = 0;
            if (anneeCarriereSSINonRemplis != null && anneeCarriereSSINonRemplis.Any())
            {
                foreach (var ac in anneeCarriereSSINonRemplis)
                {
                    // Works per entry, not per year, so two qualifying entries in the same year
                    // each add their own shortfall.
                    retrimestres = retrimestres + (EFConstantes.MAX_TRIMESTRE_PAR_ANNEE - ac.Trimestres);
                }
            }

            return retrimestres;
        }

        /// <summary>
        /// Returns every entry of each year whose summed quarters stay below
        /// MAX_TRIMESTRE_PAR_ANNEE. A year with entries of 1 and 2 returns both entries. The list
        /// is copied before grouping, but the entries are the same objects.
        /// </summary>
        internal static List<AnneeCarriere> GetAnnneesCarrieresWithTrimestresLacunaires(List<AnneeCarriere> anneesCarrieres)
        {
            var anneesCarrieresGrouped =
                new List<AnneeCarriere>(anneesCarrieres)
                    .GroupBy(ac => ac.Annee);
            var acWithTrimLacunaires = new List<AnneeCarriere>();
            foreach (var ac in anneesCarrieresGrouped)
            {
                var nbreTrimestres = 0;
                ac.ForEach(acTrim => nbreTrimestres += acTrim.Trimestres);
                if (nbreTrimestres < EFConstantes.MAX_TRIMESTRE_PAR_ANNEE)
                {
                    ac.ForEach(acTrim => acWithTrimLacunaires.Add(acTrim));
                }
            }
            return acWithTrimLacunaires;
        }

        /// <summary>
        /// Creates zero-quarter placeholders for each year from the first career year up to the
        /// current year that has no entry. An empty list makes first null and throws when Regime is
        /// read.
        /// </summary>
        internal static List<AnneeCarriere> GetAnneesCarriereManquantes(List<AnneeCarriere> anneesCarriere)
        {
            var l = anneesCarriere.OrderBy(ac => ac.Annee).ToList();
            var first = l.FirstOrDefault();
            var manquantes = new List<AnneeCarriere>();
            var regime = first.Regime;
            for (var i = first.Annee; i < DateTime.Now.Year;)
            {
                if (!l.Any(ac => ac.Annee == i))
                {
                    // Placeholders are not added to l, so only a real entry for the year before
                    // lends its regime. With entries for years A and A+3, year A+1 takes A's
                    // regime. Year A+2 finds nothing for A+1 and falls back to the first entry's
                    // regime.
                    manquantes.Add(new AnneeCarriere { Regime = l.FirstOrDefault(ac => ac.Annee == i - 1)?.Regime ?? regime, Annee = i, Trimestres = 0 });
                }

                i++;
            }

            return manquantes;
        }

        /// <summary>
        /// First() throws when ResultatHypothese is empty. A null first item or an AgeMois of 0 or
        /// less gives an empty string; otherwise the result is "n mois".
        /// </summary>
        internal static string ObtenirAgeRetraite(Hypothese hypothese)
        {
            return hypothese.ResultatHypothese.First()?.AgeMois > 0 ? $"{hypothese.ResultatHypothese.First()?.AgeMois} mois" : string.Empty;
        }
    }
}
