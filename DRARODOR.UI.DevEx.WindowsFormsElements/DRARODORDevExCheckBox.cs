/*
 * Preconfigures DevExpress CheckEdit as a fill-docked check box with an SVG glyph, and derives a
 * radio-button variant that swaps the glyph and can join a radio group. Constructors chain outward
 * from the text-only one, so text and layout are set first, then font, then checked state.
 */
using DevExpress.XtraEditors;
using DevExpress.XtraEditors.Controls;

namespace DRARODOR.UI.DevEx.WindowsFormsElements.FormElements
{
  public class DRARODORDevExCheckBox : CheckEdit
  {
    public DRARODORDevExCheckBox(string textSet) : base()
    {
      this.Text = textSet;
      // Automatic height and width are turned off so the control is not sized to its content.
      this.Properties.AutoHeight = false;
      this.Properties.AutoWidth = false;
      this.Padding = new System.Windows.Forms.Padding(0);
      this.Margin = new System.Windows.Forms.Padding(4);
      this.Dock = System.Windows.Forms.DockStyle.Fill;
      this.Properties.CheckBoxOptions.Style = CheckBoxStyle.SvgCheckBox1;
    }
    public DRARODORDevExCheckBox(string textSet, System.Drawing.Font fontSet) : this(textSet)
    {
      this.Font = fontSet;
    }
    public DRARODORDevExCheckBox(string textSet, bool checkedSet, System.Drawing.Font fontSet) : this(textSet, fontSet)
    {
      this.Checked = checkedSet;
    }
  }

  public class DRARODORDevExRadioButton : DRARODORDevExCheckBox
  {
    public DRARODORDevExRadioButton(string textSet) : base(textSet)
    {
      // Runs after the base constructor and overwrites the check-box glyph it set.
      this.Properties.CheckBoxOptions.Style = CheckBoxStyle.SvgRadio1;
    }
    public DRARODORDevExRadioButton(string textSet, int radioGroupIndexSet, bool checkedSet, System.Drawing.Font fontSet) : base(textSet, checkedSet, fontSet)
    {
      this.Properties.CheckBoxOptions.Style = CheckBoxStyle.SvgRadio1;
      // Check edits sharing this index act as one group, where checking one unchecks the others.
      // The single-argument constructor leaves the index at its default.
      this.Properties.RadioGroupIndex = radioGroupIndexSet;
    }
  }
}
