// Stand-in for the DevExpress list boxes (ListBoxControl, CheckedListBoxControl, ImageListBoxControl
// with item templates and CustomizeItem), on WinForms ListBox/CheckedListBox. Added objects are
// wrapped in list items so SelectedItem.Value and CheckedItems(i).Value give them back.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using DevExpress.Utils;
using DevExpress.XtraEditors.Controls;
using DevExpress.XtraEditors.Drawing;
using DevExpress.XtraEditors.TableLayout;

namespace DevExpress.XtraEditors
{
  public enum TileItemContentAlignment { Default, TopLeft, TopCenter, TopRight, MiddleLeft, MiddleCenter, MiddleRight, BottomLeft, BottomCenter, BottomRight, Manual }
  public enum TileItemImageScaleMode { Default, NoScale, Stretch, StretchHorizontal, StretchVertical, ZoomInside, ZoomOutside, Squeeze }
  public enum TileItemElementImageBorderMode { None, SingleColor, Inset }

  public class ListBoxControl : ListBox
  {
    public ListBoxControl()
    {
      Appearance = new AppearanceObject();
      Appearance.Changed += (s, e) => { if (Appearance.Font != null) Font = Appearance.Font; };
    }

    public AppearanceObject Appearance { get; }

    public string ToolTip { get => EditorToolTips.Get(this); set => EditorToolTips.Set(this, value); }
  }

  /// <summary>The items of a checked list box; raw objects are wrapped in CheckedListBoxItem.</summary>
  public class CheckedListBoxItemCollection : IEnumerable<CheckedListBoxItem>
  {
    private readonly CheckedListBoxControl m_owner;

    internal CheckedListBoxItemCollection(CheckedListBoxControl owner) { m_owner = owner; }

    public int Count => m_owner.BaseItems.Count;
    public CheckedListBoxItem this[int index] => (CheckedListBoxItem)m_owner.BaseItems[index];

    public int Add(object item) => m_owner.AddWrapped(item as CheckedListBoxItem ?? new CheckedListBoxItem(item));
    public int Add(object value, bool isChecked) => m_owner.AddWrapped(new CheckedListBoxItem(value, isChecked));
    public void Clear() => m_owner.BaseItems.Clear();
    public void RemoveAt(int index) => m_owner.BaseItems.RemoveAt(index);

    public IEnumerator<CheckedListBoxItem> GetEnumerator() => m_owner.BaseItems.Cast<CheckedListBoxItem>().GetEnumerator();
    IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();
  }

  /// <summary>
  /// Checked list box. ItemCheck is raised after the state has changed (CheckedItems already holds
  /// the new state) and not while items are added.
  /// </summary>
  public class CheckedListBoxControl : CheckedListBox
  {
    private bool m_adding;
    private bool m_inCheck;

    public CheckedListBoxControl()
    {
      Appearance = new AppearanceObject();
      Appearance.Changed += (s, e) => { if (Appearance.Font != null) Font = Appearance.Font; };
      Items = new CheckedListBoxItemCollection(this);
    }

    public AppearanceObject Appearance { get; }

    public string ToolTip { get => EditorToolTips.Get(this); set => EditorToolTips.Set(this, value); }

    public new CheckedListBoxItemCollection Items { get; }

    internal ObjectCollection BaseItems => base.Items;

    public new List<CheckedListBoxItem> CheckedItems => Items.Where(i => i.CheckState == CheckState.Checked).ToList();

    public int CheckedItemsCount => CheckedItems.Count;

    public new event EventHandler<DevExpress.XtraEditors.Controls.ItemCheckEventArgs> ItemCheck;

    internal int AddWrapped(CheckedListBoxItem item)
    {
      m_adding = true;
      try
      {
        return base.Items.Add(item, item.CheckState);
      }
      finally
      {
        m_adding = false;
      }
    }

    protected override void OnItemCheck(System.Windows.Forms.ItemCheckEventArgs ice)
    {
      base.OnItemCheck(ice);
      if (ice.Index < 0 || ice.Index >= base.Items.Count) return;
      if (base.Items[ice.Index] is CheckedListBoxItem item)
      {
        item.CheckState = ice.NewValue;
      }
      if (m_adding || m_inCheck) return;
      // The state is set here first, so handlers already see it; the caller's own set is then a no-op.
      m_inCheck = true;
      try
      {
        SetItemCheckState(ice.Index, ice.NewValue);
      }
      finally
      {
        m_inCheck = false;
      }
      ItemCheck?.Invoke(this, new DevExpress.XtraEditors.Controls.ItemCheckEventArgs(ice.Index, ice.NewValue));
    }
  }

  /// <summary>The items of an image list box; raw objects are wrapped in ImageListBoxItem.</summary>
  public class ImageListBoxItemCollection : IEnumerable<ListBoxItem>
  {
    private readonly ImageListBoxControl m_owner;

    internal ImageListBoxItemCollection(ImageListBoxControl owner) { m_owner = owner; }

