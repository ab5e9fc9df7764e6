/*
 * Preconfigures DevExpress DateEdit to show and edit a date as full weekday name, two-digit day,
 * full month name and four-digit year. The date is aligned to the far side, the calendar uses the
 * Fluent view with week numbers, and there is no clear button.
 */
using DevExpress.Utils;
using DevExpress.XtraEditors;
using DevExpress.XtraEditors.Repository;
using System;
using System.Drawing;
using System.Windows.Forms;

namespace DRARODOR.UI.DevEx.WindowsFormsElements.FormElements
{
  public class DRARODORDevExDateEdit : DateEdit
  {
    public DRARODORDevExDateEdit(DateTime dateSet, Font fontSet = null) : this(dateSet, "", fontSet) { }

    public DRARODORDevExDateEdit(DateTime dateSet, string toolTipText, Font fontSet = null) : base()
    {
      if (fontSet != null)
      {
        this.Font = fontSet;
      }
      this.Dock = DockStyle.Fill;
      this.Padding = new Padding(0);
      this.Margin = new Padding(0);
      this.DateTime = dateSet;
      if (!string.IsNullOrWhiteSpace(toolTipText))
      {
        this.ToolTip = toolTipText;
      }
      // Hiding the clear button keeps the user from blanking the date through the editor.
      this.Properties.ShowClear = false;
      this.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far;
      // Edit format, input mask and display format share one pattern, so the text looks the same
      // while viewing and while typing.
      this.Properties.EditFormat.FormatType = FormatType.Custom;
      this.Properties.EditFormat.FormatString = "dddd, dd. MMMM yyyy";
      this.Properties.Mask.EditMask = "dddd, dd. MMMM yyyy";
      this.Properties.DisplayFormat.FormatType = FormatType.Custom;
      this.Properties.DisplayFormat.FormatString = "dddd, dd. MMMM yyyy";
      this.Properties.ShowWeekNumbers = true;
      this.Properties.CalendarView = CalendarView.Fluent;
    }
  }
}
