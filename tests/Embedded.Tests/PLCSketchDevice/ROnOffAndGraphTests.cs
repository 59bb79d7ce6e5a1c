using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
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
    public class ROnOffAndGraphTests : DeviceOnTcp
    {
        // An R On-Off block on a new project's program (X, E and Inv wired to variables), compiled and
        // downloaded to the stand-in; the controller then holds Sp 1850, Bp 50, Y1 manual, not auto. In
        // debug a double click on the block opens its setpoint dialog: it shows those, and Sp set to
        // 2250 goes back to the controller.
        [Fact]
        public void ROnOffSetpointDialogReadsAndWritesTheController()
        {
            var block = ROnOffBlock.CreateForLibrary();
            var shown = new Dictionary<string, string>();
            PLC plc = null;
            string output = Sketch.Run(() =>
            {
                Sketch.Answer(f => { Sketch.Get<TextBox>(f, "txtName").Text = "ROnOff"; Sketch.Get<TextBox>(f, "txtFolder").Text = Sketch.Root; Sketch.Ok(f); });
                Sketch.Click("m_mnuNewProject_Click");
                Sketch.Answer(f => { Sketch.Get<TextBox>(f, "txtName").Text = "CPU"; Sketch.Ok(f); });
                Sketch.Click("m_mnuAddPLC_Click");
                plc = Sketch.Form.Project.PLCs[0];
                Sketch.Select(n => n is PLCNode);
                Sketch.Answer(Sketch.Ok);
                Sketch.Click("m_mnuPLCAddProgram_Click");
                var sheet = (UIFBDProgram)Sketch.Form.ActiveMdiChild;
                var diagram = Sketch.Field<Diagram>(Sketch.Field<TabControl>(sheet, "tabs").TabPages[0].Controls[0], "m_diagram");
                diagram.AddBlock(block);
                foreach (var v in new[] { new MemoryVariable { Name = "Temp", Type = Pin.Types.FLOAT, Address = "VV.5" },
                    new MemoryVariable { Name = "E", Type = Pin.Types.BOOL, Address = "VVB.1.0" }, new MemoryVariable { Name = "Inv", Type = Pin.Types.BOOL, Address = "VVB.1.1" } })
                {
                    v.ID = plc.GetNewVariableID();
                    plc.Variables.Add(v);
                    DataLoggerTests.Wire(diagram, DataLoggerTests.Put(diagram, v, true), block.GetPin(v.Name == "Temp" ? "X" : v.Name));
                }
                Sketch.Click("m_mnuPLCCompile_Click");
                App.TcpIpChannelSettings.Address = "127.0.0.1";
                App.TcpIpChannelSettings.Port = m_port;
                App.ConnectionType = global::PLCSketch.Channel.ConnectionTypes.TCPIPConnection;
                App.OutputWindow.Text = "";
                Sketch.Click("m_mnuPLCDownload_Click");
                string downloaded = App.OutputWindow.Text;
                App.Channel.Open(App.ConnectionType);
                App.Channel.WriteRam(plc.Code, block.SetpointAddress, new byte[] { 0x3A, 0x07, 50, 0, 0x01 });
                App.Channel.Close();
                Sketch.Click("m_mnuPLCDebugActivate_Click");
                Sketch.Answer(f =>
                {
                    foreach (DataGridViewRow row in Sketch.Get<DataGridView>(f, "grid").Rows)
                    {
                        shown[(string)row.Cells[0].Value] = (string)row.Cells[1].Value;
                        if ((string)row.Cells[0].Value == "Sp") row.Cells[1].Value = "2250";
                    }
                    Sketch.Ok(f);
                });
                DataLoggerTests.DoubleClick(sheet, block);
                Sketch.Click("m_mnuDebugDeactivate_Click");
                return downloaded;
            });
            Assert.True(output.Contains("CPU (01H): Succeeded"), output);
            Assert.Equal(new[] { "1850", "50", "True", "False" }, new[] { "Sp", "Bp", "Y1Man", "Auto" }.Select(n => shown.ContainsKey(n) ? shown[n] : string.Join(",", shown.Keys)));
            byte[] held = Sketch.Run(() =>
            {
                App.Channel.Open(App.ConnectionType);
                try { byte[] b = new byte[5]; Assert.True(App.Channel.ReadMemory(plc.Code, block.SetpointAddress, 5, ref b)); return b; }
                finally { App.Channel.Close(); }
            });
            Assert.Equal(new byte[] { 0xCA, 0x08, 50, 0, 0x01 }, held);
        }

        // Supervision > New Graph (its load dialog cancelled): two values put on it as debug's
        // "add to chart" does, three samples of each, one second apart; its Save button writes the
        // file, and a second New Graph loads it: both tracks with their points, and its data list.
        // The track list shows each track's Avg (time-weighted: the first point has no weight),
        // Min, Max and Dev, on the live graph and on the loaded one.
        [Fact]
        public void GraphSavedFromNewGraphLoadsBack()
        {
            string dir = Directory.CreateDirectory(Path.Combine(Sketch.Root, "graphs")).FullName;
            string file = Path.Combine(dir, "trend.grp"), last = App.LastGraphPath;
            Func<UIGraph, string[]> stats = g => Sketch.Field<ListView>(g, "lswTracks").Items.Cast<ListViewItem>().SelectMany(r => r.SubItems.Cast<ListViewItem.ListViewSubItem>().Skip(1).Take(4).Select(s => s.Text.Trim())).ToArray();
            string[] live = null;
            UIGraph loaded = Sketch.Run(() =>
            {
                App.LastGraphPath = dir;
                Sketch.Answer(f => f.DialogResult = DialogResult.Cancel);
                Sketch.Click("m_mnuNewGraph_Click");
                UIGraph graph = Sketch.Form.MdiChildren.OfType<UIGraph>().Last();
                foreach (string name in new[] { "T1", "T2" })
                    graph.AddTrack(new Watch(name, "", "256", 256, Pin.Types.UNSIGNED_SHORT, true, "", "", "", "0", "ON", "OFF", 2), name, "{0:0.00}", "", "");
                DateTime t = DateTime.Now;
                for (int i = 0; i < 3; i++)
                {
                    graph.AddSingleData("T1", t.AddSeconds(i), 10 + i);
                    graph.AddSingleData("T2", t.AddSeconds(i), 20 - i);
                }
                live = stats(graph);
                return SaveAndLoad(graph, file);
            });
            var tracks = Sketch.Field<global::DataLoggers.Chart>(loaded, "chart").Tracks.Cast<global::DataLoggers.Track>().ToList();
            Assert.Equal(new[] { "T1", "T2" }, tracks.Select(t => t.Name));
            Assert.Equal(new float[] { 10, 11, 12 }, tracks[0].Points.Cast<System.Drawing.PointF>().Select(p => p.Y));
            Assert.Equal(new float[] { 20, 19, 18 }, tracks[1].Points.Cast<System.Drawing.PointF>().Select(p => p.Y));
            // The data list keeps its time column: each row's values stand under their tracks.
            string[] list = Sketch.Run(() =>
            {
                var data = Sketch.Field<ListView>(loaded, "lswData");
                return data.Columns.Cast<ColumnHeader>().Select(c => c.Text).Concat(data.Items[data.Items.Count - 1].SubItems.Cast<ListViewItem.ListViewSubItem>().Skip(1).Select(i => i.Text)).ToArray();
            });
            Assert.Equal(new[] { "Tempo", "T1", "T2", "12", "18" }, list);
            string[] expected = { "11.50", "10.00", "12.00", "0.50", "18.50", "18.00", "20.00", "0.50" };
            Assert.Equal(expected, live);
            Assert.Equal(expected, Sketch.Run(() => stats(loaded)));
            Sketch.Run(() => { foreach (Form f in Sketch.Form.MdiChildren) f.Close(); App.LastGraphPath = last; });
        }

        // A graph whose second track has fewer points than the first (its sampling stopped early),
        // saved and loaded back by New Graph: the first track keeps all its points.
        [Fact]
        public void GraphWithAShorterTrackLoadsBackWhole()
        {
            string dir = Directory.CreateDirectory(Path.Combine(Sketch.Root, "graphs")).FullName;
            string file = Path.Combine(dir, "short.grp"), last = App.LastGraphPath;
            UIGraph loaded = Sketch.Run(() =>
            {
                App.LastGraphPath = dir;
                Sketch.Answer(f => f.DialogResult = DialogResult.Cancel);
                Sketch.Click("m_mnuNewGraph_Click");
                UIGraph graph = Sketch.Form.MdiChildren.OfType<UIGraph>().Last();
                var t1 = graph.AddTrack(new Watch("T1", "", "256", 256, Pin.Types.UNSIGNED_SHORT, true, "", "", "", "0", "ON", "OFF", 2), "T1", "{0:0.00}", "", "");
                var t2 = graph.AddTrack(new Watch("T2", "", "258", 258, Pin.Types.UNSIGNED_SHORT, true, "", "", "", "0", "ON", "OFF", 2), "T2", "{0:0.00}", "", "");
                t1.AddData(0, 10);
                t2.AddData(0, 20);
                t1.AddData(1000, 11);
                t1.AddData(2000, 12);
                return SaveAndLoad(graph, file);
            });
            var tracks = Sketch.Field<global::DataLoggers.Chart>(loaded, "chart").Tracks.Cast<global::DataLoggers.Track>().ToList();
            Assert.Equal(new float[] { 10, 11, 12 }, tracks[0].Points.Cast<System.Drawing.PointF>().Select(p => p.Y));
            Sketch.Run(() => { foreach (Form f in Sketch.Form.MdiChildren) f.Close(); App.LastGraphPath = last; });
        }

        // The graph is saved with its toolbar's Save and loaded back through New Graph.
        static UIGraph SaveAndLoad(UIGraph graph, string file)
        {
            Sketch.Answer(f => Sketch.Open(f, file));
            typeof(UIGraph).GetMethod("tlb_ButtonClick", System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Instance).Invoke(graph, new object[] { null, new ToolBarButtonClickEventArgs(Sketch.Field<ToolBarButton>(graph, "tlbSave")) });
            Sketch.Answer(f => Sketch.Open(f, file));
            Sketch.Click("m_mnuNewGraph_Click");
            return Sketch.Form.MdiChildren.OfType<UIGraph>().Last();
        }

        // An R On-Off differential below its limit is refused; the dialog, then cancelled, leaves
        // the block as it was, its auto flag and Sp too.
        [Fact]
        public void ROnOffSetpointsRefusedLeaveTheBlockAsItWas()
        {
            var block = ROnOffBlockSA.CreateForLibrary();
            object[] before = { block.Auto, block.Sp };
            Sketch.Run(() =>
            {
                using (var f = new UISPROnOffSA(block))
                {
                    Sketch.Get<Checker>(f, "chkAuto").Checked = !block.Auto;
                    Sketch.Get<Control>(f, "txtXp").Text = "12";
                    Sketch.Get<Control>(f, "txtBp").Text = "0";
                    DeviceJobsTests.ClickOK(f);
                }
            });
            Assert.Equal(before, new object[] { block.Auto, block.Sp });
        }
    }
}
