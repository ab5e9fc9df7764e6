// Part of the stand-in Office host: runs a script of steps in the host window, one step a line (# starts a comment):
//   folder <path>              Outlook: show the folder (path relative to the store, e.g. Inbox/Projekte)
//   select <subject|id>[|…]    Outlook: select mails of the current folder by subject or EntryID
//   open                       Outlook: open the selected mail in an inspector
//   new                        Outlook: new mail inspector
//   set <to|cc|bcc|subject|body|attach> <value>   Outlook: a field of the active inspector (\n in body = new line)
//   caret <position>           caret in the active inspector's body or the Word document
//   type <text>                types at the caret
//   click <controlId>          Ribbon XML control (onAction), or a designer button as <Button> or <Ribbon>.<Button>;
//                              nothing but a log line when the control (its group, menu or tab) is hidden or disabled
//   press <text|name>          a button of the open modal dialog (the steps after one that opens a dialog run while it is open)
//                              while a modal dialog is open only press and wait run; any other step waits until it is closed
//   send | save | close        Outlook: active inspector; save also saves the Word document
//   wait <milliseconds>        pause
//   quit                       end the host
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using Outlook = Microsoft.Office.Interop.Outlook;

namespace OfficeHost
{
    internal sealed class ScriptRunner
    {
        private readonly Queue<string> _steps;
        private readonly HostSession _session;
        private readonly Form _main;
        private readonly Timer _timer = new Timer { Interval = 500 };

        internal ScriptRunner(string file, HostSession session, Form main)
        {
            _steps = new Queue<string>(File.ReadAllLines(file).Select(l => l.Trim()).Where(l => l.Length > 0 && !l.StartsWith("#")));
            _session = session; _main = main;
            _timer.Tick += (s, e) => Next();
        }

        private int _running;

        internal void Start() => _timer.Start();

        /// <summary>The open modal dialog on top, or null.</summary>
        internal static Form Dialog() => Application.OpenForms.Cast<Form>().LastOrDefault(f => f.Modal && f.Visible);

        private void Next()
        {
            // The timer ticks on while a step runs; the next step starts then only inside a modal dialog's loop.
            var dialog = Dialog();
            if (_running > 0 && dialog == null) return;
            // As for a user, only the dialog's own buttons (and waiting) are reachable while a modal dialog is open.
            if (dialog != null && _steps.Count > 0 && !new[] { "press", "wait" }.Contains(Command(_steps.Peek()))) return;
            _timer.Stop();
            _timer.Interval = 500;
            if (_steps.Count == 0 || _main.IsDisposed) return;
            var line = _steps.Dequeue();
            _running++;
            // Run outside of Tick: Mono fires no Tick while the timer's Tick handler still runs (a dialog's loop).
            _main.BeginInvoke(new Action(() =>
            {
                Log.Info("script: " + line);
                try { Run(line); }
                catch (Exception ex) { Log.Error("script step '" + line + "'", ex); }
                finally { _running--; }
            }));
            _timer.Start();
        }

        private static void Press(string text)
        {
            var dialog = Dialog() ?? throw new InvalidOperationException("No dialog open");
            IEnumerable<Control> All(Control c) => c.Controls.Cast<Control>().SelectMany(x => new[] { x }.Concat(All(x)));
            var button = All(dialog).OfType<Button>().FirstOrDefault(b => b.Name == text || b.Text.Replace("&", "") == text)
                ?? throw new ArgumentException("No button " + text + " in " + dialog.Text);
            button.PerformClick();
        }

        private InspectorWindow ActiveInspector()
        {
            var insp = (_session as OutlookSession)?.Application.ActiveInspector() ?? throw new InvalidOperationException("No inspector open");
            return ((OutlookWindow)_main).InspectorWindows.First(w => w.Inspector == insp);
        }

        private static string Command(string line) => line.Split(' ')[0].ToLowerInvariant();

        private void Run(string line)
        {
            var sp = line.IndexOf(' ');
            var cmd = Command(line);
            var arg = sp < 0 ? "" : line.Substring(sp + 1).Trim();
            var outlook = _session as OutlookSession;
            switch (cmd)
            {
                case "folder": outlook.SelectFolder(arg); break;
                case "select": outlook.Select(arg.Split('|').Select(a => a.Trim()).ToArray()); break;
                case "open": ((OutlookWindow)_main).OpenSelected(); break;
                case "new": outlook.NewMailInspector(); break;
                case "set":
                    var sp2 = arg.IndexOf(' ');
                    ActiveInspector().SetField(sp2 < 0 ? arg : arg.Substring(0, sp2), sp2 < 0 ? "" : arg.Substring(sp2 + 1));
                    break;
                case "caret":
                    if (outlook != null) ActiveInspector().SetCaret(int.Parse(arg)); else ((WordWindow)_main).SetCaret(int.Parse(arg));
                    break;
                case "type":
                    if (outlook != null) ActiveInspector().TypeText(arg); else ((WordWindow)_main).TypeText(arg);
                    break;
                case "click": Click(arg); break;
                case "press": Press(arg); break;
                case "send": ActiveInspector().Send(); break;
                case "save":
                    if (outlook != null) ((Outlook.MailItem)outlook.Application.ActiveInspector().CurrentItem).Save(); else ((WordWindow)_main).Save();
                    break;
                case "close": ActiveInspector().Close(); break;
                case "wait": _timer.Interval = Math.Max(1, int.Parse(arg)); break;
                case "quit": _main.Close(); break;
                default: throw new ArgumentException("Unknown step " + cmd);
            }
        }

        private void Click(string id)
        {
            var dot = id.IndexOf('.');
            if (dot > 0) { _session.ClickRibbonButton(id.Substring(0, dot), id.Substring(dot + 1), Context()); return; }
            var ribbon = _session.DesignerRibbons.FirstOrDefault(r => r.AllControls().Any(c => c.Name == id)
                && (Context() == null || Matches(r.RibbonType)));
            if (ribbon != null) { _session.ClickRibbonButton(ribbon.Name, id, Context()); return; }
            _session.Click(id);
        }

        private object Context()
        {
            if (_session is OutlookSession o) return (object)o.Application.ActiveInspector() ?? o.Explorer;
            return ((WordSession)_session).Document;
        }

        private bool Matches(string ribbonType)
        {
            if (!(_session is OutlookSession o)) return true;
            var insp = o.Application.ActiveInspector();
            if (insp == null) return (ribbonType ?? "").Contains("Explorer");
            return (ribbonType ?? "").Contains(((Outlook.MailItem)insp.CurrentItem).Sent ? "Mail.Read" : "Mail.Compose");
        }
    }
}
