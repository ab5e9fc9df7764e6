/*
 * Checks the file version read from the built assembly, the operating system texts, and how
 * LogMessage appends entries to a log file.
 */
using System;
using System.IO;
using Xunit;

namespace DRARODOR.UI.Globals.Tests
{
  public class GlobalsTests
  {
    [Fact]
    public void DateiversionEinerGebautenAssembly()
    {
      Version version = Globals.GetFileVersionInfo(typeof(Globals).Assembly.Location);

      // The assembly under test is expected to be built with file version 1.0.0.0.
      Assert.Equal(new Version(1, 0, 0, 0), version);
    }

    [Fact]
    public void BetriebssystemInfos()
    {
      // Auf einem Nicht-Windows-System bleibt der Rückfalltext stehen.
      Assert.Equal("Unbekannt", Globals.GetOsVersionInfo());
      Assert.Equal(Environment.Is64BitOperatingSystem ? "64 bit" : "32 bit", Globals.GetOsArchitectureInfo());
    }

    [Fact]
    public void LogMessageHaengtEintraegeAn()
    {
      // A unique name in the temp folder, so the file starts out missing and no other run writes
      // to it.
      string logFile = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") + ".log");

      Globals.LogMessage("erste Meldung", logFile);
      Globals.LogMessage("zweite Meldung", logFile, true);

      string[] lines = File.ReadAllLines(logFile);
      File.Delete(logFile);
      // After two calls the file holds six lines. The messages sit on the second and fifth lines,
      // and the third line is empty.
      Assert.Equal(6, lines.Length);
      Assert.Equal("erste Meldung", lines[1]);
      Assert.Equal("", lines[2]);
      Assert.Equal("zweite Meldung", lines[4]);
    }
  }
}
