// Stand-in for the GarnoDor web API server that the client library DRARODOR.GarnoDor.WebApi calls:
// POST Token (password grant), GET api/config, GET api/config/userContext, GET api/search/Person (+ byPhone,
// byMail) and GET/PUT/POST/DELETE on api/master/customer and api/master/supplier. It listens on 127.0.0.1
// only and keeps customers, suppliers and contacts in memory, seeded from a JSON file (garnodor-seed.json);
// logins and access rights are those of the users in that file.
using System;
using System.Collections.Generic;
using System.Collections.Specialized;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Text.Json;
using System.Text.Json.Nodes;
using System.Threading.Tasks;

namespace GarnoDorServer
{
    public class StandInServer : IDisposable
    {
        private static readonly Dictionary<string, string> kinds = new() { ["customer"] = "K", ["supplier"] = "L" };

        private readonly object sync = new();
        private readonly JsonObject seed;
        private readonly Dictionary<string, List<JsonObject>> persons = new();
        private readonly List<JsonObject> contacts;
        private readonly Dictionary<string, (JsonObject User, DateTime Expires)> tokens = new();
        private HttpListener? listener;

        public StandInServer(string seedFile)
        {
            seed = JsonNode.Parse(File.ReadAllText(seedFile))!.AsObject();
            persons["customer"] = Objects(seed["customers"]);
            persons["supplier"] = Objects(seed["suppliers"]);
            contacts = Objects(seed["contacts"]);
        }

        /// <summary>The seed file beside this assembly.</summary>
        public static string DefaultSeedFile => Path.Combine(Path.GetDirectoryName(new Uri(typeof(StandInServer).Assembly.CodeBase).LocalPath)!, "garnodor-seed.json");

        public string BaseUrl { get; private set; } = "";

        public int Port { get; private set; }

        /// <summary>Starts on 127.0.0.1; port 0 takes a free one.</summary>
        public void Start(int port = 0)
        {
            if (port == 0)
            {
                var probe = new TcpListener(IPAddress.Loopback, 0);
                probe.Start();
                port = ((IPEndPoint)probe.LocalEndpoint).Port;
                probe.Stop();
            }
            Port = port;
            BaseUrl = $"http://127.0.0.1:{port}/";
            listener = new HttpListener();
            listener.Prefixes.Add(BaseUrl);
            listener.Start();
            Task.Run(AcceptLoop);
        }

        public void Stop()
        {
            var l = listener;
            listener = null;
            l?.Close();
        }

        public void Dispose() => Stop();

        private async Task AcceptLoop()
        {
            while (listener is { } l)
            {
                HttpListenerContext ctx;
                try
                {
                    ctx = await l.GetContextAsync();
                }
                catch (Exception) when (listener is null || !l.IsListening)
                {
                    return;
                }
                catch (Exception)
                {
                    continue;
                }
                _ = Task.Run(() => Handle(ctx));
            }
        }

        private void Handle(HttpListenerContext ctx)
        {
            int status;
            JsonNode? body;
            try
            {
                string text;
                using (var reader = new StreamReader(ctx.Request.InputStream, Encoding.UTF8))
                {
                    text = reader.ReadToEnd();
                }
                lock (sync)
                {
                    (status, body) = Route(ctx.Request.HttpMethod, ctx.Request.Url.AbsolutePath.Trim('/'), ctx.Request.QueryString, ctx.Request.Headers["Authorization"], text);
                }
            }
            catch (Exception ex)
            {
                (status, body) = (500, Content("InternalError", null, ex.Message));
            }
            try
            {
                var bytes = Encoding.UTF8.GetBytes(body?.ToJsonString() ?? "");
                ctx.Response.StatusCode = status;
                ctx.Response.ContentType = "application/json; charset=utf-8";
                ctx.Response.ContentLength64 = bytes.Length;
                ctx.Response.OutputStream.Write(bytes, 0, bytes.Length);
                ctx.Response.Close();
            }
            catch (Exception)
            {
                // the client has gone away
            }
        }

