// Stand-in for DevExpress.Utils and DevExpress.LookAndFeel (appearance, alignment, format and skin
// types of the DevExpress WinForms suite), on plain WinForms/System.Drawing types.
using System;
using System.Drawing;

namespace DevExpress.Utils
{
  public enum HorzAlignment { Default, Near, Center, Far }
  public enum VertAlignment { Default, Top, Center, Bottom }
  public enum DefaultBoolean { True, False, Default }
  public enum FormatType { None, Numeric, DateTime, Custom }
  public enum WordWrap { Default, NoWrap, Wrap }

  /// <summary>Font, colours and text options of a control part; owners redraw on Changed.</summary>
  public class AppearanceObject
  {
    private Font m_font;
    private Color m_foreColor = Color.Empty;
    private Color m_backColor = Color.Empty;

    public AppearanceObject()
    {
      TextOptions = new TextOptions(this);
      Options = new AppearanceOptions(this);
    }

    public event EventHandler Changed;

    public Font Font
    {
      get => m_font;
      set { m_font = value; Options.UseFont = value != null; }
    }

    public Color ForeColor
    {
      get => m_foreColor;
      set { m_foreColor = value; Options.UseForeColor = !value.IsEmpty; }
    }

    public Color BackColor
    {
      get => m_backColor;
      // Unlike DevExpress, where setting BackColor also turns on Options.UseBackColor, this stub
      // has no such option; setting BackColor here only raises Changed.
      set { m_backColor = value; OnChanged(); }
    }

    public TextOptions TextOptions { get; }
    public AppearanceOptions Options { get; }

    internal void OnChanged() => Changed?.Invoke(this, EventArgs.Empty);

    internal System.Drawing.ContentAlignment GetContentAlignment(VertAlignment defaultVertical)
    {
      var v = TextOptions.VAlignment == VertAlignment.Default ? defaultVertical : TextOptions.VAlignment;
      int col = TextOptions.HAlignment == HorzAlignment.Center ? 1 : TextOptions.HAlignment == HorzAlignment.Far ? 2 : 0;
      int row = v == VertAlignment.Top ? 0 : v == VertAlignment.Bottom ? 2 : 1;
      return (System.Drawing.ContentAlignment)(1 << (row * 4 + col));
    }
  }

  public class TextOptions
  {
    private readonly AppearanceObject m_owner;
    private HorzAlignment m_h;
    private VertAlignment m_v;
    private WordWrap m_wrap;

    internal TextOptions(AppearanceObject owner) { m_owner = owner; }

    public HorzAlignment HAlignment { get => m_h; set { m_h = value; m_owner.OnChanged(); } }
    public VertAlignment VAlignment { get => m_v; set { m_v = value; m_owner.OnChanged(); } }
    public WordWrap WordWrap { get => m_wrap; set { m_wrap = value; m_owner.OnChanged(); } }
  }

  public class AppearanceOptions
  {
    private readonly AppearanceObject m_owner;
    private bool m_useTextOptions, m_useFont, m_useForeColor;

    internal AppearanceOptions(AppearanceObject owner) { m_owner = owner; }

    public bool UseTextOptions { get => m_useTextOptions; set { m_useTextOptions = value; m_owner.OnChanged(); } }
    public bool UseFont { get => m_useFont; set { m_useFont = value; m_owner.OnChanged(); } }
    public bool UseForeColor { get => m_useForeColor; set { m_useForeColor = value; m_owner.OnChanged(); } }
  }

  /// <summary>Display or edit format of a value (FormatType.Custom uses FormatString).</summary>
  public class FormatInfo
  {
    private FormatType m_formatType;
    private string m_formatString = "";

    public event EventHandler Changed;

    public FormatType FormatType { get => m_formatType; set { m_formatType = value; Changed?.Invoke(this, EventArgs.Empty); } }
    public string FormatString { get => m_formatString; set { m_formatString = value ?? ""; Changed?.Invoke(this, EventArgs.Empty); } }
  }

  /// <summary>String helpers that compare without regard to case in the invariant culture.</summary>
  public static class StringExtensions
  {
    public static bool StartsWithInvariantCultureIgnoreCase(this string text, string value)
      => text != null && text.StartsWith(value, StringComparison.InvariantCultureIgnoreCase);

    public static int IndexOfInvariantCultureIgnoreCase(this string text, string value)
      => text == null ? -1 : text.IndexOf(value, StringComparison.InvariantCultureIgnoreCase);

    public static int IndexOfInvariantCultureIgnoreCase(this string text, string value, int startIndex)
      => text == null ? -1 : text.IndexOf(value, startIndex, StringComparison.InvariantCultureIgnoreCase);
  }

  /// <summary>DPI scale of the screen a control is shown on (1.0 at 96 dpi).</summary>
  public class DpiScale
  {
    public SizeF ScaleFactor
    {
      get
      {
        try
        {
          using (var g = Graphics.FromHwnd(IntPtr.Zero))
          {
            return new SizeF(g.DpiX / 96f, g.DpiY / 96f);
          }
        }
        catch
        {
          return new SizeF(1f, 1f);
        }
      }
    }
  }
}

namespace DevExpress.LookAndFeel
{
  /// <summary>A named skin; only the name is kept, WinForms draws with its own theme.</summary>
  public sealed class SkinStyle
  {
    private SkinStyle(string name) { Name = name; }

    public string Name { get; }

    public static readonly SkinStyle Office2019White = new SkinStyle("Office 2019 White");
    public static readonly SkinStyle Office2019Colorful = new SkinStyle("Office 2019 Colorful");
    public static readonly SkinStyle Basic = new SkinStyle("Basic");

    public override string ToString() => Name;
  }

  /// <summary>Holder of the application-wide chosen skin.</summary>
  public class UserLookAndFeel
  {
    public static UserLookAndFeel Default { get; } = new UserLookAndFeel();

    public string SkinName { get; private set; } = SkinStyle.Basic.Name;

    public event EventHandler StyleChanged;

    public void SetSkinStyle(SkinStyle skinStyle)
    {
      SkinName = skinStyle?.Name ?? SkinStyle.Basic.Name;
      StyleChanged?.Invoke(this, EventArgs.Empty);
    }

    public void SetSkinStyle(string skinName)
    {
      SkinName = skinName;
      StyleChanged?.Invoke(this, EventArgs.Empty);
    }
  }
}
