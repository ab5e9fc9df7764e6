// Stand-in Office host sessions: the public API tests use to run an add-in headless and in-process, and the
// state the host windows show. An add-in can be started only once per process (VSTO's generated Globals throws
// when its Factory is set twice), so Start returns the running session for an assembly already started.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using Microsoft.Office.Tools;
using Microsoft.Office.Tools.Ribbon;
using Outlook = Microsoft.Office.Interop.Outlook;
using Word = Microsoft.Office.Interop.Word;

namespace OfficeHost
{
    /// <summary>What Outlook and Word sessions share: the loaded add-in, its Ribbon XML and its designer ribbons.</summary>
    public abstract class HostSession
    {
        private static readonly Dictionary<string, HostSession> Running = new Dictionary<string, HostSession>(StringComparer.OrdinalIgnoreCase);
        private readonly Dictionary<string, RibbonCallbacks> _xml = new Dictionary<string, RibbonCallbacks>();
        private bool _onLoadDone;

        /// <summary>The add-in as loaded (ThisAddIn, Ribbon XML object, designer ribbons).</summary>
        public LoadedAddIn Loaded { get; private set; }
        /// <summary>The add-in's ThisAddIn object.</summary>
        public AddInBase AddIn => Loaded.AddIn;
        /// <summary>The IRibbonUI given to the add-in (onLoad and designer Load); counts Invalidate calls.</summary>
        public HostRibbonUI RibbonUI { get; } = new HostRibbonUI();
        /// <summary>The designer ribbons (RibbonBase) of the add-in.</summary>
        public IReadOnlyList<RibbonBase> DesignerRibbons => Loaded.DesignerRibbons;
        /// <summary>True after Shutdown.</summary>
        public bool IsShutDown { get; private set; }
        /// <summary>Raised when Application.Quit or the script asks the host to end.</summary>
        public event EventHandler QuitRequested;
        internal void RequestQuit() => QuitRequested?.Invoke(this, EventArgs.Empty);

        internal static T StartOnce<T>(string addinAssemblyPath, Func<T> create) where T : HostSession
        {
            var key = Path.GetFullPath(addinAssemblyPath);
            lock (Running)
            {
                if (Running.TryGetValue(key, out var s))
                    return s as T ?? throw new InvalidOperationException("The add-in already runs in another host kind in this process.");
                var session = create();
                Running[key] = session;
                return session;
            }
        }

        internal void LoadAddIn(string addinAssemblyPath, object application, string firstRibbonId)
        {
            var startup = AddInLoader.FindStartupClass(addinAssemblyPath);
            Loaded = AddInLoader.Load(startup, application, loaded =>
            {
                Loaded = loaded;
                if (loaded.RibbonExtensibility != null) RibbonFor(firstRibbonId);
                foreach (var r in loaded.DesignerRibbons)
                    AddInLoader.Invoke(() => { r.PerformLoad(RibbonUI); return null; });
            });
        }

        /// <summary>The Ribbon XML for a ribbon id (GetCustomUI is asked once per id; onLoad runs at the first XML).
        /// Null when the add-in has no Ribbon XML or returns none for that id.</summary>
        public RibbonCallbacks RibbonFor(string ribbonId)
        {
            if (Loaded?.RibbonExtensibility == null) return null;
            if (!_xml.TryGetValue(ribbonId, out var cb))
            {
                var xml = (string)AddInLoader.Invoke(() => Loaded.RibbonExtensibility.GetCustomUI(ribbonId));
                cb = string.IsNullOrWhiteSpace(xml) ? null : new RibbonCallbacks(Loaded.RibbonExtensibility, new RibbonXml(xml));
                _xml[ribbonId] = cb;
                if (cb != null && !_onLoadDone)
                {
                    _onLoadDone = true;
                    cb.OnLoad(RibbonUI);
                }
            }
            return cb;
        }

        /// <summary>The ribbon id whose XML holds the control, and the context a click on it gets by default.</summary>
        protected abstract (string RibbonId, object Context) DefaultTarget(string controlId);

        private (RibbonCallbacks, RibbonXControl, object, string) Resolve(string controlId, object context)
        {
            var (id, ctx) = DefaultTarget(controlId);
            var cb = RibbonFor(id) ?? throw new InvalidOperationException("The add-in has no Ribbon XML for " + id);
            var c = cb.Xml.Find(controlId) ?? throw new ArgumentException("No Ribbon XML control " + controlId);
            return (cb, c, context ?? ctx, id);
        }

        // Office asks a tab's getVisible when the window's ribbon is shown and on Invalidate, not at every click.
        private readonly Dictionary<(object, RibbonXControl), bool> _tabVisible = new Dictionary<(object, RibbonXControl), bool>();

        protected HostSession() { RibbonUI.Invalidated += id => _tabVisible.Clear(); }

