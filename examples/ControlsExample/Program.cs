using System;
using System.Windows.Forms;

namespace ControlsExample
{
  /// <summary>
  /// Shows every public control of the two control libraries (008 on the DevExpress stand-in, 009 on
  /// WinForms) on one form, filled with sample data.
  /// </summary>
  internal static class Program
  {
    [STAThread]
    private static void Main()
    {
      Application.EnableVisualStyles();
      Application.SetCompatibleTextRenderingDefault(false);
      Application.Run(new FrmControls());
    }
  }
}
