using Microsoft.VisualBasic;
using System;
using System.Linq;


namespace DRARODOR.UI.Helper
{
  public class CommandLineHelper
  {
    public static string ArgumentStart = "/";

    public CommandLineHelper()
    {
    }

    /// <summary>
    /// Looks for a "/name:value" switch and writes its whole-number value into argumentValue;
    /// argumentValue stays unchanged when no match parses. The name gets the leading "/" added if
    /// missing and matches case-insensitively. A later matching switch overwrites an earlier one.
    /// </summary>
    public static bool GetArgumentIntValue(string[] args, string argumentName, ref int argumentValue)
    {
      // ***********************************************************************************************
      // Gibt es einen CommandLine-Schalter mit einem Ganzzahl-Wert ?
      // Falls args NICHT leer ist -> Die Werte durchsuchen
      // ***********************************************************************************************
      Boolean found = false;

      // Falls das erste Zeichen von "ArgumentName" NICHT ArgumentStart ist -> ArgumentStart voraustellen
      if (Strings.Left(argumentName, 1) != ArgumentStart)
        argumentName = ArgumentStart + argumentName;

      foreach (String arg in args)
      {
        // Splitting on every colon means "/port:80:x" yields "80" as the value, and anything after
        // a second colon is ignored.
        String[] values = arg.Split(':');

        if (values.Count() > 1)
          if (values[values.GetLowerBound(0)].Equals(argumentName, StringComparison.InvariantCultureIgnoreCase))
            if (int.TryParse(values[values.GetLowerBound(0) + 1], out int value))
            {
              argumentValue = value;
              found = true;
            }
      }

      return found;
    }
  }
}