        protected bool TabVisible(string ribbonId, RibbonXControl tab, object window)
        {
            if (!_tabVisible.TryGetValue((window, tab), out bool visible))
                _tabVisible[(window, tab)] = visible = RibbonFor(ribbonId).IsVisible(tab, window);
            return visible;
        }

        /// <summary>Runs onAction of a Ribbon XML control; context defaults to the window the control is shown in. As in
        /// Office, a control that is not visible or not enabled there, or whose group, menu or tab is not, is not run.</summary>
        public void Click(string controlId, object context = null)
        {
            var (cb, c, ctx, id) = Resolve(controlId, context);
            for (var x = c; x != null; x = x.Parent)
                if (!(x.Kind == "tab" ? TabVisible(id, x, ctx) : cb.IsVisible(x, ctx)) || !cb.IsEnabled(x, ctx)) { Log.Info("not clicked, hidden or disabled: " + x); return; }
            cb.OnAction(c, ctx);
        }
        /// <summary>Asks getVisible (or the visible attribute).</summary>
        public bool IsVisible(string controlId, object context = null) { var (cb, c, ctx, _) = Resolve(controlId, context); return cb.IsVisible(c, ctx); }
        /// <summary>Asks getEnabled (or the enabled attribute).</summary>
        public bool IsEnabled(string controlId, object context = null) { var (cb, c, ctx, _) = Resolve(controlId, context); return cb.IsEnabled(c, ctx); }
        /// <summary>Asks getLabel (or the label attribute).</summary>
        public string GetLabel(string controlId, object context = null) { var (cb, c, ctx, _) = Resolve(controlId, context); return cb.GetLabel(c, ctx); }

        /// <summary>A designer ribbon by its Name or type name.</summary>
        public RibbonBase DesignerRibbon(string ribbonNameOrType)
            => DesignerRibbons.FirstOrDefault(r => r.Name == ribbonNameOrType || r.GetType().Name == ribbonNameOrType || r.GetType().FullName == ribbonNameOrType)
               ?? throw new ArgumentException("No designer ribbon " + ribbonNameOrType);

        /// <summary>Raises Click of a designer ribbon button (by its Name), with the ribbon's Context set to context if given;
        /// not when the button, its group or its tab is not visible or not enabled.</summary>
        public void ClickRibbonButton(string ribbonNameOrType, string buttonName, object context = null)
        {
            var ribbon = DesignerRibbon(ribbonNameOrType);
            if (context != null) ribbon.Context = context;
            var button = ribbon.AllControls().OfType<RibbonButton>().FirstOrDefault(b => b.Name == buttonName)
                ?? throw new ArgumentException("No button " + buttonName + " on " + ribbonNameOrType);
            for (RibbonComponent x = button; x is RibbonControl c; x = x.Parent)
                if (!c.Visible || !c.Enabled) { Log.Info("not clicked, hidden or disabled: " + c.Name); return; }
            AddInLoader.Invoke(() => { button.PerformClick(); return null; });
        }

        /// <summary>Runs OnShutdown (Shutdown event) and disposes the add-in. The add-in cannot be started again in this process.</summary>
        public void Shutdown()
        {
            if (IsShutDown) return;
            IsShutDown = true;
            AddInLoader.Invoke(() => { AddIn.HostShutdown(); return null; });
        }
    }

    /// <summary>An Outlook add-in running on a stand-in store folder (see Microsoft.Office.Interop.Outlook.MailStore for its layout).</summary>
    public sealed class OutlookSession : HostSession
    {
        public const string ExplorerRibbonId = "Microsoft.Outlook.Explorer";
        public const string ReadRibbonId = "Microsoft.Outlook.Mail.Read";
        public const string ComposeRibbonId = "Microsoft.Outlook.Mail.Compose";

        private OutlookSession() { }

        /// <summary>Starts an Outlook add-in headless: opens the store (made when missing) with one Explorer on the Inbox,
        /// then runs the add-in's VSTO start (ribbon, Startup). Once per process and assembly: a second call returns
        /// the running session (and its store) unchanged.</summary>
        public static OutlookSession Start(string addinAssemblyPath, string storeFolder)
            => StartOnce(addinAssemblyPath, () =>
            {
                var s = new OutlookSession();
                s.Application = new Outlook.Application(storeFolder);
                Outlook.Application.Current = s.Application;
                Word.Application.TemplateFolder = s.Application.Store.Root;
                s.Application.QuitRequested += (o, e) => s.RequestQuit();
                s.Explorer = s.Application.Explorers.Add(s.Application.Session.GetDefaultFolder(Outlook.OlDefaultFolders.olFolderInbox));
                s.LoadAddIn(addinAssemblyPath, s.Application, ExplorerRibbonId);
                foreach (var r in s.DesignerRibbons.Where(r => (r.RibbonType ?? "").Contains("Explorer"))) r.Context = s.Explorer;
                return s;
            });

