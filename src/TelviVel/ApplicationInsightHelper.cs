/*
 * Collects machine and build details once per process and stamps them on every telemetry item sent
 * to Application Insights. The constructor runs GatherDetails, which fills the private fields from
 * the assemblies, WMI queries and WPF system parameters, and then SetupTelemetry, which copies
 * those fields into the client's shared context. That order matters: reversed, the context would
 * receive nulls. The tracking methods send page views, events and exceptions through the same
 * client, with each page view timed against the previous one. App calls FlushData on process exit
 * and after unhandled exceptions so that buffered items are sent.
 */
using System;
using System.Linq;
using System.Reflection;
using System.Text;
using System.Windows;
using Microsoft.ApplicationInsights;
using Microsoft.ApplicationInsights.DataContracts;
using System.Management;
using ZendaTro.Welvovo.Core;

namespace TelviVel
{
    public class ApplicationInsightHelper
    {
        #region Variables

        /// <summary>
        /// The single client for the whole helper; values set on its Context apply to every item
        /// tracked afterwards.
        /// </summary>
        readonly TelemetryClient _telemetryClient;

        /// <summary>
        /// A new GUID per helper instance, so each run of the application reports under its own
        /// session id.
        /// </summary>
        private string _sessionKey;
        private string _osName;
        private string _version;
        private string _application;
        private string _manufacturer;
        private string _model;
        private string _screenResolution;

        #endregion

        #region Private Methods

        /// <summary>
        /// Each WMI block has its own try, so one failing query does not stop the others. If the
        /// manufacturer query throws, both _manufacturer and _model stay null, the error is logged,
        /// and construction continues.
        /// </summary>
        private void GatherDetails()
        {
            _sessionKey = Guid.NewGuid().ToString();
            _osName = GetWindowsFriendlyName();
            _version = Assembly.GetExecutingAssembly().GetName().Version.ToString();

            // Combines the entry assembly's name with the executing assembly's version in the form
            // "Name/version"; SetupTelemetry sends it as the user agent.
            _application = Assembly.GetEntryAssembly().GetName().Name + "/" + _version;

            try
            {
                // Takes the first Win32_ComputerSystem row. If there is no row or the property is
                // null, the value falls back to "Inconnu".
                _manufacturer = LireProprieteWmi("Manufacturer", "Win32_ComputerSystem") ?? "Inconnu";
                _model = LireProprieteWmi("Model", "Win32_ComputerSystem") ?? "Inconnu";
            }
            catch (Exception ex)
            {
                LoggingManager.LogException(ex, "ApplicationInsightHelper.GatherDetails() / _manufacturer ou _ model");
            }

            try
            {
                // Built as height, then " x ", then width; for example 1080 and 1920 give "1080 x
                // 1920".
                _screenResolution = string.Concat(SystemParameters.PrimaryScreenHeight.ToString(), " x ", SystemParameters.PrimaryScreenWidth.ToString());
            }
            catch (Exception ex)
            {
                LoggingManager.LogException(ex, "ApplicationInsightHelper.GatherDetails() / ScreenResolution");
            }
        }

        /// <summary>
        /// Builds the telemetry user id from the client code and the logged-in user, for example
        /// "&lt;code&gt;/&lt;login&gt;". When neither is known it becomes "Client inconnu /
        /// Utilisateur inconnu". Every later item uses the value, and calling it again replaces it.
        /// </summary>
        public void SetUserName()
        {
            var stUser = new StringBuilder();

            if (!string.IsNullOrEmpty(ZendaTro.ParametresClient.ListeParametresClient().CodeClient))
            {
                stUser.Append(ZendaTro.ParametresClient.ListeParametresClient().CodeClient);
            }
            else
            {
                stUser = stUser.Append("Client inconnu");
            }

            // Both MainVM and its current user must be set, or the unknown-user suffix is used.
            if (TelviVel.ViewModels.ViewModelLocator.MainVM != null && TelviVel.ViewModels.ViewModelLocator.MainVM.UtilisateurCourant != null)
            {
                stUser.Append("/" + TelviVel.ViewModels.ViewModelLocator.MainVM.UtilisateurCourant.unUtilisateur.Login);
            }
            else
            {
                stUser = stUser.Append(" / Utilisateur inconnu");
            }

            _telemetryClient.Context.User.Id = stUser.ToString();
        }

