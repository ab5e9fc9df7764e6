// Stand-in for the Outlook message store (Microsoft.Office.Interop.Outlook): a plain folder on disk.
//
// Layout of a store folder:
//   Inbox/, Sent Items/, Drafts/, Deleted Items/, Outbox/   default folders (made when missing); any other
//                                                            subfolder (nested too) is a mail folder as well
//   <folder>/<id>.mail.xml                                   one mail; <id> is its EntryID
//   <folder>/<id>.files/                                     its attachments, as plain files
//   accounts.txt                                             accounts, one `Display Name <address>` a line
//   categories.txt                                           master category list, one `name;color` a line
// A mail file (all elements optional, to/cc/bcc/property/attachment repeat):
//   <mail>
//     <from name="Anna Muster" address="anna@kunde.example" />   (type="EX" smtp="…" for an Exchange sender)
//     <to name="Vertrieb" address="vertrieb@firma.example" />      (<cc …/>, <bcc …/> alike)
//     <subject>…</subject>
//     <sent>2026-12-01T10:15:00</sent> <received>2026-12-01T10:16:00</received>   (no <sent>: not sent yet)
//     <categories>A, B</categories> <flag>Follow up</flag>
//     <property name="X" type="olInteger">1</property>            (types: olText, olInteger, olNumber, olYesNo, olDateTime)
//     <attachment file="order.pdf" />                              (file in <id>.files/; contentId="…" for inline images)
//     <body>plain text</body>  <html><![CDATA[<html>…</html>]]></html>
//   </mail>
// MailItem.SaveAs(path, olMSG) writes the same format into one file, attachments inline as base64
// (<attachment file="x.pdf">BASE64</attachment>); CreateItemFromTemplate/OpenSharedItem read it back.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Text;
using System.Xml.Linq;

namespace Microsoft.Office.Interop.Outlook
{
    public class MailStore
    {
        internal const string MailExt = ".mail.xml";
        internal const string FilesExt = ".files";
        internal readonly object Sync = new object();
        private readonly Dictionary<string, MAPIFolder> _folders = new Dictionary<string, MAPIFolder>(StringComparer.OrdinalIgnoreCase);
        private readonly Dictionary<string, (MailItem Mail, DateTime Stamp)> _mails = new Dictionary<string, (MailItem, DateTime)>(StringComparer.OrdinalIgnoreCase);

        /// <summary>
        /// Default folders get these English names whatever the locale, whereas Outlook names them
        /// in the profile's language.
        /// </summary>
        private static readonly Dictionary<OlDefaultFolders, string> DefaultNames = new Dictionary<OlDefaultFolders, string>
        {
            { OlDefaultFolders.olFolderInbox, "Inbox" },
            { OlDefaultFolders.olFolderSentMail, "Sent Items" },
            { OlDefaultFolders.olFolderDrafts, "Drafts" },
            { OlDefaultFolders.olFolderDeletedItems, "Deleted Items" },
            { OlDefaultFolders.olFolderOutbox, "Outbox" },
        };

        internal MailStore(string root, Application app)
        {
            Root = Path.GetFullPath(root);
            Application = app;
            foreach (var n in DefaultNames.Values) Directory.CreateDirectory(Path.Combine(Root, n));
        }

        public string Root { get; }
        internal Application Application { get; }
        public string Name => Path.GetFileName(Root.TrimEnd(Path.DirectorySeparatorChar));
        internal MAPIFolder RootFolder => GetFolder("");

        /// <summary>
        /// Only the five kinds in DefaultNames are known, and any other value throws
        /// KeyNotFoundException. Outlook also returns folders such as the calendar or contacts.
        /// </summary>
        public MAPIFolder GetDefaultFolder(OlDefaultFolders kind) => GetFolder(DefaultNames[kind]);

        /// <summary>The folder at a path relative to the store root ('/' or '\' separated).</summary>
        public MAPIFolder GetFolder(string relativePath)
        {
            relativePath = (relativePath ?? "").Replace('\\', '/').Trim('/');
            lock (Sync)
            {
                if (!_folders.TryGetValue(relativePath, out var f))
                {
                    if (!Directory.Exists(Path.Combine(Root, relativePath))) return null;
                    f = new MAPIFolder(this, relativePath);
                    _folders[relativePath] = f;
                }
                return f;
            }
        }

        internal IEnumerable<MAPIFolder> AllFolders()
        {
            var stack = new Stack<MAPIFolder>();
            stack.Push(RootFolder);
            while (stack.Count > 0)
            {
                var f = stack.Pop();
                if (f.RelativePath != "") yield return f;
                foreach (MAPIFolder sub in f.Folders) stack.Push(sub);
            }
        }

