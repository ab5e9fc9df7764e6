// Stand-in for Microsoft.Office.Interop.Outlook: Application, NameSpace, Explorers/Explorer, Inspectors/Inspector,
// Selection, Accounts, Categories and the enums the add-ins use. All mail data lives in a MailStore, a plain
// folder on disk (see MailStore.cs for its layout). Events are plain .NET events that VB's WithEvents/Handles
// accept. No type named Exception is defined in this namespace (add-in code that imports it catches System.Exception).
using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Runtime.InteropServices;

namespace Microsoft.Office.Interop.Outlook
{
    /// <summary>
    /// Only five of Outlook's default folder kinds are defined here; calendar, contacts, tasks and
    /// the others are missing.
    /// </summary>
    public enum OlDefaultFolders
    {
        olFolderDeletedItems = 3,
        olFolderOutbox = 4,
        olFolderSentMail = 5,
        olFolderInbox = 6,
        olFolderDrafts = 16
    }

    public enum OlItemType { olMailItem = 0 }
    public enum OlSaveAsType { olTXT = 0, olTemplate = 2, olMSG = 3, olHTML = 5 }
    public enum OlInspectorClose { olSave = 0, olDiscard = 1, olPromptForSave = 2 }
    public enum OlBodyFormat { olFormatUnspecified = 0, olFormatPlain = 1, olFormatHTML = 2, olFormatRichText = 3 }
    public enum OlMailRecipientType { olOriginator = 0, olTo = 1, olCC = 2, olBCC = 3 }
    public enum OlAttachmentType { olByValue = 1, olByReference = 4, olEmbeddeditem = 5, olOLE = 6 }
    public enum OlUserPropertyType { olText = 1, olNumber = 3, olDateTime = 5, olYesNo = 6, olInteger = 20 }
    public enum OlAddressEntryUserType { olExchangeUserAddressEntry = 0, olExchangeRemoteUserAddressEntry = 5, olSmtpAddressEntry = 30 }
    public enum OlCategoryColor { olCategoryColorNone = 0, olCategoryColorRed = 1, olCategoryColorOrange = 2, olCategoryColorDarkOrange = 11, olCategoryColorBlue = 8 }
    public enum OlAccountType { olExchange = 0, olImap = 1, olPop3 = 2, olOtherAccount = 5 }

    public delegate void ApplicationEvents_11_ItemSendEventHandler(object Item, ref bool Cancel);
    public delegate void ApplicationEvents_11_ItemLoadEventHandler(object Item);
    public delegate void ApplicationEvents_11_StartupEventHandler();
    public delegate void ExplorersEvents_NewExplorerEventHandler(Explorer Explorer);
    public delegate void InspectorsEvents_NewInspectorEventHandler(Inspector Inspector);
    public delegate void ExplorerEvents_10_InlineResponseEventHandler(object Item);
    public delegate void ExplorerEvents_10_SelectionChangeEventHandler();
    public delegate void InspectorEvents_10_ActivateEventHandler();
    public delegate void ItemsEvents_ItemAddEventHandler(object Item);
    public delegate void ItemsEvents_ItemRemoveEventHandler();

    /// <summary>Outlook's application object on a MailStore folder.</summary>
    public class Application
    {
        private readonly NameSpace _session;

        /// <summary>Opens the store in the given folder (created with its default folders if missing).</summary>
        public Application(string storeFolder)
        {
            Store = new MailStore(storeFolder, this);
            _session = new NameSpace(this);
            Explorers = new Explorers(this);
            Inspectors = new Inspectors(this);
        }

        /// <summary>For VB `New Application()`: the store of the running host (or OUTLOOK_STANDIN_STORE, else a temp folder).</summary>
        public Application() : this(Current?.Store.Root ?? Environment.GetEnvironmentVariable("OUTLOOK_STANDIN_STORE")
                                    ?? Path.Combine(Path.GetTempPath(), "OutlookStandInStore")) { }

        /// <summary>The application the host started last; `New Application()` shares its store.</summary>
        public static Application Current { get; set; }

