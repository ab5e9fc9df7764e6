// Stand-in for the DevExpress.XtraEditors controls (XtraForm, SimpleButton, CheckEdit, ComboBoxEdit,
// CheckedComboBoxEdit, DateEdit, TimeEdit, SpinEdit, TextEdit, MemoEdit, GroupControl, LabelControl,
// PictureEdit), each on the plain WinForms control that does the same job.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using System.Runtime.CompilerServices;
using System.Text.RegularExpressions;
using System.Windows.Forms;
using DevExpress.Utils;
using DevExpress.XtraEditors.Controls;
using DevExpress.XtraEditors.Events;
using DevExpress.XtraEditors.Repository;

namespace DevExpress.XtraEditors
{
  /// <summary>
  /// Each editor keeps the DevExpress member names but takes its behaviour from the WinForms base
  /// control, with some members remapped or redrawn, and the tooltips of all of them go through one
  /// shared WinForms ToolTip. Where a DevExpress editor shows richer content or lets the user do
  /// more, this stub does less, as noted on those members.
  /// </summary>
  public enum LabelAutoSizeMode { Default, None, Horizontal, Vertical }
  public enum ImageLocation { Default, TopCenter, TopLeft, TopRight, MiddleCenter, MiddleLeft, MiddleRight, BottomCenter, BottomLeft, BottomRight }

  /// <summary>One shared tooltip component; it keeps and shows the string each control was given.</summary>
  internal static class EditorToolTips
  {
    private static readonly System.Windows.Forms.ToolTip s_toolTip = new System.Windows.Forms.ToolTip();
    private static readonly ConditionalWeakTable<Control, string> s_texts = new ConditionalWeakTable<Control, string>();

    internal static string Get(Control control) => s_texts.TryGetValue(control, out var text) ? text : "";

    internal static void Set(Control control, string text)
    {
      s_texts.Remove(control);
      s_texts.Add(control, text ?? "");
      s_toolTip.SetToolTip(control, text);
    }
  }

  public class XtraForm : Form
  {
  }

  public class SimpleButton : Button
  {
    private BorderStyles m_borderStyle;
    private ImageLocation m_imageLocation;
    private bool m_hideCaption;

    public string ToolTip { get => EditorToolTips.Get(this); set => EditorToolTips.Set(this, value); }

    public BorderStyles BorderStyle
    {
      get => m_borderStyle;
      set
      {
        m_borderStyle = value;
        FlatStyle = value == BorderStyles.NoBorder ? FlatStyle.Flat : FlatStyle.Standard;
        FlatAppearance.BorderSize = value == BorderStyles.NoBorder ? 0 : 1;
      }
    }

    public ImageLocation ImageLocation
    {
      get => m_imageLocation;
      set
      {
        m_imageLocation = value;
        if (value == ImageLocation.Default) return;
        ImageAlign = (ContentAlignment)Enum.Parse(typeof(ContentAlignment), value.ToString());
        TextImageRelation = value == ImageLocation.MiddleLeft ? TextImageRelation.ImageBeforeText
          : value == ImageLocation.MiddleRight ? TextImageRelation.TextBeforeImage : TextImageRelation.Overlay;
      }
    }

    public DefaultBoolean ShowFocusRectangle { get; set; } = DefaultBoolean.Default;

    protected override bool ShowFocusCues => ShowFocusRectangle != DefaultBoolean.False && base.ShowFocusCues;

    // Mono's Button draws its caption into the client area less 4 px a side and drops it when the
    // line does not fit whole (10 pt at 24 px and lower), so the base paints an overlaid caption's
    // button with an empty Text and the caption is drawn here.
    public override string Text { get => m_hideCaption ? "" : base.Text; set => base.Text = value; }

    protected override void OnPaint(PaintEventArgs e)
    {
      bool overlay = TextImageRelation == TextImageRelation.Overlay;
      m_hideCaption = overlay;
      base.OnPaint(e);
      m_hideCaption = false;
      if (overlay)
        TextRenderer.DrawText(e.Graphics, Text, Font, ClientRectangle, Enabled ? ForeColor : SystemColors.GrayText,
          TextFormatFlags.HorizontalCenter | TextFormatFlags.VerticalCenter | TextFormatFlags.SingleLine | TextFormatFlags.EndEllipsis);
    }
  }

