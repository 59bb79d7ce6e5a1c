using System;
using System.Collections;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using global::PLCSketch;
using global::PLCSketch.UI;
using RalroVio.Controls;
using Embedded.Tests.PLCSketchProject;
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

        internal static void Set(ParameterGrid grid, string name, string value)
        {
            grid.Rows.Cast<DataGridViewRow>().First(r => (string)r.Cells[0].Value == name).Cells[1].Value = value;
        }

        static void Invoke(object o, string method, params object[] args)
        {
            o.GetType().GetMethod(method, Any).Invoke(o, args);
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

        // The list shows each channel's sensor, one of those its dialog offers for the channel's input.
        [Fact]
        public void AnalogInputListShowsASensorEachChannelTakes()
        {
            PLC plc = NewPLC();
            new GraphPlc { Plc = plc }.AddBoard(new MLADC4R1700_010V(plc), null);
            using (var list = new UIADCList(plc))
            {
                list.Show();
                foreach (ListViewItem item in ((ListView)FindField(list, "lswADCs")).Items)
                {
                    ADC adc = (ADC)item.Tag;
                    EU eu = App.GetEU(adc.SensorID);
                    Assert.True(eu != null && (eu.CompatibleHardwareType & adc.CompatibleHardwareType) != 0, item.Text + ": " + item.SubItems[2].Text);
                }
            }
        }

        [Fact]
        public void AnalogOutputModbusBoardListsFourOutputsAndNoInputs()
        {
            PLC plc = NewPLC();
            plc.Boards.Add(new BoardEXDAC4_901(plc));
            using (var list = new UIDACList(plc))
            {
                list.Show();
                Assert.Equal(4, ((ListView)FindField(list, "lswDACs")).Items.Count);
            }
            using (var list = new UIADCList(plc))
            {
                list.Show();
                Assert.Empty(((ListView)FindField(list, "lswADCs")).Items);
            }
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

                var move = MoveBlock.CreateForLibrary();
                Edit<UIPromoter>(ui, move, f => Set(f.Controls.OfType<ParameterGrid>().Single(), "Type", "MOVE_16u_16u"));
                Assert.Equal(Pin.Types.WORD_16U, move.GetPin("X").Type);

                var variable = new VariableBlock("Bool?", new ArrayList { new Pin("Y", Pin.Types.Bool, true, 0, 999, Pin.PinType.Input) });
                Edit<UIVariable>(ui, variable, f => ((SelectBox)FindField(f, "cmbVariables")).SelectedItem = run);
                Assert.Equal(new object[] { "Run", run.ID, false, "VM.000010" }, new object[] { variable.Name, variable.VariableID, variable.Local, ((Pin)variable.Pins[0]).Address });

                var fixedAddress = FixedCustomAddressBlock.CreateLibrary(Pin.Types.Bool, "Bool", "000000H:0", 0, 0, true);
                Edit<UIFixedAddress>(ui, fixedAddress, f => ((Control)FindField(f, "txtName")).Text = "00012AH:3");
                Assert.Equal(new object[] { 0x12A, (byte)3, "VI.00012a" }, new object[] { fixedAddress.YPin.AbsoluteAddress, fixedAddress.YPin.Bit, fixedAddress.YPin.Address });
            }
        }

        [Fact]
        public void VariableDialogListOpensWholeAndItsBoxStaysInPlace()
        {
            PLC plc = NewPLC();
            FBDProgram prg = NewProgram(plc);
            var variable = new VariableBlock("Bool?", new ArrayList { new Pin("Y", Pin.Types.Bool, true, 0, 999, Pin.PinType.Input) });
            using (var ui = new UIFBDProgram(prg))
                Edit<UIVariable>(ui, variable, f =>
                {
                    var box = (SelectBox)FindField(f, "cmbVariables");
                    Rectangle closed = box.Bounds;
                    Assert.True(closed.Top >= ((Control)FindField(f, "chkShowRemark")).Bottom, "the box is under the Show remark row");
                    var down = typeof(Control).GetMethod("OnMouseDown", Any);
                    down.Invoke(box, new object[] { new MouseEventArgs(MouseButtons.Left, 1, 5, 5, 0) });
                    Form list = box.FindForm();
                    Assert.Equal(new Rectangle(Point.Empty, list.ClientSize), box.Bounds);   // all eight rows show
                    Point last = new Point(5, box.Height - 6);
                    typeof(Control).GetMethod("OnMouseMove", Any).Invoke(box, new object[] { new MouseEventArgs(MouseButtons.None, 0, last.X, last.Y, 0) });
                    down.Invoke(box, new object[] { new MouseEventArgs(MouseButtons.Left, 1, last.X, last.Y, 0) });
                    Assert.Equal("G:EV.0.6", box.SelectedText);   // the PLC's own Bool variables
                    Assert.Same(f, box.Parent);
                    Assert.Equal(new object[] { closed.Location, closed.Width }, new object[] { box.Location, box.Width });   // closed to its own height
                });
            Assert.Equal("EV.0.6", variable.Name);
        }

        // A daily on/off program (compact controller) with a festivity: written into the block, it
        // reads back the same.
        [Fact]
        public void DailyOnOffProgramKeepsItsFestivity()
        {
            var block = POnOffBlockC.CreateForLibrary(2, 8, true);
            block.TotalFestivities = 1;
            var program = POnOffBlockC.Parse(block);
            program.SpecialDate[0] = new Date(12, 25);
            POnOffBlockC.Parse(block, program);
            Date back = POnOffBlockC.Parse(block).SpecialDate[0];
            Assert.Equal(new[] { 25, 12 }, new[] { back.Day, back.Month });
        }

        // Two move blocks wired in a loop, each Y into the other's X: the scaling of one X goes
        // round the loop to the other's Y, and the filling ends.
        [Fact]
        public void MoveBlocksWiredInALoopFillTheirPins()
        {
            MoveBlock a = MoveBlock.CreateForLibrary(), b = MoveBlock.CreateForLibrary();
            a.LinkPins();
            b.LinkPins();
            Wire(a.GetPin("Y"), b.GetPin("X"));
            Wire(b.GetPin("Y"), a.GetPin("X"));
            a.GetPin("X").EU = "bar";
            a.FillPinsbyHMI();
            Assert.Equal("bar", b.GetPin("Y").EU);
        }

        static void Wire(Pin from, Pin to)
        {
            var c = new Connection { StartPin = from, EndPin = to };
            from.Connection = to.Connection = c;
            from.Connected = to.Connected = true;
        }

        // The Modbus master block's dialog of a Wce controller, confirmed with OK: a read shows its
        // pin's Float type, and a single coil write (FC 05) shows and keeps its locked Bool type even
        // if the pin held another one.
        [Fact]
        public void ModbusMasterDialogShowsThePinTypeAndLocksCoilWritesToBool()
        {
            var wce = new DDCWce();
            NewPLC(wce);
            FBDProgram prg = NewProgram(wce);
            object read = null, coil = null;
            var reader = ModbusMasterBlockWce.CreateForLibrary();
            var writer = ModbusMasterBlockWce.CreateForLibrary();
            writer.FC = 0x05;
            foreach (var block in new[] { reader, writer })
            {
                block.GetPin("X").Type = block.GetPin("Y").Type = Pin.Types.FLOAT;
                ((Diagram)prg.Diagrams[0]).AddBlock(block);
                using (var dlg = new UIModbusMasterWce(block, prg))
                {
                    object shown = ((SelectBox)FindField(dlg, "cmbType")).SelectedItem;
                    if (block == reader) read = shown; else coil = shown;
                    Invoke(dlg, "btnOK_Click", dlg, EventArgs.Empty);
                }
            }
            Assert.Equal(new object[] { Pin.Types.FLOAT, Pin.Types.BOOL, Pin.Types.BOOL }, new[] { read, coil, writer.GetPin("X").Type });
        }

        // A block renamed in its dialog takes its property blocks along: their names and their link
        // to it, by which the compiler finds their addresses.
        [Fact]
        public void RenamedBlockTakesItsPropertyBlocksAlong()
        {
            PLC plc = NewPLC();
            FBDProgram prg = NewProgram(plc);
            var diagram = (Diagram)prg.Diagrams[0];
            var pid = PIDBlock.CreateForLibrary();
            diagram.AddBlock(pid);
            var prop = PropertyAddressBlock.CreateLibrary();
            prop.Fill((global::PLCSketch.Property)pid.GetProperties()[0], pid);
            diagram.AddBlock(prop);
            using (var ui = new UIFBDProgram(prg))
            {
                Answer<UIPID>(f => ((Control)FindField(f, "txtName")).Text = "Boiler");
                Invoke(ui, "ShowWindowCodeBlock", pid);
            }
            Assert.Equal(new[] { "Boiler", "Boiler:" + prop.PropertyName }, new[] { prop.ParentIDCodeBlock, prop.Name });
        }
    }

    // The jobs from the main window: a project with a PLC and a program whose sheet is open, worked
    // with the PLC menu, the mouse and the sheet's menu as a user works them. (Blocks dragged from the
    // library tree are pasted as clones, which the serializer makes from the entry assembly's
    // classes: PLCSketch.exe in the program, xunit's here; so the blocks are put on the sheet.)
    [Collection("Sketch")]
    public partial class MainWindowJobsTests
    {
        static readonly BindingFlags Any = BindingFlags.Public | BindingFlags.NonPublic | BindingFlags.Instance;
        static FBD sheet;

        static FBD Sheet()
        {
            if (sheet != null) return sheet;
            // The user library is read as MainForm.LoadLibrary reads it: the serializer finds the
            // blocks' classes through the domain's type resolution here.
            AppDomain.CurrentDomain.TypeResolve += (o, e) => typeof(PLC).Assembly;
            // The splash ends its fade by closing itself; under the runner its thread's message loop
            // can stay and take the X events that the main window waits for when a tree scrolls.
            Form splash = Sketch.Run(() => Sketch.Field<Form>(Sketch.Form, "Splash"));
            var thread = Sketch.Field<System.Threading.Thread>(splash, "m_thread");
            if (thread.IsAlive) splash.BeginInvoke((MethodInvoker)Application.ExitThread);
            Assert.True(thread.Join(20000));
            Sketch.Run(() =>
            {
                Sketch.Answer(f => { Sketch.Get<TextBox>(f, "txtName").Text = "Blocks"; Sketch.Get<TextBox>(f, "txtFolder").Text = Sketch.Root; Sketch.Ok(f); });
                Sketch.Click("m_mnuNewProject_Click");
                Sketch.Answer(f => { Sketch.Get<ComboBox>(f, "cmbFamily").SelectedItem = "PLC"; Sketch.Get<TextBox>(f, "txtName").Text = "CPU"; Sketch.Ok(f); });
                Sketch.Click("m_mnuAddPLC_Click");
                Sketch.Select(n => n is PLCNode);
                Sketch.Answer(Sketch.Ok);
                Sketch.Click("m_mnuPLCAddProgram_Click");
                sheet = (FBD)Sketch.Field<TabControl>(Sketch.Form.ActiveMdiChild, "tabs").TabPages[0].Controls[0];
            });
            return sheet;
        }

        static T Put<T>(T block, int x, int y) where T : Block
        {
            Sketch.Field<Diagram>(sheet, "m_diagram").AddBlock(block);
            block.Location = new Point(x, y);
            return block;
        }

        // The mouse at a point of the diagram: the sheet's client point (FBD.OnMouseMove's inverse).
        static void Mouse(string what, Point p)
        {
            Rectangle inside = Sketch.Field<Rectangle>(sheet, "m_insideRectangle");
            float zoom = Sketch.Field<float>(sheet, "m_zoom");
            int x = (int)Math.Ceiling(p.X * zoom) + Sketch.Field<int>(sheet, "MARGIN_LEFT") + (int)(inside.Left * zoom) + sheet.AutoScrollPosition.X;
            int y = (int)Math.Ceiling(p.Y * zoom) + Sketch.Field<int>(sheet, "MARGIN_TOP") + (int)(inside.Top * zoom) + sheet.AutoScrollPosition.Y;
            typeof(Control).GetMethod("On" + what, Any).Invoke(sheet, new object[] { new MouseEventArgs(MouseButtons.Left, 1, x, y, 0) });
        }

        // A click on a pin: the first point of the sheet's grid that falls on it.
        static void Click(Pin pin)
        {
            Rectangle r = pin.Rectangle;
            r.Inflate(2, 2);
            Point p = Enumerable.Range(r.Top, r.Height).SelectMany(y => Enumerable.Range(r.Left, r.Width).Select(x => new Point(x, y))).First(q => q.X % 9 == 0 && q.Y % 9 == 0);
            Mouse("MouseMove", p);
            Mouse("MouseDown", p);
            Mouse("MouseUp", p);
        }

        [Fact]
        public void ConnectsAVariableToABlockInput()
        {
            Sheet();
            Connection c = Sketch.Run(() =>
            {
                TimerBlock timer = Put(TimerBlock.CreateForLibrary(TimerBlock.TimerTypes.Type01), 180, 90);
                VariableBlock run = Put(new VariableBlock("Run", new ArrayList { new Pin("Y", Pin.Types.Bool, true, 0, 999, Pin.PinType.Input) }), 36, 90);
                // The program toolbar's Connect button, then a click on each pin.
                var bar = Sketch.Field<ToolBar>(Sketch.Form, "tlbProgram");
                Sketch.Form.GetType().GetMethod("tlbProgram_ButtonClick", Any).Invoke(Sketch.Form, new object[] { bar, new ToolBarButtonClickEventArgs(Sketch.Field<ToolBarButton>(Sketch.Form, "tlbConnect")) });
                Click((Pin)run.Pins[0]);
                Click(timer.Pins.Cast<Pin>().First(p => !p.Output && p.Type == Pin.Types.Bool));
                return Sketch.Field<Diagram>(sheet, "m_diagram").Connections.Cast<Connection>().Single();
            });
            Assert.Equal("Run", c.FindStartPin.Parent.Name);
            Assert.IsType<TimerBlock>(c.EndPin.Parent);
            Assert.True(c.EndPin.Connected);
        }

        [Fact]
        public void ComposesTheBoardsFromThePLCMenu()
        {
            Sheet();
            ModbusBoard modbus = Sketch.Run(() =>
            {
                Sketch.Select(n => n is PLCNode);
                PLC plc = Sketch.Form.CurrentPLC;
                var board = new ModbusBoard(plc);
                // PLC > Composer: a COM board and a Modbus board on it, whose slot is double-clicked
                // (its dialog takes one message), then OK.
                Sketch.Answer(f =>
                {
                    var graph = Sketch.Get<GraphPlc>(f, "graphPLC");
                    var com = new ML_COMBoard(plc);
                    graph.AddBoard(com, null);
                    graph.AddBoard(board, com);
                    f.GetType().GetMethod("graphPLC_DoubleClickOnSlot", Any).Invoke(f, new object[] { new GraphPlc.ClickOnSlotArgs(board, com) });
                    Sketch.Ok(f);
                }, f =>
                {
                    Sketch.Get<DataGridView>(f, "grid").Rows.Add((byte)3, 100, 4, ModbusBoard.MapType.AI, false);
                    Sketch.Ok(f);
                });
                Sketch.Click("m_mnuPLCComposer_Click");
                return board;
            });
            Assert.Equal(new byte[] { 1, 3, 99, 0, 4, 0, 0 }, modbus.ConfigurationBuffer1.Take(7).ToArray());
            Assert.Equal(4, modbus.ADCs.Count);
        }

        [Fact]
        public void ExportsASelectionToTheUserLibrary()
        {
            Sheet();
            string name = "s21-" + Guid.NewGuid().ToString("N").Substring(0, 6);
            string file = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.Personal), "SelriVo", "Modulo Sketch 7", "Libreria", "Moduli Utente", name + ".lib");
            try
            {
                TreeNode user = Sketch.Run(() =>
                {
                    sheet.AddToSelected(Put(TimerBlock.CreateForLibrary(TimerBlock.TimerTypes.Type02), 360, 270));
                    // The sheet's menu: Save selection; the file dialog takes the module's file.
                    Sketch.Answer(f => Sketch.Open(f, file));
                    sheet.GetType().GetMethod("m_mnuSave_Click", Any).Invoke(sheet, new object[] { null, EventArgs.Empty });
                    return Sketch.Field<TreeNode>(Sketch.Form, "m_usernode");
                });
                Assert.IsType<TimerBlock>(Diagram.Load(file).Blocks.Cast<Block>().Single());
                Assert.Contains(name, user.Nodes.Cast<TreeNode>().Select(n => n.Text));
            }
            finally { File.Delete(file); }
        }
    }
}
