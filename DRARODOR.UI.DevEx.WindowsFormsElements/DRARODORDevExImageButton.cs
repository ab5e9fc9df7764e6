/*
 * Builds image buttons on the fill-docked button wrapper. The plain one shows its image at
 * middle-left with a hand cursor. The rating variant switches between an inactive and an active
 * image and carries a fixed rating number.
 */
using DevExpress.XtraEditors;
using DevExpress.XtraEditors.Controls;
using System.Drawing;
using System.Windows.Forms;

namespace DRARODOR.UI.DevEx.WindowsFormsElements.FormElements
{
  public class DRARODORDevExImageButton : DRARODORDevExButton
  {
    /// <summary>
    /// base() runs the button's font-only constructor with a null font, so the text is empty, the
    /// margin is 4 and the button fills its cell.
    /// </summary>
    public DRARODORDevExImageButton(Image imageSet) : base()
    {
      this.Padding = new Padding(0);
      this.BorderStyle = BorderStyles.Default;
      this.Image = imageSet;
      this.ImageLocation = ImageLocation.MiddleLeft;
      this.Cursor = Cursors.Hand;
    }
  }
  
  public class DRARODORDevExImageButtonRating : DRARODORDevExImageButton
  {
    private readonly Image m_imageInactive;
    private readonly Image m_imageActive;
    private readonly int m_ratingValue;
    public int RatingValue => m_ratingValue;
    private bool m_active;
    /// <summary>
    /// Setting Active swaps the displayed image to the active or inactive one stored at
    /// construction.
    /// </summary>
    public bool Active
    {
      get => m_active;
      set
      {
        m_active = value;
        if (m_active)
        {
          this.Image = m_imageActive;
        }
        else
        {
          this.Image = m_imageInactive;
        }
      }
    }

    /// <summary>
    /// The base constructor shows the inactive image first. Assigning Active afterwards switches to
    /// the active image when activeSet is true.
    /// </summary>
    public DRARODORDevExImageButtonRating(Image imageInactiveSet, Image imageActiveSet, int ratingValueSet, bool activeSet) : base(imageInactiveSet)
    {
      m_imageInactive = imageInactiveSet;
      m_imageActive = imageActiveSet;
      m_ratingValue = ratingValueSet;
      this.Active = activeSet;
      this.ShowFocusRectangle = DevExpress.Utils.DefaultBoolean.False;
    }
  }
}
