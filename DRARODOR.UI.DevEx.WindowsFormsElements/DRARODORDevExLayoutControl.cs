/*
 * Builds table-mode layout controls. The table subclass turns its root group into an empty,
 * captionless table. Callers then add column and row definitions and place groups or controls into
 * cells by index, with optional spans. The main-table and group subclasses add nothing.
 */
using DevExpress.XtraLayout;
using System.Windows.Forms;

namespace DRARODOR.UI.DevEx.WindowsFormsElements.FormElements
{
  public class DRARODORDevExLayoutControl : LayoutControl
  {
    public DRARODORDevExLayoutControl() : base()
    {
    }
  }

  public class DRARODORDevExLayoutControlTable : DRARODORDevExLayoutControl
  {
    public DRARODORDevExLayoutControlTable() : base()
    {
      this.Dock = DockStyle.Fill;
      this.Root.LayoutMode = DevExpress.XtraLayout.Utils.LayoutMode.Table;
      // Default definitions are cleared so that only the columns and rows added through AddColumn
      // and AddRow exist.
      this.Root.OptionsTableLayoutGroup.ColumnDefinitions.Clear();
      this.Root.OptionsTableLayoutGroup.RowDefinitions.Clear();
      this.Root.TextVisible = false;
      this.Root.Padding = new DevExpress.XtraLayout.Utils.Padding(4);
    }

    /// <summary>
    /// widthSet is read according to sizeTypeSet: pixels for Absolute, a relative share for
    /// Percent. Two Percent columns of 50 each split the width in half.
    /// </summary>
    public void AddColumn(SizeType sizeTypeSet, double widthSet)
    {
      var newColDef = new ColumnDefinition();
      newColDef.SizeType = sizeTypeSet;
      newColDef.Width = widthSet;
      this.Root.OptionsTableLayoutGroup.ColumnDefinitions.Add(newColDef);
    }

    public void AddRow(SizeType sizeTypeSet, double heightSet)
    {
      var newRowDef = new RowDefinition();
      newRowDef.SizeType = sizeTypeSet;
      newRowDef.Height = heightSet;
      this.Root.OptionsTableLayoutGroup.RowDefinitions.Add(newRowDef);
    }

    /// <summary>
    /// Indexes count from zero in the order the definitions were added. The base AddGroup returns
    /// the group it added, which is then positioned.
    /// </summary>
    public void AddGroup(LayoutGroup groupAdd, int columnSet, int rowSet)
    {
      var newGroup = this.AddGroup(groupAdd);
      newGroup.OptionsTableLayoutItem.ColumnIndex = columnSet;
      newGroup.OptionsTableLayoutItem.RowIndex = rowSet;
    }

    public void AddGroup(LayoutGroup groupAdd, int columnSet, int rowSet, int columnSpanSet, int rowSpanSet)
    {
      var newGroup = this.AddGroup(groupAdd);
      newGroup.OptionsTableLayoutItem.ColumnIndex = columnSet;
      newGroup.OptionsTableLayoutItem.RowIndex = rowSet;
      newGroup.OptionsTableLayoutItem.ColumnSpan = columnSpanSet;
      newGroup.OptionsTableLayoutItem.RowSpan = rowSpanSet;
    }

    public void AddItem(Control controlAdd, int columnSet, int rowSet)
    {
      // Added with an empty caption and TextVisible off, so only the control shows in the cell.
      var newItem = this.AddItem("", controlAdd);
      newItem.OptionsTableLayoutItem.ColumnIndex = columnSet;
      newItem.OptionsTableLayoutItem.RowIndex = rowSet;
      newItem.TextVisible = false;
    }

    /// <summary>
    /// A column span of 2 at column 0 covers columns 0 and 1.
    /// </summary>
    public void AddItem(Control controlAdd, int columnSet, int rowSet, int columnSpanSet, int rowSpanSet)
    {
      var newItem = this.AddItem("", controlAdd);
      newItem.OptionsTableLayoutItem.ColumnIndex = columnSet;
      newItem.OptionsTableLayoutItem.RowIndex = rowSet;
      newItem.TextVisible = false;
      newItem.OptionsTableLayoutItem.ColumnSpan = columnSpanSet;
      newItem.OptionsTableLayoutItem.RowSpan = rowSpanSet;
    }
  }

  public class DRARODORDevExLayoutControlTableMain : DRARODORDevExLayoutControlTable
  {
    public DRARODORDevExLayoutControlTableMain() : base()
    {

    }
  }

  public class DRARODORDevExLayoutControlGroup : LayoutControlGroup
  {
    public DRARODORDevExLayoutControlGroup() : base()
    {
    }
  }
}