  /// <summary>Check box; drawn as radio button with SvgRadio1, grouped by RadioGroupIndex.</summary>
  public class CheckEdit : CheckBox
  {
    public CheckEdit()
    {
      Properties = new RepositoryItemCheckEdit(this);
    }

    public RepositoryItemCheckEdit Properties { get; }

    private bool IsRadio => Properties.CheckBoxOptions.Style == CheckBoxStyle.SvgRadio1;

    protected override void OnClick(EventArgs e)
    {
      // A checked radio stays checked when clicked again; only another box of its group clears it.
      if (Properties.RadioGroupIndex >= 0 && Checked)
      {
        return;
      }
      base.OnClick(e);
    }

    protected override void OnCheckedChanged(EventArgs e)
    {
      if (Checked && Properties.RadioGroupIndex >= 0 && Parent != null)
      {
        foreach (var other in Parent.Controls.OfType<CheckEdit>())
        {
          if (other != this && other.Properties.RadioGroupIndex == Properties.RadioGroupIndex)
          {
            other.Checked = false;
          }
        }
      }
      base.OnCheckedChanged(e);
    }

    protected override void OnPaint(PaintEventArgs pevent)
    {
      if (!IsRadio)
      {
        base.OnPaint(pevent);
        return;
      }
      pevent.Graphics.Clear(BackColor);
      int size = Math.Min(13, ClientSize.Height);
      var glyph = new Rectangle(0, (ClientSize.Height - size) / 2, size, size);
      ControlPaint.DrawRadioButton(pevent.Graphics, glyph, Checked ? ButtonState.Checked : ButtonState.Normal);
      var textRect = new Rectangle(size + 4, 0, Math.Max(0, ClientSize.Width - size - 4), ClientSize.Height);
      TextRenderer.DrawText(pevent.Graphics, Text, Font, textRect, ForeColor, TextFormatFlags.VerticalCenter | TextFormatFlags.Left);
    }
  }

  public class ComboBoxEdit : ComboBox
  {
    private bool m_raisingValueChanged;

    public ComboBoxEdit()
    {
      Properties = new RepositoryItemComboBox(this);
    }

    public RepositoryItemComboBox Properties { get; }

