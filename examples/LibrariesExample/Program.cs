/*
 * Runs one library call, chosen case-insensitively by the first command-line word, with the
 * remaining words as its arguments, and prints the result. A missing or unknown command prints the
 * usage and returns 2. get and post return 1 unless the call result is CallDone.
 */
using System;
using System.Drawing;
using System.Linq;
using System.Net.Http;
using DRARODOR.UI.Helper;
using DRARODOR.WebCommunication.Communicator;
using DRARODOR.WebCommunication.Data;

namespace LibrariesExample
{
  /// <summary>
  /// Beispiel für die Bibliotheken DRARODOR.UI.Helper, DRARODOR.UI.Globals, DRARODOR.WebCommunication.Communicator und DRARODOR.WebCommunication.Data: ruft jede öffentliche Funktion mit den Werten der Kommandozeile auf.
  /// </summary>
  internal static class Program
  {
    private static int Main(string[] args)
    {
      // No arguments give an empty command, which matches no case and reaches the usage line.
      string command = args.Length > 0 ? args[0].ToLowerInvariant() : "";
      string[] rest = args.Skip(1).ToArray();

      switch (command)
      {
        case "corner":   // corner left top width height
          // Needs four integers: with fewer, the indexing throws, and a non-number makes int.Parse
          // throw.
          int[] r = rest.Select(int.Parse).ToArray();
          Console.WriteLine("Sichtbar: {0}", RangeHelper.CheckIfOneTopCornerOfWindowIsVisible(new Rectangle(r[0], r[1], r[2], r[3])));
          return 0;
        case "argument": // argument name /name:12 ...
          int value = 0;
          // rest[0] is the name searched for and the words after it are the arguments. value keeps
          // 0 unless the call sets it.
          bool found = CommandLineHelper.GetArgumentIntValue(rest.Skip(1).ToArray(), rest[0], ref value);
          Console.WriteLine("Gefunden: {0}, Wert: {1}", found, value);
          return 0;
        case "version":  // version datei
          Console.WriteLine("Version: {0}", DRARODOR.UI.Globals.Globals.GetFileVersionInfo(rest[0]));
          return 0;
        case "os":
          Console.WriteLine("{0}, {1}", DRARODOR.UI.Globals.Globals.GetOsVersionInfo(), DRARODOR.UI.Globals.Globals.GetOsArchitectureInfo());
          return 0;
        case "log":      // log datei meldung
          // The message is passed first and the file second, the reverse of the command-line
          // order.
          DRARODOR.UI.Globals.Globals.LogMessage(rest[1], rest[0]);
          Console.WriteLine("Geschrieben: {0}", rest[0]);
          return 0;
        case "get":      // get basisadresse relativeadresse
        case "post":     // post basisadresse relativeadresse inhalt
          var caller = new ApiRestCaller(rest[0], false);
          var callData = new ApiRestCallData { RelativeAddress = rest[1], HttpMethod = command == "get" ? ApiRestCallHttpMethod.Get : ApiRestCallHttpMethod.Post };
          // A post without a third word sends an empty body.
          if (command == "post") callData.HttpContent = new StringContent(rest.Length > 2 ? rest[2] : "");
          ApiRestCallResultData result = caller.DoApiRestCall(callData);
          Console.WriteLine("Ergebnis: {0}, Status: {1}", result.CallResult, result.StatusCode);
          if (result.Content != null) Console.WriteLine(result.Content.ReadAsStringAsync().Result);
          return result.CallResult == ApiRestCallCallResult.CallDone ? 0 : 1;
      }

      Console.WriteLine("Aufruf: LibrariesExample corner|argument|version|os|log|get|post ...");
      return 2;
    }
  }
}
