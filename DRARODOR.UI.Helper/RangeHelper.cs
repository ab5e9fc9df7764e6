/*
 * Decides whether a window rectangle is reachable on screen by testing whether an 80x40 patch at
 * its top-left or top-right corner fits inside any screen's working area.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;


namespace DRARODOR.UI.Helper
{
  public class RangeHelper
  {
    public RangeHelper()
    {
    }

    /// <summary>
    /// For Left 100 and Width 500, the patches start at x 100 and x 520; the right-corner sum
    /// throws OverflowException if it overflows.
    /// </summary>
    public static Boolean CheckIfOneTopCornerOfWindowIsVisible(Rectangle rectangleAsk)
    {
      Boolean result = false;

      // Zuerst die linke obere Ecke prüfen
      Rectangle corner = new Rectangle(rectangleAsk.Left, rectangleAsk.Top, 80, 40);

      // und die rechte obere Ecke
      Rectangle corner2 = new Rectangle(checked(rectangleAsk.Left + rectangleAsk.Width - 80), rectangleAsk.Top, 80, 40);

      if (CheckIfRectIsVisible(corner) || CheckIfRectIsVisible(corner2)) result = true;

      return result;
    }

    public static Boolean CheckIfRectIsVisible(Rectangle askRect)
    {
      Boolean result = false;
      List<Screen> screens = System.Windows.Forms.Screen.AllScreens.ToList();

      foreach (Screen screen in screens)
      {
        // Contains needs the whole patch inside one working area, so a patch straddling two
        // monitors counts as not visible.
        if (screen.WorkingArea.Contains(askRect))
        {
          result = true;
          break;
        }
      }

      return result;
    }
  }
}
