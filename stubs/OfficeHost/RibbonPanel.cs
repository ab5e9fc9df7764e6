// Stand-in for the Office ribbon bar: shows the add-in's Ribbon XML tabs and designer ribbon tabs as real
// buttons, labels and menus, re-asks the callbacks on Invalidate and routes clicks (onAction / designer Click).
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using Microsoft.Office.Tools.Ribbon;

namespace OfficeHost
{
    internal static class Log
    {
        internal static void Info(string text) => Console.WriteLine("[OfficeHost] " + text);
        internal static void Error(string where, Exception ex) => Console.Error.WriteLine("[OfficeHost] " + where + ": " + ex);
        internal static T Try<T>(string where, Func<T> f, T fallback)
        {
            try { return f(); } catch (Exception ex) { Error(where, ex); return fallback; }
        }
    }

    internal sealed class RibbonPanel : TabControl
    {
        private readonly HostSession _session;
        private readonly Func<RibbonCallbacks> _xml;
        private readonly Func<object> _context;
        private readonly List<RibbonBase> _designer;
        private readonly Action _before, _after;
        private readonly ToolTip _tips = new ToolTip();

        internal RibbonPanel(HostSession session, Func<RibbonCallbacks> xml, Func<object> context, IEnumerable<RibbonBase> designer, Action before, Action after)
        {
            _session = session; _xml = xml; _context = context; _designer = designer.ToList(); _before = before; _after = after;
            Dock = DockStyle.Top;
            Height = 130;
            session.RibbonUI.Invalidated += OnInvalidated;
            session.RibbonUI.TabActivated += OnTabActivated;
            foreach (var r in _designer) r.Changed += DesignerChanged;
            Disposed += (s, e) =>
            {
                session.RibbonUI.Invalidated -= OnInvalidated;
                session.RibbonUI.TabActivated -= OnTabActivated;
                foreach (var r in _designer) r.Changed -= DesignerChanged;
            };
        }

        /// <summary>
        /// Any invalidation rebuilds every tab here whatever id it names, whereas Office's
        /// InvalidateControl re-asks only the callbacks of the control named.
        /// </summary>
        private void OnInvalidated(string id) => UI(Rebuild);
        private void DesignerChanged(object s, EventArgs e) => UI(Rebuild);
        private void OnTabActivated(string id) => UI(() => { foreach (TabPage p in TabPages) if ((string)p.Tag == id) SelectedTab = p; });

        private void UI(Action a)
        {
            if (IsDisposed) return;
            if (InvokeRequired || !IsHandleCreated) { if (IsHandleCreated) BeginInvoke(a); }
            else a();
        }

        internal void Rebuild()
        {
            var selected = SelectedTab?.Tag as string;
            SuspendLayout();
            TabPages.Clear();
            var cb = Log.Try("GetCustomUI", _xml, null);
            var ctx = _context();
            // Only the add-in's own tabs are drawn: Office's built-in tabs and commands are
            // absent, so a group an add-in adds to a built-in tab shows on a page of its own.
            if (cb != null)
                foreach (var tab in cb.Xml.Tabs)
                {
                    if (!Log.Try("getVisible " + tab.Id, () => cb.IsVisible(tab, ctx), false)) continue;
                    var page = Page(Log.Try("getLabel " + tab.Id, () => cb.GetLabel(tab, ctx), tab.Id), tab.Id);
                    foreach (var g in tab.Children.Where(g => g.Kind == "group"))
                    {
                        if (!Log.Try("getVisible " + g.Id, () => cb.IsVisible(g, ctx), false)) continue;
                        var box = Group(page, Log.Try("getLabel " + g.Id, () => cb.GetLabel(g, ctx), g.Id));
                        foreach (var c in g.Children) AddXml(box, cb, c, ctx);
                    }
                }
            foreach (var r in _designer)
                foreach (var tab in r.Tabs.Where(t => t.Visible))
                {
                    var page = Page(tab.Label ?? tab.Name, r.Name + "." + tab.Name);
                    foreach (var g in tab.Groups.Where(g => g.Visible))
                    {
                        var box = Group(page, g.Label);
                        foreach (var c in g.Items.Where(c => c.Visible)) AddDesigner(box, c);
                    }
                }
            foreach (TabPage p in TabPages)
            {
                if ((string)p.Tag == (selected ?? _session.RibbonUI.ActiveTabId)) SelectedTab = p;
                foreach (GroupBox g in p.Controls[0].Controls)
                    g.Width = Math.Max(60, g.Controls[0].Controls.Cast<Control>().Sum(c => c.PreferredSize.Width + c.Margin.Horizontal) + 16);
            }
            ResumeLayout();
        }

        private TabPage Page(string text, string id)
        {
            var page = new TabPage(text) { Tag = id };
            page.Controls.Add(new FlowLayoutPanel { Dock = DockStyle.Fill, WrapContents = false });
            TabPages.Add(page);
            return page;
        }

        private static FlowLayoutPanel Group(TabPage page, string label)
        {
            var box = new GroupBox { Text = label, AutoSize = true, AutoSizeMode = AutoSizeMode.GrowAndShrink, Height = 95 };
            var flow = new FlowLayoutPanel { Dock = DockStyle.Fill, AutoSize = true, AutoSizeMode = AutoSizeMode.GrowAndShrink, WrapContents = false, FlowDirection = FlowDirection.LeftToRight };
            box.Controls.Add(flow);
            page.Controls[0].Controls.Add(box);
            return flow;
        }

