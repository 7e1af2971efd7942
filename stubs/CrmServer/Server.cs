// Stand-in for the CRM web API used by TelviVelRaldavia.RaldaviaWS: answers its calls from a JSON file.
// Data: { "users": [{"username","password"}], "links": {linkName: module}, "<Module>": [records...] }.
// Routes under the base path: oauth2/token, <Module> (GET list, POST create), <Module>/filter,
// <Module>/<id> (GET, PUT, DELETE), <Module>/<id>/link (POST), <Module>/<id>/link/<name>[/<id>] (GET, DELETE).
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Net;
using System.Text;
using System.Threading;
using System.Xml;
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;

namespace CrmServer
{
    public class Server
    {
        private readonly HttpListener _listener = new HttpListener();
        private readonly string _basePath;
        private readonly JObject _data;
        private readonly HashSet<string> _tokens = new HashSet<string>();
        private readonly object _lock = new object();
        private Thread _thread;

        public string Prefix { get; }

        public Server(int port, string basePath, string dataFile)
        {
            _basePath = (basePath ?? "").TrimEnd('/');
            using (var reader = new JsonTextReader(new StreamReader(dataFile)) { DateParseHandling = DateParseHandling.None })
            {
                _data = JObject.Load(reader);
            }
            Prefix = "http://127.0.0.1:" + port + "/";
            _listener.Prefixes.Add(Prefix);
        }

        /// <summary>Port and base path from the raldaviaUrlV11 entry of the client's Config.xml.</summary>
        public static Server FromConfig(string configFile, string dataFile)
        {
            var doc = new XmlDocument();
            doc.Load(configFile);
            var url = new Uri(doc.SelectSingleNode("//appSettings/raldaviaUrlV11").InnerText);
            return new Server(url.Port, url.AbsolutePath, dataFile);
        }

        public void Start()
        {
            _listener.Start();
            _thread = new Thread(Loop) { IsBackground = true };
            _thread.Start();
        }

        public void Stop()
        {
            _listener.Stop();
            _listener.Close();
        }

        private void Loop()
        {
            while (_listener.IsListening)
            {
                HttpListenerContext context;
                try { context = _listener.GetContext(); }
                catch (Exception) { return; }
                ThreadPool.QueueUserWorkItem(_ => Handle(context));
            }
        }

        private void Handle(HttpListenerContext context)
        {
            int status;
            JToken body;
            try
            {
                string text;
                using (var reader = new StreamReader(context.Request.InputStream, Encoding.UTF8))
                    text = reader.ReadToEnd();
                JObject request = string.IsNullOrWhiteSpace(text) ? new JObject() : JObject.Parse(text);
                lock (_lock)
                    (status, body) = Route(context.Request, request);
            }
            catch (Exception e)
            {
                status = 500;
                body = new JObject { ["error"] = e.Message };
            }
            byte[] bytes = Encoding.UTF8.GetBytes(body.ToString(Newtonsoft.Json.Formatting.None));
            context.Response.StatusCode = status;
            context.Response.ContentType = "application/json";
            context.Response.ContentLength64 = bytes.Length;
            context.Response.OutputStream.Write(bytes, 0, bytes.Length);
            context.Response.OutputStream.Close();
        }

