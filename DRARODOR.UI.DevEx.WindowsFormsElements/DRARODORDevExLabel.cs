/*
 * Builds a family of LabelControl wrappers that fill their cell without auto-sizing and have zero
 * padding and margin. The variants differ only in font, alignment, image or content: larger or
 * bold headers, vertically aligned data and info labels, image and rating labels, a gray line
 * label and an HTML link label.
 */
using DevExpress.Utils;
using DevExpress.XtraEditors;
using System.Drawing;
using System.Windows.Forms;

namespace DRARODOR.UI.DevEx.WindowsFormsElements.FormElements
{
  public class DRARODORDevExLabel : LabelControl
  {
    public DRARODORDevExLabel() : this("") { }

    public DRARODORDevExLabel(string textSet) : base()
    {
      this.Text = textSet;
      // AutoSizeMode None keeps the label from resizing to its text, so docking decides its size.
      this.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.None;
      this.Dock = DockStyle.Fill;
      this.Padding = new Padding(0);
      this.Margin = new Padding(0);
    }

    public DRARODORDevExLabel(string textSet, Font fontSet) : this(textSet)
    {
      // A null font keeps the inherited appearance font.
      if (fontSet != null)
      {
        this.Appearance.Font = fontSet;
      }
    }

    /// <summary>
    /// Horizontal DPI scale factor of the label, read from ScaleDPI.
    /// </summary>
    public double ScaleDpiWidth => this.ScaleDPI.ScaleFactor.Width;
  }

  public class DRARODORDevExLabelHeader : DRARODORDevExLabel
  {
    public DRARODORDevExLabelHeader(string textSet) : base(textSet)
    {
      // Rebuilds the font 5 units larger with the same name, style and unit; a 10-point font
      // becomes 15-point.
      this.Font = new Font(this.Font.Name, this.Font.Size + 5, this.Font.Style, this.Font.Unit);
    }
  }

  public class DRARODORDevExLabelGroupHeader : DRARODORDevExLabel
  {
    public DRARODORDevExLabelGroupHeader(string textSet) : base(textSet)
    {
      // One unit larger and set to Bold alone, which drops any italic or underline from the base
      // style.
      this.Font = new Font(this.Font.Name, this.Font.Size + 1, FontStyle.Bold, this.Font.Unit);
    }
  }

  public class DRARODORDevExLabelDataHeader : DRARODORDevExLabel
  {
    public DRARODORDevExLabelDataHeader(string textSet) : base(textSet)
    {
      this.Appearance.TextOptions.VAlignment = VertAlignment.Center;
    }
    public DRARODORDevExLabelDataHeader(string textSet, Font fontSet, HorzAlignment horizontalAlignment = HorzAlignment.Default) : base(textSet, fontSet)
    {
      this.Appearance.TextOptions.VAlignment = VertAlignment.Center;
      this.Appearance.TextOptions.HAlignment = horizontalAlignment;
    }
  }

  public class DRARODORDevExLabelInfoHeader : DRARODORDevExLabel
  {
    public DRARODORDevExLabelInfoHeader(string textSet) : base(textSet)
    {
      this.Appearance.TextOptions.VAlignment = VertAlignment.Top;
      // Same size as the base font, with the style replaced by Bold.
      this.Font = new Font(this.Font.Name, this.Font.Size, FontStyle.Bold, this.Font.Unit);
    }
    /// <summary>
    /// The given font is assigned to Appearance.Font after the bold Font has been set.
    /// </summary>
    public DRARODORDevExLabelInfoHeader(string textSet, Font fontSet) : this(textSet)
    {
      if (fontSet != null)
      {
        this.Appearance.Font = fontSet;
      }
    }
  }

  public class DRARODORDevExLabelInfo : DRARODORDevExLabel
  {
    public DRARODORDevExLabelInfo() : this("") { } 
    public DRARODORDevExLabelInfo(string textSet) : this(textSet, null) { }

    public DRARODORDevExLabelInfo(string textSet, Font fontSet) : base(textSet, fontSet)
    {
      this.Appearance.TextOptions.VAlignment = VertAlignment.Top;
    }
  }

  public class DRARODORDevExImageLabel : DRARODORDevExLabel
  {
    public DRARODORDevExImageLabel(Image imageSet) : base()
    {
      // No text is set, so only the image shows, aligned middle-left.
      this.ImageOptions.Image = imageSet;
      this.ImageOptions.Alignment = ContentAlignment.MiddleLeft;
    }
  }

  public class DRARODORDevExImageLabelRating : DRARODORDevExImageLabel
  {
    private readonly int m_ratingValue;
    public int RatingValue => m_ratingValue;

    public DRARODORDevExImageLabelRating(Image imageSet, int ratingValueSet) : base(imageSet)
    {
      m_ratingValue = ratingValueSet;
    }
  }

  public class DRARODORDevExLineLabel : DRARODORDevExLabel
  {
    public DRARODORDevExLineLabel() : base()
    {
      // With no text, the label shows only its light gray background.
      this.BackColor = Color.LightGray;
    }
  }

  public class DRARODORDevExLabelLink : DRARODORDevExLabel
  {
    public DRARODORDevExLabelLink(string textSet, string linkDestinationSet) : base()
    {
      AllowHtmlString = true;
      this.Appearance.Options.UseTextOptions = true;
      // {1} is the destination and {0} the shown text, both inserted as given: text Help with
      // destination page gives <href=page>Help</href>. AllowHtmlString must be on for the tag to
      // be parsed rather than shown as plain text.
      this.Text = string.Format("<href={1}>{0}</href>", textSet, linkDestinationSet);
    }
  }
}
