// Stand-in for Microsoft.Office.Interop.Outlook: folders, items, the mail item with its recipients, address
// entries, attachments and user properties. Everything reads and writes the MailStore on disk (MailStore.cs).
using System;
using System.Collections;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Net;
using System.Runtime.InteropServices;
using System.Text;
using System.Text.RegularExpressions;

namespace Microsoft.Office.Interop.Outlook
{
    public class MAPIFolder
    {
        private readonly MailStore _store;
        internal MAPIFolder(MailStore store, string relativePath)
        {
            _store = store;
            RelativePath = relativePath;
            Items = new Items(this);
            Folders = new Folders(this);
        }

        internal MailStore Store => _store;
        internal string RelativePath { get; }
        internal string DirectoryPath => Path.Combine(_store.Root, RelativePath.Replace('/', Path.DirectorySeparatorChar));
        internal string MailPath(string entryId) => Path.Combine(DirectoryPath, entryId + MailStore.MailExt);

        public Application Application => _store.Application;
        public string Name => RelativePath == "" ? _store.Name : RelativePath.Split('/').Last();
        public string FolderPath => "\\\\" + _store.Name + (RelativePath == "" ? "" : "\\" + RelativePath.Replace('/', '\\'));
        /// <summary>
        /// EntryID here is the folder's relative path, while Outlook gives an opaque hexadecimal
        /// identifier.
        /// </summary>
        public string EntryID => RelativePath;
        /// <summary>
        /// The root folder's Parent is null in this stub, whereas in Outlook a store's top folder
        /// has the NameSpace as its Parent.
        /// </summary>
        public object Parent => RelativePath == "" ? null : (object)_store.GetFolder(RelativePath.Contains('/') ? RelativePath.Substring(0, RelativePath.LastIndexOf('/')) : "");
        public Items Items { get; }
        public Folders Folders { get; }
        public override string ToString() => Name;
    }

    public class Folders : IEnumerable
    {
        private readonly MAPIFolder _owner;
        internal Folders(MAPIFolder owner) { _owner = owner; }

        private List<MAPIFolder> List => Directory.GetDirectories(_owner.DirectoryPath)
            .Where(d => !d.EndsWith(MailStore.FilesExt, StringComparison.OrdinalIgnoreCase))
            .OrderBy(d => d, StringComparer.OrdinalIgnoreCase)
            .Select(d => _owner.Store.GetFolder(Child(Path.GetFileName(d)))).ToList();

        private string Child(string name) => _owner.RelativePath == "" ? name : _owner.RelativePath + "/" + name;

        public int Count => List.Count;
        public MAPIFolder this[object Index] => Index is string s
            ? List.FirstOrDefault(f => string.Equals(f.Name, s, StringComparison.OrdinalIgnoreCase)) ?? throw new COMException("Ordner nicht gefunden: " + s)
            : List[Convert.ToInt32(Index) - 1];

        /// <summary>
        /// Type is ignored, so every new folder is a plain mail folder on disk; Outlook uses it to
        /// create a folder of the given item type, such as a calendar or contacts folder.
        /// </summary>
        public MAPIFolder Add(string Name, object Type = null)
        {
            var dir = Path.Combine(_owner.DirectoryPath, Name);
            if (Directory.Exists(dir)) throw new COMException("Der Ordner " + Name + " ist bereits vorhanden.");
            Directory.CreateDirectory(dir);
            return _owner.Store.GetFolder(Child(Name));
        }

        public IEnumerator GetEnumerator() => List.GetEnumerator();
    }

    /// <summary>The mails of a folder, 1-based, in the order of their time (sent or received) and file name.</summary>
    public class Items : IEnumerable
    {
        private readonly MAPIFolder _folder;
        internal Items(MAPIFolder folder) { _folder = folder; }

        public event ItemsEvents_ItemAddEventHandler ItemAdd;
        internal void RaiseItemAdd(MailItem item) => ItemAdd?.Invoke(item);
        /// <summary>Raised after a mail left the folder (moved or deleted).</summary>
        public event ItemsEvents_ItemRemoveEventHandler ItemRemove;
        internal void RaiseItemRemove() => ItemRemove?.Invoke();

