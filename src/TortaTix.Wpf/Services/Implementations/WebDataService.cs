/*
 * Wraps every call the desktop client makes to the remote calculation service behind async
 * methods, and also keeps a Service1 instance built at construction. Each public method follows
 * the same path: serialize the input formatter object to JSON, open a fresh HttpClient from
 * CreateClient, send one request to a route read from application settings, and deserialize the
 * body into a model type. Two pieces of state are shared by all calls: CodeClientWelvovo,
 * read once in the constructor and sent as a header on every request, and
 * NavigationService.Instance.ErrorMsg, which success paths clear and some failure paths fill. No
 * failure reaches the caller as an exception; instead the caller gets null, 0, DateTime.MinValue
 * or an empty collection.
 */
using Welvovo.Model;
using Welvovo.Model.CalculPointsArccoAgirc;
using Welvovo.Model.Entity;
using Welvovo.Model.STATUTREM;
using Newtonsoft.Json;
using TortaTix.Wpf.Asserts.JsonFormatter;
using TortaTix.Wpf.siteWelvovo;
using TortaTix.Wpf.Helpers;
using TortaTix.Wpf.Navigation;
using TortaTix.Wpf.Properties;
using TortaTix.Wpf.Services.Interfaces;
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Linq;
using System.Net;
using System.Net.Http;
using System.Text;
using System.Threading;
using System.Threading.Tasks;

namespace TortaTix.Wpf.Services.Implementations
{
    /// <summary>
    /// A single instance carries the header value used by every request, but no HttpClient is
    /// shared between calls: each method creates its own client and disposes it when the call ends.
    /// </summary>
    public class WebDataService : IWebDataService
    {

        #region variables

        /// <summary>
        /// Assigned only by InitWSWelvovo; it stays null when the Service1 constructor throws,
        /// and GetSiteWelvovoWebService then hands out that null.
        /// </summary>
        private Service1 WS;
        /// <summary>
        /// Assigned once, from the first Parametres row, and never changed. CreateClient puts it in
        /// the key header of every request, so the constructor must finish before any API method is
        /// called.
        /// </summary>
        private readonly string CodeClientWelvovo;

        #endregion variables

        #region constructeur

        /// <summary>
        /// The steps run in a fixed order: Expect100Continue is switched off process-wide first,
        /// then Service1 is built, then the parameters are read. Nothing here catches an exception
        /// thrown by GetParametres, so such an exception escapes the constructor.
        /// </summary>
        public WebDataService(IDataService dataService)
        {
            //evete sur le webservices  cf https://stackoverflow.com/questions/566437/http-post-returns-error-417-what-does-this-mean
            ServicePointManager.Expect100Continue = false;
            // Any exception from building Service1 is swallowed inside InitWSWelvovo, so
            // construction goes on even when WS ends up null.
            InitWSWelvovo();

            // obtention code client Welvovo
            List<Parametres> parametres = dataService.GetParametres();
            

            // Only a null list is guarded. An empty list makes First throw
            // InvalidOperationException, which is not caught here and aborts construction. A null
            // list leaves CodeClientWelvovo null.
            if (parametres != null)
            {
                // Only the first row counts; any further Parametres rows are ignored.
                CodeClientWelvovo = parametres.First().CodeClientWelvovo; 
            }
        }

        /// <summary>
        /// Dès lors que l'utilisateur se connecte (via le bouton dédié) on vérifie les identifiants
        /// </summary>
        private void InitWSWelvovo()
        {
            // The body only instantiates Service1; any exception is logged and reported as
            // non-fatal rather than thrown, so the caller cannot tell success from failure except
            // by checking WS afterwards.
            try
            {
                WS = new Service1();
            }
            catch (Exception ex)
            {
                // LogHelper writes the error to the local log and App.InsightHelper records it as
                // a non-fatal exception; the same pair of calls recurs in nearly every catch block
                // of the class.
                LogHelper.MessageError(ex);
                App.InsightHelper.TrackNonFatalExceptions(ex);
            }
        }

        #endregion constructeur

        #region WS WELVOVO

        /// <summary>
        /// Retourne le webService Welvovo
        /// </summary>
        /// <returns></returns>
        public Service1 GetSiteWelvovoWebService()
        {
            // Returns whatever InitWSWelvovo left, which may be null. Every caller receives
            // the same instance, created once per WebDataService.
            return WS;
        }
        #endregion WS WELVOVO


        /// <summary>
        /// Nouvelle version Mars 2018 (connexion à la webApi).
        /// </summary>
        /// <returns></returns>
        #region webApi

        /// <summary>
        /// Crée le client Http pour la connexion à l'API
        /// </summary>
        /// <returns></returns>
        private HttpClient CreateClient()
        {
            //Parce que maintenant, c'est un FDP qui n'accepte plus le http... (merci MICROSOFT AZURE)
            ServicePointManager.SecurityProtocol |= SecurityProtocolType.Tls | SecurityProtocolType.Tls11 | SecurityProtocolType.Tls12;
            // Each call builds a brand-new client and hands it off; every caller disposes it
            // through using. The ServicePointManager line above ORs TLS 1.0, 1.1 and 1.2 into the
            // process-wide protocol set without removing any protocol already enabled, so
            // repeating it on every call changes nothing after the first time.
            string apiUrl = string.Empty;

            // The production address setting is the only source of the base URL; every route
            // setting used by the public methods is a relative path resolved against it.
            apiUrl = Settings.Default.ApiProd;

            //Migration Azure Avril 2021
            if(apiUrl.Contains("http:"))
            {
                apiUrl = apiUrl.Replace("http", "https");
            }

            // new Uri throws UriFormatException if the setting is malformed; that exception
            // reaches the calling method's catch block, which turns it into that method's failure
            // value.
            HttpClient client = new HttpClient
            {
                BaseAddress = new Uri(apiUrl)
            };
            //paramétrage du header pour passer la clé d'API (exemple bidon passé avec Postman...)
            client.DefaultRequestHeaders.Add(Settings.Default.ApiKeyFiled, CodeClientWelvovo);
            // A request still pending after three minutes is cancelled and surfaces as
            // TaskCanceledException, which every caller's catch converts into its failure result.
            client.Timeout = TimeSpan.FromMinutes(3);

            //Necessaires pour être compatible avec les threads (et le fonctionnement asyncrhone de l'API)
            client.DefaultRequestHeaders.ExpectContinue = false;
            // Accept is reset and then set to application/json only, so every response is
            // requested in the format the JsonConvert calls expect.
            client.DefaultRequestHeaders.Accept.Clear();
            client.DefaultRequestHeaders.Accept.Add(
                new System.Net.Http.Headers.MediaTypeWithQualityHeaderValue("application/json"));

            // Ownership passes to the caller, which must dispose the client; every method in this
            // class does so with a using block.
            return client;
        }

