using System;
using System.Windows.Forms;

namespace ControlsExample
{
  /// <summary>
  /// Shows every public control of the two control libraries (DRARODOR.UI.DevEx.WindowsFormsElements on the
  /// DevExpress stand-in, DRARODOR.UI.WindowsFormsElements on WinForms) on one form, filled with sample data.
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
