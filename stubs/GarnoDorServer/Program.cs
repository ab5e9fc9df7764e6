// Start program of the GarnoDor web API stand-in (see StandInServer.cs): serves on 127.0.0.1 until Ctrl+C.
// Arguments: [--port N] (default: a free port) [--seed file.json] (default: garnodor-seed.json beside the exe).
using System;
using System.Threading;

namespace GarnoDorServer
{
    internal static class Program
    {
        private static int Main(string[] args)
        {
            int port = 0;
            string seed = StandInServer.DefaultSeedFile;
            for (int i = 0; i + 1 < args.Length; i += 2)
            {
                switch (args[i].ToLowerInvariant())
                {
                    case "--port": port = int.Parse(args[i + 1]); break;
                    case "--seed": seed = args[i + 1]; break;
                    default: Console.Error.WriteLine("Unbekanntes Argument: " + args[i]); return 2;
                }
            }

            using var server = new StandInServer(seed);
            server.Start(port);
            Console.WriteLine("GarnoDor stand-in listening on " + server.BaseUrl);
            var stop = new ManualResetEvent(false);
            Console.CancelKeyPress += (s, e) => { e.Cancel = true; stop.Set(); };
            stop.WaitOne();
            return 0;
        }
    }
}
