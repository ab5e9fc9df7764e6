// Stand-in for DevExpress.XtraEditors.Controls, .Repository, .Events and .Mask: list items, item
// collections, enums and the "Properties" settings of the DevExpress editors, applied to the plain
// WinForms control each editor is built on.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Drawing;
using System.Globalization;
using System.Windows.Forms;
using DevExpress.Utils;
using DevExpress.XtraEditors.Controls;
using DevExpress.XtraEditors.Mask;

namespace DevExpress.XtraEditors.Controls
{
  public enum BorderStyles { Default, NoBorder, Simple, Flat, Style3D }
  public enum CheckBoxStyle { Default, SvgCheckBox1, SvgRadio1 }
  public enum TextEditStyles { Standard, DisableTextEditor, HideTextEditor }
  public enum PictureSizeMode { Clip, Stretch, Zoom, Squeeze }
  public enum PictureEditMaskType { None, Circle, RoundedRect }

  /// <summary>An entry of a list box that carries the object the caller added.</summary>
  public class ListBoxItem
  {
    public ListBoxItem(object value) { Value = value; }

    public object Value { get; set; }
    public string Description { get; set; }

    public override string ToString() => Description ?? Value?.ToString() ?? "";
  }

  public class ImageListBoxItem : ListBoxItem
  {
    public ImageListBoxItem(object value) : base(value) { }
  }

  public class CheckedListBoxItem : ListBoxItem
  {
    public CheckedListBoxItem(object value) : this(value, false) { }

    public CheckedListBoxItem(object value, bool isChecked) : base(value)
    {
      CheckState = isChecked ? CheckState.Checked : CheckState.Unchecked;
    }

    public CheckedListBoxItem(object value, string description) : this(value, false)
    {
      Description = description;
    }

    public CheckState CheckState { get; set; }
  }

  /// <summary>Raised after an item's check state has changed.</summary>
  public class ItemCheckEventArgs : EventArgs
  {
    public ItemCheckEventArgs(int index, CheckState state)
    {
      Index = index;
      State = state;
    }

    public int Index { get; }
    public CheckState State { get; }
  }

  /// <summary>The items of a combo box editor, on the ComboBox's own item list.</summary>
  public class ComboBoxItemCollection : IEnumerable
  {
    private readonly ComboBox m_owner;

    internal ComboBoxItemCollection(ComboBox owner) { m_owner = owner; }

    public int Count => m_owner.Items.Count;
    public object this[int index] => m_owner.Items[index];

    public int Add(object item) => m_owner.Items.Add(item);
    public void AddRange(object[] items) => m_owner.Items.AddRange(items);
    public void Remove(object item) => m_owner.Items.Remove(item);
    public void Clear() => m_owner.Items.Clear();
    public void BeginUpdate() => m_owner.BeginUpdate();
    public void EndUpdate() => m_owner.EndUpdate();
    public IEnumerator GetEnumerator() => m_owner.Items.GetEnumerator();
  }

  /// <summary>Checkable items of a checked combo box; each keeps value, description and state.</summary>
  public class CheckedComboBoxItemCollection : IEnumerable<CheckedListBoxItem>
  {
    private readonly ComboBox m_owner;

    internal CheckedComboBoxItemCollection(ComboBox owner) { m_owner = owner; }

    public int Count => m_owner.Items.Count;
    public CheckedListBoxItem this[int index] => (CheckedListBoxItem)m_owner.Items[index];

    public CheckedListBoxItem Add(object value, string description)
    {
      var item = new CheckedListBoxItem(value, description);
      m_owner.Items.Add(item);
      return item;
    }

    public CheckedListBoxItem Add(object value) => Add(value, value?.ToString());
    public void Clear() => m_owner.Items.Clear();

    public IEnumerator<CheckedListBoxItem> GetEnumerator()
    {
      foreach (var item in m_owner.Items)
      {
        yield return (CheckedListBoxItem)item;
      }
    }

    IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();
  }
}

namespace DevExpress.XtraEditors.Events
{
  public class PopupMenuShowingEventArgs : EventArgs
  {
    public bool Cancel { get; set; }
  }
}

namespace DevExpress.XtraEditors.Mask
{
  /// <summary>The edit mask of an editor; numeric masks such as "f0" or "n2" set the decimals.</summary>
  public class MaskProperties
  {
    private string m_editMask = "";

    public event EventHandler Changed;

    public string EditMask
    {
      get => m_editMask;
      set { m_editMask = value ?? ""; Changed?.Invoke(this, EventArgs.Empty); }
    }

    internal int? NumericDecimals
    {
      get
      {
        if (m_editMask.Length >= 1 && "fFnN".IndexOf(m_editMask[0]) >= 0)
        {
          if (m_editMask.Length == 1) return 2;
          if (int.TryParse(m_editMask.Substring(1), NumberStyles.Integer, CultureInfo.InvariantCulture, out int d)) return d;
        }
        return null;
      }
    }
  }
}

