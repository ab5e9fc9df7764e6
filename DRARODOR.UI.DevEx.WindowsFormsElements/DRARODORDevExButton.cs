/*
 * Wraps SimpleButton so each button starts out filling its cell, with no inner padding, a 4-pixel
 * margin, and an optional tooltip and font.
 */
using DevExpress.XtraEditors;
using System.Drawing;
using System.Windows.Forms;

namespace DRARODOR.UI.DevEx.WindowsFormsElements.FormElements
{
  public class DRARODORDevExButton : SimpleButton
  {
    public DRARODORDevExButton(Font fontSet = null) : this("", fontSet) { }

    public DRARODORDevExButton(string textSet, Font fontSet = null) : this(textSet, "", fontSet) { }

    /// <summary>
    /// Both shorter constructors chain here with empty strings. An empty or whitespace tooltip is
    /// skipped, and a null font keeps the inherited one.
    /// </summary>
    public DRARODORDevExButton(string textSet, string toolTipText, Font fontSet = null)
    {
      this.Text = textSet;
      if (!string.IsNullOrWhiteSpace(toolTipText))
      {
        this.ToolTip = toolTipText;
      }
      if (fontSet != null)
      {
        this.Font = fontSet;
      }
      this.Padding = new Padding(0);
      this.Margin = new Padding(4);
      this.Dock = DockStyle.Fill;
    }
  }
}