        private (int, JsonNode?) Route(string method, string path, NameValueCollection query, string? auth, string body)
        {
            if (method == "POST" && path.Equals("Token", StringComparison.OrdinalIgnoreCase))
            {
                return Login(ParseForm(body));
            }

            var user = auth is not null && auth.StartsWith("Bearer ", StringComparison.OrdinalIgnoreCase)
                && tokens.TryGetValue(auth.Substring(7).Trim(), out var tkn) && tkn.Expires > DateTime.UtcNow ? tkn.User : null;
            if (user is null)
            {
                return (401, Content("Unauthorized", null, "Kein gültiges Token."));
            }

            var parts = path.Split('/');
            switch (method, parts.Length > 1 ? parts[1].ToLowerInvariant() : "")
            {
                case ("GET", "config") when parts.Length == 2:
                    return (200, Content("Success", seed["config"]?.DeepClone()));
                case ("GET", "config") when parts.Length == 3 && parts[2].Equals("userContext", StringComparison.OrdinalIgnoreCase):
                    return (200, Content("Success", new JsonObject
                    {
                        ["userName"] = (string?)user["user"],
                        ["type"] = (string?)user["type"],
                        ["accessRights"] = user["accessRights"]?.DeepClone(),
                        ["options"] = user["options"]?.DeepClone(),
                        ["isAdmin"] = (bool?)user["isAdmin"] ?? false,
                    }));
                case ("GET", "search") when parts.Length >= 3 && parts[2].Equals("Person", StringComparison.OrdinalIgnoreCase):
                    return Search(user, parts.Length > 3 ? parts[3].ToLowerInvariant() : "", query);
                case (_, "master") when parts.Length >= 3 && kinds.ContainsKey(parts[2].ToLowerInvariant()):
                    return Master(user, method, parts[2].ToLowerInvariant(), parts.Length > 3 ? parts[3] : "", body);
            }
            return (404, Content("NotFound", null, $"Unbekannte Route {method} {path}"));
        }

        private (int, JsonNode?) Login(Dictionary<string, string> form)
        {
            if (!form.TryGetValue("grant_type", out var grant) || grant != "password")
            {
                return (400, new JsonObject { ["error"] = "unsupported_grant_type" });
            }
            form.TryGetValue("username", out var name);
            form.TryGetValue("password", out var password);
            var user = Objects(seed["users"]).FirstOrDefault(u => string.Equals((string?)u["user"], name, StringComparison.OrdinalIgnoreCase)
                && (string?)u["password"] == password);
            if (user is null)
            {
                return (400, new JsonObject { ["error"] = "invalid_grant", ["error_description"] = "Benutzer oder Passwort ist falsch." });
            }
            var lifetime = (int?)seed["tokenLifetimeSeconds"] ?? 3600;
            var token = Guid.NewGuid().ToString("N");
            tokens[token] = (user, DateTime.UtcNow.AddSeconds(lifetime));
            return (200, new JsonObject { ["access_token"] = token, ["token_type"] = "bearer", ["expires_in"] = lifetime });
        }

        // ---------- search ----------

