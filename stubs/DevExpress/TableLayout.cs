// Stand-in for DevExpress.XtraEditors.TableLayout (item templates of list boxes: a table of
// columns, rows and spans whose cells hold text/image elements), with the layout (ViewInfo) and
// painting (Drawing) that ImageListBoxControl uses to draw templated items.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using DevExpress.Utils;
using DevExpress.XtraEditors.TableLayout;
using DevExpress.XtraEditors.ViewInfo;

namespace DevExpress.XtraEditors.TableLayout
{
  public enum TableDefinitionLengthType { Star, Pixel }

  public class TableDefinitionLength
  {
    public TableDefinitionLengthType Type { get; set; } = TableDefinitionLengthType.Star;
    public double Value { get; set; } = 1;
  }

  public class TableColumnDefinition
  {
    public TableDefinitionLength Length { get; } = new TableDefinitionLength();
    public int PaddingLeft { get; set; }
    public int PaddingRight { get; set; }
  }

  public class TableRowDefinition
  {
    public TableDefinitionLength Length { get; } = new TableDefinitionLength();
    public int PaddingTop { get; set; }
    public int PaddingBottom { get; set; }
  }

  public class TableSpan
  {
    public int ColumnIndex { get; set; }
    public int RowIndex { get; set; }
    public int ColumnSpan { get; set; } = 1;
    public int RowSpan { get; set; } = 1;
  }

  public class TemplatedItemElementImageOptions
  {
    public TileItemContentAlignment ImageAlignment { get; set; } = TileItemContentAlignment.MiddleCenter;
    public TileItemImageScaleMode ImageScaleMode { get; set; } = TileItemImageScaleMode.Default;
  }

  public class TileItemElementAppearances
  {
    public AppearanceObject Normal { get; } = new AppearanceObject();
    public AppearanceObject Hovered { get; } = new AppearanceObject();
    public AppearanceObject Selected { get; } = new AppearanceObject();
  }

  /// <summary>A cell content of a template: text and/or image, found by FieldName.</summary>
  public class TemplatedItemElement
  {
    public string FieldName { get; set; } = "";
    public string Text { get; set; } = "";
    public Image Image { get; set; }
    public TileItemContentAlignment TextAlignment { get; set; } = TileItemContentAlignment.MiddleLeft;
    public int ColumnIndex { get; set; }
    public int RowIndex { get; set; }
    public TemplatedItemElementImageOptions ImageOptions { get; } = new TemplatedItemElementImageOptions();
    public TileItemElementImageBorderMode ImageBorder { get; set; }
    public Color ImageBorderColor { get; set; } = Color.Empty;
    public TileItemElementAppearances Appearance { get; } = new TileItemElementAppearances();

    internal TemplatedItemElement Copy()
    {
      var copy = new TemplatedItemElement
      {
        FieldName = FieldName, Text = Text, Image = Image, TextAlignment = TextAlignment,
        ColumnIndex = ColumnIndex, RowIndex = RowIndex, ImageBorder = ImageBorder, ImageBorderColor = ImageBorderColor,
      };
      copy.ImageOptions.ImageAlignment = ImageOptions.ImageAlignment;
      copy.ImageOptions.ImageScaleMode = ImageOptions.ImageScaleMode;
      copy.Appearance.Normal.Font = Appearance.Normal.Font;
      copy.Appearance.Normal.Options.UseFont = Appearance.Normal.Options.UseFont;
      copy.Appearance.Normal.ForeColor = Appearance.Normal.ForeColor;
      return copy;
    }
  }

  public class TemplatedItemElementCollection : List<TemplatedItemElement>
  {
    /// <summary>The element with this FieldName, or Nothing.</summary>
    public TemplatedItemElement this[string fieldName] => this.FirstOrDefault(e => string.Equals(e.FieldName, fieldName, StringComparison.Ordinal));
  }

  public class ItemTemplateBase
  {
    public string Name { get; set; } = "";
    public List<TableColumnDefinition> Columns { get; } = new List<TableColumnDefinition>();
    public List<TableRowDefinition> Rows { get; } = new List<TableRowDefinition>();
    public List<TableSpan> Spans { get; } = new List<TableSpan>();
    public TemplatedItemElementCollection Elements { get; } = new TemplatedItemElementCollection();
  }