        /// <summary>The mail with this EntryID, anywhere in the store; null if there is none.</summary>
        public MailItem FindMail(string entryId)
        {
            if (string.IsNullOrEmpty(entryId)) return null;
            lock (Sync)
            {
                if (_mails.TryGetValue(entryId, out var c) && c.Mail.Parent is MAPIFolder pf && File.Exists(pf.MailPath(entryId)))
                    return LoadMail(pf, entryId);
                foreach (var f in AllFolders())
                    if (File.Exists(f.MailPath(entryId))) return LoadMail(f, entryId);
            }
            return null;
        }

        /// <summary>The (cached) item of a mail file; re-read when the file changed on disk.</summary>
        internal MailItem LoadMail(MAPIFolder folder, string entryId)
        {
            lock (Sync)
            {
                var path = folder.MailPath(entryId);
                var stamp = File.GetLastWriteTimeUtc(path);
                if (_mails.TryGetValue(entryId, out var c) && c.Mail.Parent == folder && c.Stamp == stamp) return c.Mail;
                var mail = c.Mail != null && c.Mail.Parent == folder ? c.Mail : new MailItem(Application);
                mail.Attach(folder, entryId);
                ReadInto(mail, XDocument.Load(path).Root, Path.Combine(folder.DirectoryPath, entryId + FilesExt));
                mail.Saved = true;
                _mails[entryId] = (mail, stamp);
                return mail;
            }
        }

        internal void Remember(MailItem mail)
        {
            var path = ((MAPIFolder)mail.Parent).MailPath(mail.EntryID);
            _mails[mail.EntryID] = (mail, File.GetLastWriteTimeUtc(path));
        }

        internal void Forget(string entryId) { lock (Sync) _mails.Remove(entryId); }

        internal MailItem ReadMailFile(string path)
        {
            var mail = new MailItem(Application);
            ReadInto(mail, XDocument.Load(path).Root, null);
            mail.Saved = true;
            return mail;
        }

        internal void WriteMail(MailItem mail, string mailPath, string filesDir)
        {
            var doc = new XDocument(ToXml(mail, filesDir == null));
            doc.Save(mailPath);
            if (filesDir == null) return;
            if (Directory.Exists(filesDir))
                foreach (var f in Directory.GetFiles(filesDir))
                    if (!mail.Attachments.Cast<Attachment>().Any(a => string.Equals(a.FileName, Path.GetFileName(f), StringComparison.OrdinalIgnoreCase)))
                        File.Delete(f);
            if (mail.Attachments.Count > 0) Directory.CreateDirectory(filesDir);
            foreach (Attachment a in mail.Attachments) File.WriteAllBytes(Path.Combine(filesDir, a.FileName), a.Data);
            if (Directory.Exists(filesDir) && !Directory.EnumerateFileSystemEntries(filesDir).Any()) Directory.Delete(filesDir);
        }

        private static XElement Addr(string tag, Recipient r)
        {
            var e = new XElement(tag, new XAttribute("name", r.Name ?? ""), new XAttribute("address", r.Address ?? ""));
            if (r.AddressEntry.Type == "EX") e.Add(new XAttribute("type", "EX"), new XAttribute("smtp", r.AddressEntry.Smtp ?? ""));
            return e;
        }

        private static XElement ToXml(MailItem m, bool inlineAttachments)
        {
            var x = new XElement("mail");
            if (m.SenderEntry != null) x.Add(Addr("from", m.SenderEntry));
            foreach (Recipient r in m.Recipients)
                x.Add(Addr(r.Type == (int)OlMailRecipientType.olCC ? "cc" : r.Type == (int)OlMailRecipientType.olBCC ? "bcc" : "to", r));
            x.Add(new XElement("subject", m.Subject ?? ""));
            if (m.Sent) x.Add(new XElement("sent", m.SentOn.ToString("s", CultureInfo.InvariantCulture)));
            if (m.HasReceivedTime) x.Add(new XElement("received", m.ReceivedTime.ToString("s", CultureInfo.InvariantCulture)));
            if (!string.IsNullOrEmpty(m.Categories)) x.Add(new XElement("categories", m.Categories));
            if (!string.IsNullOrEmpty(m.FlagRequest)) x.Add(new XElement("flag", m.FlagRequest));
            foreach (UserProperty p in m.UserProperties)
                x.Add(new XElement("property", new XAttribute("name", p.Name), new XAttribute("type", p.Type.ToString()),
                    Convert.ToString(p.Value, CultureInfo.InvariantCulture)));
            foreach (Attachment a in m.Attachments)
            {
                var e = new XElement("attachment", new XAttribute("file", a.FileName));
                if (a.DisplayName != a.FileName) e.Add(new XAttribute("name", a.DisplayName));
                if (!string.IsNullOrEmpty(a.ContentId)) e.Add(new XAttribute("contentId", a.ContentId));
                if (inlineAttachments) e.Add(Convert.ToBase64String(a.Data));
                x.Add(e);
            }
            if (m.RawBody != null) x.Add(new XElement("body", m.RawBody));
            if (m.RawHtml != null) x.Add(new XElement("html", new XCData(m.RawHtml)));
            return x;
        }

