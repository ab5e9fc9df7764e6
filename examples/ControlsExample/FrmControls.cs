/*
 * Builds a demo window that shows each custom control of the two UI libraries once, filled with
 * sample data. The constructor sets the skin, adds a ribbon status bar, then splits the client
 * area into a two-row main table: the upper group gets an 8×5 grid filled by FillDevEx, and the
 * lower one a 7×3 grid filled by FillWinForms. Every control passes through Add, which wraps it in
 * a small captioned cell. Circle draws the round images, and m_people is the shared sample list
 * that the lists, combos and grids display.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using DevExpress.LookAndFeel;
using DevExpress.Utils;
using DevExpress.XtraBars;
using DevExpress.XtraEditors;
using DevExpress.XtraEditors.TableLayout;
using DRARODOR.UI.DevEx.WindowsFormsElements.FormElements;
using DRARODOR.UI.WindowsFormsElements;

namespace ControlsExample
{
  /// <summary>One cell per control: its class name above it, the control below filled with data.</summary>
  internal class FrmControls : XtraForm
  {
    /// <summary>
    /// Shared by most editors and labels, so the cells use one 9 pt sans-serif face;
    /// NewImageListBox derives its bold name font from it.
    /// </summary>
    private readonly Font m_font = new Font(FontFamily.GenericSansSerif, 9f);
    /// <summary>
    /// The four sample entries feed the lists, combos, grids and the image template;
    /// Person.ToString returns the name, so controls that show the objects display names.
    /// </summary>
    private readonly List<Person> m_people = new List<Person>
    {
      new Person("Anna Berger", "anna.berger@example.test", Color.SteelBlue),
      new Person("Jonas Keller", "jonas.keller@example.test", Color.SeaGreen),
      new Person("Maria Vogt", "maria.vogt@example.test", Color.IndianRed),
      new Person("Paul Wagner", "paul.wagner@example.test", Color.DarkOrange),
    };

    public FrmControls()
    {
      // Set first, so that the controls created afterwards already use this skin; the status bar
      // below reads SkinName from the same default.
      UserLookAndFeel.Default.SetSkinStyle(SkinStyle.Office2019White);
      Text = "ControlsExample – DRARODOR.UI.DevEx.WindowsFormsElements / DRARODOR.UI.WindowsFormsElements";
      Size = new Size(1600, 1000);
      StartPosition = FormStartPosition.CenterScreen;

      // The RibbonControl assigned here is never added to the form; it only gives the status bar a
      // Ribbon.
      var statusBar = new DRARODORDevExRibbonStatusBar { Ribbon = new DevExpress.XtraBars.Ribbon.RibbonControl() };
      var statusItem = new DRARODORDevExBarStaticItem { Caption = "DRARODORDevExRibbonStatusBar / DRARODORDevExBarStaticItem" };
      statusBar.ItemLinks.Add(statusItem);
      // ItemLinks.Add returns the link, and the alignment is set on that link, which places the
      // skin text at the right end.
      statusBar.ItemLinks.Add(new BarStaticItem { Caption = "Skin: " + UserLookAndFeel.Default.SkinName }).UserAlignment = BarItemLinkAlignment.Right;
      Controls.Add(statusBar);

      // The main table takes the client width and statusBar.Top, so the status bar has to be added
      // before it. The styles below give one full-width column and two rows of 58 % and 42 %.
      var main = new DRARODORTableLayoutPanelMain(ClientSize.Width, statusBar.Top, 1, 2);
      main.RowStyles.Add(new RowStyle(SizeType.Percent, 58));
      main.RowStyles.Add(new RowStyle(SizeType.Percent, 42));
      main.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 100));
      Controls.Add(main);

      var devExGroup = new DRARODORDevExGroupControl("DRARODOR.UI.DevEx.WindowsFormsElements (DevExpress stand-in)");
      devExGroup.AppearanceCaption.Font = new Font(Font.FontFamily, 11f, FontStyle.Bold);
      main.Controls.Add(devExGroup, 0, 0);
      // Of the 8 × 5 = 40 cells, FillDevEx fills 39: 36 controls, three of which span two columns.
      var devExGrid = NewGrid(8, 5);
      devExGroup.Controls.Add(devExGrid);
      FillDevEx(devExGrid);

      var winFormsGroup = new DRARODORDevExGroupControl("DRARODOR.UI.WindowsFormsElements (WinForms)");
      winFormsGroup.AppearanceCaption.Font = new Font(Font.FontFamily, 11f, FontStyle.Bold);
      main.Controls.Add(winFormsGroup, 0, 1);
      // Of the 7 × 3 = 21 cells, FillWinForms fills 18: 12 controls, six of which span two
      // columns.
      var winFormsGrid = NewGrid(7, 3);
      winFormsGroup.Controls.Add(winFormsGrid);
      FillWinForms(winFormsGrid);
    }

    /// <summary>
    /// Each column and row gets an equal percentage of 100 / count, e.g. 12.5 % for 8 columns and
    /// 20 % for 5 rows.
    /// </summary>
    private static TableLayoutPanel NewGrid(int columns, int rows)
    {
      var grid = new DRARODORTableLayoutPanelSub(columns, rows);
      for (int i = 0; i < columns; i++) grid.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 100f / columns));
      for (int i = 0; i < rows; i++) grid.RowStyles.Add(new RowStyle(SizeType.Percent, 100f / rows));
      return grid;
    }

    /// <summary>
    /// Each cell is a two-row table: a 16 px row with the caption in small gray text, and a row
    /// that takes the rest for the control.
    /// </summary>
    private static void Add(TableLayoutPanel grid, string caption, Control control, int columnSpan = 1)
    {
      var cell = new TableLayoutPanel { ColumnCount = 1, RowCount = 2, Dock = DockStyle.Fill, Margin = new Padding(3) };
      cell.RowStyles.Add(new RowStyle(SizeType.Absolute, 16));
      cell.RowStyles.Add(new RowStyle(SizeType.Percent, 100));
      cell.Controls.Add(new Label { Text = caption, Dock = DockStyle.Fill, ForeColor = Color.DimGray, Font = new Font(FontFamily.GenericSansSerif, 7f) }, 0, 0);
      // Dock is set to Fill here, replacing whatever the caller set before.
      control.Dock = DockStyle.Fill;
      cell.Controls.Add(control, 0, 1);
      // The cell is added without a position, so cells follow the order of the Add calls; the span
      // is applied after adding.
      grid.Controls.Add(cell);
      grid.SetColumnSpan(cell, columnSpan);
    }

    /// <summary>
    /// The ellipse is inset by 1 px on every side, so the smoothed edge stays inside the bitmap;
    /// e.g. size 20 gives an 18 px circle at (1,1).
    /// </summary>
    private static Bitmap Circle(Color color, int size, string text = "")
    {
      var image = new Bitmap(size, size);
      using (var g = Graphics.FromImage(image))
      using (var brush = new SolidBrush(color))
      {
        g.SmoothingMode = System.Drawing.Drawing2D.SmoothingMode.AntiAlias;
        g.FillEllipse(brush, 1, 1, size - 2, size - 2);
        // Text is optional; its font size is a quarter of the bitmap size, so a 48 px circle gets
        // 12-point white text centered over it.
        if (text.Length > 0)
        {
          TextRenderer.DrawText(g, text, new Font(FontFamily.GenericSansSerif, size / 4f, FontStyle.Bold), new Rectangle(0, 0, size, size), Color.White);
        }
      }
      return image;
    }

    private void FillDevEx(TableLayoutPanel grid)
    {
      // The combos below receive this List<object> copy rather than m_people, and all three share
      // that one copy.
      var names = new List<object>(m_people);

      var bar = new DRARODORDevExBar();
      bar.Items.Add("Neu");
      bar.Items.Add("Öffnen");
      bar.Items.Add(new ToolStripLabel("Bar-Text"));
      Add(grid, "DRARODORDevExBar", bar);

      var button = new DRARODORDevExButton("Speichern", "Speichert die Daten", m_font);
      // The lambda captures button, so every click sets the same caption; nothing resets it.
      button.Click += (s, e) => button.Text = "Gespeichert";
      Add(grid, "DRARODORDevExButton", button);
      Add(grid, "DRARODORDevExImageButton", new DRARODORDevExImageButton(Circle(Color.SteelBlue, 20)) { Text = "Bild" });
      Add(grid, "DRARODORDevExImageButtonRating", new DRARODORDevExImageButtonRating(Circle(Color.LightGray, 20), Circle(Color.Gold, 20), 3, true) { Text = "3 Sterne" });
      Add(grid, "DRARODORDevExCheckBox", new DRARODORDevExCheckBox("Aktiviert", true, m_font));

      var radios = new TableLayoutPanel { ColumnCount = 2, RowCount = 1 };
      // Both radios are built with the same value 1, the group number named in the cell caption.
      radios.Controls.Add(new DRARODORDevExRadioButton("Ja", 1, true, m_font), 0, 0);
      radios.Controls.Add(new DRARODORDevExRadioButton("Nein", 1, false, m_font), 1, 0);
      Add(grid, "DRARODORDevExRadioButton (Gruppe 1)", radios);

      Add(grid, "DRARODORDevExComboBox", new DRARODORDevExComboBox(names, m_font, HorzAlignment.Near));
      Add(grid, "DRARODORDevExComboBoxList", new DRARODORDevExComboBoxList(names, m_font));
      var checkedCombo = new DRARODORDevExComboBoxCheckedList(names, m_font, HorzAlignment.Near);
      // Index 0 exists because names holds the four sample entries, so one item starts checked.
      checkedCombo.Properties.Items[0].CheckState = CheckState.Checked;
      Add(grid, "DRARODORDevExComboBoxCheckedList", checkedCombo);
      Add(grid, "DRARODORDevExDateEdit", new DRARODORDevExDateEdit(new DateTime(2024, 3, 5), m_font));
      Add(grid, "DRARODORDevExTimeEdit", new DRARODORDevExTimeEdit(new DateTime(2024, 3, 5, 14, 5, 0)));
      Add(grid, "DRARODORDevExSpinEdit", new DRARODORDevExSpinEdit(4));
      Add(grid, "DRARODORDevExTextEdit", new DRARODORDevExTextEdit("Betreff", m_font) { Text = "Angebot 4711" });
      Add(grid, "DRARODORDevExTextEditData", new DRARODORDevExTextEditData(m_font) { Text = "Datenfeld" });
      Add(grid, "DRARODORDevExTextEditInfo", new DRARODORDevExTextEditInfo(m_font) { Text = "nur lesen" });
      Add(grid, "DRARODORDevExMemoEdit", new DRARODORDevExMemoEdit(m_font) { Text = "Mehrzeiliger Text, der im Feld umbricht, weil WordWrap an ist." });
      Add(grid, "DRARODORDevExMemoEditShowInfoMultiline", new DRARODORDevExMemoEditShowInfoMultiline { Text = "Info Zeile 1\r\nInfo Zeile 2" });

      Add(grid, "DRARODORDevExLabel", new DRARODORDevExLabel("Normales Label", m_font));
      Add(grid, "DRARODORDevExLabelHeader", new DRARODORDevExLabelHeader("Überschrift"));
      Add(grid, "DRARODORDevExLabelGroupHeader", new DRARODORDevExLabelGroupHeader("Gruppe"));
      Add(grid, "DRARODORDevExLabelDataHeader", new DRARODORDevExLabelDataHeader("Datenkopf:", m_font, HorzAlignment.Far));
      Add(grid, "DRARODORDevExLabelInfoHeader", new DRARODORDevExLabelInfoHeader("Info-Kopf", m_font));
      Add(grid, "DRARODORDevExLabelInfo", new DRARODORDevExLabelInfo("Hinweistext oben ausgerichtet", m_font));
      Add(grid, "DRARODORDevExImageLabel", new DRARODORDevExImageLabel(Circle(Color.SeaGreen, 24)));
      Add(grid, "DRARODORDevExImageLabelRating", new DRARODORDevExImageLabelRating(Circle(Color.Gold, 24, "4"), 4));
      Add(grid, "DRARODORDevExLineLabel", new DRARODORDevExLineLabel());
      Add(grid, "DRARODORDevExLabelLink", new DRARODORDevExLabelLink("Projektseite", "http://127.0.0.1/"));
      Add(grid, "DRARODORDevExPictureBox", new DRARODORDevExPictureBox(Circle(Color.IndianRed, 48, "PB")));
      Add(grid, "DRARODORDevProgressPanel", new DRARODORDevProgressPanel("Daten laden", "Empfänger werden gelesen …"));

      var groupControl = new DRARODORDevExGroupControl("Gruppe", 2);
      groupControl.Controls.Add(new DRARODORDevExLabel("Inhalt der Gruppe", m_font));
      Add(grid, "DRARODORDevExGroupControl", groupControl);

      var listBox = new DRARODORDevExListBox(m_font);
      foreach (var person in m_people) listBox.AddItem(person, false);
      Add(grid, "DRARODORDevExListBox", listBox);

      var checkedList = new DRARODORDevExCheckedListBox("Haken setzen", m_font);
      // Only names starting with "A" start checked, which is one of the four samples.
      foreach (var person in m_people) checkedList.AddItem(person, person.Name.StartsWith("A"));
      Add(grid, "DRARODORDevExCheckedListBox", checkedList);

      Add(grid, "DRARODORDevExImageListBox (Template)", NewImageListBox());

      // The grid is bound to m_people itself; Person's public properties are Name, Mail, Color and
      // Initials.
      var infoGrid = new DRARODORDevExInfoGridControl(m_font) { DataSource = m_people };
      Add(grid, "DRARODORDevExInfoGridControl", infoGrid, 2);

      // A table of two 50 % columns and one row: a label goes in one cell, and a sub-group with
      // two 50 % rows goes in the other. Each label's text names the cell it is put in.
      var layoutTable = new DRARODORDevExLayoutControlTableMain();
      layoutTable.AddColumn(SizeType.Percent, 50);
      layoutTable.AddColumn(SizeType.Percent, 50);
      layoutTable.AddRow(SizeType.Percent, 100);
      layoutTable.AddItem(new DRARODORDevExLabel("Zelle 0/0", m_font), 0, 0);
      var subGroup = new DRARODORDevExLayoutControlGroupTableSub();
      subGroup.AddColumn(SizeType.Percent, 100);
      subGroup.AddRow(SizeType.Percent, 50);
      subGroup.AddRow(SizeType.Percent, 50);
      subGroup.AddItem(new DRARODORDevExLabel("Sub 0/0", m_font), 0, 0);
      subGroup.AddItem(new DRARODORDevExLabel("Sub 0/1", m_font), 0, 1);
      layoutTable.AddGroup(subGroup, 1, 0);
      Add(grid, "DRARODORDevExLayoutControlTable(Main) + GroupTableSub", layoutTable, 2);

      var layout = new DRARODORDevExLayoutControl();
      var flow = new DRARODORDevExLayoutControlGroupFlow();
      // These buttons are not passed to Add, so the None dock and the 40 px width set here stay in
      // effect.
      flow.AddItem(new DRARODORDevExButton("A", m_font) { Dock = DockStyle.None, Width = 40 });
      flow.AddItem(new DRARODORDevExButton("B", m_font) { Dock = DockStyle.None, Width = 40 });
      layout.AddGroup(flow);
      var plainGroup = new DRARODORDevExLayoutControlGroup { Text = "DRARODORDevExLayoutControlGroup" };
      plainGroup.AddItem("Name", new DRARODORDevExTextEdit(m_font) { Text = "Berger" });
      layout.AddGroup(plainGroup);
      Add(grid, "DRARODORDevExLayoutControl + GroupFlow + Group", layout, 2);
    }

    /// <summary>
    /// Builds a template of a 40 px image column and a text column over two rows. The image spans
    /// both rows, the bold name sits in row 0 and the mail in row 1. The FieldName values are the
    /// keys CustomizeItem uses to fill each item.
    /// </summary>
    private DRARODORDevExImageListBox NewImageListBox()
    {
      var listBox = new DRARODORDevExImageListBox { ItemHeight = 40 };
      var template = new ItemTemplateBase { Name = "person" };
      var imageColumn = new TableColumnDefinition { PaddingLeft = 4 };
      imageColumn.Length.Type = TableDefinitionLengthType.Pixel;
      imageColumn.Length.Value = 40;
      template.Columns.Add(imageColumn);
      template.Columns.Add(new TableColumnDefinition { PaddingLeft = 6 });
      template.Rows.Add(new TableRowDefinition());
      template.Rows.Add(new TableRowDefinition());
      template.Spans.Add(new TableSpan { ColumnIndex = 0, RowIndex = 0, RowSpan = 2 });
      var image = new TemplatedItemElement { FieldName = "image", ColumnIndex = 0, RowIndex = 0, TextAlignment = TileItemContentAlignment.MiddleCenter };
      image.ImageOptions.ImageScaleMode = TileItemImageScaleMode.ZoomInside;
      template.Elements.Add(image);
      var name = new TemplatedItemElement { FieldName = "name", ColumnIndex = 1, RowIndex = 0 };
      name.Appearance.Normal.Font = new Font(m_font, FontStyle.Bold);
      template.Elements.Add(name);
      template.Elements.Add(new TemplatedItemElement { FieldName = "mail", ColumnIndex = 1, RowIndex = 1 });
      listBox.Templates.Add(template);
      // Items that are not a Person keep the bare template. For each Person, a new 32 px circle
      // with the initials in white is drawn, and the name and the gray mail text are set.
      listBox.CustomizeItem += (s, e) =>
      {
        if (!(e.Value is Person person)) return;
        e.TemplatedItem.Elements["image"].Image = Circle(person.Color, 32);
        e.TemplatedItem.Elements["image"].Text = person.Initials;
        e.TemplatedItem.Elements["image"].Appearance.Normal.ForeColor = Color.White;
        e.TemplatedItem.Elements["name"].Text = person.Name;
        e.TemplatedItem.Elements["mail"].Text = person.Mail;
        e.TemplatedItem.Elements["mail"].Appearance.Normal.ForeColor = Color.Gray;
      };
      // The persons added here reach the handler above as e.Value.
      foreach (var person in m_people) listBox.Items.Add(person);
      return listBox;
    }

    /// <summary>
    /// Fills the lower grid with the plain WinForms controls. The web browser cell falls back to a
    /// label when no browser can be created.
    /// </summary>
    private void FillWinForms(TableLayoutPanel grid)
    {
      var dataGrid = new DRARODORDataGridView(1);
      dataGrid.Columns.Add("name", "Name");
      dataGrid.Columns.Add("mail", "E-Mail");
      dataGrid.Columns.Add("city", "Ort");
      // AddClearHeaderRow returns the new row index, which is used at once to put the caption into
      // column 0.
      dataGrid[0, dataGrid.AddClearHeaderRow()].Value = "Kunden";
      dataGrid.AddHeaderDelimiterRow();
      foreach (var person in m_people)
      {
        // Each data row is created with the person, and the returned index addresses the three
        // cells filled below.
        int row = dataGrid.AddClearDataRow(person);
        dataGrid[0, row].Value = person.Name;
        dataGrid[1, row].Value = person.Mail;
        // Person has no city, so every row shows the same fixed value.
        dataGrid[2, row].Value = "Hamburg";
      }
      dataGrid.AddRangeDelimiterRow();
      Add(grid, "DRARODORDataGridView", dataGrid, 2);

      var listView = new DRARODORListViewSingleColumnChecked("Empfänger");
      // Only names starting with "J" start checked.
      foreach (var person in m_people) listView.AddItem(person, person.Name, person.Mail, person.Name.StartsWith("J"));
      Add(grid, "DRARODORListViewSingleColumnChecked", listView);

      var comboBox = new DRARODORUcComboBox("Empfänger", ComboBoxStyle.DropDownList);
      foreach (var person in m_people) comboBox.AddItem(person);
      // SelectFirst is called after all four items are in, so the first sample is shown.
      comboBox.SelectFirst();
      Add(grid, "DRARODORUcComboBox", comboBox, 2);

      var textBox = new DRARODORUcTextBox("Kennwort") { Text = "geheim", UseSystemPasswordChar = true };
      Add(grid, "DRARODORUcTextBox", textBox, 2);

      var filePath = new DRARODORUcFilePath("Exportdatei", "Datei wählen", "CSV (*.csv)|*.csv", Enums.FileAskType.fatSaveFile, "csv", "/tmp") { FilePath = "/tmp/export.csv" };
      Add(grid, "DRARODORUcFilePath", filePath, 2);

      var progress = new DRARODORUcProgress();
      // UpdateValues is called once, right after Init, so the cell shows a fixed state rather than
      // a running job.
      progress.Init("Archivierung", "E-Mails werden gelesen", 200, "{0} von {1}", "{0:0.0} / s", Enums.DRARODORProgressBarShowTypes.pbstStep);
      progress.UpdateValues(120, 200, 12.5);
      Add(grid, "DRARODORUcProgress", progress, 2);

      var statusStrip = new DRARODORStatusStrip();
      statusStrip.Panels.Add("Bereit");
      statusStrip.Panels.Add("4 Kunden");
      // Add sets Dock to Fill afterwards, which replaces this None.
      statusStrip.Dock = DockStyle.None;
      Add(grid, "DRARODORStatusStrip", statusStrip);

      Add(grid, "DRARODORPanelImage", new DRARODORPanelImage(Circle(Color.SteelBlue, 40, "IMG")));
      var panel = new DRARODORPanel { BorderStyle = BorderStyle.FixedSingle };
      panel.Controls.Add(new DRARODORLabel("DRARODORLabel im DRARODORPanel", ContentAlignment.MiddleCenter));
      Add(grid, "DRARODORPanel / DRARODORLabel", panel);

      var split = new DRARODORSplitContainer(300, 100, Orientation.Vertical, 40, 40, 120);
      split.Panel1.Controls.Add(new DRARODORTextBox { Text = "DRARODORTextBox" });
      var combo = new DRARODORComboBox { DropDownStyle = ComboBoxStyle.DropDownList };
      foreach (var person in m_people) combo.Items.Add(person);
      // Index 1 selects the second sample; the list has four entries, so the index is in range.
      combo.SelectedIndex = 1;
      split.Panel2.Controls.Add(combo);
      Add(grid, "DRARODORSplitContainer / TextBox / ComboBox", split);

      var buttons = new DRARODORTableLayoutPanelSub(2, 1);
      buttons.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 50));
      buttons.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 50));
      var progressBar = new DRARODORProgressBar { Value = 60 };
      var stepButton = new DRARODORButton("+10");
      // Math.Min caps the value at Maximum; e.g. with a Maximum of 100, clicks go 60, 70, 80, 90,
      // 100 and then stay at 100.
      stepButton.Click += (s, e) => progressBar.Value = Math.Min(progressBar.Maximum, progressBar.Value + 10);
      buttons.Controls.Add(stepButton, 0, 0);
      buttons.Controls.Add(progressBar, 1, 0);
      Add(grid, "DRARODORTableLayoutPanelSub / Button / ProgressBar", buttons);

      // The browser is created inside try, so that any exception, including the one thrown by the
      // runtime check, leaves a label that names the exception type.
      Control browser;
      try
      {
        // Mono has no browser engine; the constructor does not throw there, but the cell would stay blank.
        if (Type.GetType("Mono.Runtime") != null) throw new PlatformNotSupportedException();
        var webBrowser = new DRARODORWebBrowser();
        webBrowser.DocumentText = "<html><body><h3>DRARODORWebBrowser</h3><p>Vorschau</p></body></html>";
        browser = webBrowser;
      }
      catch (Exception ex)
      {
        browser = new Label { Text = "DRARODORWebBrowser: kein Browser-Modul unter dieser Laufzeit (" + ex.GetType().Name + ")" };
      }
      Add(grid, "DRARODORWebBrowser", browser, 2);
    }

    /// <summary>
    /// Immutable sample record; all values are set in the constructor.
    /// </summary>
    private sealed class Person
    {
      public Person(string name, string mail, Color color)
      {
        Name = name;
        Mail = mail;
        Color = color;
      }

      public string Name { get; }
      public string Mail { get; }
      public Color Color { get; }
      /// <summary>
      /// Takes the first letter of each space-separated part, e.g. "Ab Cd" gives "AC"; the image
      /// list box draws these initials on the circle.
      /// </summary>
      public string Initials => string.Concat(Name.Split(' ').Select(p => p.Substring(0, 1)));

      /// <summary>
      /// Controls that show the object as text use this, so they display the name.
      /// </summary>
      public override string ToString() => Name;
    }
  }
}