        private (int, JsonNode?) Search(JsonObject user, string by, NameValueCollection q)
        {
            var kindsWanted = new List<string>();
            if (by != "" || !string.Equals(q["includeCustomers"], "false", StringComparison.OrdinalIgnoreCase))
                kindsWanted.Add("customer");
            if (by != "" || string.Equals(q["includeSuppliers"], "true", StringComparison.OrdinalIgnoreCase))
                kindsWanted.Add("supplier");
            var allowed = kindsWanted.Where(k => HasRight(user, "master/" + k, "search")).ToList();
            if (allowed.Count == 0)
            {
                return (403, null);
            }

            Func<JsonObject, JsonObject?, bool> match;
            string mode = q["contactSearchMode"] ?? "a";
            if (by == "byphone")
            {
                var digits = Digits(q["telNo"]).TrimStart('0');
                match = (p, c) => digits.Length > 0 && (c is null
                    ? Digits(Str(p, "telephone")).EndsWith(digits) || Digits(Str(p, "fax")).EndsWith(digits)
                    : Digits(Str(c, "telephone")).EndsWith(digits));
            }
            else if (by == "bymail")
            {
                var addr = (q["addr"] ?? "").Trim();
                var domainOnly = q["mode"] == "d";
                if (domainOnly)
                    addr = addr.Substring(addr.IndexOf('@') + 1);
                match = (p, c) =>
                {
                    var mail = Str(c ?? p, "email");
                    return addr.Length > 0 && (domainOnly
                        ? mail.EndsWith("@" + addr, StringComparison.OrdinalIgnoreCase)
                        : mail.Equals(addr, StringComparison.OrdinalIgnoreCase));
                };
            }
            else if (by == "")
            {
                var term = q["s"] ?? "";
                var type = q["q"] ?? "c";
                var fields = new List<(string Field, string Type, string Term)>();
                for (int i = 0; q[$"f[{i}][n]"] is { } field; i++)
                {
                    fields.Add((field, q[$"f[{i}][q]"] ?? "c", q[$"f[{i}][s]"] ?? ""));
                }
                match = (p, c) =>
                    (term == "" || (c is null
                        ? new[] { "sortName", "name1", "name2" }.Any(n => Matches(Str(p, n), term, type))
                        : Matches(Str(c, "name"), term, type)))
                    && fields.All(f => f.Term == "" || Matches(Str(p, f.Field), f.Term, f.Type));
            }
            else
            {
                return (404, null);
            }

            var items = new JsonArray();
            foreach (var kind in allowed)
            {
                foreach (var p in persons[kind])
                {
                    var code = kinds[kind];
                    var id = (int)p["id"]!;
                    if (mode != "c" && match(p, null))
                    {
                        items.Add(Entry(p, kind, null, $"{code}-{id}"));
                    }
                    if (mode != "p")
                    {
                        foreach (var c in contacts.Where(c => (string?)c["personType"] == code && (int?)c["personCode"] == id && match(p, c)))
                        {
                            items.Add(Entry(p, kind, c, new JsonObject { ["personType"] = code, ["personCode"] = id, ["contactCode"] = (int?)c["contactCode"] }));
                        }
                    }
                }
            }
            var total = items.Count;
            var max = int.TryParse(q["maxResults"], out var m) ? m : 50;
            while (items.Count > max)
            {
                items.RemoveAt(items.Count - 1);
            }
            return (200, new JsonObject { ["items"] = items, ["totalCount"] = total });
        }

        private static JsonObject Entry(JsonObject p, string kind, JsonObject? contact, JsonNode reference)
        {
            var person = new JsonObject { ["personType"] = kinds[kind] };
            foreach (var n in new[] { "id", "sortName", "name1", "name2", "street", "postCode1", "postCode2", "cityCode1", "cityCode2", "telephone", "fax", "email", "internet", "languageCode" })
            {
                if (p.TryGetPropertyValue(n, out var v))
                    person[n] = v?.DeepClone();
            }
            return new JsonObject { ["reference"] = reference, ["person"] = person, ["contact"] = contact?.DeepClone() };
        }

        private static bool Matches(string value, string term, string type) => type switch
        {
            "s" => value.StartsWith(term, StringComparison.CurrentCultureIgnoreCase),
            "e" => value.EndsWith(term, StringComparison.CurrentCultureIgnoreCase),
            "x" => value.Equals(term, StringComparison.CurrentCultureIgnoreCase),
            _ => value.IndexOf(term, StringComparison.CurrentCultureIgnoreCase) >= 0,
        };

        // ---------- master data ----------

        private (int, JsonNode?) Master(JsonObject user, string method, string kind, string idPart, string body)
        {
            var list = persons[kind];
            var needed = method == "GET" ? "read" : "write";
            if (!HasRight(user, "master/" + kind, needed))
            {
                return (403, Content("Forbidden", null, $"Kein Recht '{needed}' auf master/{kind}."));
            }
            int.TryParse(idPart, out var id);
            var existing = list.FirstOrDefault(p => (int?)p["id"] == id);

            switch (method)
            {
                case "GET":
                case "DELETE":
                    if (existing is null)
                        return (404, Content("NotFound", null));
                    if (method == "DELETE")
                    {
                        list.Remove(existing);
                        contacts.RemoveAll(c => (string?)c["personType"] == kinds[kind] && (int?)c["personCode"] == id);
                    }
                    return (200, Content("Success", new JsonObject { [kind] = existing.DeepClone() }));

                case "PUT":
                case "POST":
                    var record = (JsonNode.Parse(body) as JsonObject)?[kind] as JsonObject;
                    if (record is null)
                        return (400, Content("BadRequest", null, $"Der Inhalt enthält kein Objekt '{kind}'."));
                    var bodyId = (int?)record["id"] ?? 0;
                    if (method == "POST" ? idPart != "" || bodyId != 0 : bodyId != id)
                        return (400, Content("BadRequest", null, "Die Id im Pfad und im Inhalt passen nicht zusammen."));
                    if (method == "PUT" && existing is null)
                        return (404, Content("NotFound", null));
                    var errors = Validate(kind, record);
                    if (errors.Count > 0)
                        return (400, new JsonObject { ["status"] = "Invalid", ["data"] = null, ["messages"] = errors });
                    var stored = (JsonObject)record.DeepClone();
                    if (method == "POST")
                    {
                        stored["id"] = list.Select(p => (int)p["id"]!).DefaultIfEmpty(0).Max() + 1;
                        list.Add(stored);
                    }
                    else
                    {
                        list[list.IndexOf(existing!)] = stored;
                    }
                    return (200, Content("Success", new JsonObject { [kind] = stored.DeepClone() }));
            }
            return (405, Content("BadRequest", null));
        }

