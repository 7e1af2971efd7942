/*
 * Decides whether the application can reach the internet and reports the result to the user. It
 * first checks the application's web API. If that fails, it requests a public site without a
 * proxy, then through the proxy configured in the XML settings, timing each attempt and sending it
 * to telemetry. Two entry points turn the outcome into UI state on the navigation service, and one
 * of them also shows a message box.
 */
using CommonServiceLocator;
using TortaTix.Wpf.Navigation;
using TortaTix.Wpf.Services;
using Microsoft.ApplicationInsights.DataContracts;
using MvvmDialogs;
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Linq;
using System.Net;
using System.Web.Services.Description;
using System.Windows;

namespace TortaTix.Wpf.Helpers
{
    public static class ConnexionHelper
    {

        #region Attributs

        /// <summary>
        /// Resolved once, when the class is first used, so the service locator must be configured
        /// before that.
        /// </summary>
        readonly static IDialogService _dialogService = ServiceLocator.Current.GetInstance<IDialogService>();
        readonly static IWebDataService _webDataService = ServiceLocator.Current.GetInstance<IWebDataService>();


        #endregion

        public static bool IsConnected
        {
            get
            {
                bool _isConnecte;

                var stopWatch = Stopwatch.StartNew();



                // Blocks the calling thread until the asynchronous API check completes.
                _isConnecte = _webDataService.CheckWebApiOK().Result;

                stopWatch.Stop();


                if (!_isConnecte)
                {
                    stopWatch.Restart();
                    // The first fallback bypasses any proxy.
                    _isConnecte = CheckConnection("http://google.fr", true);
                    stopWatch.Stop();
                    App.InsightHelper?.TrackEvent(new EventTelemetry("requete httpWebRequest annuleproxy = true :" + _isConnecte.ToString()), stopWatch.Elapsed.TotalSeconds);
                }

                if (!_isConnecte)
                {
                    stopWatch.Restart();
                    // The second fallback goes through the configured or system default proxy.
                    _isConnecte = CheckConnection("http://google.fr", false);
                    stopWatch.Stop();
                    App.InsightHelper?.TrackEvent(new EventTelemetry("requete httpWebRequest annuleproxy = false :" + _isConnecte.ToString()), stopWatch.Elapsed.TotalSeconds);
                }
                return _isConnecte;
            }
        }


        /// <summary>
        /// Returns true only when the server answers 200 OK within 4000 ms. GetResponse throws on
        /// error statuses and timeouts, and the catch turns these into false.
        /// </summary>
        private static bool CheckConnection(String URL, bool annuleProxy)
        {
            try
            {
                List<KeyValuePair<string, string>> dico = ConfigHelper.GetParametresV2().ToList();
                // When PortProxy is absent, the lookup yields a null value, which Convert.ToInt32
                // turns into 0.
                int port = System.Convert.ToInt32(dico.FirstOrDefault(p => p.Key == "PortProxy").Value);
                KeyValuePair<string, string> kvp = dico.FirstOrDefault(p => p.Key == "AdresseProxy");

                // For an absent key, FirstOrDefault on key-value pairs yields a pair with a null
                // Value, so a proxy is built only when AdresseProxy exists.
                if (kvp.Value != null)
                {
                    // Replaces the process-wide default proxy, which later WebRequest calls
                    // elsewhere also pick up.
                    WebRequest.DefaultWebProxy = ProxyHelper.CreerProxy(kvp.Value, port,
                        dico.FirstOrDefault(p => p.Key == "LoginProxy").Value,
                        dico.FirstOrDefault(p => p.Key == "MdpProxy").Value,
                        dico.FirstOrDefault(p => p.Key == "DomainProxy").Value
                        );
                }

                HttpWebRequest httpWebRequest = WebRequest.Create(URL) as HttpWebRequest;

                httpWebRequest.Timeout = 4000;

                if (annuleProxy)
                {
                    httpWebRequest.Proxy = null;
                }
                else
                {
                    httpWebRequest.Proxy = WebRequest.DefaultWebProxy;

                    // When the proxy carries no credentials, the current Windows user's network
                    // credentials are sent instead.
                    if (httpWebRequest.Proxy?.Credentials == null)
                    {
                        httpWebRequest.Credentials = CredentialCache.DefaultNetworkCredentials;
                        if (httpWebRequest.Proxy != null)
                        {
                            httpWebRequest.Proxy.Credentials = CredentialCache.DefaultNetworkCredentials;
                        }

                    }
                    else
                    {
                        httpWebRequest.Credentials = httpWebRequest.Proxy?.Credentials;
                    }
                }

                using (HttpWebResponse response = httpWebRequest.GetResponse() as HttpWebResponse)
                {
                    if (response.StatusCode == HttpStatusCode.OK)
                    {
                        return true;
                    }
                }
                return false;
            }
            catch (Exception ex)
            {
                App.InsightHelper?.TrackNonFatalExceptions(ex);
                App.InsightHelper?.TrackEvent(new EventTelemetry("Requête web échouée -- erreur"), 0d);
                return false;
            }
        }

        /// <summary>
        /// On failure, shows the connection banner, a modal message and an error text; on success,
        /// clears the banner and text. Each call runs the full IsConnected sequence again.
        /// </summary>
        public static bool VerifyConnexionAndPopup()
        {
            if (!IsConnected)
            {
                NavigationService.Instance.VisibilityErrorConnexion = Visibility.Visible;
                _dialogService.ShowMessageBox(null, "Nous avons detecté un problème de connexion. Veuillez vérifier que votre connexion internet est effective et stable", "Problème de connexion", MessageBoxButton.OK);
                NavigationService.Instance.ErrorMsg = "Problème de connexion";

                return false;
            }
            else
            {
                NavigationService.Instance.VisibilityErrorConnexion = Visibility.Collapsed;
                NavigationService.Instance.ErrorMsg = string.Empty;
                return true;
            }
        }
        /// <summary>
        /// Runs the same check as VerifyConnexionAndPopup but only sets or clears the error text,
        /// with no dialog and no change to the banner.
        /// </summary>
        public static bool VerifyConnexionAndMessageNavigation()
        {
            if (!IsConnected)
            {
             NavigationService.Instance.ErrorMsg = "Problème de connexion";

                return false;
            }
          
            else
            {
                NavigationService.Instance.ErrorMsg = string.Empty;

                return true;
            }

        }


    }
}
