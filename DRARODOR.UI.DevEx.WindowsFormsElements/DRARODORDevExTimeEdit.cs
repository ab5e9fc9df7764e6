/*
 * Preconfigures TimeEdit to start at the given time, align its text to the far side, and change
 * the value through spin buttons, showing and accepting only hours and minutes.
 */
using DevExpress.Utils;
using DevExpress.XtraEditors;
using System;
using System.Windows.Forms;

namespace DRARODOR.UI.DevEx.WindowsFormsElements.FormElements
{
  public class DRARODORDevExTimeEdit : TimeEdit
  {
    public DRARODORDevExTimeEdit(DateTime timeSet) : base()
    {
      this.Dock = DockStyle.Fill;
      this.Padding = new Padding(0);
      this.Margin = new Padding(0);
      this.Time = timeSet;
      this.Properties.Appearance.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far;
      // Display format, edit format and mask all use HH:mm, so seconds are neither shown nor
      // entered, and hours run from 00 to 23.
      this.Properties.DisplayFormat.FormatType = FormatType.Custom;
      this.Properties.DisplayFormat.FormatString = "HH:mm";
      this.Properties.EditFormat.FormatType = FormatType.Custom;
      this.Properties.EditFormat.FormatString = "HH:mm";
      this.Properties.Mask.EditMask = "HH:mm";
      this.Properties.TimeEditStyle = DevExpress.XtraEditors.Repository.TimeEditStyle.SpinButtons;
    }
  }
}
