// Stand-in for DevExpress.XtraGrid (GridControl with a GridView) on WinForms DataGridView, for
// DevExpress.XtraWaitForm.ProgressPanel on a Panel with a running ProgressBar, and for
// DevExpress.Pdf.PdfDocumentProcessor, which hands the text extraction to the PdfPig library.
using System;
using System.Drawing;
using System.Linq;
using System.Text;
using System.Windows.Forms;
using DevExpress.Utils;
using UglyToad.PdfPig;
using UglyToad.PdfPig.DocumentLayoutAnalysis.TextExtractor;

namespace DevExpress.XtraGrid.Views.Grid
{
  /// <summary>
  /// Grid view options are mapped onto DataGridView properties, and the wait panel is a marquee bar
  /// beside two labels. PDF text comes from PdfPig, with each page's text followed by a line break,
  /// so its spacing can differ from DevExpress output.
  /// </summary>
  public class GridOptionsBehavior
  {
    private readonly GridView m_view;
    private DefaultBoolean m_allowAddRows = DefaultBoolean.Default;
    private bool m_editable = true;

    internal GridOptionsBehavior(GridView view) { m_view = view; }

    public DefaultBoolean AllowAddRows { get => m_allowAddRows; set { m_allowAddRows = value; m_view.Apply(); } }
    public bool Editable { get => m_editable; set { m_editable = value; m_view.Apply(); } }
  }

  /// <summary>The view of a grid: which edits it allows; raises DoubleClick for the grid's double-clicks.</summary>
  public class GridView
  {
    private GridControl m_grid;

    public GridView()
    {
      OptionsBehavior = new GridOptionsBehavior(this);
    }

    public GridOptionsBehavior OptionsBehavior { get; }

    public GridControl GridControl => m_grid;

    public event EventHandler DoubleClick;

    internal void Attach(GridControl grid)
    {
      m_grid = grid;
      Apply();
    }

    internal void RaiseDoubleClick(EventArgs e) => DoubleClick?.Invoke(this, e);

    internal void Apply()
    {
      if (m_grid == null) return;
      m_grid.AllowUserToAddRows = OptionsBehavior.AllowAddRows == DefaultBoolean.True;
      m_grid.AllowUserToDeleteRows = OptionsBehavior.Editable;
      m_grid.ReadOnly = !OptionsBehavior.Editable;
    }
  }
}

namespace DevExpress.XtraGrid
{
  using DevExpress.XtraGrid.Views.Grid;

  public class GridControl : DataGridView
  {
    private GridView m_mainView;

    public GridControl()
    {
      base.DoubleClick += (s, e) => m_mainView?.RaiseDoubleClick(e);
    }

    public GridView MainView
    {
      get => m_mainView;
      set
      {
        m_mainView = value;
        value?.Attach(this);
      }
    }
  }
}

namespace DevExpress.XtraWaitForm
{
  /// <summary>Wait indicator: caption, description and a running bar.</summary>
  public class ProgressPanel : Panel
  {
    private readonly Label m_caption;
    private readonly Label m_description;

    public ProgressPanel()
    {
      var bar = new ProgressBar { Style = ProgressBarStyle.Marquee, MarqueeAnimationSpeed = 30, Dock = DockStyle.Left, Width = 40 };
      m_caption = new Label { Dock = DockStyle.Top, Height = 20, Font = new Font(Font.FontFamily, Font.Size + 1, FontStyle.Bold), TextAlign = ContentAlignment.MiddleLeft, Padding = new System.Windows.Forms.Padding(8, 0, 0, 0) };
      m_description = new Label { Dock = DockStyle.Fill, TextAlign = ContentAlignment.TopLeft, Padding = new System.Windows.Forms.Padding(8, 0, 0, 0) };
      Controls.Add(m_description);
      Controls.Add(m_caption);
      Controls.Add(bar);
      Caption = "Loading";
      Description = "";
    }

    public string Caption { get => m_caption.Text; set => m_caption.Text = value; }
    public string Description { get => m_description.Text; set => m_description.Text = value; }
  }
}

namespace DevExpress.Pdf
{
  /// <summary>Loads a PDF file and gives its text, page by page in reading order.</summary>
  public class PdfDocumentProcessor : IDisposable
  {
    private PdfDocument m_document;

    public void LoadDocument(string path)
    {
      m_document?.Dispose();
      m_document = PdfDocument.Open(path);
    }

    public string Text
    {
      get
      {
        if (m_document == null) return "";
        var text = new StringBuilder();
        foreach (var page in m_document.GetPages())
        {
          text.AppendLine(ContentOrderTextExtractor.GetText(page));
        }
        return text.ToString();
      }
    }

    public void Dispose()
    {
      m_document?.Dispose();
      m_document = null;
    }
  }
}