        /// <summary>
        /// Permet de s'assurer que l'API est bien dispo pour les calculs
        /// (Pour les identifier, l'utilisateur doit être connecté au préalable, donc pas besoin de mêmes tous les tester)
        /// </summary>
        /// <returns></returns>
        public async Task<bool> CheckWebApiOK()
        {
            // Readiness probe: a GET on the GetWebApiReady route. Any 2xx status means ready; any
            // other status, or any exception, means not ready. Only the status code is examined,
            // never the body.
            try
            {
                //Par défaut, pas de connexion
                bool bokWebApi = false;

                //Le client http qui va permettre d'appeler l'API
                using (HttpClient client = CreateClient())
                {
                    //Appel de la route qui renvoi ready ou pas.
                    var response = await client.GetAsync(Settings.Default.GetWebApiReady).ConfigureAwait(continueOnCapturedContext: false);
                    // IsSuccessStatusCode covers 200 to 299, so a 204 with an empty body also
                    // counts as ready.
                    if (response.IsSuccessStatusCode)
                    {
                        bokWebApi = true;
                    }

                    return bokWebApi;
                }
            }
            catch (Exception ex)
            {
                LogHelper.MessageError(ex);
                App.InsightHelper.TrackNonFatalExceptions(ex);

                // Time-outs, name-resolution failures and TLS handshake errors all end here as
                // false, indistinguishable from a plain non-success status.
                return false;
            }
        }


