// Stand-in for the machine translation service the add-in calls at v2/translate (form post with auth_key, text,
// source_lang, target_lang; reply {"translations":[{"detected_source_language","text"}]}). It translates from its
// own glossary (data folder files glossary_<lang>.txt, lines "German=Translation"): a whole text first, else word
// by word, leaving unknown words as they are.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Net;
using System.Text;
using System.Text.RegularExpressions;
using Newtonsoft.Json;

namespace WelleRexServers
{
    public class TranslationServer : HttpStandInBase
    {
        private readonly object m_lock = new object();
        private readonly Dictionary<string, Dictionary<string, string>> m_glossary = new Dictionary<string, Dictionary<string, string>>(StringComparer.OrdinalIgnoreCase);

        /// <summary>Number of texts translated so far.</summary>
        public int RequestCount { get; private set; }

        public TranslationServer(string dataFolder = null)
        {
            if (dataFolder == null || !Directory.Exists(dataFolder)) return;
            foreach (var file in Directory.GetFiles(dataFolder, "glossary_*.txt"))
            {
                var lang = Path.GetFileNameWithoutExtension(file).Substring("glossary_".Length);
                foreach (var line in File.ReadAllLines(file, Encoding.UTF8))
                {
                    var i = line.IndexOf('=');
                    if (i > 0) AddTerm(lang, line.Substring(0, i), line.Substring(i + 1));
                }
            }
        }

        public void AddTerm(string targetLanguage, string german, string translation)
        {
            lock (m_lock)
            {
                if (!m_glossary.TryGetValue(targetLanguage, out var terms))
                    m_glossary[targetLanguage] = terms = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);
                terms[german.Trim()] = translation.Trim();
            }
        }

        protected override (int status, string json) Handle(HttpListenerRequest request, byte[] body)
        {
            if (request.HttpMethod != "POST" || !request.Url.AbsolutePath.Equals("/v2/translate", StringComparison.OrdinalIgnoreCase))
                return (404, JsonConvert.SerializeObject(new { message = "not found" }));
            var form = ParseForm(Encoding.UTF8.GetString(body));
            var key = request.QueryString["auth_key"] ?? (form.TryGetValue("auth_key", out var k) ? k : null);
            // Any non-empty auth_key is accepted in this stub, unlike the real service, which
            // checks the key.
            if (string.IsNullOrEmpty(key)) return (403, JsonConvert.SerializeObject(new { message = "auth_key missing" }));
            if (!form.TryGetValue("text", out var text) || !form.TryGetValue("target_lang", out var target))
                return (400, JsonConvert.SerializeObject(new { message = "text or target_lang missing" }));
            form.TryGetValue("source_lang", out var source);
            string result;
            lock (m_lock)
            {
                RequestCount++;
                result = Translate(text, target);
            }
            // detected_source_language only echoes source_lang, or DE when none is sent, whereas
            // the real service detects the language from the text.
            return (200, JsonConvert.SerializeObject(new { translations = new[] { new { detected_source_language = (source ?? "DE").ToUpperInvariant(), text = result } } }));
        }

        private string Translate(string text, string target)
        {
            if (!m_glossary.TryGetValue(target, out var terms)) return text;
            if (terms.TryGetValue(text.Trim(), out var whole)) return whole;
            return Regex.Replace(text, @"[\p{L}\p{N}\-]+", m => terms.TryGetValue(m.Value, out var t) ? t : m.Value);
        }

        private static Dictionary<string, string> ParseForm(string body)
        {
            var res = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);
            foreach (var pair in body.Split('&').Where(p => p.Length > 0))
            {
                var i = pair.IndexOf('=');
                var name = Uri.UnescapeDataString((i < 0 ? pair : pair.Substring(0, i)).Replace('+', ' '));
                res[name] = i < 0 ? "" : Uri.UnescapeDataString(pair.Substring(i + 1).Replace('+', ' '));
            }
            return res;
        }
    }
}