        public MailStore Store { get; }
        public Explorers Explorers { get; }
        public Inspectors Inspectors { get; }
        public NameSpace Session => _session;
        /// <summary>
        /// A fixed string, whereas Outlook reports its installed build.
        /// </summary>
        public string Version => "16.0.0.0";

        public event ApplicationEvents_11_ItemSendEventHandler ItemSend;
        public event ApplicationEvents_11_ItemLoadEventHandler ItemLoad;
        public event ApplicationEvents_11_StartupEventHandler Startup;
        /// <summary>Raised by Quit so the host can close its windows.</summary>
        public event EventHandler QuitRequested;

        /// <summary>
        /// Type is ignored; Outlook accepts only "MAPI" here.
        /// </summary>
        public NameSpace GetNamespace(string Type) => _session;
        public Explorer ActiveExplorer() => Explorers.Active;
        public Inspector ActiveInspector() => Inspectors.Active;

        /// <summary>
        /// ItemType is ignored and a MailItem always comes back, where Outlook creates the item
        /// type asked for.
        /// </summary>
        public object CreateItem(OlItemType ItemType) => new MailItem(this);

        public object CreateItemFromTemplate(string TemplatePath, object InFolder = null)
        {
            var mail = Store.ReadMailFile(TemplatePath);
            mail.MarkAsNewItem(InFolder as MAPIFolder);
            return mail;
        }

        public object OpenSharedItem(string Path) => Store.ReadMailFile(Path);

        public void Quit() => QuitRequested?.Invoke(this, EventArgs.Empty);

        internal bool RaiseItemSend(MailItem item)
        {
            bool cancel = false;
            ItemSend?.Invoke(item, ref cancel);
            return cancel;
        }

    }

    public class NameSpace
    {
        internal NameSpace(Application app)
        {
            Application = app;
            Accounts = new Accounts(app);
            Categories = new Categories(app.Store);
        }

        public Application Application { get; }
        public Accounts Accounts { get; }
        public Categories Categories { get; }
        public Recipient CurrentUser => new Recipient(Application, Accounts.Default.DisplayName, Accounts.Default.SmtpAddress, OlMailRecipientType.olOriginator);
        public Folders Folders => Application.Store.RootFolder.Folders;

        public MAPIFolder GetDefaultFolder(OlDefaultFolders FolderType) => Application.Store.GetDefaultFolder(FolderType);

        /// <summary>
        /// EntryIDEntryIDStore is ignored, and every folder of the one store is searched. A miss
        /// throws a COMException, as in Outlook.
        /// </summary>
        public object GetItemFromID(string EntryIDItem, object EntryIDStore = null)
            => (object)Application.Store.FindMail(EntryIDItem) ?? throw new COMException("Das Element wurde nicht gefunden: " + EntryIDItem);

        public Recipient CreateRecipient(string RecipientName) => Recipient.Parse(Application, RecipientName, OlMailRecipientType.olTo);
    }

    public class Explorers : IEnumerable
    {
        private readonly List<Explorer> _list = new List<Explorer>();
        internal Explorers(Application app) { Application = app; }
        public Application Application { get; }
        public int Count => _list.Count;
        public Explorer this[object Index] => _list[Convert.ToInt32(Index) - 1];
        internal Explorer Active { get; set; }
        public event ExplorersEvents_NewExplorerEventHandler NewExplorer;

        /// <summary>Opens an explorer on a folder (the host calls it for its main window).</summary>
        public Explorer Add(object Folder)
        {
            var e = new Explorer(Application, Folder as MAPIFolder ?? Application.Store.GetDefaultFolder(OlDefaultFolders.olFolderInbox));
            _list.Add(e);
            Active = e;
            NewExplorer?.Invoke(e);
            return e;
        }

        public IEnumerator GetEnumerator() => _list.ToList().GetEnumerator();
    }

    public class Explorer
    {
        private MAPIFolder _folder;
        internal Explorer(Application app, MAPIFolder folder)
        {
            Application = app;
            _folder = folder;
            Selection = new Selection(app);
        }

        public Application Application { get; }
        public Selection Selection { get; }
        public MAPIFolder CurrentFolder
        {
            get => _folder;
            set { _folder = value; Selection.Set(Enumerable.Empty<object>()); SelectionChange?.Invoke(); }
        }

