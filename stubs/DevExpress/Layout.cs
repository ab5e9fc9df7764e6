// Stand-in for DevExpress.XtraLayout and DevExpress.XtraLayout.Utils (layout control with groups
// and items in table or flow mode); the item tree is laid out with WinForms TableLayoutPanel and
// FlowLayoutPanel containers.
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Linq;
using System.Windows.Forms;
using DevExpress.XtraLayout.Utils;

namespace DevExpress.XtraLayout.Utils
{
  /// <summary>
  /// Items and groups only record settings; LayoutControl turns the tree into nested
  /// TableLayoutPanel, FlowLayoutPanel and GroupBox controls, building them anew on each change, so
  /// unlike DevExpress there is no runtime customization or user resizing of items.
  /// </summary>
  public enum LayoutMode { Regular, Flow, Table }

  /// <summary>Spacing of a layout item around its control.</summary>
  public struct Padding
  {
    public Padding(int all) : this(all, all, all, all) { }

    public Padding(int left, int right, int top, int bottom)
    {
      Left = left;
      Right = right;
      Top = top;
      Bottom = bottom;
    }

    public int Left { get; set; }
    public int Right { get; set; }
    public int Top { get; set; }
    public int Bottom { get; set; }

    internal System.Windows.Forms.Padding ToWinForms() => new System.Windows.Forms.Padding(Left, Top, Right, Bottom);
  }
}

namespace DevExpress.XtraLayout
{
  public class OptionsTableLayoutItem
  {
    public int ColumnIndex { get; set; }
    public int RowIndex { get; set; }
    public int ColumnSpan { get; set; } = 1;
    public int RowSpan { get; set; } = 1;
  }

  public abstract class BaseLayoutItem
  {
    public string Text { get; set; } = "";
    public bool TextVisible { get; set; } = true;
    public Utils.Padding Padding { get; set; } = new Utils.Padding(2);
    public OptionsTableLayoutItem OptionsTableLayoutItem { get; } = new OptionsTableLayoutItem();

    internal abstract System.Windows.Forms.Control Build(bool fill);
  }

  /// <summary>A control in the layout, with an optional caption beside it.</summary>
  public class LayoutControlItem : BaseLayoutItem
  {
    public System.Windows.Forms.Control Control { get; set; }