        private List<MailItem> List
        {
            get
            {
                lock (_folder.Store.Sync)
                {
                    // The list is always sorted by received time (or sent time) and then by file
                    // name; Outlook's Items promise no particular order unless Sort is called.
                    return Directory.GetFiles(_folder.DirectoryPath, "*" + MailStore.MailExt)
                        .Select(f => Path.GetFileName(f)).Select(f => f.Substring(0, f.Length - MailStore.MailExt.Length))
                        .Select(id => _folder.Store.LoadMail(_folder, id))
                        .OrderBy(m => m.HasReceivedTime ? m.ReceivedTime : m.SentOn).ThenBy(m => m.EntryID, StringComparer.OrdinalIgnoreCase)
                        .ToList();
                }
            }
        }

        public int Count => List.Count;
        /// <summary>
        /// A subject with no matching mail gives null here, where Outlook throws. The Add method
        /// below likewise ignores Type and always returns a MailItem, while Outlook creates an item
        /// of the requested type.
        /// </summary>
        public object this[object Index] => Index is string s
            ? List.FirstOrDefault(m => m.Subject == s)
            : List[Convert.ToInt32(Index) - 1];

        /// <summary>A new, unsaved mail that Save puts into this folder.</summary>
        public object Add(object Type = null) => new MailItem(_folder.Application, _folder);

        public IEnumerator GetEnumerator() => List.GetEnumerator();
    }

    /// <summary>Display() of Outlook's _MailItem interface.</summary>
    public interface _MailItem
    {
        void Display(object Modal = null);
    }

    public class MailItem : _MailItem
    {
        internal static readonly DateTime NoDate = new DateTime(4501, 1, 1);
        private readonly List<Recipient> _recipients = new List<Recipient>();
        private readonly List<Attachment> _attachments = new List<Attachment>();
        private readonly List<UserProperty> _properties = new List<UserProperty>();
        private MAPIFolder _folder;
        private MAPIFolder _newFolder;
        private string _subject, _categories, _flag;
        private DateTime? _sentOn, _receivedTime;
        private MAPIFolder _saveSentFolder;
        private Account _sendUsing;

        internal MailItem(Application app, MAPIFolder targetFolder = null)
        {
            Application = app;
            _newFolder = targetFolder;
            Recipients = new Recipients(this, _recipients);
            Attachments = new Attachments(this, _attachments);
            UserProperties = new UserProperties(this, _properties);
            ItemProperties = new ItemProperties(this, _properties);
        }

        internal void Attach(MAPIFolder folder, string entryId)
        {
            _folder = folder;
            EntryID = entryId;
        }

        internal void Load(Recipient from, List<Recipient> recipients, string subject, DateTime? sent, DateTime? received,
            string categories, string flag, List<UserProperty> props, List<Attachment> atts, string body, string html)
        {
            SenderEntry = from;
            _recipients.Clear(); _recipients.AddRange(recipients);
            _subject = subject; _sentOn = sent; _receivedTime = received; _categories = categories; _flag = flag;
            _properties.Clear(); _properties.AddRange(props);
            _attachments.Clear(); _attachments.AddRange(atts);
            RawBody = body; RawHtml = html;
        }

        internal void MarkAsNewItem(MAPIFolder folder)
        {
            _folder = null; EntryID = ""; _newFolder = folder; _sentOn = null; _receivedTime = null; Saved = false;
        }

        internal void Changed() => Saved = false;

        public Application Application { get; }
        public NameSpace Session => Application.Session;
        public object Parent => _folder ?? _newFolder;
        public string EntryID { get; private set; } = "";
        public bool Saved { get; internal set; }
        public bool Sent => _sentOn.HasValue;
        public bool Submitted { get; private set; }

