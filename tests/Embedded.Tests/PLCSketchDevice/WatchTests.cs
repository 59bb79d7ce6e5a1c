using System;
using System.Collections;
using System.Drawing;
using System.Linq;
using System.Reflection;
using System.Threading;
using System.Windows.Forms;
using global::PLCSketch;
using global::PLCSketch.UI;
using RalroVio.Controls;
using Stubs.Device;
using Xunit;
using Embedded.Tests.PLCSketchProject;

namespace Embedded.Tests.PLCSketchDevice
{
    [Collection("Sketch")]
    public class WatchTests : IDisposable
    {
        readonly Device m_device = new Device("ABCD");
        readonly int m_port = Protocols.ChannelTests.FreePort();

        public WatchTests() { m_device.ListenTcp(m_port); }

        public void Dispose() { m_device.Stop(); }

        // The pixels of the screen in r that have colour c.
        static int Pixels(Rectangle r, Color c)
        {
            using (var b = new Bitmap(r.Width, r.Height))
            {
                using (var g = Graphics.FromImage(b)) g.CopyFromScreen(r.Location, Point.Empty, r.Size);
                int n = 0;
                for (int x = 0; x < r.Width; x++)
                    for (int y = 0; y < r.Height; y++)
                        if (b.GetPixel(x, y).ToArgb() == c.ToArgb()) n++;
                return n;
            }
        }

