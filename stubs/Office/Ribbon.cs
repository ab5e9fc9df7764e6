// Stand-in for VSTO's designer ribbon (Microsoft.Office.Tools.Ribbon): RibbonBase with its tabs, groups,
// buttons and labels as the *.Designer.vb files build them, the factory that makes them and the ribbon
// collection of the generated Globals. The OfficeHost shows the controls, raises Load and routes Click.
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Linq;
using System.Reflection;
using Microsoft.Office.Core;

namespace Microsoft.Office.Tools.Ribbon
{
    public interface IRibbonExtension { }

    public delegate void RibbonUIEventHandler(object sender, RibbonUIEventArgs e);
    public delegate void RibbonControlEventHandler(object sender, RibbonControlEventArgs e);

    public class RibbonUIEventArgs : EventArgs
    {
        public RibbonUIEventArgs(IRibbonUI ribbonUI) { RibbonUI = ribbonUI; }
        public IRibbonUI RibbonUI { get; }
    }

    public class RibbonControlEventArgs : EventArgs
    {
        public RibbonControlEventArgs(RibbonControl control) { Control = control; }
        public RibbonControl Control { get; }
    }

    public enum RibbonControlIdType { Custom = 0, Office = 1 }

    public class RibbonControlId
    {
        public RibbonControlIdType ControlIdType { get; set; }
        public string OfficeId { get; set; }
    }

    /// <summary>Makes the designer ribbon's controls and remembers the ribbons made on it.</summary>
    public class RibbonFactory
    {
        internal readonly List<RibbonBase> Ribbons = new List<RibbonBase>();
        public RibbonTab CreateRibbonTab() => new RibbonTab();
        public RibbonGroup CreateRibbonGroup() => new RibbonGroup();
        public RibbonButton CreateRibbonButton() => new RibbonButton();
        public RibbonLabel CreateRibbonLabel() => new RibbonLabel();
    }

    public abstract class RibbonComponent : Component
    {
        public string Name { get; set; }
        public object Tag { get; set; }
        public RibbonComponent Parent { get; internal set; }

        /// <summary>The ribbon this component belongs to.</summary>
        public RibbonBase Ribbon
        {
            get
            {
                RibbonComponent c = this;
                while (c.Parent != null) c = c.Parent;
                return c as RibbonBase;
            }
        }

        /// <summary>
        /// SuspendLayout does nothing in this stub, unlike VSTO, where layout waits until
        /// ResumeLayout; here each Label, Visible or Enabled set on a control already attached to a
        /// ribbon raises Changed at once.
        /// </summary>
        public void SuspendLayout() { }
        public void ResumeLayout(bool performLayout) { if (performLayout) PerformLayout(); }
        public void PerformLayout() => Ribbon?.RaiseChanged();
    }

    public class RibbonControl : RibbonComponent
    {
        private string _label;
        private bool _visible = true;
        private bool _enabled = true;
        public string Label { get => _label; set { _label = value; Ribbon?.RaiseChanged(); } }
        public bool Visible { get => _visible; set { _visible = value; Ribbon?.RaiseChanged(); } }
        public bool Enabled { get => _enabled; set { _enabled = value; Ribbon?.RaiseChanged(); } }
        public string ScreenTip { get; set; }
        public string SuperTip { get; set; }
    }

    public class RibbonControlCollection<T> : Collection<T> where T : RibbonComponent
    {
        private readonly RibbonComponent _owner;
        internal RibbonControlCollection(RibbonComponent owner) { _owner = owner; }
        protected override void InsertItem(int index, T item)
        {
            item.Parent = _owner;
            base.InsertItem(index, item);
        }
    }

    public class RibbonTab : RibbonControl
    {
        public RibbonTab() { Groups = new RibbonControlCollection<RibbonGroup>(this); }
        public RibbonControlCollection<RibbonGroup> Groups { get; }
        public RibbonControlId ControlId { get; } = new RibbonControlId();
    }

    public class RibbonGroup : RibbonControl
    {
        public RibbonGroup() { Items = new RibbonControlCollection<RibbonControl>(this); }
        public RibbonControlCollection<RibbonControl> Items { get; }
    }

    public class RibbonButton : RibbonControl
    {
        public RibbonControlSize ControlSize { get; set; }
        public System.Drawing.Image Image { get; set; }
        public bool ShowImage { get; set; }
        public bool ShowLabel { get; set; } = true;
        public event RibbonControlEventHandler Click;

        /// <summary>Host entry: a click on the button.</summary>
        [EditorBrowsable(EditorBrowsableState.Never)]
        public void PerformClick() => Click?.Invoke(this, new RibbonControlEventArgs(this));
    }

    public class RibbonLabel : RibbonControl { }

    public class RibbonBase : RibbonComponent, IRibbonExtension
    {
        public RibbonBase(RibbonFactory factory)
        {
            Factory = factory;
            Tabs = new RibbonControlCollection<RibbonTab>(this);
            factory.Ribbons.Add(this);
        }

        public RibbonFactory Factory { get; }
        public string RibbonType { get; set; }
        public RibbonControlCollection<RibbonTab> Tabs { get; }
        /// <summary>The window (Explorer or Inspector) the host shows this ribbon in.</summary>
        public object Context { get; set; }
        public IRibbonUI RibbonUI { get; private set; }

        public event RibbonUIEventHandler Load;
        /// <summary>Raised when a control's label or visibility changes, so the host redraws.</summary>
        [EditorBrowsable(EditorBrowsableState.Never)] public event EventHandler Changed;
        internal void RaiseChanged() => Changed?.Invoke(this, EventArgs.Empty);

        /// <summary>Host entry: raises Load with the host's IRibbonUI.</summary>
        [EditorBrowsable(EditorBrowsableState.Never)]
        public void PerformLoad(IRibbonUI ribbonUI)
        {
            RibbonUI = ribbonUI;
            Load?.Invoke(this, new RibbonUIEventArgs(ribbonUI));
        }

        public IEnumerable<RibbonControl> AllControls()
        {
            foreach (var tab in Tabs)
            {
                yield return tab;
                foreach (var g in tab.Groups)
                {
                    yield return g;
                    foreach (var c in g.Items) yield return c;
                }
            }
        }
    }

    /// <summary>Base of the generated ThisRibbonCollection: the add-in's ribbons, per window.</summary>
    public class RibbonCollectionBase : IEnumerable<IRibbonExtension>
    {
        private readonly RibbonFactory _factory;
        private object _context;

        public RibbonCollectionBase(RibbonFactory factory) { _factory = factory; }

        protected T GetRibbon<T>() where T : RibbonBase
            => _factory.Ribbons.OfType<T>().FirstOrDefault(r => _context == null || r.Context == null || r.Context == _context);

        protected T GetRibbonContextCollection<T>(object context) where T : RibbonCollectionBase
        {
            var col = (T)Activator.CreateInstance(typeof(T), BindingFlags.Instance | BindingFlags.Public | BindingFlags.NonPublic,
                null, new object[] { _factory }, null);
            col._context = context;
            return col;
        }

        public IEnumerator<IRibbonExtension> GetEnumerator()
            => _factory.Ribbons.Where(r => _context == null || r.Context == _context).Cast<IRibbonExtension>().GetEnumerator();
        System.Collections.IEnumerator System.Collections.IEnumerable.GetEnumerator() => GetEnumerator();
    }
}