        public string Subject { get => _subject ?? ""; set { _subject = value; Changed(); } }
        public string Categories { get => _categories ?? ""; set { _categories = value; Changed(); } }
        public string FlagRequest { get => _flag ?? ""; set { _flag = value; Changed(); } }
        public DateTime SentOn => _sentOn ?? NoDate;
        public DateTime ReceivedTime => _receivedTime ?? _sentOn ?? NoDate;
        internal bool HasReceivedTime => _receivedTime.HasValue;

        // Body and HTMLBody: whichever was set last is kept; the other is derived from it.
        internal string RawBody { get; private set; }
        internal string RawHtml { get; private set; }
        /// <summary>
        /// Only a switch to HTML changes anything here; setting olFormatPlain or olFormatRichText
        /// is ignored, while Outlook converts the body to the new format.
        /// </summary>
        public OlBodyFormat BodyFormat { get => RawHtml != null ? OlBodyFormat.olFormatHTML : OlBodyFormat.olFormatPlain; set { if (value == OlBodyFormat.olFormatHTML && RawHtml == null) { RawHtml = TextToHtml(RawBody); RawBody = null; } } }
        public string Body { get => RawBody ?? HtmlToText(RawHtml); set { RawBody = value; RawHtml = null; Changed(); } }
        public string HTMLBody { get => RawHtml ?? TextToHtml(RawBody); set { RawHtml = value; RawBody = null; Changed(); } }

        internal void SetBodyFromEditor(string text)
        {
            if (RawHtml != null) RawHtml = TextToHtml(text); else RawBody = text;
            Changed();
        }

        internal static string TextToHtml(string text)
            => "<html><body>" + WebUtility.HtmlEncode(text ?? "").Replace("\r\n", "\n").Replace("\n", "<br>\r\n") + "</body></html>";

        internal static string HtmlToText(string html)
        {
            if (html == null) return "";
            var s = Regex.Replace(html, @"(?is)<(head|style|script)\b.*?</\1>", "");
            s = Regex.Replace(s, @"(?i)<br\s*/?>|</p>|</div>|</tr>|</h\d>|</li>", "\r\n");
            s = Regex.Replace(s, "<[^>]*>", "");
            return WebUtility.HtmlDecode(s).Trim();
        }

        // Sender
        internal Recipient SenderEntry { get; private set; }
        public AddressEntry Sender => SenderEntry?.AddressEntry;
        public string SenderName => SenderEntry?.Name ?? "";
        public string SenderEmailAddress => SenderEntry?.Address ?? "";
        public string SenderEmailType => SenderEntry == null ? "" : SenderEntry.AddressEntry.Type;
        public Account SendUsingAccount { get => _sendUsing; set { _sendUsing = value; Changed(); } }

        // Recipients
        public Recipients Recipients { get; }
        public string To { get => Names(OlMailRecipientType.olTo); set => SetNames(OlMailRecipientType.olTo, value); }
        public string CC { get => Names(OlMailRecipientType.olCC); set => SetNames(OlMailRecipientType.olCC, value); }
        public string BCC { get => Names(OlMailRecipientType.olBCC); set => SetNames(OlMailRecipientType.olBCC, value); }
        private string Names(OlMailRecipientType t) => string.Join("; ", _recipients.Where(r => r.Type == (int)t).Select(r => r.Name));
        private void SetNames(OlMailRecipientType t, string value)
        {
            _recipients.RemoveAll(r => r.Type == (int)t);
            foreach (var part in (value ?? "").Split(';', ',').Select(p => p.Trim()).Where(p => p.Length > 0))
                _recipients.Add(Recipient.Parse(Application, part, t));
            Changed();
        }

        public Attachments Attachments { get; }
        public UserProperties UserProperties { get; }
        public ItemProperties ItemProperties { get; }

        public MAPIFolder SaveSentMessageFolder
        {
            get => _saveSentFolder ?? Application.Store.GetDefaultFolder(OlDefaultFolders.olFolderSentMail);
            set { _saveSentFolder = value; Changed(); }
        }