        /// <summary>
        /// Renvoi la liste des valeurs de PASS
        /// </summary>
        /// <returns></returns>
        public async Task<List<Pass>> GetListePASSAsync()
        {
            // On success the shared error message is cleared and the deserialized list returned.
            // An exception sets a fixed message, while a non-success status leaves the previous
            // message untouched. Every path except success returns an empty list.
            try
            {
                //Le client http qui va permettre d'appeler l'API
                using (HttpClient client = CreateClient())
                {
                    // ConfigureAwait(false) lets the rest of the method, including the ErrorMsg
                    // write below, continue on a thread-pool thread instead of the caller's
                    // context.
                    using (HttpResponseMessage response = await client.GetAsync(Settings.Default.StrategieRetraiteObtenirListeDesPass).
                        ConfigureAwait(continueOnCapturedContext: false))
                    {
                        if (response.IsSuccessStatusCode)
                        {
                            NavigationService.Instance.ErrorMsg = string.Empty;
                            
                            // A body of JSON null deserializes to null and is returned as such, so
                            // on this path alone the result can be null instead of an empty list.
                            return JsonConvert.DeserializeObject<List<Pass>>
                                                                (await response.Content.ReadAsStringAsync());                            
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                LogHelper.MessageError(ex);
                App.InsightHelper.TrackNonFatalExceptions(ex);
                // This fixed text overwrites whatever message an earlier call left in the shared
                // NavigationService property.
                NavigationService.Instance.ErrorMsg = "Erreur de connexion : la liste des PASS n'a pu être obtenue.";
            }

            // Reached after a non-success status as well as after the catch, so callers cannot
            // tell a failed call from a genuinely empty table by the result alone.
            return new List<Pass>();
        }

        //#####################################################################
        //
        //      ROUTES pour les recherches de valeurs stockées (tableaux & co)
        //
        //#####################################################################
        #region API ROUTES RECHERCHES VALEURS

        /// <summary>
        /// Renvoi la liste des valeurs de recherche pour les revenus revalorisés sur une période
        /// </summary>
        /// <returns></returns>
        private async Task<Dictionary<int, double>> StrategieRetraiteRechercherListeValeurs(int codeTableauRecherche)
        {
            // Shared loader for one-key tables, used with codes 16, 15 and 30. Each row returned
            // by the server becomes one entry: RvValeur1 converted to int is the key, and RvValeur
            // converted to double is the value.
            Dictionary<int, double> dicoValeurs = new Dictionary<int, double>();

            // Builds the body by string concatenation, with the code sent as a quoted string: code
            // 16 gives {"codeTableauRecherche":"16"}. This outer try sees only what escapes the
            // inner one, such as a failure while building StringContent or inside the inner catch.
            try
            {
                //Préparation du message
                var messageForClient =
                     new StringContent("{\"codeTableauRecherche\":" + "\""
                             + codeTableauRecherche + "\"" + "}", Encoding.UTF8, "application/json");

                // Inner try: any failure during the call or the parsing, including a duplicate
                // key, sets ErrorMsg to the table's message. The method then returns a fresh empty
                // dictionary, discarding rows already added.
                try
                {

                    //Le client http qui va permettre d'appeler l'API
                    using (HttpClient client = CreateClient())
                    {
                        // All three table loaders post to this same route; only the code in the
                        // body tells the server which table to return.
                        using (HttpResponseMessage response = await client.
                             PostAsync(Settings.Default.StrategieRetraiteRechercherListeValeurs, messageForClient)
                               .ConfigureAwait(continueOnCapturedContext: false))
                        {
                            // A non-success status skips the loop, leaves ErrorMsg unchanged and
                            // falls through to the empty dictionary below.
                            if (response.IsSuccessStatusCode)
                            {

                                // ErrorMsg is cleared before the rows are parsed, so a parsing
                                // failure afterwards overwrites it again in the catch.
                                NavigationService.Instance.ErrorMsg = string.Empty;

                                // A body of JSON null yields a null list, and the foreach then
                                // throws NullReferenceException, which the inner catch handles
                                // like any other failure.
                                foreach (RechercheValeurs rech in JsonConvert.DeserializeObject<List<RechercheValeurs>>
                                                                    (await response?.Content?.ReadAsStringAsync()))
                                {
                                    // The key comes from RvValeur1; what the result is for text
                                    // that does not convert is decided inside ConversionHelper.
                                    int anneeA = ConversionHelper.ConvertStringToInt(rech.RvValeur1);
                                    double valeur = ConversionHelper.ConvertStringToDouble(rech.RvValeur);
                                    // Add throws ArgumentException when two rows share the same
                                    // converted key; the inner catch then returns an empty table,
                                    // not the partly filled one.
                                    dicoValeurs.Add(anneeA, valeur);
                                }

                                // The filled dictionary is returned only from here; every other
                                // path yields an empty one.
                                return dicoValeurs;
                            }
                        }
                    }
                }
                catch (Exception ex)
                {
                    LogHelper.MessageError(ex);
                    App.InsightHelper.TrackNonFatalExceptions(ex);
                    // The message depends on the code: for 30 it reads "Erreur de connexion
                    // Internet : calcul des trimestres cotisés impossible.".
                    StringBuilder sb = GetErrorMessage(codeTableauRecherche);
                    NavigationService.Instance.ErrorMsg = sb.ToString();
                }

                // Also reached after a non-success status, in which case no message is set and the
                // previous one stays on display.
                return new Dictionary<int, double>();

            }
            catch (Exception ex)
            {
                // Unlike the inner handler, this one logs at warning level with the message and
                // stack trace, and leaves ErrorMsg unchanged.
                LogHelper.MessageWarning(ex.Message + $"{Environment.NewLine}{ex.StackTrace}");
                App.InsightHelper.TrackNonFatalExceptions(ex);
                // Returns dicoValeurs in whatever state it had when the exception was thrown.
                return dicoValeurs;
            }
        }

        /// <summary>
        /// Construit le message d'erreur à afficher
        /// </summary>
        /// <param name="codeTableauRecherche"></param>
        /// <returns></returns>
        private static StringBuilder GetErrorMessage(int codeTableauRecherche)
        {
            // Every message starts with this prefix; the switch only appends a suffix after it.
            StringBuilder msErreur = new StringBuilder("Erreur de connexion Internet : ");

            // Codes 15 and 16 get the same suffix. Code 31, and any code not listed, gets no
            // suffix, so code 31 yields just "Erreur de connexion Internet : ".
            switch (codeTableauRecherche)
            {
                case 15:
                    msErreur.Append("revalorisation des revenus annuels impossible.");
                    break;

                case 16:
                    msErreur.Append("revalorisation des revenus annuels impossible.");
                    break;

                case 30:
                    msErreur.Append("calcul des trimestres cotisés impossible.");
                    break;

                case 32:
                    msErreur.Append("calcul de la date de départ à la retraite légale impossible.");
                    break;

                case 33:
                    msErreur.Append("calcul de la date de départ à la retraite à taux plein impossible.");
                    break;

                // An explicit case that appends nothing, giving the same result as a code with no
                // case at all.
                case 31:
                    break;
            }

            // Returned as a StringBuilder; every caller turns it into a string with ToString
            // before storing it in ErrorMsg.
            return msErreur;
        }

        /// <summary>
        /// Renvoi la liste des valeurs de tableau de recherche chargées en base (2 paramètres)
        /// </summary>
        /// <param name="codeTableauRecherche"></param>
        /// <returns></returns>
        private async Task<Dictionary<Tuple<int, int>, int>> StrategieRetraiteRechercherListeTuplesValeurs(int codeTableauRecherche)
        {
            // Two-key variant of the loader, used with code 33. The key is the pair (RvValeur1,
            // RvValeur2) as ints, and RvValeur is converted to int rather than double. The
            // request, route and failure handling match the one-key loader.
            Dictionary<Tuple<int, int>, int> dicoValeurs = new Dictionary<Tuple<int, int>, int>();

            // This outer handler sees only exceptions thrown outside the inner try or raised by
            // the inner catch itself.
            try
            {
                //Préparation du message
                var messageForClient =
                     new StringContent("{\"codeTableauRecherche\":" + "\""
                             + codeTableauRecherche + "\"" + "}", Encoding.UTF8, "application/json");

                // Any failure inside, including a duplicate pair, discards the rows read so far
                // and leads to the empty dictionary further down.
                try
                {

                    //Le client http qui va permettre d'appeler l'API
                    using (HttpClient client = CreateClient())
                    {
                        // Same route and same body shape as the other loaders; here the body
                        // carries code 33 when called through
                        // GetNombreDeMoisTauxPleinParAnneeNaissanceAsync.
                        using (HttpResponseMessage response = await client.
                             PostAsync(Settings.Default.StrategieRetraiteRechercherListeValeurs, messageForClient)
                               .ConfigureAwait(continueOnCapturedContext: false))
                        {
                            // A non-success status falls through to the empty dictionary without
                            // touching ErrorMsg.
                            if (response.IsSuccessStatusCode)
                            {
                                //On s'assure de l'effacemnt du message d'erreur à l'affichage.
                                NavigationService.Instance.ErrorMsg = string.Empty;

                                foreach (RechercheValeurs rech in
                                                        JsonConvert.DeserializeObject<List<RechercheValeurs>>
                                                                (await response?.Content?.ReadAsStringAsync()))
                                {

                                    int anneeA = ConversionHelper.ConvertStringToInt(rech.RvValeur1);
                                    // RvValeur2 is the second part of the key. Tuple compares by
                                    // value, so two rows with the same pair collide in Add.
                                    int anneeB = ConversionHelper.ConvertStringToInt(rech.RvValeur2);

                                    // The value is converted with ConvertStringToInt, so this
                                    // table holds whole numbers only.
                                    int valeur = ConversionHelper.ConvertStringToInt(rech.RvValeur);

                                    // A row whose three strings convert to 1960, 3 and 6 is stored
                                    // under key (1960, 3) with value 6; a later row with the same
                                    // pair makes Add throw.
                                    dicoValeurs.Add(new Tuple<int, int>(anneeA, anneeB), valeur);
                                }
                                
                                // The filled dictionary is returned only on this path; ErrorMsg
                                // was cleared just before the loop.
                                return dicoValeurs;
                            }
                        }
                    }
                }
                catch (Exception ex)
                {
                    LogHelper.MessageError(ex);
                    App.InsightHelper.TrackNonFatalExceptions(ex);
                    //Contruction du message à afficher en fonction du traitement
                    StringBuilder sb = GetErrorMessage(codeTableauRecherche);
                    // Uses the same message table as the one-key loader; code 33 gives the
                    // full-rate departure text.
                    NavigationService.Instance.ErrorMsg = sb.ToString();
                }

                // Reached after a non-success status or after the inner catch; both yield a new
                // empty dictionary.
                return new Dictionary<Tuple<int, int>, int>();

            }
            catch (Exception ex)
            {
                // Warning-level log with the stack trace; ErrorMsg is left as it was.
                LogHelper.MessageWarning(ex.Message + $"{Environment.NewLine}{ex.StackTrace}");
                App.InsightHelper.TrackNonFatalExceptions(ex);
                return dicoValeurs;
            }
        }

        /// <summary>
        /// Renvoi la liste des valeurs de tableau de recherche chargées en base (3 paramètres))
        /// </summary>
        /// <param name="codeTableauRecherche"></param>
        /// <returns></returns>
        private async Task<Dictionary<Tuple<int, int, int>, int>> StrategieRetraiteRechercherListeTuplesValeursCode32(int codeTableauRecherche)
        {
            // Three-key variant, used with code 32. The key is (RvValeur1, RvValeur2, RvValeur3)
            // as ints and the value is an int; the request, route and failure handling match the
            // other two loaders.
            Dictionary<Tuple<int, int, int>, int> dicoValeurs = new Dictionary<Tuple<int, int, int>, int>();

            // The outer try only sees failures outside the inner block, such as building
            // StringContent.
            try
            {
                //Préparation du message
                var messageForClient =
                     new StringContent("{\"codeTableauRecherche\":" + "\""
                             + codeTableauRecherche + "\"" + "}", Encoding.UTF8, "application/json");

                try
                {

                    //Le client http qui va permettre d'appeler l'API
                    using (HttpClient client = CreateClient())
                    {
                        // Posts {"codeTableauRecherche":"32"} when called through
                        // GetNombreDeMoisRetraiteLegaleParAnneeNaissanceAsync.
                        using (HttpResponseMessage response = await client.
                             PostAsync(Settings.Default.StrategieRetraiteRechercherListeValeurs, messageForClient)
                               .ConfigureAwait(continueOnCapturedContext: false))
                        {
                            // As in the other loaders, a non-success status skips parsing and ends
                            // with an empty dictionary while keeping the old ErrorMsg.
                            if (response.IsSuccessStatusCode)
                            {
                                //On s'assure de l'effacemnt du message d'erreur à l'affichage.
                                NavigationService.Instance.ErrorMsg = string.Empty;

                                foreach (RechercheValeurs rech in
                                                        JsonConvert.DeserializeObject<List<RechercheValeurs>>
                                                                (await response?.Content?.ReadAsStringAsync()))
                                {

                                    int anneeA = ConversionHelper.ConvertStringToInt(rech.RvValeur1);
                                    int anneeB = ConversionHelper.ConvertStringToInt(rech.RvValeur2);
                                    // RvValeur3 is read only by this loader; the other two ignore
                                    // it.
                                    int anneeC = ConversionHelper.ConvertStringToInt(rech.RvValeur3);
                                    int valeur = ConversionHelper.ConvertStringToInt(rech.RvValeur);

                                    // Rows converting to 1955, 1, 2 and 12 are stored as key
                                    // (1955, 1, 2) with value 12. Duplicate triples throw in Add,
                                    // and the catch then returns an empty table and sets the code
                                    // 32 message.
                                    dicoValeurs.Add(new Tuple<int, int, int>(anneeA, anneeB, anneeC), valeur);
                                }

                                // Only path returning parsed rows.
                                return dicoValeurs;
                            }
                        }
                    }
                }
                catch (Exception ex)
                {
                    LogHelper.MessageError(ex);
                    App.InsightHelper.TrackNonFatalExceptions(ex);
                    //Contruction du message à afficher en fonction du traitement
                    StringBuilder sb = GetErrorMessage(codeTableauRecherche);
                    // For code 32 the text ends with the statutory departure-date message from
                    // GetErrorMessage.
                    NavigationService.Instance.ErrorMsg = sb.ToString();
                }

                // A fresh empty dictionary, not dicoValeurs, so rows added before the failure are
                // dropped.
                return new Dictionary<Tuple<int, int, int>, int>();

            }
            catch (Exception ex)
            {
                LogHelper.MessageWarning(ex.Message + $"{Environment.NewLine}{ex.StackTrace}");
                App.InsightHelper.TrackNonFatalExceptions(ex);
                // Returns dicoValeurs as it stood when the exception occurred.
                return dicoValeurs;
            }
        }



        /// <summary>
        /// Récupération des plafonds de revenus revalorisés par l'API
        /// Recherche "16"
        /// </summary>
        public async Task<Dictionary<int, double>> GetPlafondsRevenusRevalorisesAsync() => await StrategieRetraiteRechercherListeValeurs(16);

        /// <summary>
        /// Récupération des coefficients AVPF par l'API
        /// Recherche "15"
        /// </summary>
        public async Task<Dictionary<int, double>> GetCoefficientsRevalorisationRevenusAsync() =>
                                                                await StrategieRetraiteRechercherListeValeurs(15);

        /// <summary>
        /// Récupèration des valeurs de validation des trimestres AVPF par l'API
        /// Recherche "30"
        /// </summary>
        public async Task<Dictionary<int, double>> GetValeursValidationTrimestreCotiseAsync() =>
                                                                    await StrategieRetraiteRechercherListeValeurs(30);

        /// <summary>
        /// Récupèration des valeurs ddr légale par l'API
        /// Recherche "32"
        /// </summary>
        public async Task<Dictionary<Tuple<int, int, int>, int>> GetNombreDeMoisRetraiteLegaleParAnneeNaissanceAsync() =>
                                                                       await StrategieRetraiteRechercherListeTuplesValeursCode32(32);

        /// <summary>
        /// Récupèration des valeurs ddr taux plein par l'API
        /// Recherche "33"
        /// </summary>
        public async Task<Dictionary<Tuple<int, int>, int>> GetNombreDeMoisTauxPleinParAnneeNaissanceAsync() => 
                                                                            await StrategieRetraiteRechercherListeTuplesValeurs(33);


        #endregion API ROUTES RECHERCHES VALEURS

        //#####################################################################
        //
        //      ROUTES pour les calculs
        //
        //#####################################################################
        #region API ROUTES calculs

        #region Strategie Retraite

        /// <summary>
        /// Envoi les données pour calcul et renvoi le résultat du calcul
        /// </summary>
        ///  <param name="objectForJson">
        ///  Données personnelles du client saisies en vue de l'obtention du calcul
        ///  </param>
        ///  <param name="birthDate">
        ///  Date de naissance du client
        ///  </param>
        ///  <param name="departureDate">
        ///  Date estimée de départ du client.
        ///  </param>
        ///  <returns>Résultat du calcul des hypothèses pour le client</returns>
        public async Task<List<ResultatHypothese>> SendHypothesisCalculationDataAsync
                                                            (CalculRetraiteJsonFormatter objectForJson, DateTime birthDate,
                                                                DateTime departureDate,
                                                                IProgress<double> progress, CancellationToken cancellationToken)
        {
            // Serializes the whole formatter, posts it to the hypotheses route with "?methode=A"
            // appended, and returns the deserialized list. The cancellation token is passed to
            // PostAsync; cancelling raises OperationCanceledException, which the catch below turns
            // into null, so the caller never sees an exception.
            try
            {

                // Serialized with default JsonConvert settings, so the body mirrors the
                // formatter's public properties.
                var sObjectForJson = JsonConvert.SerializeObject(objectForJson);
                // Without ConfigureAwait on the await below, the method continues on the caller's
                // synchronization context, such as the UI thread when called from there.
                var messageForClient =
                    new StringContent(sObjectForJson, Encoding.UTF8, "application/json");

                //Le client http qui va permettre d'appeler l'API
                using (HttpClient client = CreateClient())
                {
                    //Chrono pour les logs
                    var stopwatch = Stopwatch.StartNew();

                    //Réponse de l'API
                    using (HttpResponseMessage response =
                                        await client.PostAsync(Settings.Default.StrategieRetraiteCalculerHypotheses
                                                + "?methode=A", messageForClient, cancellationToken))
                    {

                        //Si tout s'est passé correctement
                        if (response.IsSuccessStatusCode)
                        {
                            //On s'assure de l'effacemnt du message d'erreur à l'affichage.
                            NavigationService.Instance.ErrorMsg = string.Empty;

                            // The stopwatch runs from before PostAsync until its completion, and
                            // is stopped and logged only on success; failed or cancelled calls
                            // leave no timing entry.
                            stopwatch.Stop();
                            //Log du temps et de la méthode (règle ou non)
                            LogHelper.MessageDebug($">>>> Temps d'attente Welvovo CalculerHypotheses {stopwatch.Elapsed.TotalSeconds} secondes. "
                                + $" / Statut : {response.StatusCode.ToString()}", stopwatch.Elapsed, response.StatusCode.ToString());

                            //Extraction des résultats du contenu de la réponse
                            return JsonConvert.DeserializeObject<List<ResultatHypothese>>
                                                                    (await response.Content.ReadAsStringAsync());

                        }
                    }
                }

                // A non-success status yields null with ErrorMsg untouched, so callers must check
                // for null before using the list.
                return null;

            }
            catch (Exception ex)
            {
                LogHelper.MessageError(ex);
                App.InsightHelper.TrackNonFatalExceptions(ex);
                // Exceptions, including the three-minute time-out and cancellation, end here as
                // null; this method never sets ErrorMsg.
                return null;
            }
        }

        /// <summary>
        /// Pour une liste d'hypothèse Max 4, calcul la rente à vie pour chacune d'elles.
        /// </summary>
        /// <param name="objectForJson"></param>
        /// <param name="birthDate"></param>
        /// <param name="departureDate"></param>
        /// <returns></returns>
        public async Task<List<ResultatHypothese>> StrategieRetraiteCalculerRenteViagere(CalculRetraiteJsonFormatter objectForJson,
                                                                                          DateTime birthDate,DateTime departureDate)
        {
            // Same flow as SendHypothesisCalculationDataAsync but a different route, and no
            // cancellation token, so only the client's three-minute time-out can stop a request
            // that hangs.
            try
            {

                // The same formatter type as the hypotheses call; the route alone selects the
                // life-annuity computation on the server.
                var sObjectForJson = JsonConvert.SerializeObject(objectForJson);
                var messageForClient =
                    new StringContent(sObjectForJson, Encoding.UTF8, "application/json");

                //Le client http qui va permettre d'appeler l'API
                using (HttpClient client = CreateClient())
                {
                    //Chrono pour les logs
                    var stopwatch = Stopwatch.StartNew();

                    //Réponse de l'API
                    using (HttpResponseMessage response =
                                        await client.PostAsync(Settings.Default.StrategieRetraiteCalculerRenteViagere
                                                + "?methode=A", messageForClient))
                    {

                        //Si tout s'est passé correctement
                        if (response.IsSuccessStatusCode)
                        {
                            //On s'assure de l'effacemnt du message d'erreur à l'affichage.
                            NavigationService.Instance.ErrorMsg = string.Empty;

                            // The log text names this method, which keeps its timings apart from
                            // the hypotheses call in the logs.
                            stopwatch.Stop();
                            //Log du temps et de la méthode (règle ou non)
                            LogHelper.MessageDebug($">>>> Temps d'attente Welvovo  StrategieRetraiteCalculerRenteViagere {stopwatch.Elapsed.TotalSeconds} secondes. "
                                + $" / Statut : {response.StatusCode.ToString()}", stopwatch.Elapsed, response.StatusCode.ToString());

                            //Extraction des résultats du contenu de la réponse
                            return JsonConvert.DeserializeObject<List<ResultatHypothese>>
                                                                    (await response.Content.ReadAsStringAsync());

                        }
                    }
                }

                // Null after a non-success status; the caller gets no message through ErrorMsg on
                // this path.
                return null;

            }
            catch (Exception ex)
            {
                LogHelper.MessageError(ex);
                App.InsightHelper.TrackNonFatalExceptions(ex);
                // Any exception, time-outs included, ends here as null.
                return null;
            }
        }


        #endregion Strategie Retraite

        #region calcRetraiteRoutesCalcul

        /// <summary>
        /// Valide les rubriques par l'API
        /// </summary>
        /// <param name="objectForJson">Données personnelles du client saisies en vue de l'obtention du pdf</param>
        ///  <returns>Tableau des rubriques en erreur</returns>
        public async Task<List<Rubrique>> ValidateRubriques(CalculRetraiteJsonFormatter objectForJson)
        {
            // Posts the retirement formatter to ValiderRubriques and returns the rubriques the
            // server reports as in error. Null means the call failed, while an empty list means
            // the server reported none, so callers must treat the two differently.
            try
            {

                // The whole formatter is sent, not only the fields to validate.
                var sObjectForJson = JsonConvert.SerializeObject(objectForJson);
                var messageForClient =
                    new StringContent(sObjectForJson, Encoding.UTF8, "application/json");

                //Le client http qui va permettre d'appeler l'API
                using (HttpClient client = CreateClient())
                {
                    //Réponse de l'API
                    using (HttpResponseMessage response = await client.PostAsync(Settings.Default.StrategieRetraiteCalculRubriques, messageForClient).
                            ConfigureAwait(continueOnCapturedContext: false))
                    {
                        //Si tout s'est passé correctement
                        if (response.IsSuccessStatusCode)
                        {
                            //On s'assure de l'effacemnt du message d'erreur à l'affichage.
                            NavigationService.Instance.ErrorMsg = string.Empty;

                            //Extraction des résultats du contenu de la réponse
                            return JsonConvert.DeserializeObject<List<Rubrique>>
                                                                    (await response.Content.ReadAsStringAsync());
                        }
                    }
                }
                
                // Non-success status: null, and ErrorMsg keeps its previous value.
                return null;

            }
            catch (Exception ex)
            {
                LogHelper.MessageError(ex);
                App.InsightHelper.TrackNonFatalExceptions(ex);
                // Exceptions also yield null, just like a non-success status.
                return null;
            }
        }

        /// <summary>
        /// Calcul la date de départ légale par l'API
        /// </summary>
        /// <param name="objectForJson">Données personnelles du client saisies en vue de l'obtention du pdf</param>
        ///  <returns>Date de départ légale</returns>
        public async Task<DateTime> CalculerDepartLegale(CalculRetraiteJsonFormatter objectForJson)
        {
            // Returns the date read from the JSON body. DateTime.MinValue marks every failure,
            // whether a non-success status or an exception, and callers can test for it.
            try
            {
                // Same formatter as the other retirement routes; the route setting selects the
                // statutory departure computation.
                var sObjectForJson = JsonConvert.SerializeObject(objectForJson);
                var messageForClient =
                    new StringContent(sObjectForJson, Encoding.UTF8, "application/json");

                //Le client http qui va permettre d'appeler l'API
                using (HttpClient client = CreateClient())
                {
                    // The body must hold a JSON date string; text that JsonConvert cannot read as
                    // a DateTime throws and ends in the catch below.
                    using (HttpResponseMessage response = await client.PostAsync(Settings.Default.StrategieRetraiteCalculDateDepartLegale, messageForClient)
                        .ConfigureAwait(continueOnCapturedContext: false))
                    {

                        //Si tout s'est passé correctement
                        if (response.IsSuccessStatusCode)
                        {
                            //On s'assure de l'effacemnt du message d'erreur à l'affichage.
                            NavigationService.Instance.ErrorMsg = string.Empty;

                            //Extraction des résultats du contenu de la réponse
                            return JsonConvert.DeserializeObject<DateTime>(await response.Content.ReadAsStringAsync());
                        }
                    }
                }

                // DateTime.MinValue after a non-success status.
                return DateTime.MinValue;

            }
            catch (Exception ex)
            {
                LogHelper.MessageError(ex);
                App.InsightHelper.TrackNonFatalExceptions(ex);
                // DateTime.MinValue after any exception, including the three-minute time-out.
                return DateTime.MinValue;
            }
        }

        /// <summary>
        /// Calcul la date de départ anticipé
        /// </summary>
        /// <param name="objectForJson">Données personnelles du client saisies en vue de l'obtention du pdf</param>
        ///  <returns>Date de départ anticipé</returns>
        public async Task<int> CalculerDepartAnticipe(CalculRetraiteJsonFormatter objectForJson)
        {
            // The result is the int the server sends, not a date. Both failure paths return 0,
            // which cannot be told apart from a genuine zero answer.
            try
            {
                // Serialized in full, like every other retirement route.
                var sObjectForJson = JsonConvert.SerializeObject(objectForJson);
                var messageForClient =
                    new StringContent(sObjectForJson, Encoding.UTF8, "application/json");

                //Le client http qui va permettre d'appeler l'API
                using (HttpClient client = CreateClient())
                {
                    //Réponse de l'API
                    using (HttpResponseMessage response = await client.PostAsync(Settings.Default.StrategieRetraiteCalculDepartAnticipe, messageForClient).
                        ConfigureAwait(continueOnCapturedContext: false))
                    {
                        //Si tout s'est passé correctement
                        if (response.IsSuccessStatusCode)
                        {
                            //On s'assure de l'effacemnt du message d'erreur à l'affichage.
                            NavigationService.Instance.ErrorMsg = string.Empty;

                            //Extraction des résultats du contenu de la réponse
                            return JsonConvert.DeserializeObject<int>(await response.Content.ReadAsStringAsync());
                        }
                    }
                }
                // Non-success status returns 0, with ErrorMsg unchanged.
                return 0;

            }
            catch (Exception ex)
            {
                LogHelper.MessageError(ex);
                App.InsightHelper.TrackNonFatalExceptions(ex);
                // Exceptions also return 0.
                return 0;
            }
        }

        /// <summary>
        /// Calcul la date de départ taux plein par l'API
        /// </summary>
        /// <param name="objectForJson">Données personnelles du client saisies en vue de l'obtention du pdf</param>
        ///  <returns>Date de départ taux plein</returns>
        public async Task<int> CalculerTauxPlein(CalculRetraiteJsonFormatter objectForJson)
        {
            // Same shape as CalculerDepartAnticipe but on the full-rate route: the result is an
            // int, and 0 is returned on every failure.
            try
            {
                // Same serialization as the other retirement calculations.
                var sObjectForJson = JsonConvert.SerializeObject(objectForJson);
                var messageForClient =
                    new StringContent(sObjectForJson, Encoding.UTF8, "application/json");

                //Le client http qui va permettre d'appeler l'API
                using (HttpClient client = CreateClient())
                {
                    //Réponse de l'API
                    using (HttpResponseMessage response = await client.PostAsync(Settings.Default.StrategieRetraiteCalculTauxPlein, messageForClient).ConfigureAwait(continueOnCapturedContext: false))
                    {
                        //Si tout s'est passé correctement
                        if (response.IsSuccessStatusCode)
                        {
                            //On s'assure de l'effacemnt du message d'erreur à l'affichage.
                            NavigationService.Instance.ErrorMsg = string.Empty;

                            //Extraction des résultats du contenu de la réponse
                            return JsonConvert.DeserializeObject<int>(await response.Content.ReadAsStringAsync());
                        }
                    }
                }

                // Zero after a non-success status.
                return 0;

            }
            catch (Exception ex)
            {
                LogHelper.MessageError(ex);
                App.InsightHelper.TrackNonFatalExceptions(ex);
                // Zero after any exception.
                return 0;
            }
        }

        /// <summary>
        /// Calcul les points AGIRC ARCCO par l'API
        /// </summary>
        /// <param name="objectForJson">Données personnelles du client saisies en vue de l'obtention du pdf</param>
        ///  <returns>Tableau des points AGIRC ARCCO</returns>
        public async Task<ResultatCalculPointsAgircArcco> CalculerPointsAgircArcco(CalculRetraiteJsonFormatter objectForJson)
        {
            // Posts the retirement formatter to the supplementary-points route and returns the
            // whole ResultatCalculPointsAgircArcco object, or null on failure.
            try
            {

                // The request body is the full client formatter, as for the other calculations.
                var sObjectForJson = JsonConvert.SerializeObject(objectForJson);
                var messageForClient =
                    new StringContent(sObjectForJson, Encoding.UTF8, "application/json");

                //Le client http qui va permettre d'appeler l'API
                using (HttpClient client = CreateClient())
                {
                    //Réponse de l'API
                    using (HttpResponseMessage response = await client.PostAsync(Settings.Default.StrategieRetraiteCalculPointsAgircArcco, messageForClient).ConfigureAwait(continueOnCapturedContext: false))
                    {
                        //Si tout s'est passé correctement
                        if (response.IsSuccessStatusCode)
                        {
                            //On s'assure de l'effacemnt du message d'erreur à l'affichage.
                            NavigationService.Instance.ErrorMsg = string.Empty;

                            //Extraction des résultats du contenu de la réponse
                            return JsonConvert.DeserializeObject<ResultatCalculPointsAgircArcco>
                                                                    (await response.Content.ReadAsStringAsync());
                        }
                    }
                }

                // Null after a non-success status, so callers must null-check before reading the
                // points.
                return null;

            }
            catch (Exception ex)
            {
                LogHelper.MessageError(ex);
                App.InsightHelper.TrackNonFatalExceptions(ex);
                // Null after any exception; ErrorMsg is not set here.
                return null;
            }
        }

        /// <summary>
        /// Calcul la rubrique demandée par l'API
        /// </summary>
        /// <param name="objectForJson">Données personnelles du client saisies en vue de l'obtention du pdf</param>
        ///  <returns>Tableau de la rubrique calculée</returns>
        public async Task<Rubrique> CalculerRubrique(CalculRetraiteJsonFormatter objectForJson)
        {
            // Returns the single Rubrique the server computes, or null. With no ConfigureAwait,
            // the method continues on the caller's context after each await.
            try
            {
                // The formatter carries which rubrique to compute along with the client data.
                var sObjectForJson = JsonConvert.SerializeObject(objectForJson);
                var messageForClient =
                    new StringContent(sObjectForJson, Encoding.UTF8, "application/json");

                //Le client http qui va permettre d'appeler l'API
                using (HttpClient client = CreateClient())
                {
                    //Réponse de l'API
                    using (HttpResponseMessage response = await client.PostAsync(Settings.Default.StrategieRetraiteCalculRubrique, messageForClient))
                    {
                        //Si tout s'est passé correctement
                        if (response.IsSuccessStatusCode)
                        {
                            //On s'assure de l'effacemnt du message d'erreur à l'affichage.
                            NavigationService.Instance.ErrorMsg = string.Empty;

                            //Extraction des résultats du contenu de la réponse
                            return JsonConvert.DeserializeObject<Rubrique>
                                                                    (await response.Content.ReadAsStringAsync());
                        }
                    }
                }

                // Null after a non-success status.
                return null;

            }
            catch (Exception ex)
            {
                LogHelper.MessageError(ex);
                App.InsightHelper.TrackNonFatalExceptions(ex);
                // Null after an exception, the same value as a non-success status.
                return null;
            }
        }


        /// <summary>
        /// Calcul les valeurs d'audit prévoyance
        /// </summary>
        /// <param name="objectForJson">
        /// Données personnelles du client saisies en vue de l'obtention du calcul
        /// </param>
        ///  <returns>Tableau du résultat du calcul du régime prévoyance du client</returns>
        public async Task<List<ResultatAuditPrevoyance>> CalculAuditPrevoyance
                                                                                (CalculPrevoyanceJsonFormatter objectForJson,
                                                                                 CancellationToken cancellationToken)
        {
            // Takes the protection formatter rather than the retirement one. On success the
            // elapsed time is logged without the status code, and the list of audit results
            // returned; every failure yields null.
            try
            {
                // Serialized with default settings, like the other bodies.
                var sObjectForJson = JsonConvert.SerializeObject(objectForJson);
                var messageForClient =
                    new StringContent(sObjectForJson, Encoding.UTF8, "application/json");

                //Le client http qui va permettre d'appeler l'API
                using (HttpClient client = CreateClient())
                {

                    //Chrono pour les logs
                    var stopwatch = Stopwatch.StartNew();

                    //Réponse de l'API
                    using (HttpResponseMessage response = await client.PostAsync(Settings.Default.AuditPrevoyanceCalcul, messageForClient, cancellationToken))
                    {
                        //Si tout s'est passé correctement
                        if (response.IsSuccessStatusCode)
                        {
                            //On s'assure de l'effacemnt du message d'erreur à l'affichage.
                            NavigationService.Instance.ErrorMsg = string.Empty;
                            //Stop du chrono
                            stopwatch.Stop();
                            //Log du temps et de la méthode (règle ou non)
                            LogHelper.MessageDebug($">>>> Temps d'attente  Welvovo CalculAuditPrevoyance {stopwatch.Elapsed.TotalSeconds} secondes. ",
                                stopwatch.Elapsed);

                            //Extraction des résultats du contenu de la réponse
                            return JsonConvert.DeserializeObject<List<ResultatAuditPrevoyance>>
                                                                      (await response.Content.ReadAsStringAsync());
                        }
                    }
                }

                // Null after a non-success status, leaving ErrorMsg untouched.
                return null;

            }
            catch (Exception ex)
            {
                LogHelper.MessageError(ex);
                App.InsightHelper.TrackNonFatalExceptions(ex);
                // Null after any exception, including a time-out.
                return null;
            }
        }


        /// <summary>
        /// Calcul les statuts REM
        /// </summary>
        /// <param name="objectForJson">
        /// Données personnelles du client saisies en vue de l'obtention du calcul
        /// </param>
        ///  <returns>Tableau du résultat du calcul STATUT REM du client</returns>
        public async Task<ResultatStatutRemComplet> CalculStatutRem
                                                        (CalculStatutRemJsonFormatter objectForJson,
                                                          CancellationToken cancellationToken)
        {
            // Posts the pay-status formatter and returns one ResultatStatutRemComplet, or null. On
            // success the elapsed time is logged before deserializing.
            try
            {
                // Serialized with default settings into the request body.
                var sObjectForJson = JsonConvert.SerializeObject(objectForJson);
                var messageForClient =
                    new StringContent(sObjectForJson, Encoding.UTF8, "application/json");

                //Le client http qui va permettre d'appeler l'API
                using (HttpClient client = CreateClient())
                {

                    //Chrono pour les logs
                    var stopwatch = Stopwatch.StartNew();

                    //Réponse de l'API
                    using (HttpResponseMessage response = await client.PostAsync(Settings.Default.StatutRemCalcul, messageForClient, cancellationToken))
                    {
                        //Si tout s'est passé correctement
                        if (response.IsSuccessStatusCode)
                        {

                            //On s'assure de l'effacemnt du message d'erreur à l'affichage.
                            NavigationService.Instance.ErrorMsg = string.Empty;

                            //Stop du chrono
                            stopwatch.Stop();
                            //Log du temps et de la méthode (règle ou non)
                            LogHelper.MessageDebug($">>>> Temps d'attente  Welvovo CalculAuditPrevoyance {stopwatch.Elapsed.TotalSeconds} secondes. ",
                                stopwatch.Elapsed);

                            //Extraction des résultats du contenu de la réponse
                            return JsonConvert.DeserializeObject<ResultatStatutRemComplet>
                                                                      (await response.Content.ReadAsStringAsync());
                        }
                    }
                }

                // Null after a non-success status.
                return null;

            }
            catch (Exception ex)
            {
                LogHelper.MessageError(ex);
                App.InsightHelper.TrackNonFatalExceptions(ex);
                // Null after an exception; nothing is written to ErrorMsg.
                return null;
            }
        }


        /// <summary>
        /// Valide les rubriques retraite par l'API
        /// </summary>
        /// <param name="objectForJson">Données personnelles du client saisies en vue de l'obtention du pdf</param>
        ///  <returns>Tableau des rubriques en erreur</returns>
        public async Task<List<Rubrique>> ValidateRubriquesAP(CalculPrevoyanceJsonFormatter objectForJson)
        {
            // Validation for the protection formatter on the ValiderRubriquesAdoptePremiere route.
            // As with ValidateRubriques, null signals failure and an empty list signals no
            // rubrique in error.
            try
            {
                // The whole protection formatter is sent.
                var sObjectForJson = JsonConvert.SerializeObject(objectForJson);
                var messageForClient =
                    new StringContent(sObjectForJson, Encoding.UTF8, "application/json");

                //Le client http qui va permettre d'appeler l'API
                using (HttpClient client = CreateClient())
                {
                    //Réponse de l'API
                    using (HttpResponseMessage response = await client.PostAsync(Settings.Default.ValiderRubriquesAdoptePremiere, messageForClient).
                            ConfigureAwait(continueOnCapturedContext: false))
                    {
                        //Si tout s'est passé correctement
                        if (response.IsSuccessStatusCode)
                        {
                            //On s'assure de l'effacemnt du message d'erreur à l'affichage.
                            NavigationService.Instance.ErrorMsg = string.Empty;

                            //Extraction des résultats du contenu de la réponse
                            return JsonConvert.DeserializeObject<List<Rubrique>>
                                                                    (await response.Content.ReadAsStringAsync());
                        }
                    }
                }
                
                // Null after a non-success status.
                return null;

            }
            catch (Exception ex)
            {
                LogHelper.MessageError(ex);
                App.InsightHelper.TrackNonFatalExceptions(ex);
                // Null after an exception.
                return null;
            }
        }


        /// <summary>
        /// Renvoi la valeur d'une "donnée" chargée en base (via son code)
        /// </summary>
        /// <param name="code"></param>
        /// <returns></returns>
        public async Task<int> GetValeurDonneeAsync(int code)
        {
            // A GET with the code in the query string: code 7 requests the route followed by
            // "?code=7". The body is read as raw text and converted by ConversionHelper, not
            // parsed as JSON. Any failure returns 0.
            try
            {               
                //Le client http qui va permettre d'appeler l'API
                using (HttpClient client = CreateClient())
                {
                    // The code is the only parameter and is sent with ToString, so it always goes
                    // as plain digits with an optional minus sign.
                    using (HttpResponseMessage response = await client.GetAsync(Settings.Default.StrategieRetraiteObtenirUneDonnee + "?code="+ code.ToString()).ConfigureAwait(continueOnCapturedContext: false))
                    {
                        if (response.IsSuccessStatusCode)
                        {
                            //On s'assure de l'effacemnt du message d'erreur à l'affichage.
                            NavigationService.Instance.ErrorMsg = string.Empty;

                            // The raw body goes straight to ConversionHelper; how text that is not
                            // a number turns out is decided there.
                            return ConversionHelper.ConvertStringToInt(await response.Content.ReadAsStringAsync());                            
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                LogHelper.MessageError(ex);
                App.InsightHelper.TrackNonFatalExceptions(ex);
                // The fixed message is set only on an exception; a non-success status leaves the
                // previous message in place.
                NavigationService.Instance.ErrorMsg = "Erreur de connexion Internet : la valeur de la donnée n'a pas pu être obtenue.";
            }

            // Reached after a non-success status or an exception; 0 cannot be told apart from a
            // stored value of 0.
            return 0;
        }



        /// <summary>
        /// Valide les rubriques Statut REM par l'API
        /// </summary>
        /// <param name="objectForJson">Données personnelles du client saisies en vue de l'obtention du pdf</param>
        ///  <returns>Tableau des rubriques en erreur</returns>
        public async Task<List<Rubrique>> ValidateRubriquesSREM(CalculStatutRemJsonFormatter objectForJson)
        {
            // Validation for the pay-status formatter on its own route; null means failure and an
            // empty list means no rubrique in error. The continuation runs on the caller's
            // context.
            try
            {
                // The whole pay-status formatter is sent.
                var sObjectForJson = JsonConvert.SerializeObject(objectForJson);
                var messageForClient =
                    new StringContent(sObjectForJson, Encoding.UTF8, "application/json");

                //Le client http qui va permettre d'appeler l'API
                using (HttpClient client = CreateClient())
                {
                    //Réponse de l'API
                    using (HttpResponseMessage response = await client.PostAsync(Settings.Default.StatutRemCalculRubriques, messageForClient))
                    {
                        //Si tout s'est passé correctement
                        if (response.IsSuccessStatusCode)
                        {
                            //On s'assure de l'effacemnt du message d'erreur à l'affichage.
                            NavigationService.Instance.ErrorMsg = string.Empty;

                            //Extraction des résultats du contenu de la réponse
                            return JsonConvert.DeserializeObject<List<Rubrique>>
                                                                    (await response.Content.ReadAsStringAsync());
                        }
                    }
                }

                // Null after a non-success status.
                return null;

            }
            catch (Exception ex)
            {
                LogHelper.MessageError(ex);
                App.InsightHelper.TrackNonFatalExceptions(ex);
                // Null after an exception.
                return null;
            }
        }
        

        /// <summary>
        /// ROUTE pour le calcul de la rémunération TNS
        /// </summary>
        /// <param name="objectForJson">Données personnelles du client saisies</param>
        ///  <returns>Montant de la rémunération TNS</returns>
        public async Task<double> CalculerRemunerationTNS(CalculStatutRemJsonFormatter objectForJson)
        {
            // Posts the pay-status formatter and returns the self-employed remuneration amount as
            // a double; 0 marks every failure.
            try
            {
                // Same body as the other pay-status routes.
                var sObjectForJson = JsonConvert.SerializeObject(objectForJson);
                var messageForClient =
                    new StringContent(sObjectForJson, Encoding.UTF8, "application/json");

                //Le client http qui va permettre d'appeler l'API
                using (HttpClient client = CreateClient())
                {
                    //Réponse de l'API
                    using (HttpResponseMessage response = await client.PostAsync(Settings.Default.StatutRemuCalculerRemunerationTNS, messageForClient).ConfigureAwait(continueOnCapturedContext: false))
                    {
                        //Si tout s'est passé correctement
                        if (response.IsSuccessStatusCode)
                        {
                            //On s'assure de l'effacemnt du message d'erreur à l'affichage.
                            NavigationService.Instance.ErrorMsg = string.Empty;

                            //Extraction des résultats du contenu de la réponse
                            return JsonConvert.DeserializeObject<double>
                                                                    (await response.Content.ReadAsStringAsync());
                        }
                    }
                }

                // Zero after a non-success status.
                return 0;

            }
            catch (Exception ex)
            {
                LogHelper.MessageError(ex);
                App.InsightHelper.TrackNonFatalExceptions(ex);
                // Zero after an exception, with ErrorMsg unchanged.
                return 0;
            }
        }

        /// <summary>
        /// ROUTE pour le calcul du salaire
        /// </summary>
        /// <param name="objectForJson">Données personnelles du client saisies</param>
        ///  <returns>Montant du salaire</returns>
        public async Task<double> CalculerSalaire(CalculStatutRemJsonFormatter objectForJson, string path)
        {
            // The only route with an extra caller-supplied value: path is appended as given as the
            // Project query parameter, so "X" sends the route followed by "?Project=X". The result
            // is a double, with 0 on failure.
            try
            {
                // The body is the same pay-status formatter; path goes only into the URL.
                var sObjectForJson = JsonConvert.SerializeObject(objectForJson);
                var messageForClient =
                    new StringContent(sObjectForJson, Encoding.UTF8, "application/json");

                //Le client http qui va permettre d'appeler l'API
                using (HttpClient client = CreateClient())
                {
                    //Réponse de l'API
                    using (HttpResponseMessage response = await client.PostAsync(Settings.Default.StatutRemuCalculerSalaire + "?Project=" + path, messageForClient).ConfigureAwait(continueOnCapturedContext: false))
                    {
                        //Si tout s'est passé correctement
                        if (response.IsSuccessStatusCode)
                        {
                            //On s'assure de l'effacemnt du message d'erreur à l'affichage.
                            NavigationService.Instance.ErrorMsg = string.Empty;

                            //Extraction des résultats du contenu de la réponse
                            return JsonConvert.DeserializeObject<double>
                                                                    (await response.Content.ReadAsStringAsync());
                        }
                    }
                }

                // Zero after a non-success status.
                return 0;

            }
            catch (Exception ex)
            {
                LogHelper.MessageError(ex);
                App.InsightHelper.TrackNonFatalExceptions(ex);
                // Zero after an exception, including the time-out.
                return 0;
            }
        }

        /// <summary>
        /// ROUTE pour le calcul du salaire
        /// </summary>
        /// <param name="objectForJson">Données personnelles du client saisies</param>
        ///  <returns>Montant du salaire</returns>
        public async Task<double> CalculerSalaireEIIR(CalculStatutRemJsonFormatter objectForJson)
        {
            // Same flow as CalculerSalaire without the Project parameter, on its own salary route;
            // it returns a double, or 0 on failure.
            try
            {
                // Serialized pay-status formatter as the request body.
                var sObjectForJson = JsonConvert.SerializeObject(objectForJson);
                var messageForClient =
                    new StringContent(sObjectForJson, Encoding.UTF8, "application/json");

                //Le client http qui va permettre d'appeler l'API
                using (HttpClient client = CreateClient())
                {
                    //Réponse de l'API
                    using (HttpResponseMessage response = await client.PostAsync(Settings.Default.StatutRemuCalculerSalaireEIIR, messageForClient).ConfigureAwait(continueOnCapturedContext: false))
                    {
                        //Si tout s'est passé correctement
                        if (response.IsSuccessStatusCode)
                        {
                            //On s'assure de l'effacemnt du message d'erreur à l'affichage.
                            NavigationService.Instance.ErrorMsg = string.Empty;

                            //Extraction des résultats du contenu de la réponse
                            return JsonConvert.DeserializeObject<double>
                                                                    (await response.Content.ReadAsStringAsync());
                        }
                    }
                }

                // Zero after a non-success status.
                return 0;

            }
            catch (Exception ex)
            {
                LogHelper.MessageError(ex);
                App.InsightHelper.TrackNonFatalExceptions(ex);
                // Zero after any exception; ErrorMsg keeps whatever an earlier call left there.
                return 0;
            }
        }

        #endregion calcRetraiteRoutesCalcul

        #endregion API ROUTES calculs

        #endregion webApi

    }
}
