// Part of the stand-in Office host: Outlook's mail window (Inspector) with to, cc, subject, attachments, body,
// Send and the compose or read ribbon.
using System;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using Outlook = Microsoft.Office.Interop.Outlook;
using Word = Microsoft.Office.Interop.Word;

namespace OfficeHost
{
    internal sealed class InspectorWindow : Form
    {
        private readonly OutlookSession _session;
        private readonly Outlook.MailItem _mail;
        private readonly TextBox _to = new TextBox(), _cc = new TextBox(), _subject = new TextBox();
        private readonly Label _from = new Label { AutoSize = true };
        private readonly ListBox _attachments = new ListBox { Height = 40, Dock = DockStyle.Fill };
        private readonly TextBox _body = new TextBox { Multiline = true, ScrollBars = ScrollBars.Both, Dock = DockStyle.Fill, AcceptsReturn = true, AcceptsTab = true };
        private readonly DocumentBinding _binding;
        private readonly RibbonPanel _ribbon;
        private bool _filling;

        internal Outlook.Inspector Inspector { get; }
        internal bool Compose => !_mail.Sent;

        internal InspectorWindow(OutlookSession session, Outlook.Inspector inspector)
        {
            _session = session;
            Inspector = inspector;
            _mail = (Outlook.MailItem)inspector.CurrentItem;
            Width = inspector.Width; Height = inspector.Height;
            StartPosition = FormStartPosition.Manual;
            Location = new Point(inspector.Left, inspector.Top);
            var ribbonId = OutlookSession.RibbonIdFor(inspector);
            var kind = Compose ? "Mail.Compose" : "Mail.Read";
            var designer = session.DesignerRibbons.Where(r => (r.RibbonType ?? "").Contains(kind)).ToList();
            _ribbon = new RibbonPanel(session, () => session.RibbonFor(ribbonId), () => inspector, designer,
                () => { foreach (var r in designer) r.Context = inspector; PushFields(); _binding?.PushCaret(); },
                () => { if (!IsDisposed) Fill(); });

            var fields = new TableLayoutPanel { Dock = DockStyle.Top, ColumnCount = 2, AutoSize = true };
            fields.ColumnStyles.Add(new ColumnStyle(SizeType.AutoSize));
            fields.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 100));
            void Row(string label, Control c) { c.Dock = DockStyle.Fill; fields.Controls.Add(new Label { Text = label, AutoSize = true, Anchor = AnchorStyles.Left }); fields.Controls.Add(c); }
            if (!Compose) Row("Von:", _from);
            Row("An:", _to);
            Row("Cc:", _cc);
            Row("Betreff:", _subject);
            // Attachments can only be added and listed here, unlike Outlook, where an attachment
            // can also be opened or removed from the window.
            var attPanel = new Panel { Height = 44 };
            attPanel.Controls.Add(_attachments);
            if (Compose)
            {
                var add = new Button { Text = "Anfügen…", Dock = DockStyle.Right, Width = 80 };
                add.Click += (s, e) =>
                {
                    using (var dlg = new OpenFileDialog())
                        if (dlg.ShowDialog(this) == DialogResult.OK) { _mail.Attachments.Add(dlg.FileName); Fill(); }
                };
                attPanel.Controls.Add(add);
            }
            Row("Anlagen:", attPanel);

            var bar = new ToolStrip();
            // Only Send, Save and Close are offered, unlike Outlook, whose read window also has
            // Reply, Reply All and Forward.
            if (Compose)
                bar.Items.Add(new ToolStripButton("Senden", null, (s, e) => Send()) { Name = "Send" });
            bar.Items.Add(new ToolStripButton("Speichern", null, (s, e) => { PushFields(); _mail.Save(); }));
            bar.Items.Add(new ToolStripButton("Schließen", null, (s, e) => Close()));

            // The body is plain text in a TextBox, unlike Outlook, whose body is a Word editor
            // with formatting, tables and pictures.
            _body.ReadOnly = !Compose;
            Controls.Add(_body);
            Controls.Add(fields);
            Controls.Add(_ribbon);
            Controls.Add(bar);
            _binding = new DocumentBinding(_body, (Word.Document)inspector.WordEditor);
            foreach (var tb in new[] { _to, _cc, _subject }) { tb.ReadOnly = !Compose; tb.TextChanged += (s, e) => { if (!_filling) PushFields(); }; }
            Fill();
            _ribbon.Rebuild();
            Activated += (s, e) => Inspector.RaiseActivate();
            inspector.Closed += OnInspectorClosed;
            FormClosed += (s, e) => { inspector.Closed -= OnInspectorClosed; if (!Inspector.IsClosed) Inspector.Close(Outlook.OlInspectorClose.olDiscard); };
        }

        private void OnInspectorClosed(object s, EventArgs e)
        {
            if (IsDisposed) return;
            if (InvokeRequired) BeginInvoke(new Action(Close)); else Close();
        }

        private void Fill()
        {
            _filling = true;
            try
            {
                Text = (string.IsNullOrEmpty(_mail.Subject) ? "Unbenannt" : _mail.Subject) + (Compose ? " - Nachricht" : "");
                _from.Text = _mail.SenderName + " <" + _mail.SenderEmailAddress + ">";
                if (_to.Text != _mail.To) _to.Text = _mail.To;
                if (_cc.Text != _mail.CC) _cc.Text = _mail.CC;
                if (_subject.Text != _mail.Subject) _subject.Text = _mail.Subject;
                _attachments.Items.Clear();
                foreach (Outlook.Attachment a in _mail.Attachments) _attachments.Items.Add(a.DisplayName + " (" + a.Size + " Bytes)");
            }
            finally { _filling = false; }
        }

        private void PushFields()
        {
            if (!Compose) return;
            if (_mail.To != _to.Text) _mail.To = _to.Text;
            if (_mail.CC != _cc.Text) _mail.CC = _cc.Text;
            if (_mail.Subject != _subject.Text) _mail.Subject = _subject.Text;
        }

        internal void SetField(string field, string value)
        {
            switch (field.ToLowerInvariant())
            {
                case "to": _to.Text = value; break;
                case "cc": _cc.Text = value; break;
                case "bcc": _mail.BCC = value; break;
                case "subject": _subject.Text = value; break;
                case "body": _body.Text = value.Replace("\\n", "\r\n"); break;
                case "attach": _mail.Attachments.Add(value); Fill(); break;
                default: throw new ArgumentException("Unknown field " + field);
            }
        }

        internal void SetCaret(int pos) { _body.Select(pos, 0); _binding.PushCaret(); }
        internal void TypeText(string text) { _binding.PushCaret(); ((Word.Document)Inspector.WordEditor).Selection.TypeText(text.Replace("\\n", "\n")); }

        internal void Send()
        {
            PushFields();
            _binding.PushCaret();
            try { _mail.Send(); }
            catch (Exception ex) { Log.Error("Send", ex); }
            if (!_mail.Sent) Log.Info("Senden abgebrochen: " + _mail.Subject);
        }
    }
}
