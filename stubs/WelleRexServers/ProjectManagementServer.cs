// Stand-in for the DRARODOR project-management web API (the board the WelleRex add-in attaches mails to):
// token login, row groups, rows, new rows and attachment upload, keeping its boards, tokens and uploaded files
// in a data folder (pm_state.json, attachments/<rowId>/<file>).
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Net;
using System.Text;
using System.Text.RegularExpressions;
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;

namespace WelleRexServers
{
    /// <summary>
    /// Keeps the whole board in one PmState, loaded from pm_state.json in the constructor and
    /// rewritten by Save after each new row or upload. Each request is handled under one lock. A
    /// POST to the login route checks the user list and issues a random token with an expiry. A
    /// route under api/projectManagement first needs a valid Bearer token, and an expired one is
    /// dropped when presented. It then lists the scope's row groups with freshly counted rows,
    /// lists or adds rows, or stores the part named file in the row's attachment folder. Replies
    /// are camel-case JSON, and errors carry a message field.
    /// </summary>
    public class PmUser
    {
        public string UserName { get; set; }
        public string Password { get; set; }
    }

    public class PmGroupUser
    {
        public int Id { get; set; }
        public int ScopeId { get; set; }
        public string GroupName { get; set; }
        public int LineNo { get; set; }
        public string User { get; set; }
        public string ChangedBy { get; set; }
        public DateTime ChangeDate { get; set; }
        public DateTime CreationDate { get; set; }
    }

    public class PmRowGroup
    {
        public int ScopeId { get; set; } = 1;
        public string Name { get; set; }
        public string Title { get; set; }
        public bool IsBuiltin { get; set; }
        public int Index { get; set; }
        public string ColorId { get; set; } = "C1";
        public bool IsCollapsed { get; set; }
        public bool IsVisible { get; set; } = true;
        public string ChangedBy { get; set; }
        public DateTime ChangeDate { get; set; } = DateTime.Now;
        public DateTime CreationDate { get; set; } = DateTime.Now;
        public int RowCount { get; set; }
        public List<PmGroupUser> Users { get; set; } = new List<PmGroupUser>();
    }

    public class PmRow
    {
        public int Id { get; set; }
        public int ScopeId { get; set; } = 1;
        public Dictionary<string, string> Values { get; set; } = new Dictionary<string, string>();
        public List<string> Attachments { get; set; } = new List<string>();
    }

    public class PmState
    {
        public List<PmUser> Users { get; set; } = new List<PmUser>();
        public List<PmRowGroup> RowGroups { get; set; } = new List<PmRowGroup>();
        public List<PmRow> Rows { get; set; } = new List<PmRow>();
        public int NextRowId { get; set; } = 1;
    }

    /// <summary>
    /// Serves api/token/authenticate, api/projectManagement/{scope}/rowGroup, .../row (GET, POST) and
    /// .../Attachment/{rowId}/Upload. Tokens live TokenLifetime; an unknown or expired token gets 401.
    /// </summary>
    public class ProjectManagementServer : HttpStandInBase
    {
        private readonly object m_lock = new object();
        private readonly string m_dataFolder;
        private readonly Dictionary<string, (string user, DateTime validUntil)> m_tokens = new Dictionary<string, (string, DateTime)>();

        public PmState State { get; private set; }
        public TimeSpan TokenLifetime { get; set; } = TimeSpan.FromMinutes(30);
        /// <summary>Number of successful logins so far.</summary>
        public int LoginCount { get; private set; }

        public ProjectManagementServer(string dataFolder)
        {
            m_dataFolder = dataFolder;
            Directory.CreateDirectory(dataFolder);
            var statePath = Path.Combine(dataFolder, "pm_state.json");
            State = File.Exists(statePath) ? JsonConvert.DeserializeObject<PmState>(File.ReadAllText(statePath)) : new PmState();
        }

        public string AttachmentFolder(int rowId) => Path.Combine(m_dataFolder, "attachments", rowId.ToString());

        public void Save()
        {
            lock (m_lock)
                File.WriteAllText(Path.Combine(m_dataFolder, "pm_state.json"), JsonConvert.SerializeObject(State, Formatting.Indented));
        }

        private static readonly Regex s_route = new Regex(@"^/api/projectManagement/(\d+)/(rowGroup|row|Attachment/(\d+)/Upload)/?$", RegexOptions.IgnoreCase);

