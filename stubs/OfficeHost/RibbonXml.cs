// Stand-in for Office's Ribbon XML engine: parses the customUI XML an add-in returns from GetCustomUI and calls its
// callbacks (getVisible, getEnabled, getLabel, getScreentip, getSupertip, getImage, onAction, getContent) by name,
// with an IRibbonControl whose Context is the Explorer, the Inspector or the Selection.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using System.Reflection;
using System.Xml.Linq;
using Microsoft.Office.Core;

namespace OfficeHost
{
    /// <summary>A control of the Ribbon XML (tab, group, button, menu, labelControl, contextMenu …).</summary>
    public sealed class RibbonXControl
    {
        internal RibbonXControl(XElement e, RibbonXControl parent)
        {
            Element = e; Parent = parent;
            Children = e.Elements().Select(c => new RibbonXControl(c, this)).ToList();
        }
        internal XElement Element { get; }
        /// <summary>Element name: tab, group, button, menu, labelControl, contextMenu, …</summary>
        public string Kind => Element.Name.LocalName;
        /// <summary>id (or idMso, idQ) of the control.</summary>
        public string Id => Attr("id") ?? Attr("idMso") ?? Attr("idQ");
        public string Tag => Attr("tag");
        public RibbonXControl Parent { get; }
        public IReadOnlyList<RibbonXControl> Children { get; }
        /// <summary>An attribute of the control's XML element.</summary>
        public string Attr(string name) => (string)Element.Attribute(name);
        /// <summary>True for controls inside contextMenus (their Context is the Selection).</summary>
        public bool InContextMenu => Parent != null && (Parent.Kind == "contextMenu" || Parent.InContextMenu);
        public IEnumerable<RibbonXControl> Descendants() => Children.SelectMany(c => new[] { c }.Concat(c.Descendants()));
        public override string ToString() => Kind + " " + Id;
    }

    /// <summary>The parsed customUI document.</summary>
    public sealed class RibbonXml
    {
        internal RibbonXml(string xml)
        {
            var doc = XDocument.Parse(xml);
            Root = new RibbonXControl(doc.Root, null);
        }
        public RibbonXControl Root { get; }
        public string OnLoad => Root.Attr("onLoad");
        /// <summary>The tabs of ribbon/tabs.</summary>
        public IEnumerable<RibbonXControl> Tabs => Root.Descendants().Where(c => c.Kind == "tab");
        /// <summary>contextMenu elements (idMso ContextMenuMailItem, ContextMenuMultipleItems, …).</summary>
        public IEnumerable<RibbonXControl> ContextMenus => Root.Descendants().Where(c => c.Kind == "contextMenu");
        /// <summary>The control with this id, or null.</summary>
        public RibbonXControl Find(string id) => Root.Descendants().FirstOrDefault(c => c.Id == id);
    }

    /// <summary>The IRibbonControl handed to callbacks.</summary>
    public sealed class HostRibbonControl : IRibbonControl
    {
        public HostRibbonControl(string id, object context, string tag) { Id = id; Context = context; Tag = tag; }
        public string Id { get; }
        public object Context { get; }
        public string Tag { get; }
    }

    /// <summary>The IRibbonUI handed to onLoad; Invalidate/ActivateTab notify the host windows.</summary>
    public sealed class HostRibbonUI : IRibbonUI
    {
        /// <summary>Raised with null (all controls) or a control id, on the caller's thread.</summary>
        public event Action<string> Invalidated;
        public event Action<string> TabActivated;
        public string ActiveTabId { get; private set; }
        public int InvalidateCount { get; private set; }
        public void Invalidate() { InvalidateCount++; Invalidated?.Invoke(null); }
        public void InvalidateControl(string ControlID) { InvalidateCount++; Invalidated?.Invoke(ControlID); }
        public void ActivateTab(string ControlID) { ActiveTabId = ControlID; TabActivated?.Invoke(ControlID); }
    }

    /// <summary>Calls Ribbon XML callbacks on the add-in's ribbon object.</summary>
    public sealed class RibbonCallbacks
    {
        private readonly object _target;
        internal RibbonCallbacks(object target, RibbonXml xml) { _target = target; Xml = xml; }
        public RibbonXml Xml { get; }

        private object Call(string method, params object[] args)
        {
            var m = _target.GetType().GetMethods(BindingFlags.Instance | BindingFlags.Public)
                .FirstOrDefault(x => x.Name == method && x.GetParameters().Length == args.Length
                    && (args.Length == 0 || x.GetParameters()[0].ParameterType.IsInstanceOfType(args[0]) || args[0] == null))
                ?? throw new MissingMethodException(_target.GetType().FullName, method);
            return AddInLoader.Invoke(() => m.Invoke(_target, args));
        }

        private IRibbonControl Ctl(RibbonXControl c, object context) => new HostRibbonControl(c.Id, context, c.Tag);

        private object Get(RibbonXControl c, string callbackAttr, object context)
        {
            var name = c.Attr(callbackAttr);
            return name == null ? null : Call(name, Ctl(c, context));
        }

        internal void OnLoad(IRibbonUI ui) { if (Xml.OnLoad != null) Call(Xml.OnLoad, ui); }

        public bool IsVisible(RibbonXControl c, object context)
            => c.Attr("getVisible") != null ? Convert.ToBoolean(Get(c, "getVisible", context)) : c.Attr("visible") != "false";
        public bool IsEnabled(RibbonXControl c, object context)
            => c.Attr("getEnabled") != null ? Convert.ToBoolean(Get(c, "getEnabled", context)) : c.Attr("enabled") != "false";
        public string GetLabel(RibbonXControl c, object context)
            => c.Attr("getLabel") != null ? Convert.ToString(Get(c, "getLabel", context)) : c.Attr("label") ?? c.Id;
        public string GetScreentip(RibbonXControl c, object context)
            => c.Attr("getScreentip") != null ? Convert.ToString(Get(c, "getScreentip", context)) : c.Attr("screentip");
        public string GetSupertip(RibbonXControl c, object context)
            => c.Attr("getSupertip") != null ? Convert.ToString(Get(c, "getSupertip", context)) : c.Attr("supertip");
        public Image GetImage(RibbonXControl c, object context) => c.Attr("getImage") != null ? Get(c, "getImage", context) as Image : null;
        /// <summary>dynamicMenu: the menu XML getContent returns, parsed.</summary>
        public RibbonXControl GetContent(RibbonXControl c, object context)
        {
            var xml = Convert.ToString(Get(c, "getContent", context));
            return string.IsNullOrEmpty(xml) ? null : new RibbonXControl(XElement.Parse(xml), c);
        }
        public void OnAction(RibbonXControl c, object context)
        {
            var name = c.Attr("onAction") ?? throw new InvalidOperationException("Control " + c.Id + " has no onAction");
            Call(name, Ctl(c, context));
        }
    }
}
