using System;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using global::PLCSketch;
using global::PLCSketch.UI;
using RalroVio.Controls;
using Stubs.Device;
using Xunit;
using Embedded.Tests.PLCSketchProject;

namespace Embedded.Tests.PLCSketchDevice
{
    // The device stand-in on a TCP port of its own, for the program's Com Settings, while a test runs.
    public abstract class DeviceOnTcp : IDisposable
    {
        protected readonly Device m_device = new Device("ABCD");
        protected readonly int m_port = Protocols.ChannelTests.FreePort();

        protected DeviceOnTcp() { m_device.ListenTcp(m_port); }

        public void Dispose() { m_device.Stop(); }
    }

    [Collection("Sketch")]
    public class DataLoggerTests : DeviceOnTcp
    {
        // A double click on a block of the program's sheet.
        internal static void DoubleClick(UIFBDProgram sheet, Block block)
        {
            typeof(UIFBDProgram).GetMethod("newfbd_ClickOnBlock", BindingFlags.NonPublic | BindingFlags.Instance).Invoke(sheet, new object[] { new FBD.ClickOnBlockArgs(block) });
        }

        internal static VariableBlock Put(Diagram diagram, Variable v, bool output)
        {
            var b = new VariableBlock(v.Name, new System.Collections.ArrayList { new Pin("Y", v.Type, output, 0, 999, Pin.PinType.Input) { Formula = v.Formula, Address = v.Address, Len = v.Len, Allocated = true } }) { VariableID = v.ID, Local = false };
            diagram.AddBlock(b);
            return b;
        }

        internal static void Wire(Diagram diagram, object from, object to)
        {
            var wire = new Connection();
            wire.AddStartPointFromPin(0, 0, from as Pin ?? (Pin)((Block)from).Pins[0]);
            wire.AddEndPointToPin(0, 0, to as Pin ?? (Pin)((Block)to).Pins[0], diagram);
            diagram.Connections.Add(wire);
        }