        /// <summary>
        /// Returns the OS caption from WMI. If no row or a null caption comes back, it falls back
        /// to Environment.OSVersion. If the query throws, the error is logged and an empty string
        /// is returned.
        /// </summary>
        private string GetWindowsFriendlyName()
        {
            try
            {
                return LireProprieteWmi("Caption", "Win32_OperatingSystem") ?? Environment.OSVersion.ToString();
            }
            catch (Exception ex)
            {
                LoggingManager.LogException(ex, "ApplicationInsightHelper.GetWindowsFriendlyName()");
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
                return Enumerable.FirstOrDefault(from x in results.OfType<ManagementObject>()
                                                 select x.GetPropertyValue(propriete))
                                 ?.ToString();
            }
        }

        /// <summary>
        /// Context.Properties.Add throws on a duplicate key, so this must run once per client; the
        /// constructor is its only caller.
        /// </summary>
        private void SetupTelemetry()
        {
            _telemetryClient.Context.Properties.Add("Application Version", _version);
            _telemetryClient.Context.User.UserAgent = _application;
            _telemetryClient.Context.Component.Version = _version;
            _telemetryClient.Context.Session.Id = _sessionKey;
            _telemetryClient.Context.Device.OemName = _manufacturer;
            _telemetryClient.Context.Device.Model = _model;
            _telemetryClient.Context.Device.OperatingSystem = _osName;
            _telemetryClient.Context.Device.ScreenResolution = _screenResolution;
        }

        #endregion

        public ApplicationInsightHelper()
        {
            _telemetryClient = new TelemetryClient
            {
                InstrumentationKey = "YOUR_INSTRUMENTATION_KEY"
            };

            // Sets the starting point for page-view timing, so the first page view's duration is
            // measured from helper creation.
            Timestamp = DateTime.Now;
            GatherDetails();
            SetupTelemetry();
        }

        private DateTime Timestamp;

        /// <summary>
        /// The duration is the time since the previous page view, or since construction for the
        /// first one. For example, if the helper was created at 10:00:00, views at 10:00:05 and
        /// 10:01:05 get durations of 5 s and 60 s.
        /// </summary>
        public void TrackPageView(PageViewTelemetry thePageView)
        {
            thePageView.Timestamp = DateTime.Now;
            thePageView.Duration = thePageView.Timestamp - Timestamp;
            // Moves the reference point forward so the next view measures only its own interval.
            Timestamp = thePageView.Timestamp.DateTime;
            _telemetryClient.TrackPageView(thePageView);
        }

        public void TrackEvent(EventTelemetry eventTelemetry)
        {
            eventTelemetry.Timestamp = DateTime.Now;
            _telemetryClient.TrackEvent(eventTelemetry);
        }

        /// <summary>
        /// Attaches a metric of 1 to each report so that non-fatal exceptions can be summed; no
        /// custom properties are sent.
        /// </summary>
        public void TrackNonFatalExceptions(Exception ex)
        {
            var theMetric = new System.Collections.Generic.Dictionary<string, double> { { "Non-fatal Exception", 1 } };
            _telemetryClient.TrackException(ex, null, theMetric);
        }


        public void TrackFatalException(Exception ex)
        {
            // Marked as unhandled so these reports can be told apart from the ones sent by
            // TrackNonFatalExceptions.
            var exceptionTelemetry = new ExceptionTelemetry(ex) { HandledAt = ExceptionHandledAt.Unhandled };
            _telemetryClient.TrackException(exceptionTelemetry);
        }

        public void FlushData()
        {
            _telemetryClient.Flush();
        }

    }
}