namespace DevExpress.XtraEditors.Repository
{
  public enum CalendarView { Default, Classic, Vista, Fluent }
  public enum TimeEditStyle { SpinButtons, TouchUI }

  /// <summary>Settings of a text-based editor; each change is applied to the owning control.</summary>
  public class RepositoryItemTextEdit
  {
    internal RepositoryItemTextEdit(Control owner)
    {
      Owner = owner;
      Appearance = new AppearanceObject();
      DisplayFormat = new FormatInfo();
      EditFormat = new FormatInfo();
      Mask = new MaskProperties();
      Appearance.Changed += (s, e) => Apply();
      DisplayFormat.Changed += (s, e) => Apply();
      EditFormat.Changed += (s, e) => Apply();
      Mask.Changed += (s, e) => Apply();
    }

    internal Control Owner { get; }

    public AppearanceObject Appearance { get; }
    public FormatInfo DisplayFormat { get; }
    public FormatInfo EditFormat { get; }
    public MaskProperties Mask { get; }

    internal virtual void Apply()
    {
      if (Appearance.Options.UseFont && Appearance.Font != null)
      {
        Owner.Font = Appearance.Font;
      }
      if (Appearance.Options.UseForeColor)
      {
        Owner.ForeColor = Appearance.ForeColor;
      }
      if (Owner is TextBox textBox)
      {
        textBox.TextAlign = Appearance.TextOptions.HAlignment == HorzAlignment.Far ? HorizontalAlignment.Right
          : Appearance.TextOptions.HAlignment == HorzAlignment.Center ? HorizontalAlignment.Center : HorizontalAlignment.Left;
      }
    }

    /// <summary>Date and time editors: a custom display format, else the edit mask, becomes the picker's custom format.</summary>
    internal void ApplyPickerFormat(DateTimePicker picker)
    {
      var format = DisplayFormat.FormatType == FormatType.Custom && DisplayFormat.FormatString.Length > 0 ? DisplayFormat.FormatString : Mask.EditMask;
      if (!string.IsNullOrEmpty(format))
      {
        picker.Format = DateTimePickerFormat.Custom;
        picker.CustomFormat = format;
      }
    }
  }

  public class RepositoryItemComboBox : RepositoryItemTextEdit
  {
    private TextEditStyles m_textEditStyle;

    internal RepositoryItemComboBox(ComboBox owner) : base(owner)
    {
      Items = new ComboBoxItemCollection(owner);
      AppearanceDropDown = new AppearanceObject();
      AppearanceDropDown.Changed += (s, e) => Apply();
    }

    public ComboBoxItemCollection Items { get; }
    public AppearanceObject AppearanceDropDown { get; }

    public TextEditStyles TextEditStyle
    {
      get => m_textEditStyle;
      set { m_textEditStyle = value; Apply(); }
    }

    public void BeginUpdate() => ((ComboBox)Owner).BeginUpdate();
    public void EndUpdate() => ((ComboBox)Owner).EndUpdate();

    internal override void Apply()
    {
      base.Apply();
      ((ComboBox)Owner).DropDownStyle = m_textEditStyle == TextEditStyles.Standard ? ComboBoxStyle.DropDown : ComboBoxStyle.DropDownList;
    }
  }

  public class RepositoryItemCheckedComboBoxEdit : RepositoryItemTextEdit
  {
    internal RepositoryItemCheckedComboBoxEdit(ComboBox owner) : base(owner)
    {
      Items = new CheckedComboBoxItemCollection(owner);
      AppearanceDropDown = new AppearanceObject();
      AppearanceDropDown.Changed += (s, e) => Apply();
    }

    public CheckedComboBoxItemCollection Items { get; }
    public AppearanceObject AppearanceDropDown { get; }
    public string SeparatorChar { get; set; } = ",";
  }

  public class RepositoryItemDateEdit : RepositoryItemTextEdit
  {
    private bool m_showClear = true;

    internal RepositoryItemDateEdit(DateTimePicker owner) : base(owner) { }

    public bool ShowClear { get => m_showClear; set { m_showClear = value; Apply(); } }
    /// <summary>
    /// ShowWeekNumbers and CalendarView are only stored here and nothing in this stub's Apply reads
    /// them. DevExpress, by contrast, shows week numbers and changes the calendar view.
    /// </summary>
    public bool ShowWeekNumbers { get; set; }
    public CalendarView CalendarView { get; set; }

    internal override void Apply()
    {
      base.Apply();
      var picker = (DateTimePicker)Owner;
      // ShowClear turns into the picker's check box in this stub, while DevExpress shows a Clear
      // button in the dropdown.
      picker.ShowCheckBox = m_showClear;
      ApplyPickerFormat(picker);
    }
  }

  public class RepositoryItemTimeEdit : RepositoryItemTextEdit
  {
    private TimeEditStyle m_timeEditStyle;

    internal RepositoryItemTimeEdit(DateTimePicker owner) : base(owner) { }

