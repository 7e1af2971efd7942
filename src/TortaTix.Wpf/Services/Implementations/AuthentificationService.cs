/*
 * Wraps an authentication web API for managing users and licences. Every call builds a fresh
 * HttpClient through CreateClient, which points at the production base address and sends the
 * customer code as an API-key header. Most user operations post a JSON payload through
 * ExecuteRequeteAsync. That method unwraps a JSON-string response and returns null on failure, and
 * the caller then deserializes the returned text into its own type. The tool lookups and the
 * readiness check use plain GETs instead. The customer code is read once in the constructor, so
 * the data service parameters must hold it before the service is built.
 */
using log4net;
using TortaTix.Wpf.Extensions;
using Microsoft.ApplicationInsights.DataContracts;
using Newtonsoft.Json;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Net;
using System.Net.Http;
using System.Net.Http.Headers;
using System.Text;
using System.Threading.Tasks;
using TortaTix.Wpf.Helpers;
using TortaTix.Wpf.Model;
using TortaTix.Wpf.Model.Authentification;
using TortaTix.Wpf.Properties;
using TortaTix.Wpf.Services.Interfaces;

namespace TortaTix.Wpf.Services.Implementations
{
    public class AuthentificationService : IAuthentificationService
    {
        #region Proprietés

        /// <summary>
        /// Customer code sent as the API-key header on every request; it stays null when the data
        /// service returns no parameters.
        /// </summary>
        private readonly string CodeClientWelvovo;
        
        /// <summary>
        /// Static, so it is shared by all instances and overwritten by each constructor call.
        /// </summary>
        public static ApplicationInsightHelper InsightHelper { get; private set; }
        /// <summary>
        /// The report limit here is a fixed value, whereas the CRM service reads its limit from the
        /// web service.
        /// </summary>
        int IAuthentificationService.NbreRapportMax => 30; 
        #endregion

        #region Constructeurs & destructeurs

        public AuthentificationService(IDataService dataService)
        {
            InsightHelper = App.InsightHelper;
            // Only the first parameter entry is used. A null result leaves the customer code null,
            // while an empty list makes First throw, so the constructor fails.
            var parametres = dataService.GetParametres();
            if(parametres!= null)
                CodeClientWelvovo = parametres.First().CodeClientWelvovo;
        }
        #endregion
        private HttpClient CreateClient ()
        {
            // The OR keeps any protocols already enabled and adds TLS 1.0 to 1.2; the setting is
            // process-wide and affects every later connection.
            ServicePointManager.SecurityProtocol |= SecurityProtocolType.Tls | SecurityProtocolType.Tls11 | SecurityProtocolType.Tls12;
            // A new client is made per call, and every caller disposes it with a using block.
            HttpClient client = new HttpClient();
            client.BaseAddress = new Uri(Resources.ApiAuthentificationProd);
            client.DefaultRequestHeaders.Add(Settings.Default.ApiKeyFiled, CodeClientWelvovo);
            client.Timeout = TimeSpan.FromMinutes(3);
            // With Expect: 100-continue turned off, POSTs send the body at once instead of waiting
            // for an interim reply.
            client.DefaultRequestHeaders.ExpectContinue = false;
            client.DefaultRequestHeaders.Accept.Clear();
            client.DefaultRequestHeaders.Accept.Add(new MediaTypeWithQualityHeaderValue("application/json"));
            return client;
        }

        /// <summary>
        /// Returns true only for a 2xx answer from the readiness endpoint; any exception, including
        /// the three-minute timeout, is logged and reported as false.
        /// </summary>
        public async Task<bool> CheckWebApiOK()
        {
            try
            {
                bool bokWebApi = false;
                using (HttpClient client = CreateClient())
                {
                    var r = await client.GetAsync(Settings.Default.GetWebApiReady).ConfigureAwait(false);
                    if (r.IsSuccessStatusCode)
                    {
                        bokWebApi = true;
                    }

                    return bokWebApi;
                }
            }
            catch (Exception e)
            {
                LogHelper.MessageError(e);
                App.InsightHelper.TrackNonFatalExceptions(e);
                return false;
            }
        }

