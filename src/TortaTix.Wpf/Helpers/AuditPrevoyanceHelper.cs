/*
 * Runs the protection audit calculation through the web data service and stores its result on a
 * study's current hypothesis, optionally saving the study through the data service.
 * CalculerEtSauvegarder computes first when asked, then picks a save routine by how many
 * hypotheses the study already holds. Each routine names or picks a hypothesis, attaches the
 * result through AffecterResultat and calls SauvegarderEtudeAuditPrevoyance. Calculer only
 * computes and appends a result, without saving. Both read the current client from
 * NavigationService.Instance, so a client must be selected before either is called.
 */
using TortaTix.Wpf.Navigation;
using TortaTix.Wpf.Services;
using TortaTix.Wpf.Services.Interfaces;
using Welvovo.Model.Entity;
using Welvovo.Model.Helpers;
using GalaSoft.MvvmLight;
using Microsoft.ApplicationInsights.DataContracts;
using Microsoft.Win32;
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Net.Http;
using System.Runtime.Serialization.Json;
using System.Threading.Tasks;
using System.Windows;
using DateTimeHelper = Welvovo.Model.Helpers.DateTimeHelper;

namespace TortaTix.Wpf.Helpers
{
    public static class AuditPrevoyanceHelper
    {
        /// <summary>
        /// Returns false when anything throws, including the web call, the result conversion or the
        /// save; otherwise it returns what the chosen save routine returned.
        /// </summary>
        public static async Task<bool> CalculerEtSauvegarder(Etude etude, IWebDataService _webDataService, IDataService dataService, bool isPrevoyanceActuelleCalcul, bool avecCalcul)
        {
            var saveOk = true;
            List<Rubrique> rubriques = null;
            ResultatHypothese resultatHypothese = null;
            try
            {
                if (avecCalcul)
                {
                    var cancelToken = new System.Threading.CancellationTokenSource();
                    var calculPrevoyanceJsonFormatter = new Asserts.JsonFormatter.CalculPrevoyanceJsonFormatter(NavigationService.Instance.ClientEnCours, etude, etude.HypotheseEnCours);
                    rubriques = RubriqueHelper.ConvertResultsAPToRubriques(await _webDataService.CalculAuditPrevoyance(calculPrevoyanceJsonFormatter, cancelToken.Token));
                    // The result is stamped with the current UTC time as ticks and holds the
                    // rubriques converted from the service response.
                    resultatHypothese = new ResultatHypothese
                    {
                        DateModification = DateTimeHelper.ConvertDateTimeToTicks(DateTime.UtcNow),
                        Rubrique = rubriques
                    };
                }

                // A null or empty list means a study not yet saved. With more than two hypotheses
                // no save routine runs, nothing is saved or assigned, and saveOk is set to false.
                if (etude.Hypothese == null || !etude.Hypothese.Any() || etude.Hypothese.Count == 0)
                {
                    saveOk = SauvegardeSiNouvelleEtude(etude, avecCalcul, resultatHypothese, dataService);
                }
                else if (etude.Hypothese.Count == 1)
                {
                    saveOk = SauvegarderSiUneSeuleHypothese(etude, dataService, isPrevoyanceActuelleCalcul, avecCalcul, resultatHypothese);
                }
                else if (etude.Hypothese.Count == 2)
                {
                    saveOk = SauvegarderSi2Hypotheses(etude, dataService, isPrevoyanceActuelleCalcul, avecCalcul, resultatHypothese);
                }
                else
                {
                    saveOk = false;
                }
            }
            catch (Exception e)
            {
                LogHelper.MessageInfo("Erreur dans la méthode CalculerEtSauvegarder AuditPrevoyanceHelper");
                LogHelper.MessageError(e);
                saveOk = false;
            }

            return saveOk;
        }

        /// <summary>
        /// With two hypotheses, a current-protection calculation targets the highest Id and saves
        /// with false; otherwise it targets the lowest Id and saves with true. In both cases the
        /// result goes to HypotheseEnCours, not to the hypothesis picked here.
        /// </summary>
        private static bool SauvegarderSi2Hypotheses(Etude etude, IDataService dataService, bool isPrevoyanceActuelleCalcul, 
            bool avecCalcul, ResultatHypothese resultatHypothese)
        {
            bool saveOk;
            Hypothese saveHypothese = null;
            if (isPrevoyanceActuelleCalcul)
            {
                saveHypothese = etude.Hypothese.OrderBy(hyp => hyp.Id).Last();
                AffecterResultat(etude, avecCalcul, resultatHypothese);
                saveOk = dataService.SauvegarderEtudeAuditPrevoyance(etude, false);

            }
            else
            {
                saveHypothese = etude.Hypothese.OrderBy(hyp => hyp.Id).First();
                AffecterResultat(etude, avecCalcul, resultatHypothese);
                saveOk = dataService.SauvegarderEtudeAuditPrevoyance(etude, true);
            }
            if (!etude.Hypothese.Any(hyp => hyp.Id == saveHypothese.Id))
            {
                etude.Hypothese.Add(saveHypothese);
            }

            return saveOk;
        }

