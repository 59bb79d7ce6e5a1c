using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Threading;
using System.Windows.Forms;
using global::PLCSketch;

namespace Embedded.Tests.PLCSketch
{
    // The main window as a user drives it: it is started once (as App.Main starts it) on its own
    // UI thread; a test picks a menu entry (a MainForm handler) with a tree node selected, and the
    // dialogs that open are answered in turn by the actions queued with Answer (a message box with
    // its Yes/OK button when none is queued).
    static class Sketch
    {
        static Thread ui;
        static Control invoker;
        public static MainForm Form;
        static readonly Queue<Action<Form>> answers = new Queue<Action<Form>>();
        public static readonly List<string> Seen = new List<string>();
        public static readonly string Root = Path.Combine(Path.GetTempPath(), "plcsketch-jobs-" + Guid.NewGuid().ToString("N").Substring(0, 6));

        static void Start()
        {
            if (ui != null) return;
            Directory.CreateDirectory(Root);
            var main = typeof(App).GetMethod("Main", BindingFlags.Static | BindingFlags.NonPublic);
            ui = new Thread(() => main.Invoke(null, null));
            ui.SetApartmentState(ApartmentState.STA);
            ui.IsBackground = true;
            ui.Start();
            for (int i = 0; i < 600 && (Form == null || !Form.IsHandleCreated || !Form.Visible); i++) { Thread.Sleep(100); Form = App.MainForm; }
            invoker = Form;
            // The splash runs a timer on a thread of its own: the jobs start when it has gone.
            for (int i = 0; i < 150; i++)
            {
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
        }

        static void AnswerDialogs()
        {
            foreach (Form f in Application.OpenForms.Cast<Form>().ToList())
            {
                if (f == Form || !f.Visible || !f.Modal) continue;
                Seen.Add(f.GetType().Name + ": " + f.Text);
                if (answers.Count > 0 && !f.GetType().FullName.StartsWith("System.Windows.Forms.MessageBox"))
                    answers.Dequeue()(f);
                else
                    Press(f, DialogResult.Yes, DialogResult.OK);
            }
        }

        // Runs a job on the main window's thread, as a user would from its menu, and waits for it.
        public static T Run<T>(Func<T> job)
        {
            Start();
            T result = default(T);
            Exception failed = null;
            invoker.Invoke((MethodInvoker)delegate
            {
                try { result = job(); } catch (Exception e) { failed = e; }
            });
            if (failed != null) throw new Exception("job failed; dialogs: " + string.Join(" | ", Seen), failed);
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

        public static void Press(Form f, params DialogResult[] results)
        {
            foreach (DialogResult r in results)
                foreach (Button b in Controls(f).OfType<Button>())
                    if (b.DialogResult == r && b.Visible) { b.PerformClick(); return; }
            ((Button)f.AcceptButton).PerformClick();
        }

        public static void Ok(Form f)
        {
            if (f.AcceptButton != null) ((Button)f.AcceptButton).PerformClick();
            else Press(f, DialogResult.OK);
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
