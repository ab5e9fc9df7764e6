// Stand-in for the windows of the DRARODOR programs: the lists in which the ERP lets the user choose (customer or
// supplier address, text block, inquiry recipients) and the small window that shows what the ERP opened.
// DRARODOR_STANDIN_CHOICE (index from 0, a name, several separated by ';', -1 = cancel) takes the choice without a
// list; DRARODOR_STANDIN_NOUI=1 keeps the view windows closed (and, without a given choice, takes no list choice).
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;

namespace DRARODOR.StandIn
{
    internal sealed class ChoiceEntry<T>
    {
        public ChoiceEntry(T value, string display, params string[] names)
        {
            Value = value;
            Display = display;
            Names = names.Where(n => !string.IsNullOrWhiteSpace(n)).ToArray();
        }

        public T Value { get; }
        public string Display { get; }
        public string[] Names { get; }
        public override string ToString() => Display;

        public bool Fits(string token) =>
            Display.Equals(token, StringComparison.OrdinalIgnoreCase) || Names.Any(n => n.Equals(token, StringComparison.OrdinalIgnoreCase));
    }

    internal static class StandInUi
    {
        private static bool _started;

        /// <summary>Lets the user pick one entry; null when cancelled. A single entry is taken unless always is set.</summary>
        public static ChoiceEntry<T> ChooseOne<T>(StandInEnvironment env, string title, List<ChoiceEntry<T>> entries, bool always)
        {
            if (entries.Count == 0) return null;
            if (entries.Count == 1 && !always) return entries[0];
            return Choose(env, title, entries, false)?.FirstOrDefault();
        }

        /// <summary>Lets the user pick one or several entries; null when cancelled.</summary>
        public static List<ChoiceEntry<T>> Choose<T>(StandInEnvironment env, string title, List<ChoiceEntry<T>> entries, bool many)
        {
            string choice = env.Choice;
            if (!string.IsNullOrWhiteSpace(choice))
            {
                var chosen = new List<ChoiceEntry<T>>();
                foreach (string token in choice.Split(';').Select(t => t.Trim()).Where(t => t.Length > 0))
                {
                    if (token == "-1") return null;
                    ChoiceEntry<T> entry = entries.FirstOrDefault(e => e.Fits(token));
                    if (entry == null && int.TryParse(token, out int index) && index >= 0 && index < entries.Count)
                        entry = entries[index];
                    if (entry != null && !chosen.Contains(entry)) chosen.Add(entry);
                    if (!many && chosen.Count > 0) break;
                }
                return chosen.Count > 0 ? chosen : null;
            }
            if (env.NoUi || !StartUi()) return null;
            try
            {
                using (var form = new ChoiceForm(title, entries.Cast<object>().ToList(), many))
                {
                    if (form.ShowDialog() != DialogResult.OK) return null;
                    var chosen = form.Chosen.Cast<ChoiceEntry<T>>().ToList();
                    return chosen.Count > 0 ? chosen : null;
                }
            }
            catch (Exception ex) when (!(ex is OutOfMemoryException))
            {
                env.Log("Auswahlliste nicht anzeigbar: " + ex.Message);
                return null;
            }
        }

        /// <summary>Shows what the ERP opened, until the user closes the window (not with DRARODOR_STANDIN_NOUI=1).</summary>
        public static void ShowView(StandInEnvironment env, string title, string text)
        {
            if (env.NoUi || !StartUi()) return;
            try
            {
                using (var form = new ViewForm(title, text)) Application.Run(form);
            }
            catch (Exception ex) when (!(ex is OutOfMemoryException))
            {
                env.Log("Fenster nicht anzeigbar: " + ex.Message);
            }
        }

        private static bool StartUi()
        {
            if (_started) return true;
            try
            {
                Application.EnableVisualStyles();
                _started = true;
            }
            catch (Exception)
            {
                return false;
            }
            return true;
        }

        private sealed class ChoiceForm : Form
        {
            private readonly ListBox _list;
            private readonly CheckedListBox _checkList;

            public ChoiceForm(string title, List<object> entries, bool many)
            {
                Text = "DRARODOR - " + title;
                Size = new Size(560, 380);
                StartPosition = FormStartPosition.CenterScreen;
                var buttons = new FlowLayoutPanel { Dock = DockStyle.Bottom, FlowDirection = FlowDirection.RightToLeft, Height = 40 };
                var cancel = new Button { Text = "Abbrechen", DialogResult = DialogResult.Cancel, AutoSize = true };
                var ok = new Button { Text = "Übernehmen", DialogResult = DialogResult.OK, AutoSize = true };
                buttons.Controls.Add(cancel);
                buttons.Controls.Add(ok);
                AcceptButton = ok;
                CancelButton = cancel;
                Control listControl;
                if (many)
                {
                    _checkList = new CheckedListBox { Dock = DockStyle.Fill, CheckOnClick = true };
                    _checkList.Items.AddRange(entries.ToArray());
                    listControl = _checkList;
                }
                else
                {
                    _list = new ListBox { Dock = DockStyle.Fill };
                    _list.Items.AddRange(entries.ToArray());
                    _list.SelectedIndex = 0;
                    _list.DoubleClick += (s, e) => { DialogResult = DialogResult.OK; Close(); };
                    listControl = _list;
                }
                Controls.Add(listControl);
                Controls.Add(new Label { Dock = DockStyle.Top, Text = title, Height = 28, TextAlign = ContentAlignment.MiddleLeft });
                Controls.Add(buttons);
            }

            public List<object> Chosen => _list != null
                ? (_list.SelectedItem == null ? new List<object>() : new List<object> { _list.SelectedItem })
                : _checkList.CheckedItems.Cast<object>().ToList();
        }

        private sealed class ViewForm : Form
        {
            public ViewForm(string title, string text)
            {
                Text = "DRARODOR - " + title;
                Size = new Size(620, 420);
                StartPosition = FormStartPosition.CenterScreen;
                var box = new TextBox { Dock = DockStyle.Fill, Multiline = true, ReadOnly = true, ScrollBars = ScrollBars.Both, Text = text.Replace("\n", "\r\n").Replace("\r\r\n", "\r\n") };
                var close = new Button { Text = "Schließen", Dock = DockStyle.Bottom, Height = 32 };
                close.Click += (s, e) => Close();
                Shown += (s, e) => { box.SelectionLength = 0; close.Focus(); };
                Controls.Add(box);
                Controls.Add(close);
                CancelButton = close;
            }
        }
    }
}
