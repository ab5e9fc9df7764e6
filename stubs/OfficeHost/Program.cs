// Stand-in Office host (Outlook or Word) for VSTO add-ins:
//   OfficeHost.exe --outlook <addin.dll> --store <folder> [--script <file>]
//   OfficeHost.exe --word <addin.dll> [document] [--script <file>]
using System;
using System.IO;
using System.Linq;
using System.Windows.Forms;

namespace OfficeHost
{
    internal static class Program
    {
        [STAThread]
        private static int Main(string[] args)
        {
            string outlook = null, word = null, store = null, script = null, document = null;
            for (int i = 0; i < args.Length; i++)
            {
                switch (args[i])
                {
                    case "--outlook": outlook = args[++i]; break;
                    case "--word": word = args[++i]; break;
                    case "--store": store = args[++i]; break;
                    case "--script": script = args[++i]; break;
                    default: document = args[i]; break;
                }
            }
            if ((outlook == null) == (word == null) || outlook != null && store == null)
            {
                Console.Error.WriteLine("Usage: OfficeHost.exe --outlook <addin.dll> --store <folder> [--script <file>]\n"
                    + "       OfficeHost.exe --word <addin.dll> [document] [--script <file>]");
                return 2;
            }
            // As VSTO does, the add-in runs in an AppDomain of its own whose base is the add-in's folder and which has
            // no entry assembly: BaseDirectory and My.Application.Info name the add-in, not this host.
            var addIn = Path.GetFullPath(outlook ?? word);
            var domain = AppDomain.CreateDomain(Path.GetFileName(addIn), null,
                new AppDomainSetup { ApplicationBase = Path.GetDirectoryName(addIn), ConfigurationFile = addIn + ".config" });
            var host = (HostRun)domain.CreateInstanceFromAndUnwrap(typeof(Program).Assembly.Location, typeof(HostRun).FullName);
            return host.Run(outlook, word, store, script, document);
        }
    }

    /// <summary>The host's windows and message loop, run inside the add-in's AppDomain.</summary>
    internal sealed class HostRun : MarshalByRefObject
    {
        private ScriptRunner _runner;

        public int Run(string outlook, string word, string store, string script, string document)
        {
            Application.EnableVisualStyles();
            Application.SetUnhandledExceptionMode(UnhandledExceptionMode.CatchException);
            Application.ThreadException += (s, e) => Log.Error("UI", e.Exception);
            Form main;
            HostSession session;
            if (outlook != null)
            {
                var s = OutlookSession.Start(outlook, store);
                session = s;
                main = new OutlookWindow(s);
            }
            else
            {
                var s = WordSession.Start(word, document);
                session = s;
                main = new WordWindow(s);
            }
            Log.Info("started " + session.AddIn.GetType().FullName);
            bool quit = false;
            session.QuitRequested += (s, e) => quit = true;
            Application.Idle += (s, e) =>
            {
                // Mono leaves the other windows disabled when a modal dialog ends with Hide(); Windows enables them
                // again. A quit asked for while a dialog is open ends the host once the dialog is gone.
                var modal = ScriptRunner.Dialog();
                foreach (var f in Application.OpenForms.Cast<Form>().ToList().Where(f => !f.Enabled && (modal == null || f == modal))) f.Enabled = true;
                if (quit && modal == null && !main.IsDisposed) { quit = false; main.Close(); }
            };
            if (script != null) main.Shown += (o, e) => { _runner = new ScriptRunner(script, session, main); _runner.Start(); };
            Application.Run(main);
            return 0;
        }
    }
}