    internal override System.Windows.Forms.Control Build(bool fill)
    {
      System.Windows.Forms.Control result = Control;
      if (TextVisible && !string.IsNullOrEmpty(Text))
      {
        var pair = new TableLayoutPanel { ColumnCount = 2, RowCount = 1, AutoSize = !fill };
        pair.ColumnStyles.Add(new ColumnStyle(SizeType.AutoSize));
        pair.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 100));
        pair.Controls.Add(new Label { Text = Text, AutoSize = true, Anchor = AnchorStyles.Left }, 0, 0);
        pair.Controls.Add(Control, 1, 0);
        Control.Dock = DockStyle.Fill;
        result = pair;
      }
      if (fill)
      {
        result.Dock = DockStyle.Fill;
      }
      result.Margin = Padding.ToWinForms();
      return result;
    }
  }

  public abstract class DefinitionBase
  {
    public SizeType SizeType { get; set; } = SizeType.Percent;
  }

  public class ColumnDefinition : DefinitionBase
  {
    public double Width { get; set; } = 50;
  }

  public class RowDefinition : DefinitionBase
  {
    public double Height { get; set; } = 50;
  }

  public class DefinitionBaseCollection : Collection<DefinitionBase>
  {
  }

  public class ColumnDefinitions : DefinitionBaseCollection
  {
  }

  public class RowDefinitions : DefinitionBaseCollection
  {
  }

  public class OptionsTableLayoutGroup
  {
    public OptionsTableLayoutGroup()
    {
      ColumnDefinitions.Add(new ColumnDefinition());
      ColumnDefinitions.Add(new ColumnDefinition());
      RowDefinitions.Add(new RowDefinition());
      RowDefinitions.Add(new RowDefinition());
    }

    public ColumnDefinitions ColumnDefinitions { get; } = new ColumnDefinitions();
    public RowDefinitions RowDefinitions { get; } = new RowDefinitions();
  }

  /// <summary>A group of items; Table mode places them by column/row, Flow side by side, Regular one below the other.</summary>
  public class LayoutGroup : BaseLayoutItem
  {
    internal event EventHandler Changed;

    public LayoutMode LayoutMode { get; set; } = LayoutMode.Regular;
    public OptionsTableLayoutGroup OptionsTableLayoutGroup { get; } = new OptionsTableLayoutGroup();
    public bool GroupBordersVisible { get; set; } = true;
    public List<BaseLayoutItem> Items { get; } = new List<BaseLayoutItem>();

    public LayoutControlItem AddItem(string text, System.Windows.Forms.Control control)
    {
      var item = new LayoutControlItem { Text = text ?? "", Control = control };
      Items.Add(item);
      Changed?.Invoke(this, EventArgs.Empty);
      return item;
    }

    public LayoutGroup AddGroup(LayoutGroup group)
    {
      Items.Add(group);
      group.Changed += (s, e) => Changed?.Invoke(this, EventArgs.Empty);
      Changed?.Invoke(this, EventArgs.Empty);
      return group;
    }

    internal override System.Windows.Forms.Control Build(bool fill)
    {
      System.Windows.Forms.Control content;
      if (LayoutMode == LayoutMode.Table)
      {
        var table = new TableLayoutPanel
        {
          ColumnCount = Math.Max(1, OptionsTableLayoutGroup.ColumnDefinitions.Count),
          RowCount = Math.Max(1, OptionsTableLayoutGroup.RowDefinitions.Count),
        };
        foreach (var column in OptionsTableLayoutGroup.ColumnDefinitions.OfType<ColumnDefinition>())
        {
          table.ColumnStyles.Add(new ColumnStyle(column.SizeType, (float)column.Width));
        }
        foreach (var row in OptionsTableLayoutGroup.RowDefinitions.OfType<RowDefinition>())
        {
          table.RowStyles.Add(new RowStyle(row.SizeType, (float)row.Height));
        }
        foreach (var item in Items)
        {
          var control = item.Build(true);
          var options = item.OptionsTableLayoutItem;
          table.Controls.Add(control, options.ColumnIndex, options.RowIndex);
          table.SetColumnSpan(control, Math.Max(1, options.ColumnSpan));
          table.SetRowSpan(control, Math.Max(1, options.RowSpan));
        }
        content = table;
      }
      else if (LayoutMode == LayoutMode.Flow)
      {
        var flow = new FlowLayoutPanel { FlowDirection = FlowDirection.LeftToRight, WrapContents = true, AutoSize = !fill };
        foreach (var item in Items)
        {
          flow.Controls.Add(item.Build(false));
        }
        content = flow;
      }
      else
      {
        // Regular: one item below the other, each as wide as the group.
        var stack = new TableLayoutPanel { ColumnCount = 1, RowCount = Items.Count + 1, AutoScroll = fill, AutoSize = !fill };
        stack.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 100));
        foreach (var item in Items)
        {
          stack.RowStyles.Add(new RowStyle(SizeType.AutoSize));
          var control = item.Build(false);
          control.Dock = DockStyle.Fill;
          stack.Controls.Add(control);
        }
        stack.RowStyles.Add(new RowStyle(SizeType.Percent, 100));
        content = stack;
      }
      content.Dock = fill ? DockStyle.Fill : DockStyle.None;
      content.Padding = Padding.ToWinForms();
      if (!GroupBordersVisible)
      {
        return content;
      }
      var box = new GroupBox { Text = TextVisible ? Text : "", Dock = fill ? DockStyle.Fill : DockStyle.None, AutoSize = !fill };
      content.Dock = DockStyle.Fill;
      box.Controls.Add(content);
      return box;
    }
  }

  public class LayoutControlGroup : LayoutGroup
  {
  }

  /// <summary>
  /// Hosts the item tree of Root; the WinForms containers are built when the handle is created and
  /// rebuilt after later changes, once the caller has set the new item's options.
  /// </summary>
  public class LayoutControl : ContainerControl
  {
    private bool m_rebuildPending;

    public LayoutControl()
    {
      Root = new LayoutControlGroup { GroupBordersVisible = false };
      Root.Changed += (s, e) =>
      {
        // Only AddItem and AddGroup raise Changed, and the rebuild waits for the message loop. A
        // Text, Padding, visibility or table option changed on an existing item therefore shows
        // only when the tree is next rebuilt, whereas DevExpress applies such changes at once.
        if (!IsHandleCreated || m_rebuildPending) return;
        m_rebuildPending = true;
        BeginInvoke(new Action(Rebuild));
      };
    }

    public LayoutControlGroup Root { get; }

    public LayoutControlItem AddItem(string text, System.Windows.Forms.Control control) => Root.AddItem(text, control);

    public LayoutGroup AddGroup(LayoutGroup group) => Root.AddGroup(group);

    protected override void OnHandleCreated(EventArgs e)
    {
      base.OnHandleCreated(e);
      Rebuild();
    }

    private void Rebuild()
    {
      m_rebuildPending = false;
      SuspendLayout();
      var old = Controls.Cast<System.Windows.Forms.Control>().ToList();
      Controls.Clear();
      Controls.Add(Root.Build(true));
      foreach (var control in old)
      {
        control.Dispose();
      }
      ResumeLayout(true);
    }
  }
}
