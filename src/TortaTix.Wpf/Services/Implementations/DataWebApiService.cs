/*
 * Loads the pension reference tables from the web data service once, at construction, and exposes
 * them as read-only properties for the rest of the app. The constructor starts two background
 * loads and waits for neither. One fills the retirement-age, ceiling, revaluation and
 * quarter-validation tables, then derives the future quarter-validation value. The other keeps
 * asking until a nonzero minimum base arrives. Until each load finishes, its properties keep their
 * defaults (null or zero), so anything reading them relies on that load having completed.
 */
using TortaTix.Wpf.Services.Interfaces;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Threading.Tasks;

namespace TortaTix.Wpf.Services.Implementations
{
    public class DataWebApiService : IDataWebApiService
    {
        private readonly IWebDataService _webDataService;
        public Dictionary<int, double> PlafondsRevenusRevalorises { get; private set; }
        public Dictionary<int, double> CoefficientsRevalorisationRevenus { get; private set; }
        public Dictionary<int, double> ValeursValidationTrimestreCotise { get; private set; }
        /// <summary>
        /// Quarter-validation value for the current year, or last year's value when the current
        /// year is absent; stays 0 when neither is present.
        /// </summary>
        public double ValeurValidationTrimestreCotiseFutur { get; private set; }
        /// <summary>
        /// Holds at most one entry, always keyed by the current year, with the same value as
        /// ValeurValidationTrimestreCotiseFutur.
        /// </summary>
        public Dictionary<int, double> ValeursValidationTrimestreCotiseFutur { get; private set; }
        public Dictionary<Tuple<int, int, int>, int> NombresMoisDepartRetraiteLegale { get; private set; }
        public Dictionary<Tuple<int, int>, int> NombresMoisDepartRetraiteTauxPlein { get; private set; }

        public int donneeNotation { get; private set; }
        public double AssietteMinimale { get; private set; }

        public DateTime DateDepartLegale {get;private set;}
        public DataWebApiService(IWebDataService webDataService)
        {
            _webDataService = webDataService;
            // Not awaited: the constructor returns at once and the table properties stay null
            // until this load completes.
            GetAndAffectDonneesFromWebApi().ConfigureAwait(false);     //A proscrire
            // Async void, so it runs synchronously up to its first await and then continues
            // independently of the constructor.
            GetAssietteMinimale();      // A proscrire
        }

        private async Task<bool> GetDonneesFromWebApi()
        {
            Dictionary<Tuple<int, int, int>, int>[] res = await Task.WhenAll(new Task<Dictionary<Tuple<int, int, int>, int>>[]{
                    _webDataService.GetNombreDeMoisRetraiteLegaleParAnneeNaissanceAsync()
                });
            Dictionary<Tuple<int, int>, int>[] res1 = await Task.WhenAll(new Task<Dictionary<Tuple<int, int>, int>>[]{
                    _webDataService.GetNombreDeMoisTauxPleinParAnneeNaissanceAsync()
                });

            NombresMoisDepartRetraiteLegale = res[0];
            NombresMoisDepartRetraiteTauxPlein = res1[0];

            // The three year-keyed tables are requested concurrently; WhenAll returns results in
            // the order the tasks are listed, which the indices below rely on.
            Dictionary<int, double>[] res2 = await Task.WhenAll(new Task<Dictionary<int, double>>[]{
                    _webDataService.GetPlafondsRevenusRevalorisesAsync(),
                    _webDataService.GetCoefficientsRevalorisationRevenusAsync(),
                    _webDataService.GetValeursValidationTrimestreCotiseAsync()
                });

            PlafondsRevenusRevalorises= res2[0];
            CoefficientsRevalorisationRevenus= res2[1];
            ValeursValidationTrimestreCotise= res2[2];

            int[] b = await Task.WhenAll(new Task<int>[]{
                    _webDataService.GetValeurDonneeAsync(2758)
                });

            donneeNotation = b[0];

            // Any() checks the arrays that WhenAll returned, which hold one element per task; it
            // does not check whether the dictionaries inside them have entries.
            return res.Any() && res1.Any() && res2.Any() && b.Any();
        }

        private async Task<bool> TryGetDonneesFromWebApi()
        {
            try
            {
                return await GetDonneesFromWebApi();
            }
            catch (Exception)
            {
                return false;
            }
        }

        private async Task GetAndAffectDonneesFromWebApi()
        {
            bool result = await TryGetDonneesFromWebApi();
            while (!result) // une boucle pour le dordabexnniste
            {
                result = await TryGetDonneesFromWebApi();
                // The pause follows each retry, so it blocks the current thread before the loop
                // condition is tested again.
                System.Threading.Thread.Sleep(2000);

                App.InsightHelper.TrackEvent(new Microsoft.ApplicationInsights.DataContracts.EventTelemetry("DataWebApiService/GetAndAffectDonneesFromWebApi/Thread.Sleep()"));
            }

            // Example: with current year N, a table holding N supplies its own value; a table
            // holding only N-1 has that value stored under key N; with neither, both future
            // properties keep their defaults.
            if (ValeursValidationTrimestreCotise.ContainsKey(DateTime.Now.Year))
            {
                ValeurValidationTrimestreCotiseFutur = ValeursValidationTrimestreCotise[DateTime.Now.Year];
                ValeursValidationTrimestreCotiseFutur = new Dictionary<int, double>();
                ValeursValidationTrimestreCotiseFutur.Add(DateTime.Now.Year, ValeurValidationTrimestreCotiseFutur);
            }
            else if (ValeursValidationTrimestreCotise.ContainsKey(DateTime.Now.Year - 1))
            {
                ValeurValidationTrimestreCotiseFutur = ValeursValidationTrimestreCotise[DateTime.Now.Year - 1];
                ValeursValidationTrimestreCotiseFutur = new Dictionary<int, double>();
                ValeursValidationTrimestreCotiseFutur.Add(DateTime.Now.Year, ValeurValidationTrimestreCotiseFutur);
            }
        }

        public async void GetAssietteMinimale()
        {
            // Repeats the request until a nonzero value arrives; an empty reply, or a value that
            // converts to 0, sends another request at once with no delay.
            while (this.AssietteMinimale==0)
            {
                Asserts.JsonFormatter.CalculRetraiteJsonFormatter calcul = new Asserts.JsonFormatter.CalculRetraiteJsonFormatter();
                // The request carries no answers and asks for the single rubric with id 543309.
                calcul.LesReponses = new List<Welvovo.Model.Entity.Reponse>() { };
                calcul.LesRubriquesACalculer = new List<Asserts.JsonFormatter.RubriqueACalculer>() { new Asserts.JsonFormatter.RubriqueACalculer(543309) };

                try
                {
                    var lesRubrique = await _webDataService.ValidateRubriques(calcul);
                    if (lesRubrique != null && lesRubrique.Count > 0)
                    {
                        // Only the first returned rubric's Valeur string is converted; any other
                        // entries are ignored.
                        this.AssietteMinimale = TortaTix.Wpf.Helpers.ConversionHelper.ConvertStringToDouble(lesRubrique.FirstOrDefault().Valeur);
                    }
                }
                catch (Exception)
                {
                    await Task.Delay(2000);
                }
            }
        }
    }
}
