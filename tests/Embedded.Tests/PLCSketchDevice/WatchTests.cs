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
    public class WatchTests : DeviceOnTcp
    {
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

        // A new project's program (named name) with each watched variable wired through a Move of its type to
        // its copy, compiled, downloaded to the stand-in (which holds held from the first one's address on) and
        // run; in debug each variable's right-click Add watch puts it in the Debug page's watch list.
        VariableBlock[] Watch(string name, byte[] held, PromoterBlock.Types[] moves, MemoryVariable[] watched, MemoryVariable[] copies)
        {
            var blocks = new VariableBlock[watched.Length];
            PLC plc = null;
            UIFBDProgram sheet = null;
            Sketch.Run(() =>
            {
                Sketch.Answer(f => { Sketch.Get<TextBox>(f, "txtName").Text = name; Sketch.Get<TextBox>(f, "txtFolder").Text = Sketch.Root; Sketch.Ok(f); });
                Sketch.Click("m_mnuNewProject_Click");
                Sketch.Answer(f => { Sketch.Get<TextBox>(f, "txtName").Text = "CPU"; Sketch.Ok(f); });
                Sketch.Click("m_mnuAddPLC_Click");
                plc = Sketch.Form.Project.PLCs[0];
                foreach (Variable v in watched.Concat(copies))
                {
                    v.ID = plc.GetNewVariableID();
                    plc.Variables.Add(v);
                }
                Sketch.Select(n => n is PLCNode);
                Sketch.Answer(Sketch.Ok);
                Sketch.Click("m_mnuPLCAddProgram_Click");
                sheet = (UIFBDProgram)Sketch.Form.ActiveMdiChild;
                var diagram = Sketch.Field<Diagram>(Sketch.Field<TabControl>(sheet, "tabs").TabPages[0].Controls[0], "m_diagram");
                for (int i = 0; i < watched.Length; i++)
                {
                    var move = MoveBlock.CreateForLibrary();
                    move.Type = moves[i];
                    diagram.AddBlock(move);
                    DataLoggerTests.Wire(diagram, blocks[i] = DataLoggerTests.Put(diagram, watched[i], true), move.GetPin("X"));
                    DataLoggerTests.Wire(diagram, move.GetPin("Y"), DataLoggerTests.Put(diagram, copies[i], false));
                }
                Sketch.Click("m_mnuPLCCompile_Click");
                App.TcpIpChannelSettings.Address = "127.0.0.1";
                App.TcpIpChannelSettings.Port = m_port;
                App.ConnectionType = global::PLCSketch.Channel.ConnectionTypes.TCPIPConnection;
                Sketch.Click("m_mnuPLCDownload_Click");
                App.Channel.Open(App.ConnectionType);
                App.Channel.WriteRam(plc.Code, ((Pin)blocks[0].Pins[0]).AbsoluteAddress, held);
                App.Channel.Close();
                Sketch.Click("m_mnuPLCRun_Click");
                Sketch.Click("m_mnuPLCDebugActivate_Click");
            });
            for (int i = 0; i < 100 && !plc.Debugging; i++) Thread.Sleep(100);
            Sketch.Run(() =>
            {
                foreach (VariableBlock block in blocks)
                {
                    var menus = new ArrayList();
                    typeof(UIFBDProgram).GetMethod("fbd_BeforeMenuShow", BindingFlags.NonPublic | BindingFlags.Instance).Invoke(sheet, new object[] { null, new FBD.BeforeMenuShowArgs(block, menus, null) });
                    menus.Cast<MenuItem>().First(m => m.Text == App.Resources.GetString("MENU_BLOCK_ADDWATCH")).PerformClick();
                }
            });
            return blocks;
        }

        // Debug ended, the controller's length bytes from the block's variable on.
        static byte[] Held(VariableBlock block, int length)
        {
            Sketch.Run(() => Sketch.Click("m_mnuDebugDeactivate_Click"));
            return Sketch.Run(() =>
            {
                App.Channel.Open(App.ConnectionType);
                try { byte[] b = new byte[length]; Assert.True(App.Channel.ReadMemory(Sketch.Form.Project.PLCs[0].Code, ((Pin)block.Pins[0]).AbsoluteAddress, length, ref b)); return b; }
                finally { App.Channel.Close(); }
            });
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
            VariableBlock watched = Watch("Watch", new byte[] { 42 }, new[] { PromoterBlock.Types.MOVE_8u_8u }, new[] { level }, new[] { copy })[0];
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
            byte[] held = Held(watched, 1);
            Assert.Equal("42", shown);
            Assert.True(inSight);
            Assert.True(cell.Contains(edit) && new Rectangle(Point.Empty, watches.ClientSize).Contains(edit), edit + " " + cell);
            Assert.True(seen);
            Assert.Equal("77", after);
            Assert.Equal(new byte[] { 77 }, held);
        }

        // A Short (16 bit) and an Integer (24 bit) variable side by side, typed as the variable dialog types
        // them, are watched in debug, the stand-in holding 0x55 in their five bytes and the one after. Typed into the editor the list
        // opens over a cell, -2 in the Short's value and FEEE90 in the Integer's hex reach the controller as
        // 2 and 3 bytes, low byte first, the next byte untouched; the list reads them back as 0xFFFE and -70000.
        [Fact]
        public void ShortAndIntegerWatchesWriteTheirBytes()
        {
            var small = new MemoryVariable { Name = "Small", Type = Pin.Types.Integer16, Address = "VV.1" };
            var large = new MemoryVariable { Name = "Large", Type = Pin.Types.Signed24, Address = "VV.3" };
            var copies = new[] { new MemoryVariable { Name = "SmallCopy", Type = Pin.Types.Integer16, Address = "VV.10" }, new MemoryVariable { Name = "LargeCopy", Type = Pin.Types.Signed24, Address = "VV.12" } };
            VariableBlock[] watched = Watch("WatchTypes", Enumerable.Repeat((byte)0x55, 6).ToArray(), new[] { PromoterBlock.Types.MOVE_16s_16s, PromoterBlock.Types.MOVE_24s_24s }, new[] { small, large }, copies);
            ListView watches = Sketch.Field<ListView>(Sketch.Form, "lswWatches");
            var editor = Sketch.Field<ExTextBox>(Sketch.Form, "txtWatchModifier");
            Func<int, int, string> cell = (row, column) => Sketch.Run(() => watches.Items.Count > row ? watches.Items[row].SubItems[column].Text : "");
            for (int i = 0; i < 100 && cell(1, 5) != "0x555555"; i++) Thread.Sleep(100);
            // A click on the row's cell in the column, the editor's text selected, the keys typed (WM_CHAR to
            // the editor, so its MaxLength holds as for a user's keys) and Enter.
            Action<int, int, string> type = (row, column, keys) => Sketch.Run(() =>
            {
                Rectangle r = watches.Items[row].GetBounds(ItemBoundsPortion.Entire);
                int x = Enumerable.Range(0, column).Sum(c => watches.Columns[c].Width) + watches.Columns[column].Width / 2;
                Cursor.Position = watches.PointToScreen(new Point(r.X + x, r.Y + r.Height / 2));
                watches.SelectedItems.Clear();
                watches.Items[row].Selected = true;
                Sketch.Click(watches);
                editor.SelectAll();
                foreach (char k in keys + "\r")
                    typeof(ExTextBox).GetMethod("WndProc", BindingFlags.NonPublic | BindingFlags.Instance).Invoke(editor, new object[] { System.Windows.Forms.Message.Create(editor.Handle, 0x0102, (IntPtr)k, IntPtr.Zero) });
            });
            type(0, 4, "-2");
            type(1, 5, "FEEE90");
            for (int i = 0; i < 100 && (cell(0, 5) != "0xFFFE" || cell(1, 4) != "-70000"); i++) Thread.Sleep(100);
            string[] shown = { cell(0, 4), cell(0, 5), cell(1, 4), cell(1, 5) };
            Assert.Equal(new byte[] { 0xFE, 0xFF, 0x90, 0xEE, 0xFE, 0x55 }, Held(watched[0], 6));
            Assert.Equal(new[] { "-2", "0xFFFE", "-70000", "0xFEEE90" }, shown);
        }
    }
}