        public Inspector GetInspector => Application.Inspectors.Add(this);

        public void Display(object Modal = null) => GetInspector.Display(Modal);

        /// <summary>Writes the mail into its folder (Drafts for a new mail).</summary>
        public void Save()
        {
            var store = Application.Store;
            lock (store.Sync)
            {
                bool isNew = _folder == null;
                if (isNew)
                {
                    _folder = _newFolder ?? store.GetDefaultFolder(OlDefaultFolders.olFolderDrafts);
                    EntryID = Guid.NewGuid().ToString("N").ToUpperInvariant();
                }
                store.WriteMail(this, _folder.MailPath(EntryID), Path.Combine(_folder.DirectoryPath, EntryID + MailStore.FilesExt));
                Saved = true;
                store.Remember(this);
                if (isNew) _folder.Items.RaiseItemAdd(this);
            }
        }

        internal void DiscardChanges()
        {
            if (_folder != null && File.Exists(_folder.MailPath(EntryID)))
            {
                Application.Store.Forget(EntryID);
                var fresh = Application.Store.LoadMail(_folder, EntryID);
                if (fresh != this)
                    Load(fresh.SenderEntry, fresh._recipients.ToList(), fresh._subject, fresh._sentOn, fresh._receivedTime, fresh._categories,
                        fresh._flag, fresh._properties.ToList(), fresh._attachments.ToList(), fresh.RawBody, fresh.RawHtml);
                Application.Store.Forget(EntryID);
                Application.Store.Remember(this);
            }
            Saved = true;
        }

        public void Close(OlInspectorClose SaveMode)
        {
            var insp = Application.Inspectors.Find(this);
            if (insp != null) insp.Close(SaveMode);
            else if (SaveMode == OlInspectorClose.olSave && !Sent) Save();
            else if (SaveMode == OlInspectorClose.olDiscard) DiscardChanges();
        }

        /// <summary>Moves the mail into another folder (saving it first if new) and returns it.</summary>
        public object Move(MAPIFolder DestFldr)
        {
            var store = Application.Store;
            MAPIFolder source = null;
            lock (store.Sync)
            {
                if (_folder == null) { _newFolder = DestFldr; Save(); return this; }
                if (_folder == DestFldr) return this;
                if (!Saved) Save();
                source = _folder;
                var oldMail = _folder.MailPath(EntryID);
                var oldFiles = Path.Combine(_folder.DirectoryPath, EntryID + MailStore.FilesExt);
                var id = File.Exists(DestFldr.MailPath(EntryID)) ? Guid.NewGuid().ToString("N").ToUpperInvariant() : EntryID;
                File.Move(oldMail, DestFldr.MailPath(id));
                if (Directory.Exists(oldFiles)) Directory.Move(oldFiles, Path.Combine(DestFldr.DirectoryPath, id + MailStore.FilesExt));
                store.Forget(EntryID);
                _folder = DestFldr;
                EntryID = id;
                store.Remember(this);
            }
            source?.Items.RaiseItemRemove();
            DestFldr.Items.RaiseItemAdd(this);
            return this;
        }

        /// <summary>A copy of the mail in the same folder (saved at once when the original lives in a folder).</summary>
        public object Copy()
        {
            var copy = new MailItem(Application, _folder ?? _newFolder);
            copy.Load(SenderEntry, _recipients.Select(r => r.Clone()).ToList(), _subject, _sentOn, _receivedTime, _categories, _flag,
                _properties.Select(p => new UserProperty(copy, p.Name, p.Type, p.Value)).ToList(),
                _attachments.Select(a => new Attachment(copy, a.FileName, a.DisplayName, a.Data, a.ContentId)).ToList(), RawBody, RawHtml);
            copy._saveSentFolder = _saveSentFolder;
            copy._sendUsing = _sendUsing;
            if (_folder != null) copy.Save();
            return copy;
        }