    public TimeEditStyle TimeEditStyle { get => m_timeEditStyle; set { m_timeEditStyle = value; Apply(); } }

    internal override void Apply()
    {
      base.Apply();
      var picker = (DateTimePicker)Owner;
      picker.ShowUpDown = m_timeEditStyle == TimeEditStyle.SpinButtons;
      ApplyPickerFormat(picker);
    }
  }

  /// <summary>Bounds of a spin editor; a bound left at 0 (e.g. only MinValue set) does not limit.</summary>
  public class RepositoryItemSpinEdit : RepositoryItemTextEdit
  {
    private decimal m_minValue;
    private decimal m_maxValue;

    internal RepositoryItemSpinEdit(NumericUpDown owner) : base(owner) { }

    public decimal MinValue { get => m_minValue; set { m_minValue = value; Apply(); } }
    public decimal MaxValue { get => m_maxValue; set { m_maxValue = value; Apply(); } }

    internal override void Apply()
    {
      base.Apply();
      var spin = (NumericUpDown)Owner;
      // Unlike DevExpress, where MinValue and MaxValue both 0 leave the value unlimited, this stub
      // limits it to ±1000000000. With only MinValue set, e.g. 5, the range becomes 5 to
      // 1000000000.
      decimal min = m_minValue == 0 && m_maxValue == 0 ? -1000000000m : m_minValue;
      decimal max = m_maxValue > m_minValue ? m_maxValue : m_maxValue == 0 ? 1000000000m : m_minValue;
      spin.Maximum = Math.Max(max, spin.Minimum);
      spin.Minimum = min;
      spin.Maximum = max;
      var decimals = Mask.NumericDecimals;
      if (decimals.HasValue)
      {
        spin.DecimalPlaces = decimals.Value;
      }
    }
  }

  public class RepositoryItemMemoEdit : RepositoryItemTextEdit
  {
    private bool m_wordWrap = true;

    internal RepositoryItemMemoEdit(TextBox owner) : base(owner) { }

    public bool WordWrap { get => m_wordWrap; set { m_wordWrap = value; Apply(); } }

    internal override void Apply()
    {
      base.Apply();
      var textBox = (TextBox)Owner;
      textBox.WordWrap = m_wordWrap;
      textBox.ScrollBars = m_wordWrap ? ScrollBars.Vertical : ScrollBars.Both;
    }
  }

  public class CheckBoxOptions
  {
    private readonly Action m_changed;
    private CheckBoxStyle m_style;

    internal CheckBoxOptions(Action changed) { m_changed = changed; }

    public CheckBoxStyle Style { get => m_style; set { m_style = value; m_changed(); } }
  }

  /// <summary>Settings of a check editor; boxes with the same RadioGroupIndex (>= 0) exclude each other.</summary>
  public class RepositoryItemCheckEdit
  {
    private readonly CheckBox m_owner;
    private bool m_autoWidth;
    private bool m_autoHeight = true;

    internal RepositoryItemCheckEdit(CheckBox owner)
    {
      m_owner = owner;
      CheckBoxOptions = new CheckBoxOptions(() => m_owner.Invalidate());
    }

    public bool AutoWidth { get => m_autoWidth; set { m_autoWidth = value; m_owner.AutoSize = m_autoWidth && m_autoHeight; } }
    public bool AutoHeight { get => m_autoHeight; set { m_autoHeight = value; m_owner.AutoSize = m_autoWidth && m_autoHeight; } }
    public CheckBoxOptions CheckBoxOptions { get; }
    public int RadioGroupIndex { get; set; } = -1;
  }

  public class PictureEditOptionsMask
  {
    /// <summary>
    /// Only stored. DevExpress crops the image to a circle or rounded rectangle, but the PictureBox
    /// here shows it uncropped.
    /// </summary>
    public PictureEditMaskType MaskType { get; set; }
  }

  public class RepositoryItemPictureEdit
  {
    private readonly PictureBox m_owner;
    private PictureSizeMode m_sizeMode;

    internal RepositoryItemPictureEdit(PictureBox owner) { m_owner = owner; }

    public PictureEditOptionsMask OptionsMask { get; } = new PictureEditOptionsMask();

    public PictureSizeMode SizeMode
    {
      get => m_sizeMode;
      set
      {
        m_sizeMode = value;
        switch (value)
        {
          case PictureSizeMode.Stretch: m_owner.SizeMode = PictureBoxSizeMode.StretchImage; break;
          case PictureSizeMode.Zoom: m_owner.SizeMode = PictureBoxSizeMode.Zoom; break;
          // DevExpress Squeeze shrinks images larger than the editor and leaves smaller ones at
          // their own size. CenterImage never shrinks, so a large image is clipped instead.
          case PictureSizeMode.Squeeze: m_owner.SizeMode = PictureBoxSizeMode.CenterImage; break;
          default: m_owner.SizeMode = PictureBoxSizeMode.Normal; break;
        }
      }
    }
  }
}
