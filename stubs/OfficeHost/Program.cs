// Stand-in Office host (Outlook or Word) for VSTO add-ins:
//   OfficeHost.exe --outlook <addin.dll> --store <folder> [--script <file>]
//   OfficeHost.exe --word <addin.dll> [document] [--script <file>]
using System;
using System.Windows.Forms;

namespace OfficeHost
{
    internal static class Program
    {
        private static ScriptRunner _runner;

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
            if (script != null) main.Shown += (o, e) => { _runner = new ScriptRunner(script, session, main); _runner.Start(); };
            Application.Run(main);
            return 0;
        }
    }
}
