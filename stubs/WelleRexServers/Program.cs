// Starts the WelleRex server stand-ins (project-management API, translation, CRM pipe) on 127.0.0.1 until Enter or end of input.
using System;
using System.IO;
using System.Threading;

namespace WelleRexServers
{
    public static class Program
    {
        /// <summary>
        /// WelleRexServers.exe [--data=&lt;folder&gt; (default StandInData beside the exe)] [--pm-port=N] [--translate-port=N] [--crm-user=name]
        /// Port 0 (default) picks a free port; the chosen addresses are printed.
        /// </summary>
        public static int Main(string[] args)
        {
            string data = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "StandInData"), crmUser = null;
            int pmPort = 0, trPort = 0;
            foreach (var a in args)
            {
                if (a.StartsWith("--data=")) data = a.Substring(7);
                else if (a.StartsWith("--pm-port=")) pmPort = int.Parse(a.Substring(10));
                else if (a.StartsWith("--translate-port=")) trPort = int.Parse(a.Substring(17));
                else if (a.StartsWith("--crm-user=")) crmUser = a.Substring(11);
                else { Console.Error.WriteLine("unknown argument " + a); return 2; }
            }
            Directory.CreateDirectory(data);
            using (var pm = new ProjectManagementServer(data))
            using (var tr = new TranslationServer(data))
            using (var crm = new CrmPipeServer(data, crmUser))
            {
                pm.Save(); // writes pm_state.json on first start, so users, groups and rows can be edited there
                pm.Start(pmPort);
                tr.Start(trPort);
                crm.Start();
                Console.WriteLine("ProjectManagement " + pm.BaseUrl);
                Console.WriteLine("Translation " + tr.BaseUrl);
                Console.WriteLine("CrmPipe " + crm.PipeName);
                if (Console.In.ReadLine() == null) Thread.Sleep(Timeout.Infinite);
            }
            return 0;
        }
    }
}