        /// <summary>Moves the mail to Deleted Items; a mail already there is removed from disk.</summary>
        public void Delete()
        {
            var deleted = Application.Store.GetDefaultFolder(OlDefaultFolders.olFolderDeletedItems);
            if (_folder == null) return;
            if (_folder != deleted) { Move(deleted); return; }
            lock (Application.Store.Sync)
            {
                File.Delete(_folder.MailPath(EntryID));
                var files = Path.Combine(_folder.DirectoryPath, EntryID + MailStore.FilesExt);
                if (Directory.Exists(files)) Directory.Delete(files, true);
                Application.Store.Forget(EntryID);
                _folder = null;
            }
            deleted.Items.RaiseItemRemove();
        }

        /// <summary>olMSG/olTemplate: the store's mail format in one file; olHTML: the HTML body with a header; olTXT: text.</summary>
        public void SaveAs(string Path, object Type = null)
        {
            // Only olHTML and olTXT get their own output. Every other type, including olMSG,
            // olRTF, olDoc and olMHTML, writes the store's own mail format rather than the file
            // format Outlook would produce, such as the binary MSG file.
            var type = Type == null ? OlSaveAsType.olMSG : (OlSaveAsType)Convert.ToInt32(Type);
            var header = new[] { ("Von", SenderName + (SenderEmailAddress != "" ? " <" + SenderEmailAddress + ">" : "")),
                ("Gesendet", Sent ? SentOn.ToString("g", CultureInfo.CurrentCulture) : ""), ("An", To), ("Cc", CC), ("Betreff", Subject) }
                .Where(h => h.Item2 != "").ToList();
            if (type == OlSaveAsType.olHTML)
            {
                var head = "<div>" + string.Join("", header.Select(h => "<b>" + h.Item1 + ":</b> " + WebUtility.HtmlEncode(h.Item2) + "<br>")) + "</div><hr>";
                var html = HTMLBody;
                var m = Regex.Match(html, "(?i)<body[^>]*>");
                html = m.Success ? html.Insert(m.Index + m.Length, head) : head + html;
                File.WriteAllText(Path, html, Encoding.UTF8);
            }
            else if (type == OlSaveAsType.olTXT)
                File.WriteAllText(Path, string.Join("\r\n", header.Select(h => h.Item1 + ": " + h.Item2)) + "\r\n\r\n" + Body, Encoding.UTF8);
            else
                Application.Store.WriteMail(this, Path, null);
        }

        /// <summary>Raises ItemSend; unless cancelled files the mail as sent in SaveSentMessageFolder (or Sent Items),
        /// and delivers a copy to the Inbox when a recipient is one of the store's own accounts.</summary>
        public void Send()
        {
            // Nothing goes over a network. The mail is only filed as sent, and a local copy is
            // placed in the Inbox when a recipient matches one of the store's own account
            // addresses.
            if (Application.RaiseItemSend(this)) return;
            var store = Application.Store;
            var account = _sendUsing ?? Application.Session.Accounts.Default;
            SenderEntry = new Recipient(Application, account.DisplayName, account.SmtpAddress, OlMailRecipientType.olOriginator);
            _sentOn = DateTime.Now;
            Submitted = true;
            var target = SaveSentMessageFolder;
            if (_folder == null) { _newFolder = target; Save(); }
            else { Save(); Move(target); }
            Application.Inspectors.Find(this)?.Close(OlInspectorClose.olDiscard);
            var own = store.ReadAccounts().Select(a => a.Item2);
            if (_recipients.Any(r => own.Contains(r.AddressEntry.Smtp, StringComparer.OrdinalIgnoreCase)))
            {
                var copy = (MailItem)Copy();
                copy._receivedTime = DateTime.Now;
                copy.Move(store.GetDefaultFolder(OlDefaultFolders.olFolderInbox));
            }
        }

        /// <summary>
        /// Only the subject tags 0x0037001E and 0x0037001F give a value; every other property tag
        /// throws, whereas Outlook can read any MAPI property the item has.
        /// </summary>
        public PropertyAccessor PropertyAccessor => new PropertyAccessor(tag => tag == "0x0037001E" || tag == "0x0037001F" ? Subject : null);
    }

