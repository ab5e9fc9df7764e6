// Part of the stand-in Office host: Outlook's main window (Explorer) with the folder tree of the store, the mail
// list (its selection is Explorer.Selection), a preview, the add-in's explorer ribbon and the mail list's
// context menu from the Ribbon XML contextMenus.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using Outlook = Microsoft.Office.Interop.Outlook;

namespace OfficeHost
{
    internal sealed class OutlookWindow : Form
    {
        private readonly OutlookSession _session;
        private readonly TreeView _tree = new TreeView { Dock = DockStyle.Fill, HideSelection = false };
        private readonly ListView _list = new ListView { Dock = DockStyle.Fill, View = View.Details, FullRowSelect = true, HideSelection = false, MultiSelect = true };
        private readonly TextBox _preview = new TextBox { Dock = DockStyle.Fill, Multiline = true, ReadOnly = true, ScrollBars = ScrollBars.Vertical };
        private readonly ToolStripStatusLabel _status = new ToolStripStatusLabel();
        private readonly RibbonPanel _ribbon;
        private Outlook.Items _watched;
        private bool _syncing;

        internal OutlookWindow(OutlookSession session)
        {
            _session = session;
            Text = "Outlook (Stand-in) - " + session.Application.Store.Root;
            Size = new Size(1100, 750);
            var explorer = session.Explorer;
            var designer = session.DesignerRibbons.Where(r => (r.RibbonType ?? "").Contains("Explorer")).ToList();
            _ribbon = new RibbonPanel(session, () => session.Ribbon, () => explorer, designer,
                () => { foreach (var r in designer) r.Context = explorer; }, () => { if (!IsDisposed) RefreshAll(); });

            // The toolbar has only new mail, open, delete and refresh, unlike Outlook, which also
            // offers Reply, Forward, Move and more.
            var bar = new ToolStrip();
            bar.Items.Add(new ToolStripButton("Neue E-Mail", null, (s, e) => session.NewMailInspector()));
            bar.Items.Add(new ToolStripButton("Öffnen", null, (s, e) => OpenSelected()));
            bar.Items.Add(new ToolStripButton("Löschen", null, (s, e) => { foreach (var m in Selected()) m.Delete(); RefreshAll(); }));
            bar.Items.Add(new ToolStripButton("Aktualisieren", null, (s, e) => RefreshAll()));

            // Clicking a column header does not sort the list here, unlike Outlook, which sorts
            // the mail by that column.
            _list.Columns.Add("Von / An", 200);
            _list.Columns.Add("Betreff", 380);
            _list.Columns.Add("Datum", 130);
            _list.Columns.Add("Kategorien", 120);
            _list.Columns.Add("Anlagen", 60);
            var right = new SplitContainer { Dock = DockStyle.Fill, Orientation = Orientation.Horizontal };
            right.Panel1.Controls.Add(_list);
            right.Panel2.Controls.Add(_preview);
            var split = new SplitContainer { Dock = DockStyle.Fill, FixedPanel = FixedPanel.Panel1 };
            split.Panel1.Controls.Add(_tree);
            split.Panel2.Controls.Add(right);
            var statusBar = new StatusStrip();
            statusBar.Items.Add(_status);

            Controls.Add(split);
            Controls.Add(_ribbon);
            Controls.Add(bar);
            Controls.Add(statusBar);

            _tree.AfterSelect += (s, e) => { if (!_syncing && e.Node.Tag is Outlook.MAPIFolder f) { explorer.CurrentFolder = f; } };
            _list.SelectedIndexChanged += (s, e) => { if (!_syncing) { explorer.SetSelection(Selected()); ShowPreview(); } };
            _list.DoubleClick += (s, e) => OpenSelected();
            // Only the mail list has a context menu; right-clicking a folder in the tree shows
            // nothing here, unlike Outlook, which shows a folder menu.
            _list.MouseUp += (s, e) => { if (e.Button == MouseButtons.Right) ShowContextMenu(e.Location); };
            explorer.SelectionChange += () => UI(SyncFromExplorer);
            session.Application.Inspectors.DisplayRequested += (s, insp) => UI(() => ShowInspector(insp));
            Activated += (s, e) => { explorer.Activate(); };
            FormClosing += (s, e) =>
            {
                foreach (var f in OwnedForms.ToList()) f.Close();
                Log.Try("Shutdown", () => { session.Shutdown(); return 0; }, 0);
            };
            Load += (s, e) => { split.SplitterDistance = 220; right.SplitterDistance = right.Height * 3 / 5; };
            RefreshAll();
            _ribbon.Rebuild();
        }

        private void UI(Action a)
        {
            if (IsDisposed) return;
            if (InvokeRequired) BeginInvoke(a); else a();
        }

        internal IEnumerable<InspectorWindow> InspectorWindows => OwnedForms.OfType<InspectorWindow>().Where(f => !f.IsDisposed);