        /// <summary>Name1 is required; Name1/Name2 at most 50, SortName at most 25 characters.</summary>
        private static JsonArray Validate(string kind, JsonObject record)
        {
            var errors = new JsonArray();
            void check(string field, bool ok, string message)
            {
                if (!ok)
                    errors.Add(new JsonObject { ["key"] = kind + "." + field, ["value"] = new JsonArray(new JsonObject { ["errorMessage"] = message }) });
            }
            check("name1", Str(record, "name1").Trim() != "", "Name 1 muss angegeben werden.");
            check("name1", Str(record, "name1").Length <= 50, "Name 1 darf höchstens 50 Zeichen lang sein.");
            check("name2", Str(record, "name2").Length <= 50, "Name 2 darf höchstens 50 Zeichen lang sein.");
            check("sortName", Str(record, "sortName").Length <= 25, "Der Suchname darf höchstens 25 Zeichen lang sein.");
            return errors;
        }

        // ---------- helpers ----------

        /// <summary>
        /// Walks "a/b/c" → "a/b" → "a" → "." until a right entry is found, as the client's CheckAccess does.
        /// </summary>
        private static bool HasRight(JsonObject user, string target, string right)
        {
            var rights = Objects(user["accessRights"]);
            while (true)
            {
                var entry = rights.FirstOrDefault(r => string.Equals((string?)r["key"], target, StringComparison.OrdinalIgnoreCase))?["value"];
                if (entry is not null)
                    return ((bool?)entry["any"] ?? false) && ((bool?)entry[right] ?? false);
                if (target == ".")
                    return false;
                var ix = target.LastIndexOf('/');
                target = ix == -1 ? "." : target.Substring(0, ix);
            }
        }

        private static JsonObject Content(string status, JsonNode? data, string? message = null)
        {
            var messages = new JsonArray();
            if (message is not null)
                messages.Add(new JsonObject { ["key"] = "", ["value"] = new JsonArray(new JsonObject { ["errorMessage"] = message }) });
            return new JsonObject { ["status"] = status, ["data"] = data, ["messages"] = messages };
        }

        private static List<JsonObject> Objects(JsonNode? node) => node?.AsArray().OfType<JsonObject>().ToList() ?? new List<JsonObject>();

        private static string Str(JsonObject o, string name)
        {
            var pair = o.FirstOrDefault(p => string.Equals(p.Key, name, StringComparison.OrdinalIgnoreCase));
            return pair.Value is JsonValue v && v.TryGetValue<string>(out var s) ? s : pair.Value?.ToJsonString() ?? "";
        }

        private static string Digits(string? s) => new string((s ?? "").Where(char.IsDigit).ToArray());

        private static Dictionary<string, string> ParseForm(string body)
        {
            var res = new Dictionary<string, string>();
            foreach (var pair in body.Split(new[] { '&' }, StringSplitOptions.RemoveEmptyEntries))
            {
                var ix = pair.IndexOf('=');
                string dec(string s) => Uri.UnescapeDataString(s.Replace('+', ' '));
                res[dec(ix < 0 ? pair : pair.Substring(0, ix))] = ix < 0 ? "" : dec(pair.Substring(ix + 1));
            }
            return res;
        }
    }
}