    /// <summary>Reads MAPI properties by their proptag schema name; unknown ones throw as in Outlook.</summary>
    public class PropertyAccessor
    {
        private readonly Func<string, object> _read;
        internal PropertyAccessor(Func<string, object> read) { _read = read; }

        public object GetProperty(string SchemaName)
        {
            // Only "proptag/0x…" schema names are understood; named-property and other schema
            // names always throw here, while Outlook resolves them.
            var m = Regex.Match(SchemaName ?? "", "(?i)proptag/(0x[0-9a-f]{8})");
            var value = m.Success ? _read(m.Groups[1].Value.ToUpperInvariant().Replace("0X", "0x")) : null;
            if (value == null) throw new COMException("Die Eigenschaft \"" + SchemaName + "\" ist unbekannt oder kann nicht gefunden werden.");
            return value;
        }
    }

    public class Recipients : IEnumerable
    {
        private readonly MailItem _mail;
        private readonly List<Recipient> _list;
        internal Recipients(MailItem mail, List<Recipient> list) { _mail = mail; _list = list; }
        public int Count => _list.Count;
        public Recipient this[object Index] => Index is string s ? _list.FirstOrDefault(r => r.Name == s || r.Address == s) : _list[Convert.ToInt32(Index) - 1];
        /// <summary>
        /// The text is parsed into a name and address at once; in Outlook the new recipient is
        /// unresolved and has no address until it is resolved.
        /// </summary>
        public Recipient Add(string Name)
        {
            var r = Recipient.Parse(_mail.Application, Name, OlMailRecipientType.olTo);
            _list.Add(r);
            _mail.Changed();
            return r;
        }
        public void Remove(int Index) { _list.RemoveAt(Index - 1); _mail.Changed(); }
        public IEnumerator GetEnumerator() => _list.ToList().GetEnumerator();
    }

    public class Recipient
    {
        internal Recipient(Application app, string name, string address, OlMailRecipientType type)
        {
            Application = app;
            Address = address ?? "";
            Name = string.IsNullOrEmpty(name) ? Address : name;
            Type = (int)type;
            AddressEntry = new AddressEntry(this);
        }

        /// <summary>"Name &lt;address&gt;" or a bare address.</summary>
        internal static Recipient Parse(Application app, string text, OlMailRecipientType type)
        {
            var m = Regex.Match(text ?? "", @"^\s*""?(.*?)""?\s*<([^>]+)>\s*$");
            return m.Success ? new Recipient(app, m.Groups[1].Value.Trim(), m.Groups[2].Value.Trim(), type) : new Recipient(app, text.Trim(), text.Trim(), type);
        }

        internal Recipient Clone()
        {
            var r = new Recipient(Application, Name, Address, (OlMailRecipientType)Type);
            if (AddressEntry.Type == "EX") r.AddressEntry.MakeExchange(AddressEntry.Smtp);
            return r;
        }

        public Application Application { get; }
        public string Name { get; }
        public string Address { get; }
        public int Type { get; set; }
        public AddressEntry AddressEntry { get; }
        public PropertyAccessor PropertyAccessor => AddressEntry.PropertyAccessor;
    }

    public class AddressEntry
    {
        private readonly Recipient _owner;
        private string _exchangeSmtp;
        internal AddressEntry(Recipient owner) { _owner = owner; }
        internal void MakeExchange(string smtp) => _exchangeSmtp = smtp ?? "";
        internal string Smtp => _exchangeSmtp ?? _owner.Address;

