/*
 * Subclasses the DevExpress BarStaticItem with an empty constructor and no added behavior.
 */
using DevExpress.XtraBars;

namespace DRARODOR.UI.DevEx.WindowsFormsElements.FormElements
{
  public class DRARODORDevExBarStaticItem : BarStaticItem
  {
    public DRARODORDevExBarStaticItem() { }
  }
}
