// Stand-in for the DRARODOR programs the add-ins start from the DRARODOR folder: DRARODORMessageVonEmail.exe,
// DRARODORAnfrageEmail.exe, DRARODOROutlookArchivierung.exe, DRARODOROutlookNachArchivierung.exe,
// DRARODORMailJob.exe and DRARODOREmailReminderAnzeige.exe. One program, copied by the build under those six
// names; it knows by its own file name which program it plays. It works on the data folder StandInData/ beside it.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Text;
using System.Threading;

namespace DRARODOR.StandIn
{
    internal static class Program
    {
        [STAThread]
        private static int Main(string[] args)
        {
            var env = new StandInEnvironment(args);
            try
            {
                switch (env.ProgramName.ToUpperInvariant())
                {
                    case "DRARODORMESSAGEVONEMAIL": return new Messenger(env).Run();
                    case "DRARODORANFRAGEEMAIL": return new InquiryRecipients(env).Run();
                    case "DRARODOROUTLOOKARCHIVIERUNG":
                    case "DRARODOROUTLOOKNACHARCHIVIERUNG": return new Archiving(env).Run();
                    case "DRARODORMAILJOB": return new MailJobs(env).Run();
                    case "DRARODOREMAILREMINDERANZEIGE": return new ReminderOverview(env).Run();
                    default:
                        Console.Error.WriteLine("DRARODOR-Stellvertreter: unbekannter Programmname " + env.ProgramName +
                                                " (erwartet wird eine der sechs Kopien im DRARODOR-Ordner).");
                        return 1;
                }
            }
            catch (Exception ex)
            {
                env.Log("Fehler: " + ex.GetType().Name + ": " + ex.Message);
                Console.Error.WriteLine(ex);
                return 1;
            }
        }
    }

    /// <summary>The folder layout, the arguments of this call and the log of the stand-in.</summary>
    internal sealed class StandInEnvironment
    {
        // Switches whose value may contain spaces when the caller did not quote it; any other token that does not
        // start a known switch is joined to the value before it.
        private static readonly HashSet<string> KnownSwitches = new HashSet<string>(StringComparer.OrdinalIgnoreCase)
        {
            "checkDRARODORInstallation", "outlook_layout", "word_layout", "result_file_path", "info", "archiv", "order",
            "offer", "calendar_offer", "inquiry", "letter", "phonecall", "open_folder_customer", "open_folder_supplier",
            "open_folder_order", "open_schedule", "open_order", "open_print", "emailList", "email_data", "orderItems",
            "orderData", "no_domain_search", "ask_salutations", "select_text_block", "import_text_blocks",
            "select_customer_address", "select_supplier_address", "get_all_resource_strings", "get_users", "selectRecipients",
            "multi_email", "CheckFiltered"
        };

        private readonly List<KeyValuePair<string, string>> _switches = new List<KeyValuePair<string, string>>();

        public StandInEnvironment(string[] args)
        {
            string exe = Assembly.GetEntryAssembly()?.Location;
            if (string.IsNullOrEmpty(exe)) exe = Environment.GetCommandLineArgs()[0];
            exe = NativePath(exe);
            ProgramName = Path.GetFileNameWithoutExtension(exe);
            BaseFolder = Path.GetDirectoryName(Path.GetFullPath(exe));
            RawArguments = string.Join(" ", args);
            ParseArguments(args);
        }

        public string ProgramName { get; }
        public string BaseFolder { get; }
        public string RawArguments { get; }
        public string TempFolder => Path.Combine(BaseFolder, "Temp");
        public string DataFolder => Path.Combine(BaseFolder, "StandInData");
        public string LogFile => Path.Combine(DataFolder, "log.txt");

        /// <summary>True when the switch was given (with or without value).</summary>
        public bool Has(string name) => _switches.Any(s => s.Key.Equals(name, StringComparison.OrdinalIgnoreCase));

        /// <summary>The value of /name:value or --name=value, quotes removed; null when not given.</summary>
        public string Value(string name)
        {
            foreach (var s in _switches)
                if (s.Key.Equals(name, StringComparison.OrdinalIgnoreCase)) return s.Value;
            return null;
        }

        /// <summary>The first switch given: the command of the messenger (/info, /checkDRARODORInstallation …).</summary>
        public string Command => _switches.Count > 0 ? _switches[0].Key : "";

        private void ParseArguments(string[] args)
        {
            foreach (string arg in args)
            {
                if (string.IsNullOrWhiteSpace(arg)) continue;
                string key = null, value = "";
                if (arg.StartsWith("--"))
                {
                    int eq = arg.IndexOf('=');
                    key = eq < 0 ? arg.Substring(2) : arg.Substring(2, eq - 2);
                    value = eq < 0 ? "" : arg.Substring(eq + 1);
                }
                else if (arg.StartsWith("/"))
                {
                    int colon = arg.IndexOf(':');
                    string candidate = colon < 0 ? arg.Substring(1) : arg.Substring(1, colon - 1);
                    if (KnownSwitches.Contains(candidate) || _switches.Count == 0)
                    {
                        key = candidate;
                        value = colon < 0 ? "" : arg.Substring(colon + 1);
                    }
                }
                if (key == null && _switches.Count > 0)
                {
                    var last = _switches[_switches.Count - 1];
                    _switches[_switches.Count - 1] = new KeyValuePair<string, string>(last.Key, (last.Value + " " + arg).Trim());
                    continue;
                }
                if (key != null) _switches.Add(new KeyValuePair<string, string>(key, value.Trim().Trim('"')));
            }
            for (int i = 0; i < _switches.Count; i++)
                _switches[i] = new KeyValuePair<string, string>(_switches[i].Key, _switches[i].Value.Trim().Trim('"'));
        }

        /// <summary>Paths the add-ins build with '\' are turned into paths of this system.</summary>
        public static string NativePath(string path)
        {
            if (string.IsNullOrEmpty(path)) return path;
            path = path.Trim().Trim('"');
            if (Path.DirectorySeparatorChar == '/') path = path.Replace('\\', '/');
            return path;
        }

        /// <summary>A path inside the data folder; relative paths from the data files are taken from there.</summary>
        public string DataPath(string relative)
        {
            if (string.IsNullOrEmpty(relative)) return DataFolder;
            relative = NativePath(relative);
            return Path.IsPathRooted(relative) ? relative : Path.Combine(DataFolder, relative);
        }

        /// <summary>Appends the call and its result to StandInData/log.txt (several programs may write at once).</summary>
        public void Log(string result)
        {
            string line = $"{DateTime.Now:yyyy-MM-dd HH:mm:ss} {ProgramName} {RawArguments} -> {result}{Environment.NewLine}";
            // Mono does not keep other processes out of an open file: a lock file made with CreateNew does.
            for (int attempt = 0; attempt < 100; attempt++)
            {
                try
                {
                    Directory.CreateDirectory(DataFolder);
                    using (new FileStream(LogFile + ".lock", FileMode.CreateNew, FileAccess.Write, FileShare.None, 1, FileOptions.DeleteOnClose))
                        File.AppendAllText(LogFile, line, new UTF8Encoding(false));
                    return;
                }
                catch (IOException)
                {
                    Thread.Sleep(50);
                }
            }
        }

        public bool NoUi => Environment.GetEnvironmentVariable("DRARODOR_STANDIN_NOUI") == "1";

        /// <summary>DRARODOR_STANDIN_CHOICE: an index (0-based), a name, several separated by ';', or -1 for cancel.</summary>
        public string Choice => Environment.GetEnvironmentVariable("DRARODOR_STANDIN_CHOICE");
    }
}