        public string Name => _owner.Name;
        public string Address => _owner.Address;
        /// <summary>"EX" for an Exchange entry, else "SMTP".</summary>
        public string Type => _exchangeSmtp != null ? "EX" : "SMTP";
        public OlAddressEntryUserType AddressEntryUserType => _exchangeSmtp != null ? OlAddressEntryUserType.olExchangeUserAddressEntry : OlAddressEntryUserType.olSmtpAddressEntry;
        public ExchangeUser GetExchangeUser() => _exchangeSmtp != null ? new ExchangeUser(Name, _exchangeSmtp) : null;
        /// <summary>PR_SMTP_ADDRESS (0x39FE) gives the SMTP address, PR_DISPLAY_NAME (0x3001) the name.</summary>
        public PropertyAccessor PropertyAccessor => new PropertyAccessor(tag =>
            tag.StartsWith("0x39FE") ? Smtp : tag.StartsWith("0x3001") ? Name : tag.StartsWith("0x3003") ? Address : null);
    }

    public class ExchangeUser
    {
        internal ExchangeUser(string name, string smtp) { Name = name; PrimarySmtpAddress = smtp; }
        public string Name { get; }
        public string PrimarySmtpAddress { get; }
    }

    public class Attachments : IEnumerable
    {
        private readonly MailItem _mail;
        private readonly List<Attachment> _list;
        internal Attachments(MailItem mail, List<Attachment> list) { _mail = mail; _list = list; }
        public int Count => _list.Count;
        public Attachment this[object Index] => _list[Convert.ToInt32(Index) - 1];

        /// <summary>Attaches a copy of the file (Source is its path).</summary>
        public Attachment Add(object Source, object Type = null, object Position = null, object DisplayName = null)
        {
            // Type, Position and DisplayName's effect on placement are not used beyond the display
            // name; every attachment is a by-value copy of the file, whereas Outlook honours
            // by-reference and embedded-item types and the position in the body.
            var path = Convert.ToString(Source);
            var file = Path.GetFileName(path);
            var name = file;
            for (int i = 2; _list.Any(a => string.Equals(a.FileName, name, StringComparison.OrdinalIgnoreCase)); i++)
                name = Path.GetFileNameWithoutExtension(file) + " (" + i + ")" + Path.GetExtension(file);
            var dn = DisplayName as string;
            var a = new Attachment(_mail, name, string.IsNullOrEmpty(dn) ? file : dn, File.ReadAllBytes(path), null);
            _list.Add(a);
            _mail.Changed();
            return a;
        }

        public void Remove(int Index) { _list.RemoveAt(Index - 1); _mail.Changed(); }
        public IEnumerator GetEnumerator() => _list.ToList().GetEnumerator();
    }

    public class Attachment
    {
        private readonly MailItem _mail;
        internal Attachment(MailItem mail, string fileName, string displayName, byte[] data, string contentId)
        {
            _mail = mail; FileName = fileName; DisplayName = displayName; Data = data; ContentId = contentId;
        }

        internal byte[] Data { get; }
        internal string ContentId { get; }
        public object Parent => _mail;
        public string FileName { get; }
        public string DisplayName { get; set; }
        public int Size => Data.Length;
        /// <summary>
        /// Fixed to olByValue for every attachment, whatever was attached.
        /// </summary>
        public OlAttachmentType Type => OlAttachmentType.olByValue;
        public int Index => _mail.Attachments.Cast<Attachment>().ToList().IndexOf(this) + 1;
        public void SaveAsFile(string Path) => File.WriteAllBytes(Path, Data);

        /// <summary>PR_ATTACH_CONTENT_ID (0x3712), content location (0x3713), PR_ATTACH_METHOD (0x3705, 1 = by value),
        /// PR_ATTACH_FLAGS (0x3714, 4 = shown in the body, set for attachments with a content id).</summary>
        public PropertyAccessor PropertyAccessor => new PropertyAccessor(tag =>
            tag.StartsWith("0x3712") ? ContentId ?? "" : tag.StartsWith("0x3713") ? "" :
            tag.StartsWith("0x3705") ? 1 : tag.StartsWith("0x3714") ? (object)(string.IsNullOrEmpty(ContentId) ? 0 : 4) :
            tag.StartsWith("0x3707") ? FileName : null);
    }

