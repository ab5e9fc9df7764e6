// Stand-in for Microsoft.Office.Interop.Word: Application (ProgId "Word.Application" for VB's CreateObject),
// Documents, Document, Selection, Range, Template and its building blocks. A document is a plain UTF-8 text
// file; paragraphs are "\n" inside. The building blocks (Quick Parts) of the attached template are kept in
// the file BuildingBlocks.xml of the template folder (Application.TemplateFolder).
using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Runtime.InteropServices;
using System.Text;
using System.Xml.Linq;

namespace Microsoft.Office.Interop.Word
{
    public enum WdSaveOptions { wdDoNotSaveChanges = 0, wdSaveChanges = -1, wdPromptToSaveChanges = -2 }
    public enum WdCollapseDirection { wdCollapseEnd = 0, wdCollapseStart = 1 }
    public enum WdBuildingBlockTypes { wdTypeQuickParts = 1, wdTypeAutoText = 9 }
    public enum WdDocPartInsertOptions { wdInsertContent = 0, wdInsertParagraph = 1, wdInsertPage = 2 }

    [ComVisible(true), ProgId("Word.Application")]
    public class Application
    {
        /// <summary>Folder of the Normal template's building blocks; the host sets it (store or document folder).</summary>
        public static string TemplateFolder { get; set; } = Path.Combine(Path.GetTempPath(), "WordStandIn");

        public Application() { Documents = new Documents(this); }

        public Documents Documents { get; }
        public Document ActiveDocument => Documents.Active ?? throw new COMException("Es ist kein Dokument geöffnet.");
        public Selection Selection => ActiveDocument.Selection;
        public bool ScreenUpdating { get; set; } = true;

        public void Quit(object SaveChanges = null, object OriginalFormat = null, object RouteDocument = null)
        {
            foreach (var d in Documents.Cast<Document>().ToList()) d.Close(SaveChanges);
        }
    }

    public class Documents : IEnumerable
    {
        private readonly Application _app;
        private readonly List<Document> _list = new List<Document>();
        internal Documents(Application app) { _app = app; }
        /// <summary>
        /// ActiveDocument here is the last document opened or added that is still open, not the
        /// window with focus as in Word.
        /// </summary>
        internal Document Active => _list.LastOrDefault();
        public int Count => _list.Count;
        /// <summary>
        /// The index is only a 1-based number in this stub; a document name, which Word also
        /// accepts, fails in Convert.ToInt32.
        /// </summary>
        public Document this[object Index] => _list[Convert.ToInt32(Index) - 1];

        public Document Open(object FileName, object ConfirmConversions = null, object ReadOnly = null, object AddToRecentFiles = null,
            object PasswordDocument = null, object PasswordTemplate = null, object Revert = null, object WritePasswordDocument = null,
            object WritePasswordTemplate = null, object Format = null, object Encoding = null, object Visible = null)
        {
            var path = Path.GetFullPath(Convert.ToString(FileName));
            // The file is read as plain text and only ReadOnly is used; Word converts the file's
            // format and heeds the other arguments.
            var doc = new Document(_app, File.ReadAllText(path), path, ReadOnly != null && Convert.ToBoolean(ReadOnly));
            _list.Add(doc);
            return doc;
        }

        public Document Add(object Template = null, object NewTemplate = null, object DocumentType = null, object Visible = null)
        {
            // Template and the other arguments are ignored, where Word bases a new document on
            // Normal or the given template.
            var doc = new Document(_app, "", null, false);
            _list.Add(doc);
            return doc;
        }

        internal void AddExisting(Document d) => _list.Add(d);
        internal void Remove(Document d) => _list.Remove(d);
        public IEnumerator GetEnumerator() => _list.ToList().GetEnumerator();
    }

    public class Document
    {
        private readonly StringBuilder _text;
        private readonly Action<string> _onChange;

        internal Document(Application app, string text, string path, bool readOnly, Action<string> onChange = null)
        {
            Application = app;
            _text = new StringBuilder((text ?? "").Replace("\r\n", "\n").Replace('\r', '\n'));
            FullName = path;
            ReadOnly = readOnly;
            _onChange = onChange;
            Selection = new Selection(this);
        }

        /// <summary>A document on a text held elsewhere (an Outlook mail body); every change is handed to onChange.</summary>
        public static Document ForText(string text, Action<string> onChange, string templateFolder)
        {
            var app = new Application();
            var doc = new Document(app, text, null, false, t => onChange(t.Replace("\n", "\r\n")));
            doc._templateFolder = templateFolder;
            app.Documents.AddExisting(doc);
            return doc;
        }

        private string _templateFolder;

