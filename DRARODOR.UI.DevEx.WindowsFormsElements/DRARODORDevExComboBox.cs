/*
 * Supplies three combo box wrappers: an editable one that fills from a list and selects its first
 * entry, a list-only subclass that blocks typing, and a checked multi-select variant. Each docks
 * to fill with zero margin. Each applies one horizontal alignment to both the edit field and its
 * drop-down, and a given font goes to both as well.
 */
using DevExpress.Utils;
using DevExpress.XtraEditors;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;

namespace DRARODOR.UI.DevEx.WindowsFormsElements.FormElements
{
  public class DRARODORDevExComboBox : ComboBoxEdit
  {
    public DRARODORDevExComboBox() : this("", null, null, HorzAlignment.Default) { }
    public DRARODORDevExComboBox(List<object> items, Font fontSet, HorzAlignment horizontalAlignmentSet) : this("", items, fontSet, horizontalAlignmentSet) { }

    public DRARODORDevExComboBox(string toolTipText, List<object> items, Font fontSet, HorzAlignment horizontalAlignmentSet)
    {
      if (!string.IsNullOrWhiteSpace(toolTipText))
      {
        this.ToolTip = toolTipText;
      }
      if (fontSet != null)
      {
        this.Font = fontSet;
        this.Properties.AppearanceDropDown.Font = fontSet;
      }
      this.Properties.Appearance.TextOptions.HAlignment = horizontalAlignmentSet;
      this.Properties.AppearanceDropDown.TextOptions.HAlignment = horizontalAlignmentSet;
      if ((items != null) && (items.Count > 0))
      {
        // BeginUpdate defers refreshing until EndUpdate. The finally block ends the update even if
        // an Add throws.
        this.Properties.Items.BeginUpdate();
        try
        {
          foreach (var item in items)
          {
            this.Properties.Items.Add(item);
          }
        }
        finally
        {
          this.Properties.Items.EndUpdate();
        }
        // Runs only when at least one item was added, so a null or empty list leaves no item
        // selected.
        this.SelectedIndex = 0;
      }
      this.Dock = DockStyle.Fill;
      this.Padding = new Padding(0);
      this.Margin = new Padding(0);
    }

    /// <summary>
    /// Replaces all entries. The old ones are removed first, so null or an empty sequence leaves
    /// the box empty without setting SelectedIndex.
    /// </summary>
    public void SetItems(IEnumerable<object> items)
    {
      this.Properties.Items.Clear();
      // Count() reads the sequence once and the loop reads it again, so the sequence must yield
      // the same items on both passes.
      if ((items != null) && (items.Count() > 0))
      {
        this.Properties.Items.BeginUpdate();
        try
        {
          foreach (var item in items)
          {
            this.Properties.Items.Add(item);
          }
        }
        finally
        {
          this.Properties.Items.EndUpdate();
        }
        this.SelectedIndex = 0;
      }

    }
  }

  public class DRARODORDevExComboBoxList : DRARODORDevExComboBox
  {
    public DRARODORDevExComboBoxList() : this(null, null, HorzAlignment.Default) { }
    public DRARODORDevExComboBoxList(List<object> items) : this(items, null, HorzAlignment.Default) { }
    public DRARODORDevExComboBoxList(List<object> items, Font fontSet, HorzAlignment horizontalAlignmentSet = HorzAlignment.Default) : base(items, fontSet, horizontalAlignmentSet)
    {

      // DisableTextEditor limits input to picking an entry from the list; text cannot be typed
      // into the field.
      this.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor;
    }
    /// <summary>
    /// The base call passes no tooltip, so the tooltip is applied here after the base constructor
    /// has finished.
    /// </summary>
    public DRARODORDevExComboBoxList(string toolTipText, List<object> items, Font fontSet, HorzAlignment horizontalAlignmentSet) : base(items, fontSet, horizontalAlignmentSet)
    {
      if (!string.IsNullOrWhiteSpace(toolTipText))
      {
        this.ToolTip = toolTipText;
      }

      this.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor;
    }
  }

  public class DRARODORDevExComboBoxCheckedList : CheckedComboBoxEdit
  {
    public DRARODORDevExComboBoxCheckedList() : this(null, null, HorzAlignment.Default) { }
    public DRARODORDevExComboBoxCheckedList(List<object> items) : this(items, null, HorzAlignment.Default) { }
    public DRARODORDevExComboBoxCheckedList(List<object> items, Font fontSet, HorzAlignment horizontalAlignmentSet)
    {
      this.Dock = DockStyle.Fill;
      this.Padding = new Padding(0);
      this.Margin = new Padding(0);
      if (fontSet != null)
      {
        this.Font = fontSet;
        this.Properties.AppearanceDropDown.Font = fontSet;
      }
      this.Properties.Appearance.TextOptions.HAlignment = horizontalAlignmentSet;
      this.Properties.AppearanceDropDown.TextOptions.HAlignment = horizontalAlignmentSet;
      // Clearing first makes the list hold exactly the passed items.
      this.Properties.Items.Clear();
      if ((items != null) && (items.Count > 0))
      {
        foreach (var item in items)
        {
          // Each item is stored as its own value, with its ToString() text as the shown
          // description, so entries must be non-null. No item starts out checked.
          this.Properties.Items.Add(item, item.ToString());
        }
      }
    }
  }
}