        protected override (int status, string json) Handle(HttpListenerRequest request, byte[] body)
        {
            var path = request.Url.AbsolutePath;
            lock (m_lock)
            {
                if (request.HttpMethod == "POST" && path.Equals("/api/token/authenticate", StringComparison.OrdinalIgnoreCase))
                    return Authenticate(body);

                var m = s_route.Match(path);
                if (!m.Success) return (404, Error("not found"));

                var user = CheckToken(request.Headers["Authorization"]);
                if (user == null) return (401, Error("unauthorized"));

                var scope = int.Parse(m.Groups[1].Value);
                var what = m.Groups[2].Value.ToLowerInvariant();
                if (what == "rowgroup" && request.HttpMethod == "GET")
                {
                    var groups = State.RowGroups.Where(g => g.ScopeId == scope).ToList();
                    foreach (var g in groups)
                        g.RowCount = State.Rows.Count(r => r.ScopeId == scope && r.Values.TryGetValue("groupId", out var gid) && string.Equals(gid, g.Name, StringComparison.OrdinalIgnoreCase));
                    return (200, Json(groups));
                }
                if (what == "row" && request.HttpMethod == "GET")
                    return (200, Json(State.Rows.Where(r => r.ScopeId == scope).Select(RowJson)));
                if (what == "row" && request.HttpMethod == "POST")
                    return CreateRow(scope, user, body);
                if (m.Groups[3].Success && request.HttpMethod == "POST")
                    return Upload(scope, int.Parse(m.Groups[3].Value), request.ContentType, body);
                return (405, Error("method not allowed"));
            }
        }

        private (int, string) Authenticate(byte[] body)
        {
            JObject login;
            try { login = JObject.Parse(Encoding.UTF8.GetString(body)); }
            catch (JsonException) { return (400, Error("invalid request")); }
            var name = (string)login["username"];
            var password = (string)login["password"];
            var known = State.Users.FirstOrDefault(u => string.Equals(u.UserName, name, StringComparison.OrdinalIgnoreCase));
            if (known == null || known.Password != password) return (400, Error("Benutzer oder Passwort falsch"));
            var token = Guid.NewGuid().ToString("N");
            m_tokens[token] = (known.UserName, DateTime.UtcNow + TokenLifetime);
            LoginCount++;
            return (200, Json(new { token }));
        }

        private string CheckToken(string authorization)
        {
            if (authorization == null || !authorization.StartsWith("Bearer ", StringComparison.OrdinalIgnoreCase)) return null;
            var token = authorization.Substring(7).Trim();
            if (!m_tokens.TryGetValue(token, out var entry)) return null;
            if (entry.validUntil < DateTime.UtcNow)
            {
                m_tokens.Remove(token);
                return null;
            }
            return entry.user;
        }

        private (int, string) CreateRow(int scope, string user, byte[] body)
        {
            List<KeyValuePair<string, string>> pairs;
            try { pairs = JsonConvert.DeserializeObject<List<KeyValuePair<string, string>>>(Encoding.UTF8.GetString(body)); }
            catch (JsonException) { return (400, Error("invalid row data")); }
            var row = new PmRow { ScopeId = scope };
            foreach (var p in pairs ?? new List<KeyValuePair<string, string>>())
                if (p.Key != null) row.Values[p.Key] = p.Value;
            if (!row.Values.TryGetValue("groupId", out var groupId) || !State.RowGroups.Any(g => g.ScopeId == scope && string.Equals(g.Name, groupId, StringComparison.OrdinalIgnoreCase)))
                return (400, Error("unknown groupId"));
            if (!row.Values.TryGetValue("subject", out var subject) || string.IsNullOrWhiteSpace(subject))
                return (400, Error("subject missing"));
            if (!row.Values.ContainsKey("user")) row.Values["user"] = user;
            row.Id = State.NextRowId++;
            State.Rows.Add(row);
            Save();
            return (201, Json(new { data = RowJson(row) }));
        }

        private (int, string) Upload(int scope, int rowId, string contentType, byte[] body)
        {
            var row = State.Rows.FirstOrDefault(r => r.Id == rowId && r.ScopeId == scope);
            if (row == null) return (404, Error("row not found"));
            var part = MultipartReader.ReadPart(contentType, body, "file");
            if (part == null) return (400, Error("no file part"));
            var fileName = Path.GetFileName(part.Value.fileName);
            if (string.IsNullOrEmpty(fileName) || fileName.IndexOfAny(Path.GetInvalidFileNameChars()) >= 0) fileName = "upload.msg";
            var folder = AttachmentFolder(rowId);
            Directory.CreateDirectory(folder);
            File.WriteAllBytes(Path.Combine(folder, fileName), part.Value.data);
            row.Attachments.Add(fileName);
            Save();
            return (200, Json(new { data = new { rowId, fileName, size = part.Value.data.Length } }));
        }

        private static object RowJson(PmRow r) => new { id = r.Id, values = r.Values };

        private static string Json(object o) => JsonConvert.SerializeObject(o, new JsonSerializerSettings { ContractResolver = new Newtonsoft.Json.Serialization.DefaultContractResolver { NamingStrategy = new Newtonsoft.Json.Serialization.CamelCaseNamingStrategy() } });

        private static string Error(string message) => Json(new { message });
    }
}
