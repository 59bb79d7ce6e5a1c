using System;
using System.Drawing;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using global::PLCSketch;
using Xunit;

namespace Embedded.Tests.PLCSketchProject
{
    // The main window's menu bar as Mono lays it out and paints it (its theme's DrawMenuBar, here into a
    // picture): the bar of a maximized sheet (Mono's copy of the main menu) and the main menu's own.
    [Collection("Sketch")]
    public class WindowMenuTests
    {
        static MainMenu Bar()
        {
            return (MainMenu)typeof(Form).GetProperty("ActiveMenu", BindingFlags.NonPublic | BindingFlags.Instance).GetValue(Sketch.Form, null);
        }

        // The bar painted into a picture from its row 10 down.
        static Bitmap Paint(MainMenu bar)
        {
            var picture = new Bitmap(Sketch.Form.Width, 40);
            using (Graphics g = Graphics.FromImage(picture))
            {
                g.Clear(Color.White);
                object theme = typeof(Form).Assembly.GetType("System.Windows.Forms.ThemeEngine").GetProperty("Current", BindingFlags.Static | BindingFlags.Public | BindingFlags.NonPublic).GetValue(null, null);
                theme.GetType().GetMethod("DrawMenuBar").Invoke(theme, new object[] { g, bar, new Rectangle(0, 10, picture.Width, 0) });
            }
            return picture;
        }

        // Two sheets open (the window painted between the jobs), restored (the main menu on the bar,
        // painted), one maximized again and the other picked, as Window's list picks it (the sheet's bar
        // takes the main menu's items again): Window on the painted bar lists each sheet once; one
        // closed, the other.
        [Fact]
        public void WindowListsTheOpenSheets()
        {
            PLC plc = Sketch.Run(() => { ProjectJobsTests.NewProject(); return ProjectJobsTests.AddPLC("PLC", "PLC", "Fogli"); });
            foreach (string name in new[] { "Uno", "Due" })
            {
                Sketch.Run(() =>
                {
                    Sketch.Select(n => n is PLCNode && ((PLCNode)n).Tag == plc);
                    Sketch.Answer(f => { Sketch.Get<TextBox>(f, "txtName").Text = name; Sketch.Ok(f); });
                    Sketch.Click("m_mnuPLCAddProgram_Click");
                });
                System.Threading.Thread.Sleep(1000);
            }
            Sketch.Run(() =>
            {
                Func<string> sheets = () => string.Join(",", Sketch.Form.MdiChildren.Select(c => c.Text).OrderBy(t => t));
                Func<string> listed = () =>
                {
                    MainMenu bar = Bar();
                    Paint(bar).Dispose();
                    return string.Join(",", bar.MenuItems.Cast<MenuItem>().Last().MenuItems.Cast<MenuItem>().Skip(5).Select(m => m.Text.Substring(3)).OrderBy(t => t));
                };
                Form active = Sketch.Form.ActiveMdiChild;
                foreach (Form c in Sketch.Form.MdiChildren) c.WindowState = FormWindowState.Normal;
                Assert.Same(Sketch.Form.Menu, Bar());
                Paint(Bar()).Dispose();
                active.WindowState = FormWindowState.Maximized;
                Sketch.Form.MdiChildren.First(c => c != active).Activate();
                Assert.Equal(2, Sketch.Form.MdiChildren.Length);
                Assert.Equal(sheets(), listed());
                ((UIFBDProgram)Sketch.Form.MdiChildren[0]).CloseAnyway();
                Assert.Equal(sheets(), listed());
                foreach (Form c in Sketch.Form.MdiChildren) ((UIFBDProgram)c).CloseAnyway();
            });
        }

        // The main menu's captions, painted, stand apart (a light column between each two), and a hidden
        // item (PLC, with the project node picked and no PLC current) paints nothing above the bar.
        [Fact]
        public void MenuBarCaptionsStandApart()
        {
            Sketch.Run(() =>
            {
                ProjectJobsTests.NewProject();
                Sketch.Select(n => n.Parent == null);
                Sketch.Form.CurrentPLC = null; // as a PLC deleted leaves it: the menus follow the node picked
                MainMenu bar = Sketch.Form.Menu;
                using (Bitmap picture = Paint(bar))
                {
                    Func<int, int, bool> dark = (x, y) => picture.GetPixel(x, y).GetBrightness() < 0.5;
                    Assert.False(Sketch.Field<MenuItem>(Sketch.Form, "m_mnuPLC").Visible, "PLC shown");
                    Assert.False(Enumerable.Range(0, picture.Width).Any(x => Enumerable.Range(0, 10).Any(y => dark(x, y))), "above the bar");
                    foreach (MenuItem m in bar.MenuItems.Cast<MenuItem>().Where(m => m.Visible).Skip(1))
                    {
                        int x = (int)typeof(MenuItem).GetProperty("X", BindingFlags.NonPublic | BindingFlags.Instance).GetValue(m, null);
                        Assert.False(Enumerable.Range(10, picture.Height - 10).Any(y => dark(x - 1, y) || dark(x, y) || dark(x + 1, y)), m.Text);
                    }
                }
            });
        }
    }
}