        #region RequetteGenerique
        /// <summary>
        /// The payload is serialized even when it is a bare value, so an id of 42 is sent as 42 and
        /// a string id as a quoted JSON string. The method returns the unwrapped response text, or
        /// null for any non-success status or exception.
        /// </summary>
        public async Task<string> ExecuteRequeteAsync(object objectForJson, string uriRequete)
        {
            try
            {
                string jsonRequest = JsonConvert.SerializeObject(objectForJson);

                // The event name uses the second '/'-separated segment of the URI; for example,
                // api/Utilisateur/Creer gives ExecuteRequeteAsync_Utilisateur. A URI with no '/'
                // throws here, and the catch then returns null.
                EventTelemetry telemetry = new EventTelemetry("AuthentificationService/ExecuteRequeteAsync_"+ uriRequete.Split('/')[1]);
                telemetry.Properties.Add("Request",jsonRequest);
                
                using (HttpClient client = CreateClient())
                {
                    StringContent Json = new StringContent(jsonRequest, Encoding.UTF8, "application/json");
                    HttpResponseMessage response = await client.PostAsync(uriRequete, Json);
                    
                    var message = await response.Content.ReadAsStringAsync();
                    string jsonResponse;
                    if (response.IsSuccessStatusCode)
                    {
                        // The API answers with a JSON string literal that itself holds JSON, so
                        // this first pass only unwraps it: a quoted body of [1,2] becomes the text
                        // [1,2], which callers deserialize again. A body that is not a JSON string
                        // makes the cast throw, and the catch returns null.
                        jsonResponse = (string)JsonConvert.DeserializeObject(message);
                        LogHelper.MessageDebug("jsonResponse : " + jsonResponse);
                    }
                    else
                    {
                        // 403 and 401 return null without the error properties and exception
                        // tracking that other failing statuses record.
                        if (response.StatusCode == HttpStatusCode.Forbidden)
                        {
                            jsonResponse = null;
                        }
                        else if (response.StatusCode == HttpStatusCode.Unauthorized)
                        {
                            jsonResponse = null;
                        }
                        else
                        {
                            telemetry.Properties.Add("Response","error response");
                            telemetry.Properties.Add("BadStatusCode", ((int)response.StatusCode).ToString());
                            InsightHelper.TrackNonFatalExceptions(new Exception($"uri : {uriRequete}, StatusCode {response.StatusCode} response : {message}" ));
                            jsonResponse = null;
                        }
                    }

                    // Every path that reaches here adds the status code, so each request's event
                    // carries it; the keys added earlier are all distinct, as Properties.Add
                    // requires.
                    telemetry.Properties.Add("StatusCode",((int)response.StatusCode).ToString());
                    InsightHelper.TrackEvent(telemetry);
                    return jsonResponse;
                }
            }
            catch (Exception e)
            {
                LogHelper.MessageError(e);
                App.InsightHelper.TrackNonFatalExceptions(e);
                return null;
            }
        }

        #endregion RequetteGenerique
        #region Utilisateur

        /// <summary>
        /// Each user method follows the same two steps: post the payload to its resource URI, then
        /// deserialize the unwrapped text into the return type. Exceptions from the second step are
        /// not caught here and reach the caller.
        /// </summary>
        async Task<bool> IAuthentificationService.SupprimerUtilisateur(string contact_id)
        {
            var result = await ExecuteRequeteAsync(contact_id,Resources.UriSupprimerUtilisateur);
            return JsonConvert.DeserializeObject<bool>(result);
        }

