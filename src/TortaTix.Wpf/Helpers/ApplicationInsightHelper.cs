/*
 * Collects machine and session details once at construction and stamps them onto a single
 * Application Insights TelemetryClient as shared context. It then sends events, metrics, page
 * views and exceptions through that client. The constructor must run GatherDetails before
 * SetupTelemetry, because setup copies the gathered fields into the client context. Most tracking
 * methods build an EventTelemetry and route it through TrackEvent, which stamps the current time
 * and a processingTime metric. Page views share the Timestamp field, so each view's duration is
 * measured from the previous view, or from construction for the first one. Some methods flush
 * right after sending; the others leave delivery to the client or to FlushData.
 */
using TelviVelRaldavia;
using Microsoft.ApplicationInsights;
using Microsoft.ApplicationInsights.DataContracts;
using Microsoft.ApplicationInsights.Extensibility;
using Newtonsoft.Json;
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Management;
using System.Reflection;
using System.Windows;
using System.Web.Services.Description;
using Welvovo.Model.STATUTREM;
using Welvovo.Model.Entity;

namespace TortaTix.Wpf.Helpers
{
    public class ApplicationInsightHelper
    {
        /// <summary>
        /// Holds the time of the last page view, or the construction time before the first one;
        /// TrackPageView reads it and then advances it to compute view durations.
        /// </summary>
        private DateTime Timestamp;
        private readonly TelemetryClient _telemetryClient;
        private string _sessionKey;
        private string _osName;
        private string _version;
        private string _application;
        private string _manufacturer;
        private string _model;
        private string _screenResolution;

        private void GatherDetails()
        {
            // Each helper instance gets a new GUID, so every instance reports its own session id.
            _sessionKey = Guid.NewGuid().ToString();
            _osName = GetWindowsFriendlyName();
            _version = string.Format("v.{0}", Assembly.GetEntryAssembly().GetName().Version);
            _application = Assembly.GetEntryAssembly().GetName().Name + "/" + _version;

            try
            {
                // Only the first WMI row is used, and a null value becomes "Inconnu". If the query
                // throws, the error is logged and any field not yet set stays null, which then
                // flows into the device context.
                _manufacturer = LireProprieteWmi("Manufacturer", "Win32_ComputerSystem") ?? "Inconnu";
                _model = LireProprieteWmi("Model", "Win32_ComputerSystem") ?? "Inconnu";
            }
            catch (Exception e)
            {
                LogHelper.MessageError(e);
            }

            try
            {
                // Height comes first, so a 1920 by 1080 primary screen is reported as "1080 x
                // 1920". The values are WPF device-independent units.
                _screenResolution = SystemParameters.PrimaryScreenHeight + " x " + SystemParameters.PrimaryScreenWidth;
            }
            catch (Exception e)
            {
                LogHelper.MessageError(e);
            }
        }

        /// <summary>
        /// Sets the plain user id, which is separate from AuthenticatedUserId (SetupTelemetry fills
        /// that with the client code). It affects only telemetry sent after the call.
        /// </summary>
        public void SetUserId(string idRaldavia)
        {
            _telemetryClient.Context.User.Id = idRaldavia;
        }

        private string GetWindowsFriendlyName()
        {
            try
            {
                // Returns the first WMI Caption, falls back to Environment.OSVersion when that is
                // null, and returns an empty string when the query throws.
                return LireProprieteWmi("Caption", "Win32_OperatingSystem") ?? Environment.OSVersion.ToString();
            }
            catch (Exception e)
            {
                LogHelper.MessageError(e);
                return string.Empty;
            }
        }

        /// <summary>
        /// The property of the first row of a WMI class, as text; null when there is no row or the
        /// value is null. The searcher and its results are disposed.
        /// </summary>
        private static string LireProprieteWmi(string propriete, string classeWmi)
        {
            using (var searcher = new ManagementObjectSearcher("SELECT " + propriete + " FROM " + classeWmi))
            using (var results = searcher.Get())
            {
                return results
                    .OfType<ManagementObject>()
                    .Select(x => x.GetPropertyValue(propriete))
                    .FirstOrDefault()?
                    .ToString();
            }
        }

        /// <summary>
        /// GlobalProperties.Add throws on a key already present, so this may run only once per
        /// TelemetryClient. The constructor guarantees that by creating a fresh client just before
        /// calling it.
        /// </summary>
        private void SetupTelemetry(string codeClientWelvovo)
        {
            _telemetryClient.Context.GlobalProperties.Add("Application Version", _version);
            _telemetryClient.Context.GlobalProperties.Add("CodeClientWelvovo", codeClientWelvovo);
            _telemetryClient.Context.User.UserAgent = _application;
            _telemetryClient.Context.User.AuthenticatedUserId = codeClientWelvovo;
            _telemetryClient.Context.Component.Version = _version;
            _telemetryClient.Context.Session.Id = _sessionKey;
            _telemetryClient.Context.Device.OemName = _manufacturer;
            _telemetryClient.Context.Device.Model = _model;
            _telemetryClient.Context.Device.OperatingSystem = _osName;
            _telemetryClient.Context.GlobalProperties.Add("ScreenResolution", _screenResolution);
        }

