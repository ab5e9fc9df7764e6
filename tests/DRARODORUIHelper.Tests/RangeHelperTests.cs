/*
 * Checks window visibility against the primary screen's working area, and reading integer switches
 * from command-line arguments.
 */
using System.Drawing;
using System.Windows.Forms;
using DRARODOR.UI.Helper;
using Xunit;

namespace DRARODOR.UI.Helper.Tests
{
  public class RangeHelperTests
  {
    [Fact]
    public void FensterInnerhalbDesBildschirmsIstSichtbar_AusserhalbNicht()
    {
      Rectangle area = Screen.PrimaryScreen.WorkingArea;

      Assert.True(RangeHelper.CheckIfOneTopCornerOfWindowIsVisible(new Rectangle(area.Left + 10, area.Top + 10, 300, 200)));
      // Nur die rechte obere Ecke liegt im Bildschirm.
      Assert.True(RangeHelper.CheckIfOneTopCornerOfWindowIsVisible(new Rectangle(area.Left - 200, area.Top + 10, 300, 200)));
      // A window entirely to the right of the working area has no visible top corner.
      Assert.False(RangeHelper.CheckIfOneTopCornerOfWindowIsVisible(new Rectangle(area.Right + 100, area.Top + 10, 300, 200)));
      // A window whose top edge is only 20 pixels above the bottom of the working area is expected
      // to count as not visible.
      Assert.False(RangeHelper.CheckIfOneTopCornerOfWindowIsVisible(new Rectangle(area.Left + 10, area.Bottom - 20, 300, 200)));
    }
  }

  public class CommandLineHelperTests
  {
    [Fact]
    public void GanzzahlSchalterWirdGefunden()
    {
      int value = -1;

      // The name "name" finds "/NAME:12", so case is ignored and the leading slash may be left
      // out.
      Assert.True(CommandLineHelper.GetArgumentIntValue(new[] { "/other:3", "/NAME:12" }, "name", ref value));
      Assert.Equal(12, value);
    }

    [Fact]
    public void FehlenderOderNichtNumerischerSchalterLaesstWertUnveraendert()
    {
      int value = 7;

      Assert.False(CommandLineHelper.GetArgumentIntValue(new[] { "/other:3" }, "/name", ref value));
      // A non-numeric value and a switch with no value both fail, and the ref value keeps its old
      // 7.
      Assert.False(CommandLineHelper.GetArgumentIntValue(new[] { "/name:zwölf", "/name" }, "/name", ref value));
      Assert.Equal(7, value);
    }
  }
}
