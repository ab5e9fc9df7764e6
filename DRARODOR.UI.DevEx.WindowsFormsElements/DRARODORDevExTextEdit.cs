/*
 * Provides three TextEdit wrappers that fill their cell. The first has 4-pixel padding and margin
 * plus an optional tooltip and font. The data variant has zero spacing, and the read-only info
 * variant is built on the first.
 */
using DevExpress.XtraEditors;
using System.Drawing;
using System.Windows.Forms;

namespace DRARODOR.UI.DevEx.WindowsFormsElements.FormElements
{
  public class DRARODORDevExTextEdit : TextEdit
  {
    public DRARODORDevExTextEdit(Font fontSet = null) : this("", fontSet) { }

    /// <summary>
    /// Empty or whitespace tooltips are skipped, and a null font keeps the inherited one.
    /// </summary>
    public DRARODORDevExTextEdit(string toolTipText, Font fontSet = null) : base()
    {
      if (!string.IsNullOrWhiteSpace(toolTipText))
      {
        this.ToolTip = toolTipText;
      }
      if (fontSet != null)
      {
        this.Font = fontSet;
      }
      this.Dock = DockStyle.Fill;
      this.Padding = new Padding(4);
      this.Margin = new Padding(4);
    }
  }

  public class DRARODORDevExTextEditData : TextEdit
  {
    public DRARODORDevExTextEditData() : base()
    {
      this.Dock = DockStyle.Fill;
      this.Padding = new Padding(0);
      this.Margin = new Padding(0);
    }

    public DRARODORDevExTextEditData(Font fontSet) : this()
    {
      if (fontSet != null)
      {
        this.Font = fontSet;
      }
    }

    /// <summary>
    /// Chains through the font constructor and then the parameterless one, so docking and zero
    /// spacing are set before the tooltip.
    /// </summary>
    public DRARODORDevExTextEditData(string toolTipText, Font fontSet) : this(fontSet)
    {
      if (!string.IsNullOrWhiteSpace(toolTipText))
      {
        this.ToolTip = toolTipText;
      }
    }
  }

  public class DRARODORDevExTextEditInfo : DRARODORDevExTextEdit
  {
    public DRARODORDevExTextEditInfo(Font fontSet = null) : base(fontSet)
    {
      // Only ReadOnly differs from the base: the user cannot edit, but code can still set the
      // text.
      this.ReadOnly = true;
    }
  }
}
