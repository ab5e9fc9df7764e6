/*
 * Subclasses GroupControl as a captioned, fill-docked container with no padding. Its margin is 4
 * pixels unless another all-sides margin is given.
 */
using DevExpress.XtraEditors;
using System.Windows.Forms;

namespace DRARODOR.UI.DevEx.WindowsFormsElements.FormElements
{
  public class DRARODORDevExGroupControl : GroupControl
  {
    public DRARODORDevExGroupControl() : this("") { }
    public DRARODORDevExGroupControl(string textSet) : this(textSet, 4) { }
    public DRARODORDevExGroupControl(string textSet, int marginAllSides) : base()
    {
      this.Text = textSet;
      this.Padding = new Padding(0);
      this.Margin = new Padding(marginAllSides);
      this.Dock = DockStyle.Fill;
    }
  }
}
