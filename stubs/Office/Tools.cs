// Stand-in for the VSTO runtime (Microsoft.Office.Tools.Common / .Outlook / .Word): the add-in base class with
// its lifecycle, the factories, the task pane collection and the form region collections. The lifecycle is
// protected as in VSTO; the OfficeHost drives it through the public Host* methods of AddInBase.
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using System.Reflection;
using Microsoft.Office.Tools.Ribbon;

namespace Microsoft.Office.Tools
{
    /// <summary>Base of the add-in factories; holds the one ribbon factory of the add-in.</summary>
    public class Factory
    {
        private readonly RibbonFactory _ribbonFactory = new RibbonFactory();

        public RibbonFactory GetRibbonFactory() => _ribbonFactory;

        public CustomTaskPaneCollection CreateCustomTaskPaneCollection(object host, object container, string primaryCookie, string identifier, object parent)
            => new CustomTaskPaneCollection(identifier);
    }

    /// <summary>Task panes of an add-in (none are created by the add-ins, but the collection is initialised and disposed).</summary>
    public class CustomTaskPaneCollection : IDisposable
    {
        private int _initDepth;
        public CustomTaskPaneCollection(string name) { Name = name; }
        public string Name { get; }
        public bool IsDisposed { get; private set; }
        public void BeginInit() => _initDepth++;
        public void EndInit() => _initDepth--;
        public void Dispose() => IsDisposed = true;
    }

    /// <summary>Cache of data members; an add-in without a document has no cached data.</summary>
    public class CachedDataHost
    {
        private readonly HashSet<string> _cached = new HashSet<string>();
        public bool IsCacheInitialized => false;
        public void FillCachedData(object host) { }
        public void StartCaching(object host, string memberName) => _cached.Add(memberName);
        public void StopCaching(object host, string memberName) => _cached.Remove(memberName);
        public bool IsCached(object host, string memberName) => _cached.Contains(memberName);
        public bool NeedsFill(object host, string memberName) => false;
    }

    /// <summary>Base of every add-in's ThisAddIn: VSTO's lifecycle in its order.</summary>
    public class AddInBase : Component
    {
        private readonly IServiceProvider _serviceProvider;
        private bool _initializing;

        public AddInBase(Factory factory, IServiceProvider serviceProvider, string primaryCookie, string identifier)
        {
            AddInFactory = factory;
            _serviceProvider = serviceProvider;
            PrimaryCookie = primaryCookie;
            Identifier = identifier;
            DataHost = new CachedDataHost();
            base.Disposed += (s, e) => Disposed?.Invoke(this, e);
        }

        public Factory AddInFactory { get; }
        public string PrimaryCookie { get; }
        public string Identifier { get; }
        public CachedDataHost DataHost { get; }
        public bool IsInitializing => _initializing;

        public event EventHandler Startup;
        public event EventHandler Shutdown;
        public event EventHandler BindingContextChanged;
        public new event EventHandler Disposed;

        public void BeginInit() => _initializing = true;
        public void EndInit() => _initializing = false;

        protected T GetHostItem<T>(Type type, string cookie)
        {
            object item = _serviceProvider?.GetService(type);
            if (item == null) throw new InvalidOperationException("Host has no item " + cookie + " of type " + type.FullName);
            return (T)item;
        }

        protected virtual void Initialize() { }
        protected virtual void InitializeDataBindings() { }
        protected virtual void FinishInitialization() => OnStartup();
        protected virtual void OnStartup() => Startup?.Invoke(this, EventArgs.Empty);
        protected virtual void OnShutdown() => Shutdown?.Invoke(this, EventArgs.Empty);
        protected virtual Microsoft.Office.Core.IRibbonExtensibility CreateRibbonExtensibilityObject() => null;

        /// <summary>Designer ribbons of the add-in's assembly, made as VSTO makes them (parameterless constructor).</summary>
        protected virtual IRibbonExtension[] CreateRibbonObjects()
        {
            return GetType().Assembly.GetTypes()
                .Where(t => typeof(RibbonBase).IsAssignableFrom(t) && !t.IsAbstract && t.GetConstructor(Type.EmptyTypes) != null)
                .Select(t => (IRibbonExtension)Activator.CreateInstance(t))
                .ToArray();
        }

        protected void OnBindingContextChanged() => BindingContextChanged?.Invoke(this, EventArgs.Empty);

        // Host drivers (the OfficeHost runs the VSTO order through these).
        [EditorBrowsable(EditorBrowsableState.Never)] public void HostInitialize() => Initialize();
        [EditorBrowsable(EditorBrowsableState.Never)] public void HostInitializeDataBindings() => InitializeDataBindings();
        [EditorBrowsable(EditorBrowsableState.Never)] public Microsoft.Office.Core.IRibbonExtensibility HostCreateRibbonExtensibilityObject() => CreateRibbonExtensibilityObject();
        [EditorBrowsable(EditorBrowsableState.Never)] public IRibbonExtension[] HostCreateRibbonObjects() => CreateRibbonObjects();
        [EditorBrowsable(EditorBrowsableState.Never)] public void HostFinishInitialization() => FinishInitialization();
        [EditorBrowsable(EditorBrowsableState.Never)] public void HostShutdown() { OnShutdown(); Dispose(); }
    }
}

namespace Microsoft.Office.Tools.Outlook
{
    /// <summary>The Outlook add-in factory.</summary>
    public class Factory : Microsoft.Office.Tools.Factory { }

    public interface IFormRegion { }

    public class FormRegionFactoryResolveEventArgs : EventArgs
    {
        public FormRegionFactoryResolveEventArgs(string formRegionName) { FormRegionName = formRegionName; }
        public string FormRegionName { get; }
        public object FormRegionFactory { get; set; }
    }

    public delegate void FormRegionFactoryResolveEventHandler(object sender, FormRegionFactoryResolveEventArgs e);

    public class FormRegionCollectionBase : System.Collections.ObjectModel.ReadOnlyCollection<IFormRegion>
    {
        public FormRegionCollectionBase(IList<IFormRegion> list) : base(list) { }
    }

    public class OutlookAddInBase : AddInBase
    {
        // The add-ins declare no form regions, so every window has an empty list.
        private readonly List<IFormRegion> _formRegions = new List<IFormRegion>();

        public OutlookAddInBase(Factory factory, IServiceProvider serviceProvider, string primaryCookie, string identifier)
            : base(factory, serviceProvider, primaryCookie, identifier) { }

        public event FormRegionFactoryResolveEventHandler FormRegionFactoryResolve;

        public IList<IFormRegion> GetFormRegions() => _formRegions.AsReadOnly();

        public FormRegionCollectionBase GetFormRegions(object windowOrInspector, Type formRegionCollectionType)
        {
            var list = _formRegions.AsReadOnly();
            return (FormRegionCollectionBase)Activator.CreateInstance(formRegionCollectionType,
                BindingFlags.Instance | BindingFlags.Public | BindingFlags.NonPublic, null, new object[] { list }, null);
        }

        protected void OnFormRegionFactoryResolve(FormRegionFactoryResolveEventArgs e) => FormRegionFactoryResolve?.Invoke(this, e);
    }
}

namespace Microsoft.Office.Tools.Word
{
    /// <summary>The Word add-in factory (VSTO's generated Globals names it ApplicationFactory).</summary>
    public class ApplicationFactory : Microsoft.Office.Tools.Factory { }

    public class Factory : ApplicationFactory { }
}