        // A byte variable of a new project's program (wired to a Move), compiled, downloaded to the stand-in
        // (which holds 42 in it) and run; in debug the variable's right-click Add watch puts it in the Debug
        // page's watch list, in sight, with 42. A click on its value cell shows the editor over the cell; 77
        // and Enter go to the controller and to the list.
        [Fact]
        public void AWatchShowsAndWritesItsVariable()
        {
            var level = new MemoryVariable { Name = "Level", Type = Pin.Types.BYTE, Address = "VV.1" };
            var copy = new MemoryVariable { Name = "Copy", Type = Pin.Types.BYTE, Address = "VV.2" };
            PLC plc = null;
            UIFBDProgram sheet = null;
            VariableBlock watched = null;
            Sketch.Run(() =>
            {
                Sketch.Answer(f => { Sketch.Get<TextBox>(f, "txtName").Text = "Watch"; Sketch.Get<TextBox>(f, "txtFolder").Text = Sketch.Root; Sketch.Ok(f); });
                Sketch.Click("m_mnuNewProject_Click");
                Sketch.Answer(f => { Sketch.Get<TextBox>(f, "txtName").Text = "CPU"; Sketch.Ok(f); });
                Sketch.Click("m_mnuAddPLC_Click");
                plc = Sketch.Form.Project.PLCs[0];
                foreach (Variable v in new[] { level, copy })
                {
                    v.ID = plc.GetNewVariableID();
                    plc.Variables.Add(v);
                }
                Sketch.Select(n => n is PLCNode);
                Sketch.Answer(Sketch.Ok);
                Sketch.Click("m_mnuPLCAddProgram_Click");
                sheet = (UIFBDProgram)Sketch.Form.ActiveMdiChild;
                var diagram = Sketch.Field<Diagram>(Sketch.Field<TabControl>(sheet, "tabs").TabPages[0].Controls[0], "m_diagram");
                var move = MoveBlock.CreateForLibrary();
                diagram.AddBlock(move);
                DataLoggerTests.Wire(diagram, watched = DataLoggerTests.Put(diagram, level, true), move.GetPin("X"));
                DataLoggerTests.Wire(diagram, move.GetPin("Y"), DataLoggerTests.Put(diagram, copy, false));
                Sketch.Click("m_mnuPLCCompile_Click");
                App.TcpIpChannelSettings.Address = "127.0.0.1";
                App.TcpIpChannelSettings.Port = m_port;
                App.ConnectionType = global::PLCSketch.Channel.ConnectionTypes.TCPIPConnection;
                Sketch.Click("m_mnuPLCDownload_Click");
                App.Channel.Open(App.ConnectionType);
                App.Channel.WriteRam(plc.Code, ((Pin)watched.Pins[0]).AbsoluteAddress, new byte[] { 42 });
                App.Channel.Close();
                Sketch.Click("m_mnuPLCRun_Click");
                Sketch.Click("m_mnuPLCDebugActivate_Click");
            });
            for (int i = 0; i < 100 && !plc.Debugging; i++) Thread.Sleep(100);
            Sketch.Run(() =>
            {
                var menus = new ArrayList();
                typeof(UIFBDProgram).GetMethod("fbd_BeforeMenuShow", BindingFlags.NonPublic | BindingFlags.Instance).Invoke(sheet, new object[] { null, new FBD.BeforeMenuShowArgs(watched, menus, null) });
                menus.Cast<MenuItem>().First(m => m.Text == App.Resources.GetString("MENU_BLOCK_ADDWATCH")).PerformClick();
            });
            ListView watches = Sketch.Field<ListView>(Sketch.Form, "lswWatches");
            var editor = Sketch.Field<ExTextBox>(Sketch.Form, "txtWatchModifier");
            Func<string> value = () => Sketch.Run(() => watches.Items.Count > 0 ? watches.Items[0].SubItems[4].Text : "");
            for (int i = 0; i < 100 && value() != "42"; i++) Thread.Sleep(100);
            string shown = value();
            Rectangle cell = Rectangle.Empty;
            bool inSight = Sketch.Run(() =>
            {
                Rectangle row = watches.Items[0].GetBounds(ItemBoundsPortion.Entire);
                cell = new Rectangle(row.X + Enumerable.Range(0, 4).Sum(c => watches.Columns[c].Width), row.Y, watches.Columns[4].Width, row.Height);
                Cursor.Position = watches.PointToScreen(new Point(cell.X + cell.Width / 2, cell.Y + cell.Height / 2));
                watches.Items[0].Selected = true;
                Sketch.Click(watches);
                return watches.Visible && watches.Parent.Controls.Cast<Control>().All(c => c == watches || !c.Visible || !c.Bounds.IntersectsWith(watches.Bounds));
            });
            Thread.Sleep(1000);
            Rectangle[] screen = Sketch.Run(() => new[] { editor.RectangleToScreen(editor.ClientRectangle), watches.RectangleToScreen(new Rectangle(2, cell.Y, watches.Columns[0].Width - 4, cell.Height)) });
            bool seen = Pixels(screen[0], SystemColors.Highlight) > screen[0].Width * screen[0].Height / 2 && Pixels(screen[1], SystemColors.Highlight) == 0;
            Rectangle edit = Sketch.Run(() =>
            {
                Rectangle r = editor.Visible && editor.Parent == watches ? editor.Bounds : Rectangle.Empty;
                editor.Text = "77";
                typeof(Control).GetMethod("OnKeyPress", BindingFlags.NonPublic | BindingFlags.Instance).Invoke(editor, new object[] { new KeyPressEventArgs('\r') });
                return r;
            });
            string after = value();
            Sketch.Run(() => Sketch.Click("m_mnuDebugDeactivate_Click"));
            byte[] held = Sketch.Run(() =>
            {
                App.Channel.Open(App.ConnectionType);
                try { byte[] b = new byte[1]; Assert.True(App.Channel.ReadMemory(plc.Code, ((Pin)watched.Pins[0]).AbsoluteAddress, 1, ref b)); return b; }
                finally { App.Channel.Close(); }
            });
            Assert.Equal("42", shown);
            Assert.True(inSight);
            Assert.True(cell.Contains(edit) && new Rectangle(Point.Empty, watches.ClientSize).Contains(edit), edit + " " + cell);
            Assert.True(seen);
            Assert.Equal("77", after);
            Assert.Equal(new byte[] { 77 }, held);
        }
    }
}