    public int Count => m_owner.BaseItems.Count;
    public ListBoxItem this[int index] => (ListBoxItem)m_owner.BaseItems[index];

    public int Add(object item) => m_owner.BaseItems.Add(item as ListBoxItem ?? new ImageListBoxItem(item));
    public void Clear() => m_owner.BaseItems.Clear();
    public void RemoveAt(int index) => m_owner.BaseItems.RemoveAt(index);
    public void BeginUpdate() => m_owner.BeginUpdate();
    public void EndUpdate() => m_owner.EndUpdate();

    public IEnumerator<ListBoxItem> GetEnumerator() => m_owner.BaseItems.Cast<ListBoxItem>().GetEnumerator();
    IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();
  }

  /// <summary>What a CustomizeItem handler fills: the drawn item's elements, for the item's value.</summary>
  public class CustomizeTemplatedItemEventArgs : EventArgs
  {
    internal CustomizeTemplatedItemEventArgs(TemplatedItem templatedItem, object dataItem, object value)
    {
      TemplatedItem = templatedItem;
      DataItem = dataItem;
      Value = value;
    }

    public TemplatedItem TemplatedItem { get; }
    public object DataItem { get; }
    public object Value { get; }
  }

  /// <summary>
  /// Owner-drawn list box. With a template, each drawn item raises CustomizeItem and its elements
  /// are laid out in the template's table; MeasureItem reports the item width before drawing.
  /// </summary>
  public class ImageListBoxControl : ListBox
  {
    private bool m_raisingValueChanged;
    private BorderStyles m_borderStyle;

    public ImageListBoxControl()
    {
      DrawMode = DrawMode.OwnerDrawFixed;
      IntegralHeight = false;
      Items = new ImageListBoxItemCollection(this);
      Appearance = new AppearanceObject();
      Appearance.Changed += (s, e) => { if (Appearance.Font != null) Font = Appearance.Font; };
    }

    public AppearanceObject Appearance { get; }

    public new ImageListBoxItemCollection Items { get; }

    internal ObjectCollection BaseItems => base.Items;

    public List<ItemTemplateBase> Templates { get; } = new List<ItemTemplateBase>();

    public new ListBoxItem SelectedItem => base.SelectedItem as ListBoxItem;

    public int ItemCount => base.Items.Count;

    public new BorderStyles BorderStyle
    {
      get => m_borderStyle;
      set
      {
        m_borderStyle = value;
        base.BorderStyle = value == BorderStyles.NoBorder ? System.Windows.Forms.BorderStyle.None : System.Windows.Forms.BorderStyle.Fixed3D;
      }
    }

    public event EventHandler<CustomizeTemplatedItemEventArgs> CustomizeItem;

    /// <summary>Raised before each item is drawn, with the width the item gets.</summary>
    public new event MeasureItemEventHandler MeasureItem;

    /// <summary>
    /// SelectedValueChanged follows each selection change exactly once on either runtime: the
    /// runtime's own raises are dropped and one is raised after SelectedIndexChanged.
    /// </summary>
    protected override void OnSelectedValueChanged(EventArgs e)
    {
      if (m_raisingValueChanged) base.OnSelectedValueChanged(e);
    }

    protected override void OnSelectedIndexChanged(EventArgs e)
    {
      base.OnSelectedIndexChanged(e);
      m_raisingValueChanged = true;
      try { base.OnSelectedValueChanged(EventArgs.Empty); } finally { m_raisingValueChanged = false; }
      Invalidate();
    }

    protected override void OnResize(EventArgs e)
    {
      base.OnResize(e);
      Invalidate();
    }

    protected override void OnDrawItem(DrawItemEventArgs e)
    {
      if (e.Index < 0 || e.Index >= base.Items.Count) return;
      var item = base.Items[e.Index] as ListBoxItem;
      bool selected = (e.State & DrawItemState.Selected) != 0;
      using (var back = new SolidBrush(selected ? Color.FromArgb(204, 228, 247) : BackColor))
      {
        e.Graphics.FillRectangle(back, e.Bounds);
      }
      MeasureItem?.Invoke(this, new MeasureItemEventArgs(e.Graphics, e.Index, ItemHeight) { ItemWidth = Math.Max(0, e.Bounds.Width - 6) });
      if (Templates.Count > 0)
      {
        var templatedItem = new TemplatedItem(Templates[0]);
        CustomizeItem?.Invoke(this, new CustomizeTemplatedItemEventArgs(templatedItem, item, item?.Value));
        TemplatedItemPainter.Paint(e.Graphics, e.Bounds, Templates[0], templatedItem, Font, ForeColor);
      }
      else
      {
        TextRenderer.DrawText(e.Graphics, item?.ToString() ?? "", Font, e.Bounds, ForeColor, TextFormatFlags.Left | TextFormatFlags.VerticalCenter);
      }
      if ((e.State & DrawItemState.Focus) != 0)
      {
        e.DrawFocusRectangle();
      }
    }
  }
}
