// Stand-in for the VSTO loader of an Office host: loads an add-in assembly, finds its StartupObjectAttribute class
// and runs VSTO's order (constructor with factory and service provider, Initialize, InitializeDataBindings,
// ribbon creation, FinishInitialization = Startup; OnShutdown at the end).
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using Microsoft.Office.Core;
using Microsoft.Office.Tools;
using Microsoft.Office.Tools.Ribbon;
using Microsoft.VisualStudio.Tools.Applications.Runtime;

namespace OfficeHost
{
    internal sealed class HostServices : IServiceProvider
    {
        private readonly object _application;
        public HostServices(object application) { _application = application; }
        public object GetService(Type serviceType) => serviceType.IsInstanceOfType(_application) ? _application : null;
    }

    /// <summary>A loaded add-in: its ThisAddIn, its Ribbon XML object and its designer ribbons.</summary>
    public sealed class LoadedAddIn
    {
        internal LoadedAddIn(AddInBase addIn, IRibbonExtensibility extensibility, IReadOnlyList<RibbonBase> designerRibbons)
        {
            AddIn = addIn; RibbonExtensibility = extensibility; DesignerRibbons = designerRibbons;
        }
        /// <summary>The add-in's ThisAddIn.</summary>
        public AddInBase AddIn { get; }
        /// <summary>The object CreateRibbonExtensibilityObject returned (Ribbon XML callbacks), or null.</summary>
        public IRibbonExtensibility RibbonExtensibility { get; }
        /// <summary>The designer ribbons (RibbonBase) CreateRibbonObjects made.</summary>
        public IReadOnlyList<RibbonBase> DesignerRibbons { get; }
    }

    internal static class AddInLoader
    {
        static AddInLoader()
        {
            // Dependencies of an add-in lie beside it.
            AppDomain.CurrentDomain.AssemblyResolve += (s, e) =>
            {
                var name = new AssemblyName(e.Name).Name;
                var loaded = AppDomain.CurrentDomain.GetAssemblies().FirstOrDefault(a => a.GetName().Name == name);
                if (loaded != null) return loaded;
                foreach (var dir in Dirs)
                {
                    var p = Path.Combine(dir, name + ".dll");
                    if (File.Exists(p)) return Assembly.LoadFrom(p);
                }
                return null;
            };
        }

        private static readonly List<string> Dirs = new List<string>();

        internal static Type FindStartupClass(string assemblyPath)
        {
            assemblyPath = Path.GetFullPath(assemblyPath);
            Dirs.Add(Path.GetDirectoryName(assemblyPath));
            // An add-in assembly the caller (a test) already loaded is used as it is, so its statics are shared.
            var name = AssemblyName.GetAssemblyName(assemblyPath).Name;
            var asm = AppDomain.CurrentDomain.GetAssemblies().FirstOrDefault(a => a.GetName().Name == name) ?? Assembly.LoadFrom(assemblyPath);
            Type[] types;
            try { types = asm.GetTypes(); }
            catch (ReflectionTypeLoadException ex) { types = ex.Types.Where(t => t != null).ToArray(); }
            return types.FirstOrDefault(t => t.GetCustomAttributes(typeof(StartupObjectAttribute), false).Length > 0)
                ?? throw new InvalidOperationException("No class with StartupObjectAttribute in " + assemblyPath);
        }

        /// <summary>Runs the VSTO start order; ribbonLoad is called after the ribbons exist and before Startup.</summary>
        internal static LoadedAddIn Load(Type startup, object application, Action<LoadedAddIn> ribbonLoad)
        {
            var ctor = startup.GetConstructors().First(c => c.GetParameters().Length == 2);
            var factory = Activator.CreateInstance(ctor.GetParameters()[0].ParameterType);
            var addIn = (AddInBase)Invoke(() => ctor.Invoke(new[] { factory, new HostServices(application) }));
            Invoke(() => { addIn.HostInitialize(); return null; });
            Invoke(() => { addIn.HostInitializeDataBindings(); return null; });
            var ext = (IRibbonExtensibility)Invoke(() => addIn.HostCreateRibbonExtensibilityObject());
            var ribbons = ((IRibbonExtension[])Invoke(() => addIn.HostCreateRibbonObjects()) ?? new IRibbonExtension[0]).OfType<RibbonBase>().ToList();
            var loaded = new LoadedAddIn(addIn, ext, ribbons);
            ribbonLoad(loaded);
            Invoke(() => { addIn.HostFinishInitialization(); return null; });
            return loaded;
        }

        /// <summary>Calls into add-in code and rethrows its own exception rather than the reflection wrapper.</summary>
        internal static object Invoke(Func<object> f)
        {
            try { return f(); }
            catch (TargetInvocationException ex) when (ex.InnerException != null)
            {
                System.Runtime.ExceptionServices.ExceptionDispatchInfo.Capture(ex.InnerException).Throw();
                throw;
            }
        }
    }
}
