/*
 * Subclasses DevExpress WinForms layout groups, list boxes, a picture editor, a ribbon status bar
 * and a progress panel, presetting layout and behavior in each constructor so callers need fewer
 * settings. The table group clears its default row and column definitions, so its grid holds only
 * what AddColumn and AddRow add. AddGroup and AddItem then place children by zero-based column and
 * row index into that grid. The flow group and the list boxes instead take items in the order they
 * are added.
 */
namespace DRARODOR.UI.DevEx.WindowsFormsElements.FormElements {
    using DRARODOR.UI.DevEx.WindowsFormsElements.FormElements;
    using DevExpress.XtraEditors;
    using DevExpress.XtraLayout;
    using DevExpress.XtraLayout.Utils;
    using DevExpress.XtraBars.Ribbon;
    using System.Windows.Forms;
    using System.Drawing;
    using DevExpress.XtraEditors.Controls;
    using DevExpress.XtraEditors.Drawing;
    using DevExpress.XtraEditors.ViewInfo;
    using DevExpress.XtraWaitForm;

    public class DRARODORDevExLayoutControlGroupTable : DRARODORDevExLayoutControlGroup {
        public DRARODORDevExLayoutControlGroupTable() {
            // Table mode makes the group place children by its ColumnDefinitions and
            // RowDefinitions instead of free positioning.
            this.LayoutMode = LayoutMode.Table;
            ((DefinitionBaseCollection)base.OptionsTableLayoutGroup.ColumnDefinitions).Clear();
            ((DefinitionBaseCollection)base.OptionsTableLayoutGroup.RowDefinitions).Clear();
            // With the caption and borders hidden, the group serves as an invisible grid around
            // its children.
            this.TextVisible = false;

            this.GroupBordersVisible = false;
        }

        /// <summary>
        /// <para>SizeType.Absolute => width in pixels; SizeType.AutoSize => width automatically calculated; SizeType.Percent => width in %</para>
        /// </summary>
        public void AddColumn(SizeType sizeTypeSet, double widthSet) {
            var column = new ColumnDefinition {
                SizeType = sizeTypeSet,
                Width = widthSet
            };

            ((DefinitionBaseCollection)base.OptionsTableLayoutGroup.ColumnDefinitions).Add(column);
        }

        /// <summary>
        /// <para>SizeType.Absolute => height in pixels; SizeType.AutoSize => height automatically calculated; SizeType.Percent => height in %</para>
        /// </summary>
        public void AddRow(SizeType sizeTypeSet, double heightSet) {
            var row = new RowDefinition {
                SizeType = sizeTypeSet,
                Height = heightSet
            };

            ((DefinitionBaseCollection)base.OptionsTableLayoutGroup.RowDefinitions).Add(row);
        }

        /// <summary>
        /// <para>Columns and rows start at 0 and increment by 1</para>
        /// </summary>
        public void AddGroup(LayoutGroup groupAdd, int columnSet, int rowSet) {
            // base.AddGroup returns the group it added, and the cell indexes are set on that
            // returned object.
            var group = base.AddGroup(groupAdd);

            group.OptionsTableLayoutItem.ColumnIndex = columnSet;
            group.OptionsTableLayoutItem.RowIndex = rowSet;
        }

        /// <summary>
        /// <para>Columns and rows start at 0 and increment by 1</para>
        /// </summary>
        public void AddItem(Control controlAdd, int columnSet, int rowSet) {
            // The empty caption and TextVisible = false leave only the control in the cell, and
            // zero padding lets it reach the cell edges.
            var item = base.AddItem("", controlAdd);

            item.OptionsTableLayoutItem.ColumnIndex = columnSet;
            item.OptionsTableLayoutItem.RowIndex = rowSet;
            item.Padding = new DevExpress.XtraLayout.Utils.Padding(0);
            item.TextVisible = false;
        }

        /// <summary>
        /// <para>Columns and rows start at 0 and increment by 1</para>
        /// </summary>
        public void AddItem(Control controlAdd, int columnSet, int rowSet, int columnSpanSet, int rowSpanSet) {
            var item = base.AddItem("", controlAdd);

            item.OptionsTableLayoutItem.ColumnIndex = columnSet;
            item.OptionsTableLayoutItem.RowIndex = rowSet;
            // Spans count cells from the start cell, so column 1 with span 2 covers columns 1 and
            // 2.
            item.OptionsTableLayoutItem.ColumnSpan = columnSpanSet;
            item.OptionsTableLayoutItem.RowSpan = rowSpanSet;
            item.Padding = new DevExpress.XtraLayout.Utils.Padding(0);
            item.TextVisible = false;
        }
    }

    public class DRARODORDevExLayoutControlGroupTableSub : DRARODORDevExLayoutControlGroupTable {
        public DRARODORDevExLayoutControlGroupTableSub() {
            // Zero padding removes the inset on top of the table setup inherited from the base
            // constructor.
            this.Padding = new DevExpress.XtraLayout.Utils.Padding(0);
        }
    }

