using System;
using System.Collections.Generic;
using Xunit;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Threading;
using System.Windows.Forms;
using global::PLCSketch;

namespace Embedded.Tests.PLCSketchProject
{
    // The main window as a user drives it: it is started once (as App.Main starts it) on its own
    // UI thread; a test picks a menu entry (a MainForm handler) with a tree node selected, and the
    // dialogs that open are answered in turn by the actions queued with Answer (a message box with
    // its Yes/OK button when none is queued).
    // The main window is closed as a user closes it (its closing ends the I/O engine's thread), so
    // that the test process can end.
    public sealed class SketchExit : IDisposable
    {
        public void Dispose() { Sketch.Close(); }
    }

    [CollectionDefinition("Sketch")]
    public class SketchCollection : ICollectionFixture<SketchExit> { }

    static class Sketch
    {
        static Thread ui;
        static Control invoker;
        public static MainForm Form;
        static readonly Queue<Action<Form>> answers = new Queue<Action<Form>>();
        static readonly Dictionary<Form, DateTime> answered = new Dictionary<Form, DateTime>();
        public static readonly List<string> Seen = new List<string>();
        public static readonly string Root = Path.Combine(Path.GetTempPath(), "plcsketch-jobs-" + Guid.NewGuid().ToString("N").Substring(0, 6));

        public static void Close()
        {
            if (Form == null) return;
            Form.BeginInvoke(new Action(Form.Close));
            ui.Join(30000);
            typeof(Channel).GetMethod("Exit", BindingFlags.NonPublic | BindingFlags.Instance).Invoke(App.Channel, null);
        }

        static void Start()
        {
            if (ui != null) return;
            Directory.CreateDirectory(Root);
            var main = typeof(App).GetMethod("Main", BindingFlags.Static | BindingFlags.NonPublic);
            ui = new Thread(() => main.Invoke(null, null));
            ui.SetApartmentState(ApartmentState.STA);
            ui.IsBackground = true;
            ui.Start();
            for (int i = 0; i < 600 && (Form == null || !Form.IsHandleCreated || !Form.Visible); i++)
            {
                Thread.Sleep(100);
                Form = App.MainForm;
                AnswerLoad();
            }
            invoker = Form;
            // The splash runs a timer on a thread of its own: the jobs start when it has gone.
            for (int i = 0; i < 150; i++)
            {
                AnswerLoad();
                Form splash = Field<Form>(Form, "Splash");
                if (splash == null || splash.IsDisposed || !splash.Visible) break;
                Thread.Sleep(100);
            }
            Thread.Sleep(500);
            invoker.Invoke((MethodInvoker)delegate
            {
                var t = new System.Windows.Forms.Timer { Interval = 100 };
                t.Tick += delegate { AnswerDialogs(); };
                t.Start();
            });
            // The jobs start when the start-up's own questions (the last project reopened) are answered.
            for (int quiet = 0, i = 0; quiet < 3 && i < 300; i++)
            {
                Thread.Sleep(200);
                bool busy = (bool)invoker.Invoke((Func<bool>)(() => Application.OpenForms.Cast<Form>().Any(f => f != Form && f.Visible && !f.IsMdiChild)));
                quiet = busy ? 0 : quiet + 1;
            }
        }

        // The message boxes of the window's Load (it opens args[1], here the test assembly, as a project).
        static void AnswerLoad()
        {
            foreach (Form f in Application.OpenForms.Cast<Form>().ToList())
                if (f != Form && f.Modal && f.Visible && f.IsHandleCreated) f.BeginInvoke((MethodInvoker)(() => Press(f, DialogResult.Yes, DialogResult.OK)));
        }

        static void AnswerDialogs()
        {
            foreach (Form f in Application.OpenForms.Cast<Form>().ToList())
            {
                if (f == Form || !f.Visible || f.IsMdiChild || f.InvokeRequired) continue;
                string seen = f.GetType().Name + (f.Modal ? "" : " (not modal)") + ": " + f.Text;
                if (Seen.Count == 0 || Seen[Seen.Count - 1] != seen) Seen.Add(seen);
                // A dialog still open 3 s after its answer (a message box that missed the click) is answered again.
                bool box = f.GetType().FullName.StartsWith("System.Windows.Forms.MessageBox");
                if (!(f.Modal || box) || (answered.ContainsKey(f) && answered[f] > DateTime.Now.AddSeconds(-3))) continue;
                bool again = answered.ContainsKey(f);
                answered[f] = DateTime.Now;
                // Answered from the message loop, not in the timer's tick: a message box that the
                // answer opens gets answered too.
                Action<Form> answer = box ? Yes : answers.Count > 0 && !again ? answers.Dequeue() : Ok;
                f.BeginInvoke((MethodInvoker)delegate
                {
                    answered[f] = DateTime.MaxValue; // not answered again while its answer runs
                    try { answer(f); }
                    catch (Exception e) { Seen.Add("answer failed: " + e.Message + " in " + string.Join(",", Controls(f).Select(c => c.GetType().Name + " " + c.Name + " " + c.Text))); }
                    finally { answered[f] = DateTime.Now; }
                });
            }
        }