        private void ShowInspector(Outlook.Inspector insp)
        {
            var w = InspectorWindows.FirstOrDefault(f => f.Inspector == insp);
            if (w == null) { w = new InspectorWindow(_session, insp) { Owner = this }; w.Show(); }
            w.Activate();
        }

        private List<Outlook.MailItem> Selected() => _list.SelectedItems.Cast<ListViewItem>().Select(i => (Outlook.MailItem)i.Tag).ToList();

        internal void OpenSelected()
        {
            var m = Selected().FirstOrDefault() ?? _session.Explorer.Selection.Cast<Outlook.MailItem>().FirstOrDefault();
            if (m != null) _session.Open(m);
        }

        private void ShowContextMenu(Point at)
        {
            var cb = _session.Ribbon;
            if (cb == null || _list.SelectedItems.Count == 0) return;
            // Only these two context menus are filled, and only with the add-in's items, unlike
            // Outlook, which also shows its own commands there and has other contextMenus for
            // folders, attachments and more.
            var idMso = _list.SelectedItems.Count == 1 ? "ContextMenuMailItem" : "ContextMenuMultipleItems";
            var menu = new ContextMenuStrip();
            foreach (var cm in cb.Xml.ContextMenus.Where(c => c.Attr("idMso") == idMso))
                _ribbon.FillMenu(menu.Items, cb, cm.Children, _session.Explorer.Selection);
            if (menu.Items.Count > 0) menu.Show(_list, at);
        }

        internal void RefreshAll()
        {
            _syncing = true;
            try
            {
                var current = _session.Explorer.CurrentFolder;
                _tree.BeginUpdate();
                _tree.Nodes.Clear();
                void Add(TreeNodeCollection nodes, Outlook.Folders folders)
                {
                    foreach (Outlook.MAPIFolder f in folders)
                    {
                        var n = nodes.Add(f.Name);
                        n.Tag = f;
                        if (f == current) _tree.SelectedNode = n;
                        Add(n.Nodes, f.Folders);
                    }
                }
                Add(_tree.Nodes, _session.Application.Session.Folders);
                _tree.ExpandAll();
                _tree.EndUpdate();
                if (_watched != current.Items)
                {
                    if (_watched != null) { _watched.ItemAdd -= OnItemAdd; _watched.ItemRemove -= OnItemRemove; }
                    _watched = current.Items;
                    _watched.ItemAdd += OnItemAdd;
                    _watched.ItemRemove += OnItemRemove;
                }
                var selected = _session.Explorer.Selection.Cast<object>().ToList();
                _list.BeginUpdate();
                _list.Items.Clear();
                foreach (Outlook.MailItem m in current.Items)
                {
                    var who = m.Sent && m.SenderEmailAddress != "" && !IsOwn(m) ? m.SenderName : m.To;
                    var item = new ListViewItem(new[] { who, m.Subject, m.Sent ? m.ReceivedTime.ToString("g") : "(Entwurf)", m.Categories, m.Attachments.Count > 0 ? m.Attachments.Count.ToString() : "" }) { Tag = m };
                    item.Selected = selected.Contains(m);
                    _list.Items.Add(item);
                }
                _list.EndUpdate();
                _status.Text = current.FolderPath + " - " + current.Items.Count + " Elemente";
                ShowPreview();
            }
            catch (Exception ex) { Log.Error("refresh", ex); }
            finally { _syncing = false; }
        }

        private bool IsOwn(Outlook.MailItem m)
            => _session.Application.Session.Accounts.Cast<Outlook.Account>().Any(a => string.Equals(a.SmtpAddress, m.SenderEmailAddress, StringComparison.OrdinalIgnoreCase));

        private void OnItemAdd(object item) => UI(RefreshAll);
        private void OnItemRemove() => UI(RefreshAll);

        private void SyncFromExplorer()
        {
            if (_syncing) return;
            var folderNode = _tree.SelectedNode?.Tag;
            if (folderNode != _session.Explorer.CurrentFolder) { RefreshAll(); return; }
            _syncing = true;
            try
            {
                var sel = _session.Explorer.Selection.Cast<object>().ToList();
                foreach (ListViewItem i in _list.Items) i.Selected = sel.Contains(i.Tag);
                ShowPreview();
            }
            finally { _syncing = false; }
        }

        /// <summary>
        /// The preview is plain text, unlike Outlook's reading pane, which shows the formatted
        /// body.
        /// </summary>
        private void ShowPreview()
        {
            var m = Selected().FirstOrDefault();
            _preview.Text = m == null ? "" : "Von: " + m.SenderName + " <" + m.SenderEmailAddress + ">\r\nAn: " + m.To + (m.CC != "" ? "\r\nCc: " + m.CC : "")
                + "\r\nBetreff: " + m.Subject + (m.Attachments.Count > 0 ? "\r\nAnlagen: " + string.Join(", ", m.Attachments.Cast<Outlook.Attachment>().Select(a => a.FileName)) : "")
                + "\r\n\r\n" + m.Body.Replace("\r\n", "\n").Replace("\n", "\r\n");
        }
    }
}
