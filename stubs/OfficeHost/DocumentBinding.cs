// Part of the stand-in Office host: binds a TextBox to a stand-in Word document, so the TextBox's caret is the
// document's Selection and text the add-in writes into the document shows at once.
using System;
using System.Windows.Forms;
using Word = Microsoft.Office.Interop.Word;

namespace OfficeHost
{
    internal sealed class DocumentBinding
    {
        private readonly TextBox _box;
        private readonly Word.Document _doc;
        private bool _busy;

        internal DocumentBinding(TextBox box, Word.Document doc)
        {
            _box = box; _doc = doc;
            Show();
            box.TextChanged += (s, e) => { if (_busy) return; _busy = true; try { _doc.SetText(box.Text); } finally { _busy = false; } };
            doc.Changed += OnDocChanged;
            doc.Selection.Moved += OnDocChanged;
            box.Disposed += (s, e) => { doc.Changed -= OnDocChanged; doc.Selection.Moved -= OnDocChanged; };
        }

        private void OnDocChanged(object s, EventArgs e)
        {
            if (_busy || _box.IsDisposed) return;
            if (_box.InvokeRequired) { _box.BeginInvoke(new Action(Show)); return; }
            Show();
        }

        // The TextBox shows "\r\n" where the document holds "\n": positions are mapped between both.
        private int ToBox(int docPos)
        {
            var t = _doc.Text;
            int lines = 0;
            for (int i = 0; i < docPos && i < t.Length; i++) if (t[i] == '\n') lines++;
            return docPos + lines;
        }

        private int ToDoc(int boxPos)
        {
            var t = _box.Text;
            int cr = 0;
            for (int i = 0; i < boxPos && i < t.Length; i++) if (t[i] == '\r') cr++;
            return boxPos - cr;
        }

        private void Show()
        {
            _busy = true;
            try
            {
                var text = _doc.Text.Replace("\n", "\r\n");
                if (_box.Text != text) _box.Text = text;
                int s = ToBox(_doc.Selection.Start), e = ToBox(_doc.Selection.End);
                _box.Select(s, e - s);
            }
            finally { _busy = false; }
        }

        /// <summary>Hands the TextBox's caret to the document's Selection (before an add-in action).</summary>
        internal void PushCaret()
        {
            _busy = true;
            try
            {
                int s = ToDoc(_box.SelectionStart), e = ToDoc(_box.SelectionStart + _box.SelectionLength);
                _doc.Selection.Start = s;
                _doc.Selection.End = e;
            }
            finally { _busy = false; }
        }
    }
}