        public event ExplorerEvents_10_InlineResponseEventHandler InlineResponse;
        public event ExplorerEvents_10_SelectionChangeEventHandler SelectionChange;

        /// <summary>Host: sets the selected items (the mail list's selection).</summary>
        public void SetSelection(IEnumerable<object> items)
        {
            Selection.Set(items);
            SelectionChange?.Invoke();
        }

        /// <summary>Host: a reply written in the reading pane.</summary>
        public void RaiseInlineResponse(object item) => InlineResponse?.Invoke(item);

        public void Activate() => Application.Explorers.Active = this;
    }

    /// <summary>The selected items of an explorer, 1-based.</summary>
    public class Selection : IEnumerable
    {
        private List<object> _items = new List<object>();
        internal Selection(Application app) { Application = app; }
        public Application Application { get; }
        public int Count => _items.Count;
        public object this[object Index] => _items[Convert.ToInt32(Index) - 1];
        internal void Set(IEnumerable<object> items) => _items = items.ToList();
        public IEnumerator GetEnumerator() => _items.ToList().GetEnumerator();
    }

    public class Inspectors : IEnumerable
    {
        private readonly List<Inspector> _list = new List<Inspector>();
        internal Inspectors(Application app) { Application = app; }
        public Application Application { get; }
        public int Count => _list.Count;
        public Inspector this[object Index] => _list[Convert.ToInt32(Index) - 1];
        internal Inspector Active { get; set; }
        public event InspectorsEvents_NewInspectorEventHandler NewInspector;

        /// <summary>Opens an inspector on an item (raises NewInspector, as Outlook does before the window shows).</summary>
        public Inspector Add(object Item)
        {
            var mail = (MailItem)Item;
            var existing = _list.FirstOrDefault(i => i.CurrentItem == mail);
            if (existing != null) return existing;
            var insp = new Inspector(Application, mail);
            _list.Add(insp);
            Active = insp;
            NewInspector?.Invoke(insp);
            return insp;
        }

        internal Inspector Find(MailItem mail) => _list.FirstOrDefault(i => i.CurrentItem == mail);

        internal void Remove(Inspector insp)
        {
            _list.Remove(insp);
            if (Active == insp) Active = _list.LastOrDefault();
        }

        /// <summary>Raised when an inspector is opened and should be shown (Display).</summary>
        public event EventHandler<Inspector> DisplayRequested;
        internal void RequestDisplay(Inspector insp) => DisplayRequested?.Invoke(this, insp);

        public IEnumerator GetEnumerator() => _list.ToList().GetEnumerator();
    }

    /// <summary>A mail window. Its WordEditor is a Word document on the mail's body.</summary>
    public class Inspector
    {
        private Microsoft.Office.Interop.Word.Document _wordEditor;

        internal Inspector(Application app, MailItem item)
        {
            Application = app;
            CurrentItem = item;
        }

        public Application Application { get; }
        public object CurrentItem { get; }
        public int Left { get; set; } = 100;
        public int Top { get; set; } = 100;
        public int Width { get; set; } = 800;
        public int Height { get; set; } = 600;
        public bool IsClosed { get; private set; }

        /// <summary>The mail body as a Word document: text written into it becomes the mail's body.</summary>
        public object WordEditor
        {
            get
            {
                if (_wordEditor == null)
                {
                    var mail = (MailItem)CurrentItem;
                    _wordEditor = Microsoft.Office.Interop.Word.Document.ForText(mail.Body ?? "", text => mail.SetBodyFromEditor(text),
                        Application.Store.Root);
                }
                return _wordEditor;
            }
        }

        public event InspectorEvents_10_ActivateEventHandler Activate;
        /// <summary>Raised after the inspector closed (the host closes its window).</summary>
        public event EventHandler Closed;

        /// <summary>Host: the window got the focus.</summary>
        public void RaiseActivate()
        {
            Application.Inspectors.Active = this;
            Activate?.Invoke();
        }