    /// <summary>A property of an item (the add-ins only see user properties through ItemProperties).</summary>
    public class ItemProperty
    {
        private object _value;
        private readonly MailItem _mail;
        internal ItemProperty(MailItem mail, string name, OlUserPropertyType type, object value)
        {
            _mail = mail; Name = name; Type = type; _value = value;
        }
        public string Name { get; }
        public OlUserPropertyType Type { get; }
        public object Value
        {
            get => _value;
            set { _value = UserProperty.Parse(Convert.ToString(value, CultureInfo.InvariantCulture), Type); _mail?.Changed(); }
        }
    }

    public class UserProperty : ItemProperty
    {
        internal UserProperty(MailItem mail, string name, OlUserPropertyType type, object value) : base(mail, name, type, value) { }

        internal static object Parse(string text, OlUserPropertyType type)
        {
            switch (type)
            {
                case OlUserPropertyType.olInteger: return string.IsNullOrEmpty(text) ? 0 : (int)Math.Round(double.Parse(text, CultureInfo.InvariantCulture));
                case OlUserPropertyType.olNumber: return string.IsNullOrEmpty(text) ? 0.0 : double.Parse(text, CultureInfo.InvariantCulture);
                case OlUserPropertyType.olYesNo: return text == "1" || string.Equals(text, "true", StringComparison.OrdinalIgnoreCase);
                case OlUserPropertyType.olDateTime: return string.IsNullOrEmpty(text) ? MailItem.NoDate : DateTime.Parse(text, CultureInfo.InvariantCulture);
                default: return text ?? "";
            }
        }

        internal static object Default(OlUserPropertyType type) => Parse("", type);
    }

    /// <summary>The user properties of an item, 1-based.</summary>
    public class UserProperties : IEnumerable
    {
        private readonly MailItem _mail;
        private readonly List<UserProperty> _list;
        internal UserProperties(MailItem mail, List<UserProperty> list) { _mail = mail; _list = list; }
        public int Count => _list.Count;
        public UserProperty this[object Index] => Index is string s ? Find(s) : _list[Convert.ToInt32(Index) - 1];
        public UserProperty Find(string Name, object Custom = null) => _list.FirstOrDefault(p => string.Equals(p.Name, Name, StringComparison.OrdinalIgnoreCase));
        /// <summary>
        /// AddToFolderFields and DisplayFormat are ignored, so no folder field is created and no
        /// display format is stored, unlike in Outlook.
        /// </summary>
        public UserProperty Add(string Name, OlUserPropertyType Type, object AddToFolderFields = null, object DisplayFormat = null)
        {
            var p = Find(Name);
            if (p != null) return p;
            p = new UserProperty(_mail, Name, Type, UserProperty.Default(Type));
            _list.Add(p);
            _mail.Changed();
            return p;
        }
        public void Remove(int Index) { _list.RemoveAt(Index - 1); _mail.Changed(); }
        public IEnumerator GetEnumerator() => _list.ToList().GetEnumerator();
    }

    /// <summary>The item's properties as the add-ins see them (its user properties), 0-based.</summary>
    public class ItemProperties : IEnumerable
    {
        /// <summary>
        /// Only the user properties are listed here; in Outlook this collection also holds the
        /// item's built-in properties such as Subject.
        /// </summary>
        private readonly MailItem _mail;
        private readonly List<UserProperty> _list;
        internal ItemProperties(MailItem mail, List<UserProperty> list) { _mail = mail; _list = list; }
        public int Count => _list.Count;
        public ItemProperty this[object Index] => Index is string s ? _mail.UserProperties.Find(s) : (ItemProperty)_list[Convert.ToInt32(Index)];
        public ItemProperty Add(string Name, OlUserPropertyType Type, object AddToFolderFields = null, object DisplayFormat = null)
            => _mail.UserProperties.Add(Name, Type, AddToFolderFields, DisplayFormat);
        public void Remove(int Index) { _list.RemoveAt(Index); _mail.Changed(); }
        public IEnumerator GetEnumerator() => _list.ToList().GetEnumerator();
    }
}