        // Data-logger setup: the block's dialog takes X1 through a pointer to a DWORD; compiled, in debug
        // its settings dialog writes the chosen variable's address into the pointer, and its Graph
        // opens the logger's chart reading the records (type, time, X1) through SerialCom.
        [Fact]
        public void SetsUpTheDataLogger()
        {
            PLC plc = null;
            var level = new MemoryVariable { Name = "Level", Type = Pin.Types.DWORD, Address = "VV.3" };
            var pointer = new MemoryVariable { Name = "Ptr", Type = Pin.Types.UINT_PTR, Address = "VV.1" };
            var now = new MemoryVariable { Name = "Now", Type = Pin.Types.DATETIME, Address = "VV.10" };
            var clear = new MemoryVariable { Name = "Clear", Type = Pin.Types.BOOL, Address = "VVB.1.0" };
            var records = new MemoryVariable { Name = "Records", Type = Pin.Types.STRUCTURE | Pin.Types.ARRAY, StructureName = "DL_DataLogger?", Address = "VV.20", Len = 10 };
            var logger = DataLoggerBlock.CreateForLibrary();
            global::DataLoggers.UIDataLogger chart = null;
            Sketch.Run(() =>
            {
                Sketch.Answer(f => { Sketch.Get<TextBox>(f, "txtName").Text = "Logger"; Sketch.Get<TextBox>(f, "txtFolder").Text = Sketch.Root; Sketch.Ok(f); });
                Sketch.Click("m_mnuNewProject_Click");
                Sketch.Answer(f => { Sketch.Get<TextBox>(f, "txtName").Text = "CPU"; Sketch.Ok(f); });
                Sketch.Click("m_mnuAddPLC_Click");
                plc = Sketch.Form.Project.PLCs[0];
                foreach (Variable v in new[] { level, pointer, now, clear, records })
                {
                    v.ID = plc.GetNewVariableID();
                    plc.Variables.Add(v);
                }
                Sketch.Select(n => n is PLCNode);
                Sketch.Answer(Sketch.Ok);
                Sketch.Click("m_mnuPLCAddProgram_Click");
                var sheet = (UIFBDProgram)Sketch.Form.ActiveMdiChild;
                var diagram = Sketch.Field<Diagram>(Sketch.Field<TabControl>(sheet, "tabs").TabPages[0].Controls[0], "m_diagram");
                diagram.AddBlock(logger);
                Sketch.Answer(f =>
                {
                    Sketch.Get<SelectBox>(f, "cmbInputs").SelectedItem = (ushort)1;
                    // No clock pin; X1 through a pointer.
                    foreach (string c in new[] { "chk1", "chkPtr1" }) Sketch.Click(Sketch.Get<Control>(f, c));
                    Sketch.Get<SelectBox>(f, "cmbType1").SelectedItem = Pin.Types.DWORD;
                    Sketch.Ok(f);
                });
                DoubleClick(sheet, logger);
                // The pointer wired to X1, the time to T, a flag to CLR, the records' array to DB.
                Wire(diagram, Put(diagram, pointer, true), logger.GetPin("X1"));
                Wire(diagram, Put(diagram, now, true), logger.GetPin("T"));
                Wire(diagram, Put(diagram, clear, true), logger.GetPin("CLR"));
                Wire(diagram, logger.GetPin("DB"), Put(diagram, records, false));
                Sketch.Click("m_mnuPLCCompile_Click");
                App.TcpIpChannelSettings.Address = "127.0.0.1";
                App.TcpIpChannelSettings.Port = m_port;
                App.ConnectionType = global::PLCSketch.Channel.ConnectionTypes.TCPIPConnection;
                // One sample in the logger's records (type, second..year, X1 = 1234), its index past it.
                App.Channel.Open(App.ConnectionType);
                App.Channel.WriteRam(plc.Code, logger.AddressY, new byte[] { 0xA0, 9, 8, 7, 6, 5, 24, 0xD2, 0x04, 0, 0 });
                App.Channel.WriteRam(plc.Code, logger.PrimitiveModule.BackupWorkingBufferAddress + 4, BitConverter.GetBytes(logger.AddressY + 11));
                App.Channel.Close();
                Sketch.Click("m_mnuPLCDebugActivate_Click");
                Sketch.Answer(f => { Sketch.Get<SelectBox>(f, "cmbX1").SelectedItem = level; Sketch.Ok(f); });
                DoubleClick(sheet, logger);
                Sketch.Answer(f => { Sketch.Click(Sketch.Get<Control>(f, "btnGraph")); chart = Sketch.Form.MdiChildren.OfType<global::DataLoggers.UIDataLogger>().Single(); });
                DoubleClick(sheet, logger);
            });
            // The chart lists the sample (its time-span dialog answered with OK); it is closed before debug ends.
            Func<string[]> row = () => Sketch.Run(() => Sketch.Field<ListView>(chart, "lswData").Items.Cast<ListViewItem>().Take(1).SelectMany(i => i.SubItems.Cast<ListViewItem.ListViewSubItem>()).Select(i => i.Text).ToArray());
            string[] shown = null;
            for (int i = 0; i < 100 && (shown = row()).Length == 0; i++) System.Threading.Thread.Sleep(100);
            Sketch.Run(() => { chart.Close(); Sketch.Click("m_mnuDebugDeactivate_Click"); });
            byte[] held = Sketch.Run(() =>
            {
                App.Channel.Open(App.ConnectionType);
                try { byte[] b = new byte[3]; Assert.True(App.Channel.ReadMemory(plc.Code, logger.GetPin("X1").AbsoluteAddress, 3, ref b)); return b; }
                finally { App.Channel.Close(); }
            });
            Assert.Equal(BitConverter.GetBytes(level.AbsoluteAddress).Take(3), held);
            Assert.Equal(new[] { "BYTE", "DATETIME", "UNSIGNED_LONG" }, Sketch.Field<global::DataLoggers.DataLogger>(chart, "dl").Fields);
            Assert.Contains("1234", shown);
        }
    }
}
