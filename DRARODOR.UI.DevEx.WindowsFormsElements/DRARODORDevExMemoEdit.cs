/*
 * Preconfigures MemoEdit as a word-wrapping, fill-docked multi-line editor with zero padding and
 * margin, plus a separate read-only variant for showing text.
 */
using DevExpress.XtraEditors;
using System.Drawing;
using System.Windows.Forms;

namespace DRARODOR.UI.DevEx.WindowsFormsElements.FormElements
{
  public class DRARODORDevExMemoEdit : MemoEdit
  {
    public DRARODORDevExMemoEdit() : base()
    {
      this.Properties.WordWrap = true;
      this.Dock = DockStyle.Fill;
      this.Padding = new Padding(0);
      this.Margin = new Padding(0);
    }

    public DRARODORDevExMemoEdit(Font fontSet) : this()
    {
      this.Font = fontSet;
    }
  }

  public class DRARODORDevExMemoEditShowInfoMultiline : MemoEdit
  {
    public DRARODORDevExMemoEditShowInfoMultiline() : base()
    {
      this.Properties.WordWrap = true;
      this.ReadOnly = true;
      this.Dock = DockStyle.Fill;
      this.Padding = new Padding(0);
      this.Margin = new Padding(0);
      // TabStop is off so keyboard tabbing skips this read-only box.
      this.TabStop = false;
    }
  }
}
