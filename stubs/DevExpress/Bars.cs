// Stand-in for DevExpress.XtraBars and DevExpress.XtraBars.Ribbon (bars, static bar items, the
// ribbon and its status bar), on WinForms ToolStrip/StatusStrip.
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Windows.Forms;

namespace DevExpress.XtraBars
{
  /// <summary>A tool bar.</summary>
  public class Bar : ToolStrip
  {
    public Bar()
    {
      GripStyle = ToolStripGripStyle.Hidden;
    }
  }

  public enum BarItemLinkAlignment { Default, Left, Right }

  public class BarItem : Component
  {
    private string m_caption = "";

    internal event EventHandler CaptionChanged;

    public string Caption
    {
      get => m_caption;
      set { m_caption = value ?? ""; CaptionChanged?.Invoke(this, EventArgs.Empty); }
    }
  }

  /// <summary>A bar item that shows text only.</summary>
  public class BarStaticItem : BarItem
  {
  }

  /// <summary>The place of an item on one bar; it owns the strip label that shows the item.</summary>
  public class BarItemLink
  {
    private BarItemLinkAlignment m_userAlignment;

    internal BarItemLink(BarItem item)
    {
      Item = item;
      Label = new ToolStripStatusLabel(item.Caption);
      item.CaptionChanged += (s, e) => Label.Text = Item.Caption;
    }

    public BarItem Item { get; }

    internal ToolStripStatusLabel Label { get; }

    public BarItemLinkAlignment UserAlignment
    {
      get => m_userAlignment;
      set
      {
        m_userAlignment = value;
        Label.Alignment = value == BarItemLinkAlignment.Right ? ToolStripItemAlignment.Right : ToolStripItemAlignment.Left;
      }
    }
  }

  public class BarItemLinkCollection : IEnumerable<BarItemLink>
  {
    private readonly List<BarItemLink> m_links = new List<BarItemLink>();
    private readonly ToolStrip m_strip;

    internal BarItemLinkCollection(ToolStrip strip) { m_strip = strip; }

    public int Count => m_links.Count;
    public BarItemLink this[int index] => m_links[index];

    public BarItemLink Add(BarItem item)
    {
      var link = new BarItemLink(item);
      m_links.Add(link);
      m_strip.Items.Add(link.Label);
      return link;
    }

    public void Clear()
    {
      foreach (var link in m_links)
      {
        m_strip.Items.Remove(link.Label);
      }
      m_links.Clear();
    }

    public IEnumerator<BarItemLink> GetEnumerator() => m_links.GetEnumerator();
    IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();
  }
}

namespace DevExpress.XtraBars.Ribbon
{
  public class RibbonPage : Component
  {
    public string Name { get; set; } = "";
    public string Text { get; set; } = "";
  }

  /// <summary>The ribbon; here it keeps its pages and the status bar that belongs to it.</summary>
  public class RibbonControl : Component
  {
    public List<RibbonPage> Pages { get; } = new List<RibbonPage>();
    public RibbonStatusBar StatusBar { get; internal set; }
  }

  /// <summary>The status bar under a ribbon form; items right-aligned through their link.</summary>
  public class RibbonStatusBar : StatusStrip
  {
    private RibbonControl m_ribbon;

    public RibbonStatusBar()
    {
      LayoutStyle = ToolStripLayoutStyle.HorizontalStackWithOverflow;
      ItemLinks = new BarItemLinkCollection(this);
    }

    public BarItemLinkCollection ItemLinks { get; }

    public bool ShowSizeGrip
    {
      get => SizingGrip;
      set => SizingGrip = value;
    }

    public RibbonControl Ribbon
    {
      get => m_ribbon;
      set
      {
        m_ribbon = value;
        if (value != null)
        {
          value.StatusBar = this;
        }
      }
    }
  }
}