        private static Image Scale(Image img, bool large)
        {
            if (img == null) return null;
            int s = large ? 32 : 16;
            return img.Width == s && img.Height == s ? img : new Bitmap(img, s, s);
        }

        private Button MakeButton(string label, Image image, bool large, bool enabled, string tip, Action click)
        {
            var b = new Button { Text = label, Image = Scale(image, large), AutoSize = true, Enabled = enabled, FlatStyle = FlatStyle.Flat };
            b.FlatAppearance.BorderSize = 0;
            b.TextImageRelation = large ? TextImageRelation.ImageAboveText : TextImageRelation.ImageBeforeText;
            if (!string.IsNullOrEmpty(tip)) _tips.SetToolTip(b, tip);
            b.Click += (s, e) => Run(click);
            return b;
        }

        private void Run(Action click)
        {
            try { _before?.Invoke(); click(); }
            catch (Exception ex) { Log.Error("ribbon action", ex); }
            finally { _after?.Invoke(); }
        }

        private void AddXml(FlowLayoutPanel box, RibbonCallbacks cb, RibbonXControl c, object ctx)
        {
            // Separators are left out here, unlike Office, which draws a line between the controls
            // of a group.
            if (c.Kind == "separator" || !Log.Try("getVisible " + c.Id, () => cb.IsVisible(c, ctx), false)) return;
            var label = Log.Try("getLabel " + c.Id, () => cb.GetLabel(c, ctx), c.Id);
            var enabled = Log.Try("getEnabled " + c.Id, () => cb.IsEnabled(c, ctx), false);
            var tip = Log.Try("getScreentip " + c.Id, () => cb.GetScreentip(c, ctx), null);
            var large = c.Attr("size") == "large";
            switch (c.Kind)
            {
                case "labelControl":
                    var l = new Label { Text = label, AutoSize = true };
                    if (!string.IsNullOrEmpty(tip)) _tips.SetToolTip(l, tip);
                    box.Controls.Add(l);
                    break;
                case "box":
                case "buttonGroup":
                    foreach (var child in c.Children) AddXml(box, cb, child, ctx);
                    break;
                case "menu":
                case "dynamicMenu":
                // A splitButton is one button that opens its children as a menu, unlike Office,
                // where its main part runs the button's action at once.
                case "splitButton":
                    Button mb = null;
                    mb = MakeButton(label + " ▾", Log.Try("getImage " + c.Id, () => cb.GetImage(c, ctx), null), large, enabled, tip, () =>
                    {
                        var menu = new ContextMenuStrip();
                        var items = c.Kind == "dynamicMenu" ? cb.GetContent(c, ctx)?.Children ?? new List<RibbonXControl>() : c.Children;
                        FillMenu(menu.Items, cb, items, ctx);
                        menu.Show(mb, new Point(0, mb.Height));
                    });
                    box.Controls.Add(mb);
                    break;
                // Other kinds such as checkBox, toggleButton, comboBox, dropDown or editBox become
                // a plain button that calls onAction, unlike Office, which draws each as its own
                // control.
                default:
                    box.Controls.Add(MakeButton(label, Log.Try("getImage " + c.Id, () => cb.GetImage(c, ctx), null), large, enabled, tip,
                        () => cb.OnAction(c, ctx)));
                    break;
            }
        }

        /// <summary>Menu items of Ribbon XML controls (menus nest), as for the mail list's context menu.</summary>
        internal void FillMenu(ToolStripItemCollection items, RibbonCallbacks cb, IEnumerable<RibbonXControl> controls, object ctx)
        {
            foreach (var c in controls)
            {
                if (c.Kind == "menuSeparator" || c.Kind == "separator") { items.Add(new ToolStripSeparator()); continue; }
                if (!Log.Try("getVisible " + c.Id, () => cb.IsVisible(c, ctx), false)) continue;
                var item = new ToolStripMenuItem(Log.Try("getLabel " + c.Id, () => cb.GetLabel(c, ctx), c.Id))
                {
                    Image = Scale(Log.Try("getImage " + c.Id, () => cb.GetImage(c, ctx), null), false),
                    Enabled = Log.Try("getEnabled " + c.Id, () => cb.IsEnabled(c, ctx), false),
                    ToolTipText = Log.Try("getScreentip " + c.Id, () => cb.GetScreentip(c, ctx), null),
                    Tag = c.Id
                };
                if (c.Kind == "menu" || c.Kind == "dynamicMenu")
                    FillMenu(item.DropDownItems, cb, c.Kind == "dynamicMenu" ? cb.GetContent(c, ctx)?.Children ?? new List<RibbonXControl>() : c.Children, ctx);
                else
                    item.Click += (s, e) => Run(() => cb.OnAction(c, ctx));
                items.Add(item);
            }
        }

        private void AddDesigner(FlowLayoutPanel box, RibbonControl c)
        {
            // Designer controls other than RibbonButton show only as a label here, unlike Office,
            // which draws toggle buttons, check boxes, drop-downs and the like.
            if (c is RibbonButton b)
                box.Controls.Add(MakeButton(b.Label, b.ShowImage ? b.Image : null, b.ControlSize == Microsoft.Office.Core.RibbonControlSize.RibbonControlSizeLarge,
                    b.Enabled, b.ScreenTip, b.PerformClick));
            else
                box.Controls.Add(new Label { Text = c.Label, AutoSize = true });
        }
    }
}