        // Runs a job on the main window's thread, as a user would from its menu, and waits for it.
        public static T Run<T>(Func<T> job)
        {
            Start();
            Seen.Clear();
            answers.Clear();
            T result = default(T);
            Exception failed = null;
            IAsyncResult done = invoker.BeginInvoke((MethodInvoker)delegate
            {
                try { result = job(); } catch (Exception e) { failed = e; }
            });
            if (!done.AsyncWaitHandle.WaitOne(120000)) failed = new TimeoutException();
            if (failed != null) throw new Exception("job failed; windows: " + string.Join(" | ", Seen), failed);
            return result;
        }

        public static void Run(Action job) { Run<object>(() => { job(); return null; }); }

        // Queues the answers for the next dialogs, in the order they open.
        public static void Answer(params Action<Form>[] actions)
        {
            foreach (var a in actions) answers.Enqueue(a);
        }

        // Picks a menu entry: calls its MainForm handler.
        public static void Click(string handler)
        {
            typeof(MainForm).GetMethod(handler, BindingFlags.NonPublic | BindingFlags.Instance | BindingFlags.Public)
                .Invoke(Form, new object[] { null, EventArgs.Empty });
        }

        public static T Field<T>(object o, string name)
        {
            for (Type t = o.GetType(); t != null; t = t.BaseType)
            {
                FieldInfo f = t.GetField(name, BindingFlags.NonPublic | BindingFlags.Instance | BindingFlags.Public);
                if (f != null) return (T)f.GetValue(o);
            }
            throw new MissingFieldException(o.GetType().Name, name);
        }

        public static TreeView Explorer { get { return Field<TreeView>(Form, "trwExplorer"); } }

        public static TreeNode Select(Func<TreeNode, bool> which)
        {
            TreeNode n = All(Explorer.Nodes).First(which);
            Explorer.SelectedNode = n;
            return n;
        }

        public static IEnumerable<TreeNode> All(TreeNodeCollection nodes)
        {
            foreach (TreeNode n in nodes)
            {
                yield return n;
                foreach (TreeNode c in All(n.Nodes)) yield return c;
            }
        }

        // A control of a dialog by its field name.
        public static T Get<T>(Form f, string name) { return Field<T>(f, name); }

        // A message box's Yes, else its OK: the box ends with that result.
        static void Yes(Form box)
        {
            box.DialogResult = Controls(box).OfType<Button>().Any(b => b.Text.Replace("&", "") == "Yes") ? DialogResult.Yes : DialogResult.OK;
        }


        public static void Press(Form f, params DialogResult[] results)
        {
            foreach (DialogResult r in results)
                foreach (Button b in Controls(f).OfType<Button>())
                    if ((b.DialogResult == r || b.Text.Replace("&", "") == r.ToString()) && b.Visible) { b.PerformClick(); return; }
            if (f is PrintPreviewDialog) { f.Close(); return; } // the print preview has no OK
            ((Button)f.AcceptButton).PerformClick();
        }

        // A file dialog: the file name typed in its name box, then Open.
        public static void Open(Form f, string file)
        {
            Controls(f).OfType<ComboBox>().First(c => c.GetType() == typeof(ComboBox) && c.DropDownStyle == ComboBoxStyle.DropDown).Text = file;
            Ok(f);
        }

        // The dialog's OK: its btnOK or btnOk (a Button or the library's exButton), else its accept button.
        public static void Ok(Form f)
        {
            Control ok = null;
            for (Type t = f.GetType(); t != null && ok == null; t = t.BaseType)
            {
                FieldInfo fi = t.GetField("btnOK", BindingFlags.NonPublic | BindingFlags.Instance | BindingFlags.Public | BindingFlags.IgnoreCase);
                if (fi != null) ok = fi.GetValue(f) as Control;
            }
            if (ok == null && f.AcceptButton != null) ok = (Control)f.AcceptButton;
            if (ok == null) { Press(f, DialogResult.OK); return; }
            Click(ok);
        }

        public static void Click(Control c)
        {
            if (c is Button) ((Button)c).PerformClick();
            else typeof(Control).GetMethod("OnClick", BindingFlags.NonPublic | BindingFlags.Instance).Invoke(c, new object[] { EventArgs.Empty });
        }

        public static IEnumerable<Control> Controls(Control c)
        {
            foreach (Control x in c.Controls)
            {
                yield return x;
                foreach (Control y in Controls(x)) yield return y;
            }
        }
    }
}
