/*
 * Subclasses the DevExpress toolbar Bar without adding members or changing any setting.
 */
using DevExpress.XtraBars;

namespace DRARODOR.UI.DevEx.WindowsFormsElements.FormElements
{
  public class DRARODORDevExBar : Bar
  {
    public DRARODORDevExBar()
    {
    }
  }
}
