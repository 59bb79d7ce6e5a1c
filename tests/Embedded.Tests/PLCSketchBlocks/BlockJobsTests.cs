using System;
using System.Collections;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using global::PLCSketch;
using global::PLCSketch.UI;
using RalroVio.Controls;
using Xunit;

namespace Embedded.Tests.PLCSketchBlocks
{
    // The block and board jobs of the PLC editor, driven through the program's own objects as the
    // main window drives them: a project with a PLC, its FBD editor, composers and board lists;
    // each dialog is answered by a timer.
    public class BlockJobsTests
    {
        static readonly BindingFlags Any = BindingFlags.Public | BindingFlags.NonPublic | BindingFlags.Instance;

        static PLC NewPLC(PLC plc = null)
        {
            // What the main window sets up at its start (MainForm's constructor): image sets, output window.
            string bin = Path.GetDirectoryName(typeof(PLC).Assembly.Location);
            GraphPlc.ImagesResource = GraphPlc.ImagesResource ?? System.Resources.ResourceManager.CreateFileBasedResourceManager("plceditor.res", bin, null);
            FBD.ImagesResource = FBD.ImagesResource ?? System.Resources.ResourceManager.CreateFileBasedResourceManager("library.res", bin, null);
            App.OutputWindow = App.OutputWindow ?? new TextBox();
            App.Activities = App.Activities ?? new ListView();
            var project = new Project();
            project.Path = Path.Combine(Path.GetTempPath(), "s21-" + Guid.NewGuid().ToString("N"));
            App.CurrentProject = project;
            plc = plc ?? new PLC();
            plc.Project = project;
            plc.Name = "PLC1";
            plc.Code = 1;
            project.PLCs.Add(plc);
            project.CurrentPLC = plc;
            return plc;
        }

        static FBDProgram NewProgram(PLC plc)
        {
            var prg = new FBDProgram { Name = "Main" };
            plc.AddProgram(prg);
            prg.Diagrams.Add(new Diagram(prg));
            return prg;
        }

        // Answers the next dialog that opens: act sees it, then its OK button is clicked.
        static void Answer<T>(Action<T> act) where T : Form
        {
            var timer = new System.Windows.Forms.Timer { Interval = 50 };
            timer.Tick += delegate
            {
                T f = Application.OpenForms.OfType<T>().FirstOrDefault(x => x.Visible);
                if (f == null) return;
                timer.Stop();
                act(f);
                var ok = (Control)f.AcceptButton ?? (Control)FindField(f, "btnOK");
                typeof(Control).GetMethod("OnClick", Any).Invoke(ok, new object[] { EventArgs.Empty });
                if (f.Visible && f.DialogResult == DialogResult.None) f.DialogResult = DialogResult.OK;
            };
            timer.Start();
        }

        static object FindField(object o, string name)
        {
            for (Type t = o.GetType(); t != null; t = t.BaseType)
            {
                FieldInfo f = t.GetField(name, Any | BindingFlags.DeclaredOnly);
                if (f != null) return f.GetValue(o);
            }
            throw new MissingFieldException(name);
        }

        static void Set(ParameterGrid grid, string name, string value)
        {
            grid.Rows.Cast<DataGridViewRow>().First(r => (string)r.Cells[0].Value == name).Cells[1].Value = value;
        }

        static void Invoke(object o, string method, params object[] args)
        {
            o.GetType().GetMethod(method, Any).Invoke(o, args);
        }

        [Fact]
        public void ComposerSetsABoardsPropertiesInItsDialog()
        {
            PLC plc = NewPLC();
            using (var composer = new UIPLCComposer(plc))
            {
                composer.Show();
                var graph = (GraphPlc)FindField(composer, "graphPLC");
                var com = new ML_COMBoard(plc);
                graph.AddBoard(com, null);
                var modbus = new ModbusBoard(plc);
                graph.AddBoard(modbus, com);
                Answer<UIModbusBoard>(f => ((DataGridView)FindField(f, "grid")).Rows.Add((byte)3, 100, 4, ModbusBoard.MapType.AI, false));
                Invoke(composer, "graphPLC_DoubleClickOnSlot", new GraphPlc.ClickOnSlotArgs(modbus, com));
                Assert.Equal(new byte[] { 1, 3, 99, 0, 4, 0, 0 }, modbus.ConfigurationBuffer1.Take(7).ToArray());
                Assert.Equal(4, modbus.ADCs.Count);
            }
        }

        static void DoubleClick(Form composer, Board board, Board parent)
        {
            Invoke(composer, "graphPLC_DoubleClickOnSlot", new GraphPlc.ClickOnSlotArgs(board, parent));
        }

        static GraphPlc Graph(Form composer)
        {
            composer.Show();
            return (GraphPlc)FindField(composer, "graphPLC");
        }