        /// <summary>
        /// Modal is ignored: Display returns at once after asking the host to show the window,
        /// while Outlook blocks on a modal display until the window closes.
        /// </summary>
        public void Display(object Modal = null)
        {
            Application.Inspectors.RequestDisplay(this);
            RaiseActivate();
        }

        /// <summary>Closes the window; olSave saves the item, olDiscard drops unsaved changes.</summary>
        public void Close(OlInspectorClose SaveMode)
        {
            if (IsClosed) return;
            var mail = (MailItem)CurrentItem;
            // olPromptForSave neither saves nor discards and asks nothing, while Outlook prompts
            // the user.
            if (SaveMode == OlInspectorClose.olSave && !mail.Sent) mail.Save();
            else if (SaveMode == OlInspectorClose.olDiscard) mail.DiscardChanges();
            IsClosed = true;
            Application.Inspectors.Remove(this);
            Closed?.Invoke(this, EventArgs.Empty);
        }
    }

    public class Accounts : IEnumerable
    {
        private readonly Application _app;
        internal Accounts(Application app) { _app = app; }
        private List<Account> List => _app.Store.ReadAccounts().Select(a => new Account(_app, a.Item1, a.Item2)).ToList();
        public int Count => List.Count;
        public Account this[object Index]
        {
            get
            {
                var l = List;
                if (Index is string s) return l.FirstOrDefault(a => string.Equals(a.SmtpAddress, s, StringComparison.OrdinalIgnoreCase) || a.DisplayName == s);
                return l[Convert.ToInt32(Index) - 1];
            }
        }
        internal Account Default => List[0];
        public IEnumerator GetEnumerator() => List.GetEnumerator();
    }

    public class Account
    {
        private readonly Application _app;
        internal Account(Application app, string displayName, string smtp)
        {
            _app = app;
            DisplayName = displayName;
            SmtpAddress = smtp;
        }
        public string DisplayName { get; }
        public string SmtpAddress { get; }
        public string UserName => DisplayName;
        /// <summary>
        /// Always olImap, whatever the account; Outlook reports each account's real type.
        /// </summary>
        public OlAccountType AccountType => OlAccountType.olImap;
        public Recipient CurrentUser => new Recipient(_app, DisplayName, SmtpAddress, OlMailRecipientType.olOriginator);
        public override bool Equals(object obj) => obj is Account a && string.Equals(a.SmtpAddress, SmtpAddress, StringComparison.OrdinalIgnoreCase);
        public override int GetHashCode() => (SmtpAddress ?? "").ToLowerInvariant().GetHashCode();
    }

    /// <summary>The master category list of the store (categories.txt: one `name;color` a line).</summary>
    public class Categories : IEnumerable
    {
        private readonly MailStore _store;
        internal Categories(MailStore store) { _store = store; }
        private List<Category> List => _store.ReadCategories().Select(c => new Category(c.Item1, c.Item2)).ToList();
        public int Count => List.Count;
        /// <summary>The category of that name or index, Nothing if there is none.</summary>
        public Category this[object Index]
        {
            get
            {
                var l = List;
                if (Index is string s) return l.FirstOrDefault(c => string.Equals(c.Name, s, StringComparison.OrdinalIgnoreCase));
                int i = Convert.ToInt32(Index);
                return i >= 1 && i <= l.Count ? l[i - 1] : null;
            }
        }
        /// <summary>
        /// ShortcutKey is ignored, unlike in Outlook, which assigns that keyboard shortcut to the
        /// category.
        /// </summary>
        public Category Add(string Name, object Color = null, object ShortcutKey = null)
        {
            var color = Color == null ? OlCategoryColor.olCategoryColorNone : (OlCategoryColor)Convert.ToInt32(Color);
            if (this[Name] == null) _store.AddCategory(Name, color);
            return this[Name];
        }
        public void Remove(object Index)
        {
            var c = this[Index];
            if (c != null) _store.RemoveCategory(c.Name);
        }
        public IEnumerator GetEnumerator() => List.GetEnumerator();
    }

    public class Category
    {
        internal Category(string name, OlCategoryColor color) { Name = name; Color = color; }
        public string Name { get; }
        public OlCategoryColor Color { get; }
    }
}
