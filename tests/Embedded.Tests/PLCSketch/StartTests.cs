using System;
using System.IO;
using System.Reflection;
using System.Threading;
using System.Windows.Forms;
using PLCSketch;
using Xunit;

namespace Embedded.Tests.PLCSketch
{
    public class StartTests
    {
        [Fact]
        public void MainWindowOpens()
        {
            var main = typeof(App).GetMethod("Main", BindingFlags.Static | BindingFlags.NonPublic);
            var thread = new Thread(() => main.Invoke(null, null));
            thread.SetApartmentState(ApartmentState.STA);
            thread.Start();
            for (int i = 0; i < 600 && AppDomain.CurrentDomain.GetData("dump") == null; i++) { Thread.Sleep(100); Look(); }
            File.WriteAllText("/tmp/s18/dump.txt", (string)AppDomain.CurrentDomain.GetData("dump"));
            Close();
            Assert.True(thread.Join(20000));
        }

        static void Look()
        {
            MainForm form = App.MainForm;
            if (form == null || !form.IsHandleCreated || !form.Visible) return;
            Thread.Sleep(3000);
            AppDomain.CurrentDomain.SetData("dump", form.Invoke((Func<string>)(() => Dump(form, ""))));
        }

        static void Close() { App.MainForm.Invoke((Action)(() => App.MainForm.Close())); }

        static string Dump(Control c, string ind)
        {
            string s = ind + c.GetType().Name + " " + c.Name + " vis=" + c.Visible + " " + c.Bounds + " dock=" + c.Dock + "\n";
            foreach (Control k in c.Controls) s += Dump(k, ind + "  ");
            return s;
        }
    }
}