  /// <summary>One drawn item: copies of the template's elements that CustomizeItem fills.</summary>
  public class TemplatedItem
  {
    internal TemplatedItem(ItemTemplateBase template)
    {
      foreach (var element in template.Elements)
      {
        Elements.Add(element.Copy());
      }
    }

    public TemplatedItemElementCollection Elements { get; } = new TemplatedItemElementCollection();
  }
}

namespace DevExpress.XtraEditors.ViewInfo
{
  /// <summary>Cell bounds of a template laid over one item's rectangle.</summary>
  internal static class TemplatedItemViewInfo
  {
    internal static int[] Split(Rectangle bounds, IList<TableDefinitionLength> lengths, int total)
    {
      int count = Math.Max(1, lengths.Count);
      var sizes = new int[count];
      if (lengths.Count == 0)
      {
        sizes[0] = total;
        return sizes;
      }
      double fixedSum = lengths.Where(l => l.Type == TableDefinitionLengthType.Pixel).Sum(l => l.Value);
      double starSum = lengths.Where(l => l.Type == TableDefinitionLengthType.Star).Sum(l => l.Value);
      double rest = Math.Max(0, total - fixedSum);
      for (int i = 0; i < lengths.Count; i++)
      {
        sizes[i] = (int)Math.Round(lengths[i].Type == TableDefinitionLengthType.Pixel ? lengths[i].Value : (starSum > 0 ? rest * lengths[i].Value / starSum : 0));
      }
      return sizes;
    }

    internal static Rectangle ElementBounds(Rectangle bounds, ItemTemplateBase template, TemplatedItemElement element)
    {
      var widths = Split(bounds, template.Columns.Select(c => c.Length).ToList(), bounds.Width);
      var heights = Split(bounds, template.Rows.Select(r => r.Length).ToList(), bounds.Height);
      int col = Math.Min(Math.Max(0, element.ColumnIndex), widths.Length - 1);
      int row = Math.Min(Math.Max(0, element.RowIndex), heights.Length - 1);
      var span = template.Spans.FirstOrDefault(s => s.ColumnIndex == col && s.RowIndex == row);
      int lastCol = Math.Min(widths.Length - 1, col + Math.Max(1, span?.ColumnSpan ?? 1) - 1);
      int lastRow = Math.Min(heights.Length - 1, row + Math.Max(1, span?.RowSpan ?? 1) - 1);
      int x = bounds.X + widths.Take(col).Sum();
      int y = bounds.Y + heights.Take(row).Sum();
      int w = widths.Skip(col).Take(lastCol - col + 1).Sum();
      int h = heights.Skip(row).Take(lastRow - row + 1).Sum();
      int padLeft = col < template.Columns.Count ? template.Columns[col].PaddingLeft : 0;
      int padRight = lastCol < template.Columns.Count ? template.Columns[lastCol].PaddingRight : 0;
      int padTop = row < template.Rows.Count ? template.Rows[row].PaddingTop : 0;
      int padBottom = lastRow < template.Rows.Count ? template.Rows[lastRow].PaddingBottom : 0;
      return new Rectangle(x + padLeft, y + padTop, Math.Max(0, w - padLeft - padRight), Math.Max(0, h - padTop - padBottom));
    }

    internal static Rectangle Align(Rectangle cell, Size size, TileItemContentAlignment alignment)
    {
      string name = alignment == TileItemContentAlignment.Default || alignment == TileItemContentAlignment.Manual ? "MiddleCenter" : alignment.ToString();
      int x = name.EndsWith("Left") ? cell.X : name.EndsWith("Right") ? cell.Right - size.Width : cell.X + (cell.Width - size.Width) / 2;
      int y = name.StartsWith("Top") ? cell.Y : name.StartsWith("Bottom") ? cell.Bottom - size.Height : cell.Y + (cell.Height - size.Height) / 2;
      return new Rectangle(x, y, size.Width, size.Height);
    }

