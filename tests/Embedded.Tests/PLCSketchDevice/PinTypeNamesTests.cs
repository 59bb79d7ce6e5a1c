using System;
using System.Drawing;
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
    // Jobs that rest on the Pin.Types names of 006's variable dialog and data logger.
    [Collection("Sketch")]
    public class PinTypeNamesTests : DeviceOnTcp
    {
        static PLC NewPLC(string project)
        {
            Sketch.Answer(f => { Sketch.Get<TextBox>(f, "txtName").Text = project; Sketch.Get<TextBox>(f, "txtFolder").Text = Sketch.Root; Sketch.Ok(f); });
            Sketch.Click("m_mnuNewProject_Click");
            Sketch.Answer(f => { Sketch.Get<TextBox>(f, "txtName").Text = "CPU"; Sketch.Ok(f); });
            Sketch.Click("m_mnuAddPLC_Click");
            PLC plc = Sketch.Form.Project.PLCs[0];
            Sketch.Select(n => n is PLCNode);
            Sketch.Form.CurrentPLC = plc;
            return plc;
        }

        // A dialog set by set, then its OK; one its OK leaves open is cancelled.
        static void OkOrCancel(Form f, Action set)
        {
            try { set(); Sketch.Ok(f); }
            finally { if (f.DialogResult == DialogResult.None) f.DialogResult = DialogResult.Cancel; }
        }

        static void DoubleClick(UIFBDProgram sheet, Block block)
        {
            typeof(UIFBDProgram).GetMethod("newfbd_ClickOnBlock", BindingFlags.NonPublic | BindingFlags.Instance).Invoke(sheet, new object[] { new FBD.ClickOnBlockArgs(block) });
        }

        internal static FBD Sheet(UIFBDProgram sheet) { return (FBD)Sketch.Field<TabControl>(sheet, "tabs").TabPages[0].Controls[0]; }

        // PLC > Global Variables, Add: the variable dialog given a name, the type item of that key
        // (as a click on it picks it) or, for an array, of that text and its length; a dialog left
        // open is cancelled.
        internal static Variable AddVariable(PLC plc, string name, int type, string array = null)
        {
            Sketch.Answer(f =>
            {
                Sketch.Click(Sketch.Get<Control>(f, "btnAdd"));
                Sketch.Click(Sketch.Get<Control>(f, "btnClose"));
            }, f => OkOrCancel(f, () =>
            {
                Sketch.Get<Control>(f, "txtName").Text = name;
                var types = Sketch.Get<SelectBox>(f, "cmbTypes");
                types.SelectedItem = type;
                for (int i = 0; array != null && i < 100 && types.SelectedText != array; i++) types.SelectedIndex = i;
                if (array != null) Sketch.Get<ExTextBox>(f, "txtLen").Text = "10";
            }));
            Sketch.Click("m_mnuPLCGlobalVariables_Click");
            return plc.Variables.Cast<Variable>().Single(v => v.Name == name);
        }

        // A new Integer (24 bit) variable of PLC > Global Variables (its dialog had taken every
        // INT item for a structure).
        [Fact]
        public void MakesAnIntegerVariable()
        {
            Variable v = Sketch.Run(() => AddVariable(NewPLC("Integer"), "Counter", (int)Pin.Types.INT));
            Assert.Equal(Pin.Types.INT, v.Type);
            Assert.Equal(3, v.ByteLen);
            Assert.DoesNotContain(Sketch.Seen, s => s.StartsWith("answer failed"));
        }

        // The sample-and-hold dialog's OK on a block of the library: the types it lists hold the
        // block's own, Integer (24 bit), which X and Y keep.
        [Fact]
        public void SampleAndHoldKeepsItsType()
        {
            var block = SampleAndHoldBlock.CreateForLibrary();
            Sketch.Run(() =>
            {
                NewPLC("Hold");
                Sketch.Answer(Sketch.Ok);
                Sketch.Click("m_mnuPLCAddProgram_Click");
                var sheet = (UIFBDProgram)Sketch.Form.ActiveMdiChild;
                Sheet(sheet).Diagram.AddBlock(block);
                Sketch.Answer(f => OkOrCancel(f, () => { }));
                DoubleClick(sheet, block);
            });
            Assert.Equal(Pin.Types.INT, block.GetPin("Y").Type);
            Assert.DoesNotContain(Sketch.Seen, s => s.StartsWith("answer failed"));
        }

        // A variable block of v's type bound to v, what the drop wizard leaves on the sheet.
        internal static VariableBlock Put(Diagram diagram, Variable v, bool output, int x, int y)
        {
            var pin = new Pin("Y", v.Type, output, 0, output ? 999 : 0, Pin.PinType.Input) { StructureName = v.StructureName, Address = v.Address, Len = v.Len, Allocated = true };
            var b = new VariableBlock(v.Name, new System.Collections.ArrayList { pin }) { VariableID = v.ID, Local = false, Location = new Point(x, y) };
            diagram.AddBlock(b);
            return b;
        }

        // A click of the sheet's editor on a pin, in wiring mode.
        static void Click(FBD fbd, Pin pin) { Click(fbd, new Point(pin.Rectangle.X + 9, pin.Rectangle.Y + 9)); }

        // A click of the sheet's editor on a point of the sheet (a wire's, to branch it).
        internal static void Click(FBD fbd, Point c)
        {
            float zoom = (float)typeof(FBD).GetField("m_zoom", BindingFlags.NonPublic | BindingFlags.Instance).GetValue(fbd);
            var inside = (Rectangle)typeof(FBD).GetField("m_insideRectangle", BindingFlags.NonPublic | BindingFlags.Instance).GetValue(fbd);
            var at = new MouseEventArgs(MouseButtons.Left, 1, (int)((c.X + inside.Left) * zoom) + 5 + fbd.AutoScrollPosition.X, (int)((c.Y + inside.Top) * zoom) + 5 + fbd.AutoScrollPosition.Y, 0);
            foreach (string m in new[] { "OnMouseMove", "OnMouseDown", "OnMouseUp" })
                typeof(FBD).GetMethod(m, BindingFlags.NonPublic | BindingFlags.Instance).Invoke(fbd, new object[] { at });
        }

        internal static void Wire(FBD fbd, Pin from, Pin to)
        {
            fbd.Operation = FBD.Operations.Connect;
            Click(fbd, from);
            Click(fbd, to);
            fbd.Operation = FBD.Operations.Move;
        }

        // A data logger of the library set up in its dialog (X1 a Byte, time stamp from a DateTime),
        // wired on the sheet to variables made in PLC > Global Variables (its records to the
        // "DL_… Array" its dialog's structure offers): compiled, then in debug its Graph reads the
        // record the device holds.
        [Fact]
        public void WiresAndReadsADataLogger()
        {
            PLC plc = null;
            var logger = DataLoggerBlock.CreateForLibrary();
            global::DataLoggers.UIDataLogger chart = null;
            string[] errors = null;
            Sketch.Run(() =>
            {
                plc = NewPLC("Logger2");
                Sketch.Answer(Sketch.Ok);
                Sketch.Click("m_mnuPLCAddProgram_Click");
                var sheet = (UIFBDProgram)Sketch.Form.ActiveMdiChild;
                var fbd = Sheet(sheet);
                logger.Location = new Point(270, 90);
                fbd.Diagram.AddBlock(logger);
                Sketch.Answer(f =>
                {
                    Sketch.Get<SelectBox>(f, "cmbInputs").SelectedItem = (ushort)1;
                    Sketch.Click(Sketch.Get<Control>(f, "chk1")); // no clock pin
                    Sketch.Get<SelectBox>(f, "cmbType1").SelectedItem = Pin.Types.BYTE;
                    Sketch.Ok(f);
                });
                DoubleClick(sheet, logger);

                Variable level = AddVariable(plc, "Level", (int)Pin.Types.BYTE);
                Variable now = AddVariable(plc, "Now", (int)Pin.Types.DATETIME);
                Variable clear = AddVariable(plc, "Clear", (int)Pin.Types.BOOL);
                Variable log = AddVariable(plc, "Records", 0, logger.GetPin("DB").StructureName + " Array");

                Wire(fbd, Put(fbd.Diagram, level, true, 0, 0).GetPin("Y"), logger.GetPin("X1"));
                Wire(fbd, Put(fbd.Diagram, now, true, 0, 144).GetPin("Y"), logger.GetPin("T"));
                Wire(fbd, Put(fbd.Diagram, clear, true, 0, 216).GetPin("Y"), logger.GetPin("CLR"));
                Wire(fbd, logger.GetPin("DB"), Put(fbd.Diagram, log, false, 540, 90).GetPin("Y"));
                Sketch.Click("m_mnuPLCCompile_Click");
                // (Under the test runner the versions stamp can't parse Application.ProductVersion, xunit's "2.9.3+…".)
                errors = App.Errors.Cast<Error>().Select(e => e.Description).Where(e => !e.Contains("CONFIGURATIONBUFFERVERSIONS")).ToArray();

                App.TcpIpChannelSettings.Address = "127.0.0.1";
                App.TcpIpChannelSettings.Port = m_port;
                App.ConnectionType = global::PLCSketch.Channel.ConnectionTypes.TCPIPConnection;
                // One record (type, second..year, X1 = 200), the logger's index past it.
                App.Channel.Open(App.ConnectionType);
                App.Channel.WriteRam(plc.Code, logger.AddressY, new byte[] { 0xA0, 9, 8, 7, 6, 5, 24, 200 });
                App.Channel.WriteRam(plc.Code, logger.PrimitiveModule.BackupWorkingBufferAddress + 4, BitConverter.GetBytes(logger.AddressY + 8));
                App.Channel.Close();
                Sketch.Click("m_mnuPLCDebugActivate_Click");
                Sketch.Answer(f => { Sketch.Click(Sketch.Get<Control>(f, "btnGraph")); chart = Sketch.Form.MdiChildren.OfType<global::DataLoggers.UIDataLogger>().Single(); });
                DoubleClick(sheet, logger);
            });
            Func<string[]> row = () => Sketch.Run(() => Sketch.Field<ListView>(chart, "lswData").Items.Cast<ListViewItem>().Take(1).SelectMany(i => i.SubItems.Cast<ListViewItem.ListViewSubItem>()).Select(i => i.Text).ToArray());
            string[] shown = null;
            for (int i = 0; i < 100 && (shown = row()).Length == 0; i++) System.Threading.Thread.Sleep(100);
            Sketch.Run(() => { chart.Close(); Sketch.Click("m_mnuDebugDeactivate_Click"); });
            Assert.Empty(errors);
            Assert.Equal(10, logger.ArrayLen);
            Assert.Contains("200", shown);
        }
    }
}