    public string ToolTip { get => EditorToolTips.Get(this); set => EditorToolTips.Set(this, value); }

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
    }
  }

  /// <summary>Drop-down list whose items are checked by picking them; the box shows the checked ones.</summary>
  public class CheckedComboBoxEdit : ComboBox
  {
    public CheckedComboBoxEdit()
    {
      DropDownStyle = ComboBoxStyle.DropDownList;
      DrawMode = DrawMode.OwnerDrawFixed;
      Properties = new RepositoryItemCheckedComboBoxEdit(this);
    }

    public RepositoryItemCheckedComboBoxEdit Properties { get; }

    public string ToolTip { get => EditorToolTips.Get(this); set => EditorToolTips.Set(this, value); }

    /// <summary>Descriptions of the checked items, joined by the separator.</summary>
    public new string Text => string.Join(Properties.SeparatorChar + " ", Properties.Items.Where(i => i.CheckState == CheckState.Checked).Select(i => i.ToString()));

    protected override void OnSelectionChangeCommitted(EventArgs e)
    {
      if (SelectedIndex >= 0)
      {
        var item = Properties.Items[SelectedIndex];
        // Picking an item toggles its check and closes the list, so only one item changes each
        // time the list is opened; DevExpress instead opens a popup of check boxes in which
        // several items can be ticked before it closes.
        item.CheckState = item.CheckState == CheckState.Checked ? CheckState.Unchecked : CheckState.Checked;
        Invalidate();
      }
      base.OnSelectionChangeCommitted(e);
    }

    protected override void OnDrawItem(DrawItemEventArgs e)
    {
      e.DrawBackground();
      if ((e.State & DrawItemState.ComboBoxEdit) != 0 || e.Index < 0)
      {
        TextRenderer.DrawText(e.Graphics, Text, Font, e.Bounds, ForeColor, TextFormatFlags.VerticalCenter | TextFormatFlags.Left);
        return;
      }
      var item = Properties.Items[e.Index];
      var glyph = new Rectangle(e.Bounds.X + 2, e.Bounds.Y + (e.Bounds.Height - 13) / 2, 13, 13);
      ControlPaint.DrawCheckBox(e.Graphics, glyph, item.CheckState == CheckState.Checked ? ButtonState.Checked : ButtonState.Normal);
      var textRect = new Rectangle(glyph.Right + 4, e.Bounds.Y, Math.Max(0, e.Bounds.Right - glyph.Right - 4), e.Bounds.Height);
      TextRenderer.DrawText(e.Graphics, item.ToString(), Font, textRect, e.ForeColor, TextFormatFlags.VerticalCenter | TextFormatFlags.Left);
    }
  }

  public class DateEdit : DateTimePicker
  {
    public DateEdit()
    {
      Properties = new RepositoryItemDateEdit(this);
      Format = DateTimePickerFormat.Short;
    }

    public RepositoryItemDateEdit Properties { get; }

    public string ToolTip { get => EditorToolTips.Get(this); set => EditorToolTips.Set(this, value); }

    /// <summary>
    /// A DateTimePicker cannot hold an empty value, so this editor always has a date, unlike
    /// DevExpress DateEdit, whose EditValue may be null.
    /// </summary>
    public DateTime DateTime { get => Value; set => Value = value; }
  }

  public class TimeEdit : DateTimePicker
  {
    public TimeEdit()
    {
      Properties = new RepositoryItemTimeEdit(this);
      Format = DateTimePickerFormat.Time;
      ShowUpDown = true;
    }

    public RepositoryItemTimeEdit Properties { get; }

    public string ToolTip { get => EditorToolTips.Get(this); set => EditorToolTips.Set(this, value); }

    public DateTime Time { get => Value; set => Value = value; }
  }

  public class SpinEdit : NumericUpDown
  {
    public SpinEdit()
    {
      Properties = new RepositoryItemSpinEdit(this);
      Properties.Apply();
    }

    public RepositoryItemSpinEdit Properties { get; }

    public string ToolTip { get => EditorToolTips.Get(this); set => EditorToolTips.Set(this, value); }
  }

  public class TextEdit : TextBox
  {
    public string ToolTip { get => EditorToolTips.Get(this); set => EditorToolTips.Set(this, value); }
  }

  public class MemoEdit : TextEdit
  {
    public MemoEdit()
    {
      Multiline = true;
      Properties = new RepositoryItemMemoEdit(this);
      Properties.Apply();
    }

    public RepositoryItemMemoEdit Properties { get; }
  }

  /// <summary>Group box whose caption uses AppearanceCaption.Font without passing it to its children.</summary>
  public class GroupControl : GroupBox
  {
    public GroupControl()
    {
      AppearanceCaption = new AppearanceObject();
      AppearanceCaption.Changed += (s, e) => { PerformLayout(); Invalidate(); };
      SetStyle(ControlStyles.ResizeRedraw | ControlStyles.OptimizedDoubleBuffer, true);
    }

    public AppearanceObject AppearanceCaption { get; }

    private Font CaptionFont => AppearanceCaption.Font ?? Font;

    public override Rectangle DisplayRectangle
    {
      get
      {
        var client = ClientRectangle;
        int top = CaptionFont.Height + 2;
        return new Rectangle(client.X + Padding.Left + 2, client.Y + top + Padding.Top,
          Math.Max(0, client.Width - Padding.Horizontal - 4), Math.Max(0, client.Height - top - Padding.Vertical - 2));
      }
    }

    protected override void OnPaint(PaintEventArgs e)
    {
      e.Graphics.Clear(BackColor);
      int captionHeight = CaptionFont.Height;
      var border = new Rectangle(0, captionHeight / 2, Width - 1, Height - captionHeight / 2 - 1);
      using (var pen = new Pen(SystemColors.ControlDark))
      {
        e.Graphics.DrawRectangle(pen, border);
      }
      var size = TextRenderer.MeasureText(Text, CaptionFont);
      var textRect = new Rectangle(8, 0, Math.Min(size.Width, Math.Max(0, Width - 16)), captionHeight);
      using (var brush = new SolidBrush(BackColor))
      {
        e.Graphics.FillRectangle(brush, textRect);
      }
      TextRenderer.DrawText(e.Graphics, Text, CaptionFont, textRect, ForeColor, TextFormatFlags.Left | TextFormatFlags.VerticalCenter);
    }
  }

  public class LabelImageOptions
  {
    private readonly Label m_owner;

    internal LabelImageOptions(Label owner) { m_owner = owner; }

    public Image Image { get => m_owner.Image; set => m_owner.Image = value; }
    public ContentAlignment Alignment { get => m_owner.ImageAlign; set => m_owner.ImageAlign = value; }
  }

  /// <summary>Label with Appearance (font, colour, alignment); with AllowHtmlString the tags are not shown.</summary>
  public class LabelControl : Label
  {
    private static readonly Regex s_tags = new Regex("<[^>]*>");
    private LabelAutoSizeMode m_autoSizeMode = LabelAutoSizeMode.Default;
    private string m_text = "";
    private bool m_allowHtmlString;

    public LabelControl()
    {
      Appearance = new AppearanceObject();
      Appearance.Changed += (s, e) => ApplyAppearance();
      ImageOptions = new LabelImageOptions(this);
      ScaleDPI = new DpiScale();
      ApplyAppearance();
    }

    public AppearanceObject Appearance { get; }
    public LabelImageOptions ImageOptions { get; }
    public DpiScale ScaleDPI { get; }

    public string ToolTip { get => EditorToolTips.Get(this); set => EditorToolTips.Set(this, value); }

    public LabelAutoSizeMode AutoSizeMode
    {
      get => m_autoSizeMode;
      // Vertical only turns on AutoSize here, so the label widens to fit its text on one line; in
      // DevExpress, Vertical keeps the width, wraps the text and grows the height.
      set { m_autoSizeMode = value; AutoSize = value != LabelAutoSizeMode.None; }
    }

    public bool AllowHtmlString
    {
      get => m_allowHtmlString;
      set { m_allowHtmlString = value; Text = m_text; }
    }

    /// <summary>The shown text; with AllowHtmlString it is given without tags.</summary>
    public override string Text
    {
      // Gives the text as shown, with the tags stripped when AllowHtmlString is on; DevExpress
      // keeps the tags in Text and renders them as formatting such as bold or colour, which this
      // stub drops.
      get => base.Text;
      set
      {
        m_text = value ?? "";
        base.Text = m_allowHtmlString ? s_tags.Replace(m_text, "") : m_text;
      }
    }

    private void ApplyAppearance()
    {
      if (Appearance.Font != null)
      {
        Font = Appearance.Font;
      }
      if (!Appearance.ForeColor.IsEmpty)
      {
        ForeColor = Appearance.ForeColor;
      }
      if (!Appearance.BackColor.IsEmpty)
      {
        BackColor = Appearance.BackColor;
      }
      TextAlign = Appearance.GetContentAlignment(VertAlignment.Center);
    }
  }

  /// <summary>Picture box with an optional context menu (copy) that PopupMenuShowing may cancel.</summary>
  public class PictureEdit : PictureBox
  {
    private BorderStyles m_borderStyle;

    public PictureEdit()
    {
      Properties = new RepositoryItemPictureEdit(this);
    }

    public RepositoryItemPictureEdit Properties { get; }

    public bool ReadOnly { get; set; }

    public event EventHandler<PopupMenuShowingEventArgs> PopupMenuShowing;

    public new BorderStyles BorderStyle
    {
      get => m_borderStyle;
      set
      {
        m_borderStyle = value;
        base.BorderStyle = value == BorderStyles.NoBorder ? System.Windows.Forms.BorderStyle.None : System.Windows.Forms.BorderStyle.FixedSingle;
      }
    }

    protected override void OnMouseUp(MouseEventArgs e)
    {
      base.OnMouseUp(e);
      if (e.Button != MouseButtons.Right) return;
      var args = new PopupMenuShowingEventArgs();
      PopupMenuShowing?.Invoke(this, args);
      if (args.Cancel || Image == null) return;
      var menu = new ContextMenuStrip();
      // DevExpress PictureEdit has a fuller built-in menu (cut, copy, paste, delete, load, save);
      // this stub offers only copy, with a fixed German caption, and shows no menu when no image
      // is set.
      menu.Items.Add("Kopieren", null, (s, a) => Clipboard.SetImage(Image));
      menu.Show(this, e.Location);
    }
  }
}