        /// <summary>
        /// With one hypothesis, First and Last are the same element. The flag therefore only
        /// decides whether the current hypothesis is renamed "Notre proposition" before saving; the
        /// save flag is always true.
        /// </summary>
        private static bool SauvegarderSiUneSeuleHypothese(Etude etude, IDataService dataService, bool isPrevoyanceActuelleCalcul,
            bool avecCalcul, ResultatHypothese resultatHypothese)
        {
            Hypothese saveHypothese = null;
            if (!isPrevoyanceActuelleCalcul)
            {
                saveHypothese = etude.Hypothese.OrderBy(hyp => hyp.Id).First();
                etude.HypotheseEnCours.Nom = "Notre proposition";
            }
            else
            {
                saveHypothese = etude.Hypothese.OrderBy(hyp => hyp.Id).Last();
            }
            AffecterResultat(etude, avecCalcul, resultatHypothese);
            var saveOk = dataService.SauvegarderEtudeAuditPrevoyance(etude, true);
            // Puts the picked hypothesis back only if no hypothesis with its Id remains in the
            // list after the save, so it is not listed twice.
            if (!etude.Hypothese.Any(hyp => hyp.Id == saveHypothese.Id))
            {
                etude.Hypothese.Add(saveHypothese);

            }
            return saveOk;

        }

        /// <summary>
        /// A new study's current hypothesis is always named "Votre prévoyance actuelle" and saved
        /// with false.
        /// </summary>
        private static bool SauvegardeSiNouvelleEtude(Etude etude, bool avecCalcul, ResultatHypothese resultatHypothese, IDataService dataService)
        {
            etude.HypotheseEnCours.Nom = "Votre prévoyance actuelle";
            AffecterResultat(etude, avecCalcul, resultatHypothese);

            return dataService.SauvegarderEtudeAuditPrevoyance(etude, false);
        }

        /// <summary>
        /// Without a calculation the existing results are kept. With one, they are replaced, so the
        /// hypothesis holds exactly the new result.
        /// </summary>
        private static void AffecterResultat(Etude etude, bool avecCalcul, ResultatHypothese resultatHypothese)
        {
            if (avecCalcul)
            {
                etude.HypotheseEnCours.ResultatHypothese.Clear();
                etude.HypotheseEnCours.ResultatHypothese.Add(resultatHypothese);
            }
        }

        /// <summary>
        /// Unlike CalculerEtSauvegarder, this creates HypotheseEnCours when it is missing, appends
        /// the result to any earlier ones instead of replacing them, and never saves. Errors are
        /// logged and swallowed, so the caller cannot tell a failed calculation from a successful
        /// one.
        /// </summary>
        public static async Task Calculer(Etude etude, IWebDataService _webDataService)
        {
            try
            {
                if (etude.HypotheseEnCours == null)
                {
                    etude.HypotheseEnCours = new Hypothese();
                }

                var cancelToken = new System.Threading.CancellationTokenSource();
                var calculPrevoyanceJsonFormatter = new Asserts.JsonFormatter.CalculPrevoyanceJsonFormatter(NavigationService.Instance.ClientEnCours, etude, etude.HypotheseEnCours);
                var rubriques = RubriqueHelper.ConvertResultsAPToRubriques(await _webDataService.CalculAuditPrevoyance(calculPrevoyanceJsonFormatter, cancelToken.Token));
                var resultatHypothese = new ResultatHypothese
                {
                    DateModification = DateTimeHelper.ConvertDateTimeToTicks(DateTime.UtcNow),
                    Rubrique = rubriques
                };
                etude.HypotheseEnCours.ResultatHypothese.Add(resultatHypothese);
            }
            catch (Exception e)
            {
                LogHelper.MessageInfo("Erreur dans la méthode CalculerEtSauvegarder AuditPrevoyanceHelper");
                LogHelper.MessageError(e);
            }
        }
    }
}
