/*
 * Builds the custom DevExpress grid, combo box, checked list box and label wrappers directly,
 * without a form, and checks their default settings and a few behaviours: where double clicks go,
 * how items are replaced and checked, and DPI scaling.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using DevExpress.Utils;
using DRARODOR.UI.DevEx.WindowsFormsElements.FormElements;
using Xunit;

namespace DRARODOR.UI.DevEx.WindowsFormsElements.Tests
{
  public class ControlsTests
  {
    /// <summary>
    /// Exposes the protected OnDoubleClick so that a test can raise a double click without mouse
    /// input.
    /// </summary>
    private sealed class ClickableInfoGrid : DRARODORDevExInfoGridControl
    {
      public void DoubleClickGrid() => OnDoubleClick(EventArgs.Empty);
    }

    [Fact]
    public void InfoGrid_IsReadOnlyAndPassesViewDoubleClickWithGridAsSender()
    {
      var grid = new ClickableInfoGrid();
      object sender = null;
      grid.DoubleClick += (s, e) => sender = s;

      grid.DoubleClickGrid();

      // The event must reach subscribers with the grid itself as the sender.
      Assert.Same(grid, sender);
      Assert.Same(grid.GridView, grid.MainView);
      Assert.False(grid.AllowUserToAddRows);
      Assert.True(grid.ReadOnly);
    }

    [Fact]
    public void ComboBox_SelectsFirstAndSetItemsReplaces()
    {
      var combo = new DRARODORDevExComboBox(new List<object> { "a", "b" }, null, HorzAlignment.Near);
      Assert.Equal("a", combo.SelectedItem);

      // SetItems replaces the whole list and selects the new first item. Passing null empties the
      // list.
      combo.SetItems(new object[] { "x", "y", "z" });
      Assert.Equal(3, combo.Properties.Items.Count);
      Assert.Equal("x", combo.SelectedItem);

      combo.SetItems(null);
      Assert.Equal(0, combo.Properties.Items.Count);
    }

    [Fact]
    public void CheckedListBox_AddItemKeepsValueAndCheckState()
    {
      var list = new DRARODORDevExCheckedListBox();
      int itemChecks = 0;
      list.ItemCheck += (s, e) => itemChecks++;

      list.AddItem("checked", true);
      list.AddItem("open", false);

      // Adding an item that is already checked must not raise ItemCheck.
      Assert.Equal(0, itemChecks);
      Assert.Equal(1, list.CheckedItemsCount);
      Assert.Equal("checked", list.CheckedItems[0].Value);
      Assert.True(list.CheckOnClick);
    }

    [Fact]
    public void Label_ScaleDpiWidthFollowsScreenDpi()
    {
      var label = new DRARODORDevExLabel("x", new Font(FontFamily.GenericSansSerif, 10f));
      using (var g = Graphics.FromHwnd(IntPtr.Zero))
      {
        // ScaleDpiWidth is the screen's horizontal DPI divided by 96, compared to three decimals.
        // The font size is left unscaled at 10.
        Assert.Equal(g.DpiX / 96.0, label.ScaleDpiWidth, 3);
      }
      Assert.Equal(10f, label.Font.Size);
    }
  }
}