        async Task<Utilisateur> IAuthentificationService.CreerUtilisateur(Utilisateur utilisateur)
        {
            var result = await ExecuteRequeteAsync(utilisateur,Resources.UriCreerUtilisateur);
            // The argument is replaced by the server's answer, so the object returned is the one
            // the API sent back, not the instance passed in.
            utilisateur = JsonConvert.DeserializeObject<Utilisateur>(result);
            return utilisateur;
        }
        async Task<Utilisateur> IAuthentificationService.ObtenirUtilisateur(int idUtilisateur)
        {
            var result = await ExecuteRequeteAsync(idUtilisateur, Resources.UriObtenirUtilisateur);
            return JsonConvert.DeserializeObject<Utilisateur>(result);
        }
        async Task<List<Utilisateur>> IAuthentificationService.ObtenirUtilisateurs(int idClient)
        {
            var result = await ExecuteRequeteAsync(idClient, Resources.UriObtenirUtilisateurs);
            return JsonConvert.DeserializeObject<List<Utilisateur>>(result);
        }
        async Task<List<int>> IAuthentificationService.ObtenirLicencesUtilisateur(int idUtilisateur)
        {
            var result = await ExecuteRequeteAsync(idUtilisateur, Resources.UriObtenirLicencesUtilisateur);
            return JsonConvert.DeserializeObject<List<int>>(result);
        }
        /// <summary>
        /// The whole list goes out in one request, and the answer is a single bool for the batch.
        /// </summary>
        async Task<bool> IAuthentificationService.ModifierLicencesUtilisateur(List<LicencesUtilisateur> licencesUitlisateur)
        {
            var result = await ExecuteRequeteAsync(licencesUitlisateur,Resources.UriModifierLicencesUtilisateur);
            return JsonConvert.DeserializeObject<bool>(result);
        }
        async Task<bool> IAuthentificationService.SupprimerLicencesUtilisateur(int idUtilisateur)
        {
            var result = await ExecuteRequeteAsync(idUtilisateur, Resources.UriSupprimerLicencesUtilisateur);
            return JsonConvert.DeserializeObject<bool>(result);
        }
        async Task<bool> IAuthentificationService.ModifierUtilisateur(Utilisateur utilisateur)
        {
            var result = await ExecuteRequeteAsync(utilisateur, Resources.UriModifierUtilisateur);
            return JsonConvert.DeserializeObject<bool>(result);
        }
        async Task<Dictionary<int, int>> IAuthentificationService.ObtenirLicencesRestantes(int idClient)
        {
            var result = await ExecuteRequeteAsync(idClient, Resources.UriObtenirLicencesRestantes);
            // The map is built straight from the API's JSON object, whose keys must parse as ints.
            return JsonConvert.DeserializeObject<Dictionary<int, int>>(result);
        }

        /// <summary>
        /// This uses a plain GET rather than ExecuteRequeteAsync, so the body is deserialized once,
        /// with no unwrapping and no event telemetry. It returns null on a non-success status or an
        /// exception.
        /// </summary>
        async Task<Dictionary<string, Outil>> IAuthentificationService.ObtenirOutilsParAcronyme()
        {
            try
            {
                using (HttpClient client = CreateClient())
                {
                    Dictionary<string, Outil> outilsParAcronyme = null;
                    var result = await client.GetAsync(Resources.UriObtenirOutilsParAcronyme).ConfigureAwait(false);
                    if (result.IsSuccessStatusCode)
                    {
                        outilsParAcronyme = JsonConvert.DeserializeObject<Dictionary<string, Outil>>(await result.Content.ReadAsStringAsync());
                    }

                    return outilsParAcronyme;
                }
            }
            catch (Exception e)
            {
                LogHelper.MessageError(e);
                App.InsightHelper.TrackNonFatalExceptions(e);
                return null;
            }
        }
        /// <summary>
        /// Same GET pattern as the acronym lookup, but keyed by numeric id.
        /// </summary>
        async Task<Dictionary<int, Outil>> IAuthentificationService.ObtenirOutilsParId()
        {
            try
            {
                using (HttpClient client = CreateClient())
                {
                    Dictionary<int, Outil> outilsParId = null;
                    var result = await client.GetAsync(Resources.UriObtenirOutilsParId).ConfigureAwait(false);
                    if (result.IsSuccessStatusCode)
                    {
                        outilsParId = JsonConvert.DeserializeObject<Dictionary<int, Outil>>(await result.Content.ReadAsStringAsync());
                    }

                    return outilsParId;
                }
            }
            catch (Exception e)
            {
                LogHelper.MessageError(e);
                App.InsightHelper.TrackNonFatalExceptions(e);
                return null;
            }
        }
        #endregion Utilisateur
    }
}