        public Application Application { get; }
        public Selection Selection { get; }
        public string FullName { get; private set; }
        /// <summary>
        /// Every unsaved document is called Dokument1 here, where Word numbers them on.
        /// </summary>
        public string Name => FullName == null ? "Dokument1" : Path.GetFileName(FullName);
        public bool ReadOnly { get; }
        public bool Saved { get; set; } = true;
        public bool SpellingChecked { get; set; }
        public bool ShowSpellingErrors { get; set; } = true;
        public object AttachedTemplate => new Template(_templateFolder ?? Application.TemplateFolder);
        /// <summary>The whole text (host).</summary>
        public string Text => _text.ToString();
        public event EventHandler Changed;

        public Range Content => new Range(this, 0, _text.Length);
        public Range Range(object Start = null, object End = null)
            => new Range(this, Start == null ? 0 : Convert.ToInt32(Start), End == null ? _text.Length : Convert.ToInt32(End));

        internal int Length => _text.Length;
        internal string Sub(int start, int end) => _text.ToString(start, end - start);

        /// <summary>Replaces [start, end) with text and keeps the selection in place as Word does.</summary>
        internal void Replace(int start, int end, string text)
        {
            text = (text ?? "").Replace("\r\n", "\n").Replace('\r', '\n');
            _text.Remove(start, end - start).Insert(start, text);
            Saved = false;
            _onChange?.Invoke(_text.ToString());
            Changed?.Invoke(this, EventArgs.Empty);
        }

        /// <summary>Host: the user typed; the whole text is replaced.</summary>
        public void SetText(string text) => Replace(0, _text.Length, text);

        public void Save()
        {
            // Word shows the Save As dialog for an unnamed document; this stub throws instead.
            if (FullName == null) throw new COMException("Das Dokument hat noch keinen Namen.");
            File.WriteAllText(FullName, _text.ToString().Replace("\n", Environment.NewLine), new UTF8Encoding(false));
            Saved = true;
        }

        public void SaveAs2(object FileName) { FullName = Path.GetFullPath(Convert.ToString(FileName)); Save(); }

        public void Close(object SaveChanges = null, object OriginalFormat = null, object RouteDocument = null)
        {
            // Only wdSaveChanges saves; a missing SaveChanges or wdPromptToSaveChanges closes
            // without asking, where Word prompts for changed documents by default.
            if (SaveChanges != null && Convert.ToInt32(SaveChanges) == (int)WdSaveOptions.wdSaveChanges && !ReadOnly && FullName != null) Save();
            Application.Documents.Remove(this);
        }
    }

    public class Range
    {
        internal Range(Document doc, int start, int end)
        {
            Document = doc;
            _start = Clamp(start);
            _end = Math.Max(_start, Clamp(end));
        }

        /// <summary>
        /// Start and end are fixed offsets, so an edit made elsewhere before them doesn't move
        /// them, unlike Word, where ranges follow edits.
        /// </summary>
        private int _start, _end;
        private int Clamp(int p) => Math.Max(0, Math.Min(p, Document.Length));
        public Document Document { get; }
        public Application Application => Document.Application;
        public int Start { get => _start; set { _start = Clamp(value); if (_end < _start) _end = _start; } }
        public int End { get => _end; set { _end = Clamp(value); if (_start > _end) _start = _end; } }

        public string Text
        {
            get => Document.Sub(_start, _end);
            set { Document.Replace(_start, _end, value); _end = _start + Norm(value).Length; }
        }

        internal static string Norm(string s) => (s ?? "").Replace("\r\n", "\n").Replace('\r', '\n');

        /// <summary>
        /// Unit and Count are ignored and a collapsed range deletes nothing; in Word, Delete on a
        /// collapsed range removes the next character.
        /// </summary>
        public void Delete(object Unit = null, object Count = null) { Document.Replace(_start, _end, ""); _end = _start; }

        public void Collapse(object Direction = null)
        {
            if (Direction != null && Convert.ToInt32(Direction) == (int)WdCollapseDirection.wdCollapseStart) _end = _start; else _start = _end;
        }

        public void Select() { Document.Selection.Start = _start; Document.Selection.End = _end; }

        public void InsertAfter(string Text) { Document.Replace(_end, _end, Text); _end += Norm(Text).Length; }
        public void InsertParagraphAfter() => InsertAfter("\n");
    }

    /// <summary>The caret or marked text of a document.</summary>
    public class Selection
    {
        private static string _clipboardText = "";
        internal Selection(Document doc) { Document = doc; }
        public Document Document { get; }
        public Application Application => Document.Application;
        private int _start, _end;
        private int Clamp(int p) => Math.Max(0, Math.Min(p, Document.Length));
        public int Start { get => Clamp(_start); set { _start = Clamp(value); if (_end < _start) _end = _start; Moved?.Invoke(this, EventArgs.Empty); } }
        public int End { get => Clamp(_end); set { _end = Clamp(value); if (_start > _end) _start = _end; Moved?.Invoke(this, EventArgs.Empty); } }
        /// <summary>Raised when Start/End are set (the host moves its caret).</summary>
        public event EventHandler Moved;