        private void ReadInto(MailItem m, XElement x, string filesDir)
        {
            Recipient R(XElement e, OlMailRecipientType t)
            {
                var r = new Recipient(Application, (string)e.Attribute("name"), (string)e.Attribute("address"), t);
                if ((string)e.Attribute("type") == "EX") r.AddressEntry.MakeExchange((string)e.Attribute("smtp"));
                return r;
            }
            var from = x.Element("from");
            var recipients = x.Elements().Where(e => e.Name == "to" || e.Name == "cc" || e.Name == "bcc")
                .Select(e => R(e, e.Name == "cc" ? OlMailRecipientType.olCC : e.Name == "bcc" ? OlMailRecipientType.olBCC : OlMailRecipientType.olTo));
            DateTime? D(string n) => x.Element(n) == null ? (DateTime?)null : DateTime.Parse(x.Element(n).Value, CultureInfo.InvariantCulture);
            var props = x.Elements("property").Select(e =>
            {
                var type = (OlUserPropertyType)Enum.Parse(typeof(OlUserPropertyType), (string)e.Attribute("type") ?? "olText");
                return new UserProperty(m, (string)e.Attribute("name"), type, UserProperty.Parse(e.Value, type));
            });
            var atts = x.Elements("attachment").Select(e =>
            {
                var file = (string)e.Attribute("file");
                var data = e.Value.Trim().Length > 0 ? Convert.FromBase64String(e.Value.Trim())
                    : File.ReadAllBytes(Path.Combine(filesDir ?? "", file));
                return new Attachment(m, file, (string)e.Attribute("name") ?? file, data, (string)e.Attribute("contentId"));
            });
            m.Load(from == null ? null : R(from, OlMailRecipientType.olOriginator), recipients.ToList(), (string)x.Element("subject"),
                D("sent"), D("received"), (string)x.Element("categories"), (string)x.Element("flag"), props.ToList(), atts.ToList(),
                (string)x.Element("body"), (string)x.Element("html"));
        }

        internal List<(string, string)> ReadAccounts()
        {
            var file = Path.Combine(Root, "accounts.txt");
            var list = File.Exists(file)
                ? File.ReadAllLines(file).Where(l => l.Trim().Length > 0).Select(l => { var r = Recipient.Parse(null, l.Trim(), OlMailRecipientType.olOriginator); return (r.Name, r.Address); }).ToList()
                : new List<(string, string)>();
            // With no account lines, the stub makes up one account from the system user name, so
            // Accounts is never empty and Accounts.Default always works. Outlook can report zero
            // accounts.
            if (list.Count == 0) list.Add((Environment.UserName, Environment.UserName + "@localhost"));
            return list;
        }

        internal List<(string, OlCategoryColor)> ReadCategories()
        {
            var file = Path.Combine(Root, "categories.txt");
            if (!File.Exists(file)) return new List<(string, OlCategoryColor)>();
            return File.ReadAllLines(file).Where(l => l.Trim().Length > 0).Select(l =>
            {
                var p = l.Split(';');
                return (p[0].Trim(), p.Length > 1 && int.TryParse(p[1], out int c) ? (OlCategoryColor)c : OlCategoryColor.olCategoryColorNone);
            }).ToList();
        }

        internal void AddCategory(string name, OlCategoryColor color)
            => File.AppendAllText(Path.Combine(Root, "categories.txt"), name + ";" + (int)color + Environment.NewLine, Encoding.UTF8);

        internal void RemoveCategory(string name)
        {
            var file = Path.Combine(Root, "categories.txt");
            File.WriteAllLines(file, File.ReadAllLines(file).Where(l => !string.Equals(l.Split(';')[0].Trim(), name, StringComparison.OrdinalIgnoreCase)), Encoding.UTF8);
        }
    }
}