        public ApplicationInsightHelper(string codeClientWelvovo)
        {
            _telemetryClient = new TelemetryClient
            {
                InstrumentationKey = "00000000-0000-0000-0000-000000000000"
            };
            // Starts the page-view clock so the first TrackPageView measures the time since
            // construction.
            Timestamp = DateTime.Now;
            GatherDetails();
            SetupTelemetry(codeClientWelvovo);

        }

        /// <summary>
        /// Sends one AnneeCarriere event per year and flags the boundary year: for past years the
        /// most recent one gets IsLast, and for future years the earliest one gets IsFirst.
        /// </summary>
        public void TrackAnneesCarrieres(List<AnneeCarriere> anneeCarrieres, bool estPasse)
        {
            int premiereAnnee = 0;
            IEnumerable<AnneeCarriere> anneesTriees = null;

            if (estPasse)
            {
                anneesTriees = anneeCarrieres.OrderByDescending(ac => ac.Annee);
            }
            else
            {
                anneesTriees = anneeCarrieres.OrderBy(ac => ac.Annee);
            }



            // First throws on an empty list, so callers must pass at least one year. For example,
            // past years 2018, 2019 and 2020 sort descending, premiereAnnee is 2020, and only that
            // event gets IsLast.
            premiereAnnee = anneesTriees.First().Annee;

            // Iterates the unsorted input, so events go out in the caller's order. Every entry
            // whose year equals premiereAnnee gets the flag, including repeats of that year.
            foreach (AnneeCarriere anneeCarriere in anneeCarrieres)
            {
                var eventTelemetry = new EventTelemetry("AnneeCarriere");
                eventTelemetry.Properties.Add("Année", anneeCarriere.Annee.ToString());
                eventTelemetry.Properties.Add("Regime", anneeCarriere.Regime.Acronyme);
                eventTelemetry.Properties.Add("TypeRegime", anneeCarriere.Regime.IdGroupeRegimes.ToString());
                // RevenusAnnuel must have a value and Regime must be non-null. Math.Round uses
                // banker's rounding, so 1234.5 is sent as "1234" and 1235.5 as "1236".
                eventTelemetry.Properties.Add("Revenu", Math.Round(anneeCarriere.RevenusAnnuel.Value).ToString());
                eventTelemetry.Properties.Add("EstPasse", estPasse.ToString());
                if (estPasse && anneeCarriere.Annee == premiereAnnee)
                {
                    eventTelemetry.Properties.Add("IsLast", true.ToString());
                }
                else if (!estPasse && anneeCarriere.Annee == premiereAnnee)
                {
                    eventTelemetry.Properties.Add("IsFirst", true.ToString());
                }
                TrackEvent(eventTelemetry, 0);
            }
        }

        public void TrackStatutRemEvent(string keyToAdd, string valueToAdd)
        {
            var eventTelemetry = new EventTelemetry("StatutRem");
            if (eventTelemetry.Properties.ContainsKey(keyToAdd))
            {
                eventTelemetry.Properties.Remove(keyToAdd);
            }
            eventTelemetry.Properties.Add(keyToAdd, valueToAdd);
            TrackEvent(eventTelemetry, 0);
        }

        public void TrackMetric(string eventName, string key, double value)
        {
            var eventTelemetry = new EventTelemetry(eventName);
            eventTelemetry.Metrics.Add(key, value);
            TrackEvent(eventTelemetry, 0);
            // Flushes after every call, so each metric is pushed out immediately rather than
            // batched.
            _telemetryClient.Flush();
        }

        public void TrackProperty(string key, string value, string eventName)
        {
            var eventTelemetry = new EventTelemetry(eventName);
            eventTelemetry.Properties.Add(key, value);
            TrackEvent(eventTelemetry, 0);
            _telemetryClient.Flush();
        }