        public Range Range => new Range(Document, Start, End);

        /// <summary>Setting replaces the marked text; the selection then covers the new text.</summary>
        public string Text
        {
            get => Document.Sub(Start, End);
            set { int s = Start; Document.Replace(s, End, value); _start = s; _end = s + Range.Norm(value).Length; Moved?.Invoke(this, EventArgs.Empty); }
        }

        private void InsertAtCaret(string text)
        {
            int s = Start;
            Document.Replace(s, End, text);
            _start = _end = s + Range.Norm(text).Length;
            Moved?.Invoke(this, EventArgs.Empty);
        }

        public void TypeText(string Text) => InsertAtCaret(Text);

        /// <summary>Inserts the text of a file at the selection; the caret ends after it.</summary>
        public void InsertFile(string FileName, object Range = null, object ConfirmConversions = null, object Link = null, object Attachment = null)
            => InsertAtCaret(File.ReadAllText(FileName));

        public void Copy()
        {
            _clipboardText = Text;
            try { System.Windows.Forms.Clipboard.SetText(_clipboardText.Replace("\n", Environment.NewLine)); } catch (System.Exception) { }
        }

        public void Paste()
        {
            string text = _clipboardText;
            try { if (System.Windows.Forms.Clipboard.ContainsText()) text = System.Windows.Forms.Clipboard.GetText(); } catch (System.Exception) { }
            InsertAtCaret(text);
        }

        public void Collapse(object Direction = null)
        {
            if (Direction != null && Convert.ToInt32(Direction) == (int)WdCollapseDirection.wdCollapseStart) End = Start; else Start = End;
        }
    }

    public class Template
    {
        internal Template(string folder) { Folder = folder; BuildingBlockEntries = new BuildingBlockEntries(this); }
        internal string Folder { get; }
        /// <summary>
        /// The name is Normal.dotm in this stub whatever the template is; Word reports the attached
        /// template's real name.
        /// </summary>
        public string Name => "Normal.dotm";
        public string FullName => Path.Combine(Folder, Name);
        public BuildingBlockEntries BuildingBlockEntries { get; }
    }

    public class BuildingBlock
    {
        internal BuildingBlock(XElement e) { _e = e; }
        private readonly XElement _e;
        public string Name => (string)_e.Attribute("name");
        public string Category => (string)_e.Attribute("category");
        public string Description => (string)_e.Attribute("description") ?? "";
        public WdBuildingBlockTypes Type => (WdBuildingBlockTypes)(int)_e.Attribute("type");
        public int InsertOptions => (int)_e.Attribute("insertOptions");
        public string Value => _e.Value;
    }

    /// <summary>Building blocks of a template, kept in BuildingBlocks.xml of its folder.</summary>
    public class BuildingBlockEntries : IEnumerable
    {
        private readonly Template _template;
        internal BuildingBlockEntries(Template t) { _template = t; }
        private string FilePath => Path.Combine(_template.Folder, "BuildingBlocks.xml");
        private XDocument Load() => File.Exists(FilePath) ? XDocument.Load(FilePath) : new XDocument(new XElement("buildingBlocks"));
        private List<BuildingBlock> List => Load().Root.Elements("entry").Select(e => new BuildingBlock(e)).ToList();
        public int Count => List.Count;
        public BuildingBlock this[object Index] => List[Convert.ToInt32(Index) - 1];

        /// <summary>Stores the text of Range under Name (an entry of the same name, type and category is replaced).</summary>
        public BuildingBlock Add(string Name, WdBuildingBlockTypes Type, string Category, Range Range, object Description = null,
            WdDocPartInsertOptions InsertOptions = WdDocPartInsertOptions.wdInsertContent)
        {
            // Each Add writes BuildingBlocks.xml at once, where Word keeps a new entry in the
            // template until the template is saved.
            var doc = Load();
            doc.Root.Elements("entry").Where(e => (string)e.Attribute("name") == Name && (string)e.Attribute("category") == Category
                && (int)e.Attribute("type") == (int)Type).Remove();
            var entry = new XElement("entry", new XAttribute("name", Name), new XAttribute("category", Category ?? ""),
                new XAttribute("type", (int)Type), new XAttribute("insertOptions", (int)InsertOptions),
                new XAttribute("description", Description as string ?? ""), Range.Text);
            doc.Root.Add(entry);
            Directory.CreateDirectory(_template.Folder);
            doc.Save(FilePath);
            return new BuildingBlock(entry);
        }

        public IEnumerator GetEnumerator() => List.GetEnumerator();
    }
}
