/*
 * Builds credentials for network access: a shared CredentialCache holding one credential for the
 * site URI from settings, and a WebProxy whose credentials point at that same cache. CreerProxy
 * refreshes the site entries first and then adds the proxy's own entries under the proxy address,
 * so every proxy built shares one cache holding both. Failures are logged and tracked as
 * non-fatal, and callers get no proxy rather than an exception.
 */
using System;
using System.Net;

namespace TortaTix.Wpf.Helpers
{
    public static class ProxyHelper
    {
        /// <summary>
        /// Static and shared across calls; it stays null until CreerCredentialCache first gets past
        /// building the site URI.
        /// </summary>
        public static CredentialCache TheCredentialCache { get; private set; }

        public static void CreerCredentialCache()
        {
            NetworkCredential credentials = null;
            Uri uri = null;

            try
            {
                uri = new Uri(Properties.Settings.Default.SiteWelvovo);
                
                credentials = new NetworkCredential("<FTP_USER>", "<FTP_PASSWORD>");

                if (TheCredentialCache == null)
                {
                    TheCredentialCache = new CredentialCache();
                }
                // CredentialCache.Add throws when the same URI and scheme are already registered.
                // Each scheme is removed first so the method can run repeatedly.
                TheCredentialCache.Remove(uri, "Basic");
                TheCredentialCache.Remove(uri, "");
                TheCredentialCache.Remove(uri, "Kerberos");
                TheCredentialCache.Remove(uri, "Digest");
                TheCredentialCache.Remove(uri, "NTLM");
                TheCredentialCache.Remove(uri, "Negotiate");

                // The same credential is registered under six schemes, including the empty one.
                TheCredentialCache.Add(uri, "Basic", credentials);
                TheCredentialCache.Add(uri, "", credentials);
                TheCredentialCache.Add(uri, "Kerberos", credentials);
                TheCredentialCache.Add(uri, "Digest", credentials);
                TheCredentialCache.Add(uri, "NTLM", credentials);
                TheCredentialCache.Add(uri, "Negotiate", credentials);
            }
            catch (Exception exc)
            {
                //MAJ le 09/01/2019 : ajout du log 
                LogHelper.MessageError(exc);
                App.InsightHelper.TrackNonFatalExceptions(exc);
            }
        }

        public static WebProxy CreerProxy(string adresseProxy, int portProxy, string loginProxy, string mdpProxy, string domaineProxy)
        {
            WebProxy ProxyConstruit = null;
            NetworkCredential credentials = null;
            UriBuilder uri = null;

            try
            {
                var adresseProxy2 = adresseProxy;
                var portProxy2 = portProxy;
                var loginProxy2 = loginProxy;
                var mdpProxy2 = mdpProxy;
                var domaineProxy2 = domaineProxy;
                
                // Refreshes the site entries on every call, so the cache exists before the proxy
                // entries are written below.
                CreerCredentialCache();

                //construction du proxy
                if (!string.IsNullOrEmpty(adresseProxy2) && portProxy2 > 0)
                {
                    ProxyConstruit = new WebProxy(adresseProxy2, portProxy2);
                    uri = new UriBuilder("http", adresseProxy2, portProxy2);
                }
                else if (!string.IsNullOrEmpty(adresseProxy2))
                {
                    // Without a port, the address is taken as given. The second argument sets
                    // BypassOnLocal, so local addresses skip the proxy.
                    ProxyConstruit = new WebProxy(adresseProxy2, true);
                    uri = new UriBuilder("http", adresseProxy2);
                }
                else
                {
                    //on sort de la méthode, pas de proxy
                    return null;
                }

                //récupération des identifiants
                uri.Password = mdpProxy2;
                uri.UserName = loginProxy2;
                ProxyConstruit.Address = uri.Uri;

                // A domain is used only together with a login. With no login, no credential is
                // built and UseDefaultCredentials keeps its value from construction.
                if (!string.IsNullOrEmpty(domaineProxy2) && !string.IsNullOrEmpty(loginProxy2))
                {
                    credentials = new NetworkCredential(loginProxy2, mdpProxy2, domaineProxy2);
                }
                else if (!string.IsNullOrEmpty(loginProxy2))
                {
                    credentials = new NetworkCredential(loginProxy2, mdpProxy2);
                }

                if (credentials != null)
                {
                    ProxyConstruit.UseDefaultCredentials = false;
                    TheCredentialCache.Remove(ProxyConstruit.Address, "Basic");
                    TheCredentialCache.Remove(ProxyConstruit.Address, "");
                    TheCredentialCache.Remove(ProxyConstruit.Address, "Kerberos");
                    TheCredentialCache.Remove(ProxyConstruit.Address, "Digest");
                    TheCredentialCache.Remove(ProxyConstruit.Address, "NTLM");
                    TheCredentialCache.Remove(ProxyConstruit.Address, "Negotiate");


                    TheCredentialCache.Add(ProxyConstruit.Address, "Basic", credentials);
                    TheCredentialCache.Add(ProxyConstruit.Address, "", credentials);
                    TheCredentialCache.Add(ProxyConstruit.Address, "Kerberos", credentials);
                    TheCredentialCache.Add(ProxyConstruit.Address, "Digest", credentials);
                    TheCredentialCache.Add(ProxyConstruit.Address, "NTLM", credentials);
                    TheCredentialCache.Add(ProxyConstruit.Address, "Negotiate", credentials);
                }
                // Assigned even without a login, so the proxy still receives the cache with the
                // site entries.
                ProxyConstruit.Credentials = TheCredentialCache;
                return ProxyConstruit;
            }
            catch (Exception exc)
            {
            //MAJ le 09/01/2019 : ajout du log 
                LogHelper.MessageError(exc);
                App.InsightHelper.TrackNonFatalExceptions(exc);
                return null;
            }
        }
    }
}