        /// <summary>
        /// Builds one StatutRem event from a study, with the client gender when known, the current
        /// and compared legal forms, selected answers as metrics, the completion flag and the
        /// remuneration constraint when set.
        /// </summary>
        public void TrackEtudeStatutRem(EtudeSrem etudeSrem)
        {
            var eventTelemetry = new EventTelemetry("StatutRem");
            if (etudeSrem.IdClientNavigation?.Genre != null)
            {
                eventTelemetry.Properties.Add("GenreClient", etudeSrem.IdClientNavigation.Genre.ToString());

            }

            // SituationActuelle and its HypotheseEnCours.Reponses are required; only
            // SituationComparee and the client navigation are null-checked.
            eventTelemetry.Properties.Add("FormeJuridiqueActuelle", etudeSrem.SituationActuelle.FormeJuridiqueEtFiscalText);
			if (etudeSrem.SituationComparee != null)
			{
				eventTelemetry.Properties.Add("FormeJuridiqueComparee", etudeSrem.SituationComparee.FormeJuridiqueEtFiscalText);
			}

			// Pairs question codes with the metric name each answer is sent under.
			var reponsesMetric = new[]
            {
                new { Code = 625, EventName = "RemunerationTNS" },
                new { Code = 632, EventName = "RemunerationSalarie" },
                new { Code = 1981, EventName = "RemunerationMontantExploitant" }
            };

            foreach (var reponseInfo in reponsesMetric)
            {
                var reponse = etudeSrem.SituationActuelle.HypotheseEnCours.Reponses.FirstOrDefault(rep => rep.CodeQuestion == reponseInfo.Code);
                // An answer is sent only when it is present and its integer conversion is not 0.
                // For example, an answer to code 625 holding 42000 adds the metric RemunerationTNS
                // with that amount.
                if (reponse != null && ConversionHelper.ConvertStringToInt(reponse.Valeur) != 0)
                {
                    eventTelemetry.Metrics.Add(reponseInfo.EventName, ConversionHelper.ConvertStringToDouble(reponse.Valeur));
                }
            }

            eventTelemetry.Properties.Add("EstSimulationComplete", etudeSrem.EstSimulationComplete.ToString());

            if (etudeSrem.ContrainteRemuneration.HasValue)
            {
                eventTelemetry.Properties.Add("ContrainteRemuneration", etudeSrem.ContrainteRemuneration.ToString());
            }

            TrackEvent(eventTelemetry, 0);
            _telemetryClient.Flush();
        }
        public void TrackRevenuActuelNet(string revenuValue)   
        {
            var eventTelemetry = new EventTelemetry("RevenuAnnuelNet");

            eventTelemetry.Properties.Add("Revenu", revenuValue);


        }

        /// <summary>
        /// Duration is the time since the previous page view. A helper built at 10:00:00 that
        /// tracks views at 10:00:05 and 10:00:12 reports 5 s and then 7 s.
        /// </summary>
        public void TrackPageView(PageViewTelemetry thePageView)
        {
            thePageView.Timestamp = DateTime.Now;
            thePageView.Duration = thePageView.Timestamp - Timestamp;

            // Advances the clock so the next view is measured from this one.
            Timestamp = thePageView.Timestamp.DateTime;
            _telemetryClient.TrackPageView(thePageView);
        }

        /// <summary>
        /// Every event gets a processingTime metric, so Metrics.Add throws if the caller already
        /// added that key. Callers in this class pass 0.
        /// </summary>
        public void TrackEvent(EventTelemetry eventTelemetry, double durationInSec = 0)
        {
            eventTelemetry.Timestamp = DateTime.Now;
            eventTelemetry.Metrics.Add("processingTime", durationInSec);
            _telemetryClient.TrackEvent(eventTelemetry);
        }

        /// <summary>
        /// Copies the extra properties and metrics onto the event before sending. A key already on
        /// the event makes Add throw, and null dictionaries throw in the loops.
        /// </summary>
        public void TrackEvent(EventTelemetry eventTelemetry, Dictionary<string, string> properties, Dictionary<string, double> metrics, double durationInSec)
        {
            eventTelemetry.Timestamp = DateTime.Now;
            foreach (var prop in properties)
            {
                eventTelemetry.Properties.Add(prop);
            }

            foreach (var metric in metrics)
            {
                eventTelemetry.Metrics.Add(metric);
            }

            eventTelemetry.Metrics.Add("processingTime", durationInSec);
            _telemetryClient.TrackEvent(eventTelemetry);
        }

        /// <summary>
        /// Works like the overload above, but without extra metrics.
        /// </summary>
        public void TrackEvent(EventTelemetry eventTelemetry, Dictionary<string, string> properties, double durationInSec)
        {
            eventTelemetry.Timestamp = DateTime.Now;
            foreach (var prop in properties)
            {
                eventTelemetry.Properties.Add(prop);
            }
            eventTelemetry.Metrics.Add("processingTime", durationInSec);
            _telemetryClient.TrackEvent(eventTelemetry);
        }

        public void TrackNonFatalExceptions(Exception ex)
        {
            // The dictionary is passed as the metrics argument, so non-fatal exceptions carry a
            // metric named "Non-fatal Exception" with value 1, which fatal ones lack.
            var properties = new Dictionary<string, double> { { "Non-fatal Exception", 1 } };
            _telemetryClient.TrackException(ex, null, properties);
        }

        public void TrackFatalException(Exception ex)
        {
            // Sent without extra properties or metrics, which is what sets it apart from
            // TrackNonFatalExceptions.
            var myException = new ExceptionTelemetry(ex);
            _telemetryClient.TrackException(myException);
        }

        /// <summary>
        /// Pushes buffered telemetry. It is needed for what methods that do not flush themselves
        /// have sent, such as TrackEvent and TrackPageView.
        /// </summary>
        public void FlushData()
        {
            _telemetryClient.Flush();
        }


    }
}