        /// <summary>The Outlook application (its Store is the folder on disk).</summary>
        public Outlook.Application Application { get; private set; }
        /// <summary>The main Explorer (its Selection is what Select sets).</summary>
        public Outlook.Explorer Explorer { get; private set; }
        /// <summary>The Explorer's Ribbon XML (null without Ribbon XML).</summary>
        public RibbonCallbacks Ribbon => RibbonFor(ExplorerRibbonId);

        /// <summary>Ribbon id for an inspector: compose for an unsent mail, read for a sent or received one.</summary>
        public static string RibbonIdFor(Outlook.Inspector inspector) => ((Outlook.MailItem)inspector.CurrentItem).Sent ? ReadRibbonId : ComposeRibbonId;

        protected override (string, object) DefaultTarget(string controlId)
        {
            // One XML may serve every window: a control of a tab that shows in the open inspector gets the inspector.
            var insp = Application.ActiveInspector();
            if (insp != null)
            {
                var id = RibbonIdFor(insp);
                var c = RibbonFor(id)?.Xml.Find(controlId);
                if (c != null && !c.InContextMenu)
                {
                    var tab = c;
                    while (tab != null && tab.Kind != "tab") tab = tab.Parent;
                    if (tab == null || TabVisible(id, tab, insp)) return (id, insp);
                }
            }
            var ce = RibbonFor(ExplorerRibbonId)?.Xml.Find(controlId);
            return (ExplorerRibbonId, ce != null && ce.InContextMenu ? (object)Explorer.Selection : Explorer);
        }

        /// <summary>Makes a folder (path relative to the store, e.g. "Inbox/Projekte") the Explorer's current folder.</summary>
        public Outlook.MAPIFolder SelectFolder(string folderPath)
        {
            var f = Application.Store.GetFolder(folderPath) ?? throw new ArgumentException("No folder " + folderPath);
            Explorer.CurrentFolder = f;
            return f;
        }

        /// <summary>Selects mails in the Explorer (what a click in the mail list does).</summary>
        public void Select(params Outlook.MailItem[] mails) => Explorer.SetSelection(mails);

        /// <summary>Selects the mails of the current folder whose subject or EntryID is given.</summary>
        public IList<Outlook.MailItem> Select(params string[] subjectsOrIds)
        {
            var mails = Explorer.CurrentFolder.Items.Cast<Outlook.MailItem>()
                .Where(m => subjectsOrIds.Contains(m.Subject) || subjectsOrIds.Contains(m.EntryID)).ToList();
            Explorer.SetSelection(mails);
            return mails;
        }

        /// <summary>"New mail": a new unsent mail in an Inspector (NewInspector fires; the compose ribbon applies).</summary>
        public Outlook.Inspector NewMailInspector()
        {
            var mail = (Outlook.MailItem)Application.CreateItem(Outlook.OlItemType.olMailItem);
            var insp = mail.GetInspector;
            insp.Display();
            return insp;
        }

        /// <summary>"Open": the mail in an Inspector (read ribbon when sent/received).</summary>
        public Outlook.Inspector Open(Outlook.MailItem mail)
        {
            var insp = mail.GetInspector;
            insp.Display();
            return insp;
        }
    }

    /// <summary>A Word add-in running on a plain-text document.</summary>
    public sealed class WordSession : HostSession
    {
        public const string DocumentRibbonId = "Microsoft.Word.Document";
        private WordSession() { }

        /// <summary>Starts a Word add-in headless on the document (a new empty one when documentPath is null).
        /// Once per process and assembly: a second call returns the running session unchanged.</summary>
        public static WordSession Start(string addinAssemblyPath, string documentPath = null)
            => StartOnce(addinAssemblyPath, () =>
            {
                var s = new WordSession();
                s.Application = new Word.Application();
                Word.Application.TemplateFolder = documentPath != null ? Path.GetDirectoryName(Path.GetFullPath(documentPath))
                    : Path.Combine(Path.GetTempPath(), "WordStandIn");
                s.Document = documentPath != null && File.Exists(documentPath) ? s.Application.Documents.Open(documentPath) : s.Application.Documents.Add();
                s.LoadAddIn(addinAssemblyPath, s.Application, DocumentRibbonId);
                foreach (var r in s.DesignerRibbons) r.Context = s.Document;
                return s;
            });

        /// <summary>The Word application the add-in sees.</summary>
        public Word.Application Application { get; private set; }
        /// <summary>The document the host opened.</summary>
        public Word.Document Document { get; private set; }
        /// <summary>The caret / marked text of the document.</summary>
        public Word.Selection Selection => Document.Selection;
        /// <summary>The document's Ribbon XML (null without Ribbon XML).</summary>
        public RibbonCallbacks Ribbon => RibbonFor(DocumentRibbonId);

        protected override (string, object) DefaultTarget(string controlId) => (DocumentRibbonId, Document);
    }
}
