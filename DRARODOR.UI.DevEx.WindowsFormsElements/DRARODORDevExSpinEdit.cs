/*
 * Preconfigures SpinEdit to fill its cell with zero padding and margin, starting at the given
 * integer value.
 */
using DevExpress.XtraEditors;
using System.Windows.Forms;

namespace DRARODOR.UI.DevEx.WindowsFormsElements.FormElements
{
  public class DRARODORDevExSpinEdit : SpinEdit
  {
    public DRARODORDevExSpinEdit(int valueSet) : base()
    {
      this.Dock = DockStyle.Fill;
      this.Padding = new Padding(0);
      this.Margin = new Padding(0);
      this.Value = valueSet;
    }
  }
}
