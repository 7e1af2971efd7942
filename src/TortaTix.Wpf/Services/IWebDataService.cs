/*
 * Declares the calls the tool makes to the calculation web service. They cover reference tables
 * such as PASS values, revaluation coefficients and departure-age month counts, plus the
 * retirement, provident-cover and pay-status calculations. Each calculation takes a JSON formatter
 * object built by the caller and returns a Task, so every call has to be awaited. Only the
 * hypothesis, provident-cover and pay-status runs accept a CancellationToken.
 */
using TortaTix.Wpf.Model;
using TortaTix.Wpf.Model.Authentification;
using TortaTix.Wpf.Asserts.JsonFormatter;
using TortaTix.Wpf.siteWelvovo;

using Welvovo.Model;
using Welvovo.Model.Entity;

using Newtonsoft.Json;

using System;
using System.Collections.Generic;
using System.Net.Security;
using System.Net.Sockets;
using System.Threading;
using System.Threading.Tasks;
using Welvovo.Model.CalculPointsArccoAgirc;
using Welvovo.Model.STATUTREM;
using System.Windows;
using System.Security.Cryptography;

namespace TortaTix.Wpf.Services
{
    public interface IWebDataService
    {
        Service1 GetSiteWelvovoWebService();
        Task<bool> CheckWebApiOK();
        Task<List<Pass>> GetListePASSAsync();
        Task<Dictionary<int, double>> GetPlafondsRevenusRevalorisesAsync();
        Task<Dictionary<int, double>> GetCoefficientsRevalorisationRevenusAsync();
        Task<Dictionary<int, double>> GetValeursValidationTrimestreCotiseAsync();
        /// <summary>
        /// The month counts are keyed by int tuples: three ints for the legal-departure table and
        /// two for the full-rate table. Lookups must build a Tuple of the same arity.
        /// </summary>
        Task<Dictionary<Tuple<int, int, int>, int>> GetNombreDeMoisRetraiteLegaleParAnneeNaissanceAsync();
        Task<Dictionary<Tuple<int, int>, int>> GetNombreDeMoisTauxPleinParAnneeNaissanceAsync();
        Task<int> GetValeurDonneeAsync(int code);

        /// <summary>
        /// progress receives double values during the run and cancellationToken lets the caller
        /// stop it. birthDate and departureDate travel beside the formatter object rather than
        /// inside it.
        /// </summary>
        Task<List<ResultatHypothese>> SendHypothesisCalculationDataAsync(CalculRetraiteJsonFormatter objectForJson, DateTime birthDate, DateTime departureDate, IProgress<double> progress, CancellationToken cancellationToken);
        Task<List<ResultatHypothese>> StrategieRetraiteCalculerRenteViagere(CalculRetraiteJsonFormatter objectForJson, DateTime birthDate, DateTime departureDate);
        Task<List<Rubrique>> ValidateRubriques(CalculRetraiteJsonFormatter objectForJson);
        Task<DateTime> CalculerDepartLegale(CalculRetraiteJsonFormatter objectForJson);
        Task<int> CalculerDepartAnticipe(CalculRetraiteJsonFormatter objectForJson);
        Task<ResultatCalculPointsAgircArcco> CalculerPointsAgircArcco(CalculRetraiteJsonFormatter objectForJson);
        Task<Rubrique> CalculerRubrique(CalculRetraiteJsonFormatter objectForJson);
        Task<int> CalculerTauxPlein(CalculRetraiteJsonFormatter objectForJson);
        Task<List<ResultatAuditPrevoyance>> CalculAuditPrevoyance(CalculPrevoyanceJsonFormatter objectForJson, CancellationToken cancellationToken);
        Task<ResultatStatutRemComplet> CalculStatutRem(CalculStatutRemJsonFormatter objectForJson, CancellationToken cancellationToken);
        Task<List<Rubrique>> ValidateRubriquesAP(CalculPrevoyanceJsonFormatter objectForJson);
        Task<List<Rubrique>> ValidateRubriquesSREM(CalculStatutRemJsonFormatter objectForJson);
        Task<double> CalculerRemunerationTNS(CalculStatutRemJsonFormatter objectForJson);
        /// <summary>
        /// Alone among the salary calls, it also takes a path string.
        /// </summary>
        Task<double> CalculerSalaire(CalculStatutRemJsonFormatter objectForJson, string path);
        Task<double> CalculerSalaireEIIR(CalculStatutRemJsonFormatter objectForJson);
    }
}