    internal static Size ImageSize(Rectangle cell, Size image, TileItemImageScaleMode mode)
    {
      if (image.Width <= 0 || image.Height <= 0) return Size.Empty;
      double fit = Math.Min((double)cell.Width / image.Width, (double)cell.Height / image.Height);
      switch (mode)
      {
        case TileItemImageScaleMode.NoScale:
          return image;
        case TileItemImageScaleMode.Stretch:
          return cell.Size;
        case TileItemImageScaleMode.ZoomInside:
        // Both zoom modes here scale by the smaller of the cell-to-image ratios, so the image
        // always fits inside the cell. DevExpress ZoomOutside instead enlarges the image until it
        // covers the whole cell and crops what overflows. For example, a 100×50 cell and a 50×50
        // image give fit = min(2, 1) = 1, so both modes return 50×50, where ZoomOutside in
        // DevExpress would fill the cell.
        case TileItemImageScaleMode.ZoomOutside:
          return new Size((int)(image.Width * fit), (int)(image.Height * fit));
        // StretchHorizontal, StretchVertical, Squeeze and Default all fall through to here. They
        // only shrink an image that is larger than the cell, keeping its proportions, because fit
        // is capped at 1.0. In DevExpress the two one-axis Stretch modes stretch the image to the
        // cell's width or height, which this stub never does.
        default:
          fit = Math.Min(1.0, fit);
          return new Size((int)(image.Width * fit), (int)(image.Height * fit));
      }
    }
  }
}

namespace DevExpress.XtraEditors.Drawing
{
  /// <summary>Draws a templated item's elements into its rectangle.</summary>
  internal static class TemplatedItemPainter
  {
    internal static void Paint(Graphics graphics, Rectangle bounds, ItemTemplateBase template, TemplatedItem item, Font font, Color foreColor)
    {
      foreach (var element in item.Elements)
      {
        var cell = TemplatedItemViewInfo.ElementBounds(bounds, template, element);
        if (cell.Width <= 0 || cell.Height <= 0) continue;
        if (element.Image != null)
        {
          var imageRect = TemplatedItemViewInfo.Align(cell, TemplatedItemViewInfo.ImageSize(cell, element.Image.Size, element.ImageOptions.ImageScaleMode), element.ImageOptions.ImageAlignment);
          graphics.DrawImage(element.Image, imageRect);
          if (element.ImageBorder == TileItemElementImageBorderMode.SingleColor && !element.ImageBorderColor.IsEmpty)
          {
            using (var pen = new Pen(element.ImageBorderColor))
            {
              graphics.DrawRectangle(pen, imageRect.X, imageRect.Y, imageRect.Width - 1, imageRect.Height - 1);
            }
          }
          else if (element.ImageBorder == TileItemElementImageBorderMode.Inset)
          {
            ControlPaint.DrawBorder3D(graphics, imageRect, Border3DStyle.SunkenOuter);
          }
        }
        if (!string.IsNullOrEmpty(element.Text))
        {
          // Only the Normal appearance is read, and Copy carries only that one over. So Hovered
          // and Selected have no effect in this stub, unlike DevExpress, which paints a hovered or
          // selected item with those appearances.
          var normal = element.Appearance.Normal;
          var textFont = normal.Font ?? font;
          var color = normal.ForeColor.IsEmpty ? foreColor : normal.ForeColor;
          TextRenderer.DrawText(graphics, element.Text, textFont, cell, color, Flags(element.TextAlignment));
        }
      }
    }

    private static TextFormatFlags Flags(TileItemContentAlignment alignment)
    {
      string name = alignment == TileItemContentAlignment.Default || alignment == TileItemContentAlignment.Manual ? "MiddleLeft" : alignment.ToString();
      var flags = TextFormatFlags.EndEllipsis | TextFormatFlags.NoPrefix | TextFormatFlags.SingleLine;
      flags |= name.EndsWith("Left") ? TextFormatFlags.Left : name.EndsWith("Right") ? TextFormatFlags.Right : TextFormatFlags.HorizontalCenter;
      flags |= name.StartsWith("Top") ? TextFormatFlags.Top : name.StartsWith("Bottom") ? TextFormatFlags.Bottom : TextFormatFlags.VerticalCenter;
      return flags;
    }
  }
}