    public class DRARODORDevExLayoutControlGroupFlow : DRARODORDevExLayoutControlGroup {
        public DRARODORDevExLayoutControlGroupFlow() {
            // Flow mode lays items out one after another in the order they are added, wrapping
            // when the width runs out.
            this.LayoutMode = LayoutMode.Flow;

            this.TextVisible = false;
            this.GroupBordersVisible = false;
        }

        public void AddItem(Control controlAdd) {
            // The caption is hidden on the returned item, so only the control shows.
            base.AddItem("", controlAdd).TextVisible = false;
        }
    }

    public class DRARODORDevExListBox : ListBoxControl {
        public DRARODORDevExListBox(Font fontSet = null) {
            // Fill docking plus zero padding and margin make the list occupy its whole container.
            this.Dock = DockStyle.Fill;

            this.Padding = new System.Windows.Forms.Padding(0);
            this.Margin = new System.Windows.Forms.Padding(0);

            // A null font keeps the control's default appearance font.
            if (fontSet != null) {
                this.Appearance.Font = fontSet;
            }
        }

        public void AddItem(object itemSet, bool checkedSet) {
            // Each value is stored as a CheckedListBoxItem that carries the value together with
            // its check state.
            this.Items.Add(new CheckedListBoxItem(itemSet, checkedSet));
        }
    }

    public class DRARODORDevExCheckedListBox : CheckedListBoxControl {
        /// <summary>
        /// Chains with an empty tooltip, which the whitespace check below treats as no tooltip.
        /// </summary>
        public DRARODORDevExCheckedListBox(Font fontSet = null) : this("", fontSet) { }

        public DRARODORDevExCheckedListBox(string toolTipText, Font fontSet = null) {
            // Null, empty or whitespace-only text leaves ToolTip unset.
            if (!string.IsNullOrWhiteSpace(toolTipText)) {
                this.ToolTip = toolTipText;
            }

            this.Dock = DockStyle.Fill;

            this.Padding = new System.Windows.Forms.Padding(0);
            this.Margin = new System.Windows.Forms.Padding(0);

            // A single click toggles the check instead of first only selecting the item.
            this.CheckOnClick = true;

            if (fontSet != null) {
                this.Appearance.Font = fontSet;
            }
        }

        public void AddItem(object itemSet, bool checkedSet) {
            this.Items.Add(new CheckedListBoxItem(itemSet, checkedSet));
        }
    }

    public class DRARODORDevExImageListBox : ImageListBoxControl {
        public DRARODORDevExImageListBox() {
            this.Dock = DockStyle.Fill;

            this.Padding = new System.Windows.Forms.Padding(0);
            this.Margin = new System.Windows.Forms.Padding(0);
        }

        public void AddItem(object itemSet, bool checkedSet) {
            // Items are wrapped in CheckedListBoxItem here too, the same as in the other list
            // boxes.
            this.Items.Add(new CheckedListBoxItem(itemSet, checkedSet));
        }
    }

    public class DRARODORDevExPictureBox : PictureEdit {
        public DRARODORDevExPictureBox(Bitmap imageSet) {
            this.Image = imageSet;
            // Zoom scales the image to fit the control while keeping its aspect ratio.
            this.Properties.SizeMode = PictureSizeMode.Zoom;
            this.Properties.OptionsMask.MaskType = PictureEditMaskType.None;
            this.BorderStyle = BorderStyles.NoBorder;
            // Read-only with TabStop off makes the picture display-only and skipped by the Tab
            // key.
            this.ReadOnly = true;
            this.Dock = DockStyle.Fill;
            this.Padding = new System.Windows.Forms.Padding(0);
            this.Margin = new System.Windows.Forms.Padding(0);
            this.TabStop = false;
            this.PopupMenuShowing += DRARODORDevExPictureBox_PopupMenuShowing;
        }

        private void DRARODORDevExPictureBox_PopupMenuShowing(object sender, DevExpress.XtraEditors.Events.PopupMenuShowingEventArgs e) {
            // Cancelling the event suppresses the editor's built-in context menu on right-click.
            e.Cancel = true;
        }
    }

    public class DRARODORDevExRibbonStatusBar : RibbonStatusBar {
        public DRARODORDevExRibbonStatusBar() {
            // Docking to the bottom keeps the bar along the lower edge of its parent.
            this.Anchor = AnchorStyles.Left | AnchorStyles.Right;
            this.Dock = DockStyle.Bottom;
            // The size grip is hidden, so the bar shows no resize handle in its corner.
            this.ShowSizeGrip = false;
        }
    }

    public class DRARODORDevProgressPanel : ProgressPanel {
        public DRARODORDevProgressPanel(string headerSet, string infoSet) {
            // The panel gets a fixed height of 50 pixels.
            this.Height = 50;

            // Caption shows the header text and Description shows the info text.
            this.Caption = headerSet;
            this.Description = infoSet;
        }
    }
}
