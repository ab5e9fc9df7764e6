// Part of the stand-in Office host: Word's window with the document text (its caret is the Selection) and the
// add-in's ribbon.
using System;
using System.Drawing;
using System.Windows.Forms;

namespace OfficeHost
{
    /// <summary>
    /// Binds the session's document to a plain multiline TextBox under the ribbon panel and a save
    /// button; unlike Word, which holds formatted content, the text here carries no formatting.
    /// </summary>
    internal sealed class WordWindow : Form
    {
        private readonly WordSession _session;
        private readonly TextBox _text = new TextBox { Multiline = true, ScrollBars = ScrollBars.Both, Dock = DockStyle.Fill, AcceptsReturn = true, AcceptsTab = true, Font = new Font(FontFamily.GenericSerif, 11) };
        private readonly DocumentBinding _binding;

        internal WordWindow(WordSession session)
        {
            _session = session;
            Text = "Word (Stand-in) - " + (session.Document.FullName ?? session.Document.Name);
            Size = new Size(1000, 750);
            var ribbon = new RibbonPanel(session, () => session.Ribbon, () => session.Document, session.DesignerRibbons,
                () => { foreach (var r in session.DesignerRibbons) r.Context = session.Document; _binding?.PushCaret(); }, null);
            var bar = new ToolStrip();
            bar.Items.Add(new ToolStripButton("Speichern", null, (s, e) => Save()));
            Controls.Add(_text);
            Controls.Add(ribbon);
            Controls.Add(bar);
            _binding = new DocumentBinding(_text, session.Document);
            ribbon.Rebuild();
            FormClosing += (s, e) => Log.Try("Shutdown", () => { session.Shutdown(); return 0; }, 0);
        }

        internal void SetCaret(int pos) { _text.Select(pos, 0); _binding.PushCaret(); }
        internal void TypeText(string text) { _binding.PushCaret(); _session.Selection.TypeText(text.Replace("\\n", "\n")); }

        internal void Save()
        {
            if (_session.Document.FullName == null)
                using (var dlg = new SaveFileDialog { Filter = "Text (*.txt)|*.txt|Alle Dateien|*.*" })
                {
                    if (dlg.ShowDialog(this) != DialogResult.OK) return;
                    _session.Document.SaveAs2(dlg.FileName);
                    return;
                }
            _session.Document.Save();
        }
    }
}
