/*
 * Wraps GridControl with its own GridView that disallows adding rows and editing, anchors the
 * control to all four sides, and re-raises the view's double-click as this control's DoubleClick
 * event.
 */
using DevExpress.Utils;
using DevExpress.XtraGrid;
using DevExpress.XtraGrid.Views.Grid;
using System;
using System.Drawing;
using System.Windows.Forms;

namespace DRARODOR.UI.DevEx.WindowsFormsElements.FormElements
{
  public class DRARODORDevExInfoGridControl : GridControl
  {
    private GridView m_gridView;
    public GridView GridView => m_gridView;
    /// <summary>
    /// Declared on this class, so handlers attached through this type receive the grid view's
    /// double-clicks.
    /// </summary>
    public event EventHandler DoubleClick;
    public DRARODORDevExInfoGridControl() : this(null) { }
    public DRARODORDevExInfoGridControl(Font fontSet) : base()
    {
      Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
      this.Padding = new Padding(0);
      this.Margin = new Padding(0);
      if (fontSet != null)
      {
        this.Font = fontSet;
      }
      this.m_gridView = new GridView();
      this.m_gridView.OptionsBehavior.AllowAddRows = DefaultBoolean.False;
      this.m_gridView.OptionsBehavior.Editable = false;
      this.m_gridView.DoubleClick += M_gridView_DoubleClick;

      this.MainView = m_gridView;
    }

    private void M_gridView_DoubleClick(object sender, EventArgs e)
    {
      // Forwards the event with this control as sender and the view's event args. Nothing happens
      // when no handler is attached.
      DoubleClick?.Invoke(this, e);
    }
  }
}