        [Fact]
        public void WceDdcxAndCompactComposersSetTheirBoardsProperties()
        {
            var wce = new DDCModuloWce();
            NewPLC(wce);
            using (var composer = new UIPLCComposerWce(wce))
            {
                var board = new DDCModuloWceBoard(wce);
                Graph(composer).AddBoard(board, null);
                Answer<UIDDCModuloWceBoardProperties>(f => Set((ParameterGrid)FindField(f, "grid"), "ExecuteMask", "5"));
                DoubleClick(composer, board, null);
                var args = new object[] { new byte[6], 0 };
                board.GetType().GetMethod("FillPriorityMode", Any).Invoke(board, args); // what the compiler writes
                Assert.Equal(new byte[] { 5, 0 }, ((byte[])args[0]).Skip(4).ToArray());
            }

            var ddcx = new DDCX();
            NewPLC(ddcx);
            using (var composer = new UIPLCComposerDDCX(ddcx))
            {
                var device = new ModbusDeviceCompact(ddcx, true);
                Graph(composer).AddBoard(device, null);
                Answer<UIModbusBoardX>(f => ((DataGridView)FindField(f, "grid")).Rows.Add((byte)3, 40, 2, SmartBoard.MapTypeX.AI, false, 7, 1000));
                DoubleClick(composer, device, null);
                var m = (SmartBoard.MBMessageX)device.MBMessages.Cast<object>().Single();
                Assert.Equal(new[] { 3, 40, 2, 7 }, new[] { m.fc, m.address, m.len, m.SlaveCode });
            }

            var compact = new DDCCompact();
            compact.SetExpandable(true);
            NewPLC(compact);
            using (var composer = new UIPLCComposerDDCCompact(compact))
            {
                var coupler = new SmartBoardCOM(compact, true);
                var device = new ModbusDeviceCompact(compact, true);
                GraphPlc graph = Graph(composer);
                graph.AddBoard(coupler, null);
                graph.AddBoard(device, coupler);
                Answer<UIModbusDeviceCompact>(f => ((DataGridView)FindField(f, "grid")).Rows.Add((byte)3, 40, 2, SmartBoard.MapTypeX.AI, false, 7, 0));
                DoubleClick(composer, device, coupler);
                Assert.Equal(new byte[] { 7, 3, 0, 39, 0, 2 }, device.CallsBuffer.Skip(ModbusDeviceCompact.MESSAGE_BUFFER_OFFSET).Take(6).ToArray());
            }
        }

        // Modify on the first row of a list opens its channel dialog; the remark typed there is
        // shown in the row.
        static void EditFirst<T>(Form list, string view, string remark) where T : Form
        {
            list.Show();
            var lsw = (ListView)FindField(list, view);
            lsw.Items[0].Selected = true;
            Answer<T>(f => f.Controls.OfType<TextBox>().First().Text = remark);
            Invoke(list, "btnModify_Click", list, EventArgs.Empty);
            Assert.Contains(remark, lsw.Items[0].SubItems.Cast<ListViewItem.ListViewSubItem>().Select(x => x.Text));
        }

        [Fact]
        public void BoardListsEditTheirChannels()
        {
            PLC plc = NewPLC();
            var graph = new GraphPlc { Plc = plc };
            graph.AddBoard(new MLA2O2(plc), null);
            graph.AddBoard(new MLIO44(plc), null);
            graph.AddBoard(new MLDAC4010V(plc), null);
            using (var list = new UIADCList(plc)) EditFirst<UIADC>(list, "lswADCs", "boiler");
            using (var list = new UIDACList(plc)) EditFirst<UIDAC>(list, "lswDACs", "valve");
            using (var list = new UIDIList(plc)) EditFirst<UIDI>(list, "lswDIs", "pump on");
            using (var list = new UIDOList(plc)) EditFirst<UIDO>(list, "lswDOs", "pump");
            Assert.Equal(new[] { "boiler", "valve", "pump on", "pump" },
                new[] { plc.Boards.ADCs[0], plc.Boards.DACs[0], plc.Boards.DIs[0], plc.Boards.DOs[0] }.Cast<IO>().Select(io => io.Remark));
        }

        // A block of the sheet opened as UIFBDProgram opens it on a double click
        // (ShowWindowCodeBlock picks the block's own dialog); its dialog is answered by set.
        static void Edit<T>(UIFBDProgram ui, Block block, Action<T> set) where T : Form
        {
            ((Diagram)ui.Program.Diagrams[0]).AddBlock(block);
            Answer(set);
            Invoke(ui, "ShowWindowCodeBlock", block);
        }

        [Fact]
        public void BlockFamiliesTakeTheirParametersFromTheirDialogs()
        {
            PLC plc = NewPLC();
            FBDProgram prg = NewProgram(plc);
            var run = new MemoryVariable { Name = "Run", Type = Pin.Types.Bool, Address = "VM.000010" };
            plc.Variables.Add(run);
            using (var ui = new UIFBDProgram(prg))
            {
                var timer = TimerBlock.CreateForLibrary(TimerBlock.TimerTypes.Type01);
                Edit<UITimer>(ui, timer, f =>
                {
                    var grid = f.Controls.OfType<ParameterGrid>().Single();
                    Set(grid, "TimerType", "Type02");
                    Set(grid, "SPinternal", "True");
                    Set(grid, "Setpoint", "1500");
                });
                Assert.Equal(TimerBlock.TimerTypes.Type02, timer.TimerType);
                Assert.Equal(4, timer.PrimitiveModule.ISC);
                Assert.Equal(1500, timer.Setpoint);
                Assert.NotEqual(0, timer.PrimitiveModule.ConfigurationBuffer[8] & (1 << 3));

                var variable = new VariableBlock("Bool?", new ArrayList { new Pin("Y", Pin.Types.Bool, true, 0, 999, Pin.PinType.Input) });
                Edit<UIVariable>(ui, variable, f => ((SelectBox)FindField(f, "cmbVariables")).SelectedItem = run);
                Assert.Equal(new object[] { "Run", run.ID, false, "VM.000010" }, new object[] { variable.Name, variable.VariableID, variable.Local, ((Pin)variable.Pins[0]).Address });

                var fixedAddress = FixedCustomAddressBlock.CreateLibrary(Pin.Types.Bool, "Bool", "000000H:0", 0, 0, true);
                Edit<UIFixedAddress>(ui, fixedAddress, f => ((Control)FindField(f, "txtName")).Text = "00012AH:3");
                Assert.Equal(new object[] { 0x12A, (byte)3, "VI.00012a" }, new object[] { fixedAddress.YPin.AbsoluteAddress, fixedAddress.YPin.Bit, fixedAddress.YPin.Address });
            }
        }
    }
}