        private (int, JToken) Route(HttpListenerRequest http, JObject request)
        {
            string path = http.Url.AbsolutePath;
            if (_basePath.Length > 0 && path.StartsWith(_basePath, StringComparison.OrdinalIgnoreCase))
                path = path.Substring(_basePath.Length);
            string[] parts = path.Split(new[] { '/' }, StringSplitOptions.RemoveEmptyEntries);
            string method = http.HttpMethod.ToUpperInvariant();

            if (parts.Length == 2 && parts[0] == "oauth2" && parts[1] == "token" && method == "POST")
                return Token(request);

            string token = http.QueryString["OAuth-Token"] ?? http.Headers["oauth-token"];
            if (string.IsNullOrEmpty(token) || !_tokens.Contains(token))
                return (401, Error("invalid_grant", "The access token provided is invalid."));

            if (parts.Length == 0 || !(_data[parts[0]] is JArray module))
                return (404, Error("not_found", "Unknown module"));

            if (parts.Length == 1)
            {
                if (method == "GET") return (200, Records(module, http.QueryString["max_num"]));
                if (method == "POST") return (200, Create(module, request));
            }
            else if (parts.Length == 2 && parts[1] == "filter" && method == "POST")
            {
                return (200, Filter(module, request));
            }
            else
            {
                JObject record = Find(module, parts[1]);
                if (record == null) return (404, Error("not_found", "Could not find record: " + parts[1]));
                if (parts.Length == 2)
                {
                    switch (method)
                    {
                        case "GET": return (200, record);
                        case "PUT":
                            foreach (var p in request.Properties()) record[p.Name] = p.Value;
                            return (200, record);
                        case "DELETE":
                            record.Remove();
                            return (200, new JObject { ["id"] = parts[1] });
                    }
                }
                else if (parts[2] == "link")
                {
                    if (parts.Length == 3 && method == "POST")
                    {
                        string linkName = (string)request["link_name"];
                        var ids = Linked(record, linkName);
                        foreach (var id in request["ids"] ?? new JArray())
                            if (!ids.Any(t => (string)t == (string)id)) ids.Add(id);
                        return (200, new JObject { ["record"] = record });
                    }
                    if (parts.Length == 4 && method == "GET")
                    {
                        var target = _data[(string)_data["links"]?[parts[3]] ?? ""] as JArray;
                        if (target == null) return (404, Error("not_found", "Unknown link: " + parts[3]));
                        var ids = Linked(record, parts[3]).Select(t => (string)t).ToList();
                        var linked = new JArray(target.Where(r => ids.Contains((string)r["id"])));
                        return (200, Records(linked, http.QueryString["max_num"]));
                    }
                    if (parts.Length == 5 && method == "DELETE")
                    {
                        var ids = Linked(record, parts[3]);
                        foreach (var t in ids.Where(t => (string)t == parts[4]).ToList()) t.Remove();
                        return (200, new JObject { ["record"] = record });
                    }
                }
            }
            return (404, Error("not_found", "No route for " + method + " " + path));
        }

        private (int, JToken) Token(JObject request)
        {
            bool known = (_data["users"] as JArray ?? new JArray()).Any(u =>
                (string)u["username"] == (string)request["username"] && (string)u["password"] == (string)request["password"]);
            if ((string)request["grant_type"] != "password" || !known)
                return (400, Error("need_login", "You must specify a valid username and password."));
            string token = Guid.NewGuid().ToString();
            _tokens.Add(token);
            // OAuth 2 defines expires_in as the token's lifetime in seconds. This server reports
            // 3600 but never checks it, and it never removes tokens, so every issued token stays
            // valid until the server stops.
            return (200, new JObject { ["access_token"] = token, ["expires_in"] = 3600, ["token_type"] = "bearer" });
        }

        private static JObject Create(JArray module, JObject request)
        {
            var record = (JObject)request.DeepClone();
            record["id"] = Guid.NewGuid().ToString();
            record["date_entered"] = DateTime.Now.ToString("s");
            module.Add(record);
            return record;
        }

        /// <summary>Records whose fields equal every field of every filter entry, ordered by order_by ("field" or "field:DESC"), at most max_num.</summary>
        private static JObject Filter(JArray module, JObject request)
        {
            IEnumerable<JToken> records = module;
            foreach (var condition in (request["filter"] as JArray ?? new JArray()).OfType<JObject>())
                foreach (var field in condition.Properties())
                {
                    string name = field.Name, value = field.Value.ToString();
                    records = records.Where(r => r[name] != null && r[name].ToString() == value);
                }
            string orderBy = (string)request["order_by"];
            if (!string.IsNullOrEmpty(orderBy))
            {
                string[] o = orderBy.Split(':');
                records = o.Length > 1 && o[1].Equals("DESC", StringComparison.OrdinalIgnoreCase)
                    ? records.OrderByDescending(r => r[o[0]]?.ToString(), StringComparer.Ordinal)
                    : records.OrderBy(r => r[o[0]]?.ToString(), StringComparer.Ordinal);
            }
            return Records(new JArray(records), (string)request["max_num"]);
        }

        private static JObject Records(JArray records, string maxNum)
        {
            int max = int.TryParse(maxNum, out int m) ? m : 20;
            var page = new JArray(records.Take(max).Select(r => r.DeepClone()));
            return new JObject { ["next_offset"] = records.Count > max ? max : -1, ["records"] = page };
        }

        private static JObject Find(JArray module, string id)
        {
            return module.OfType<JObject>().FirstOrDefault(r => (string)r["id"] == id);
        }

        private static JArray Linked(JObject record, string linkName)
        {
            if (!(record[linkName] is JArray ids))
            {
                ids = new JArray();
                record[linkName] = ids;
            }
            return ids;
        }

        private static JObject Error(string code, string message)
        {
            return new JObject { ["error"] = code, ["error_message"] = message };
        }
    }
}
