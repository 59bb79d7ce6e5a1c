using System;
using System.Collections;
using System.Collections.Generic;
using System.Diagnostics;
using System.Threading;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using global::PLCSketch;
using LorleLor.Serialization;
using Stubs.Device;
using RalroVio.Controls;
using Xunit;
using Embedded.Tests.PLCSketchProject;

namespace Embedded.Tests.PLCSketchDevice
{
    /// <summary>
    /// The PLC menu's device jobs from the main window against the device stand-in: a project with
    /// one controller (code 1) compiled into its HEX images, the TCP channel setting pointing at the
    /// stand-in on loopback.
    /// </summary>
    [Collection("Sketch")]
    public partial class DeviceJobsTests : IDisposable
    {
        static Project project;
        static PLC plc;
        readonly Device m_device = new Device("ABCD");
        readonly int m_port = Protocols.ChannelTests.FreePort();

        public DeviceJobsTests()
        {
            m_device.ListenTcp(m_port);
            Sketch.Run(() =>
            {
                if (project == null)
                {
                    Sketch.Answer(f => { Sketch.Get<TextBox>(f, "txtName").Text = "Device"; Sketch.Get<TextBox>(f, "txtFolder").Text = Sketch.Root; Sketch.Ok(f); });
                    Sketch.Click("m_mnuNewProject_Click");
                    Sketch.Answer(f => { Sketch.Get<TextBox>(f, "txtName").Text = "CPU"; Sketch.Ok(f); });
                    Sketch.Click("m_mnuAddPLC_Click");
                    project = Sketch.Form.Project;
                    plc = project.PLCs[0];
                    Sketch.Form.CurrentPLC = plc;
                    Sketch.Click("m_mnuPLCCompile_Click");
                }
                if (Sketch.Form.Project != project) Sketch.Form.Project = project;
                Sketch.Form.CurrentPLC = plc;
                ToTheDevice();
            });
        }

        // The project's TCP channel setting points at the stand-in.
        void ToTheDevice()
        {
            App.TcpIpChannelSettings.Address = "127.0.0.1";
            App.TcpIpChannelSettings.Port = m_port;
            App.ConnectionType = global::PLCSketch.Channel.ConnectionTypes.TCPIPConnection;
            App.OutputWindow.Text = "";
        }

        public void Dispose() { m_device.Stop(); }


        static string Output { get { return App.OutputWindow.Text; } }

        // What the controller holds at address (flash lies in its RAM space), read through the program's channel.
        static byte[] Memory(int address, int len)
        {
            return Sketch.Run(() =>
            {
                App.Channel.Open(App.ConnectionType);
                try
                {
                    byte[] b = new byte[len];
                    Assert.True(App.Channel.ReadMemory(plc.Code, address, len, ref b));
                    return b;
                }
                finally { App.Channel.Close(); }
            });
        }

        // The first record of a HEX image.
        static byte[] Hex(string path, out int address)
        {
            var inhx = new INHX32();
            Assert.True(inhx.ReadFile(path), path);
            byte[] b;
            inhx.GetBuffer(out address, out b);
            inhx.Dispose();
            return b;
        }

        [Fact]
        public void DownloadToTheCurrentPLC()
        {
            Sketch.Run(() => Sketch.Click("m_mnuPLCDownload_Click"));
            Assert.True(Output.Contains("CPU (01H): Succeeded"), Output);
            byte[] config = Hex(plc.ConfigurationHEXFilePath, out int caddress), field = Hex(plc.FieldHEXFilePath, out int faddress);
            Assert.Equal(config, Memory(caddress, config.Length));
            Assert.Equal(field, Memory(faddress, field.Length));
        }

        // The same download over the serial channel: its port setting points at one end of a socat pty
        // pair, a controller of its own serves the other end.
        [Fact]
        public void DownloadOverSerial()
        {
            string dir = Path.Combine(Sketch.Root, "pty");
            Directory.CreateDirectory(dir);
            Process socat = Process.Start(new ProcessStartInfo("socat", $"pty,raw,echo=0,link={dir}/a pty,raw,echo=0,link={dir}/b") { UseShellExecute = false });
            var serial = new Device("ABCD");
            string port = App.SerialChannelSettings.PortName;
            try
            {
                for (int i = 0; i < 50 && !(File.Exists(dir + "/a") && File.Exists(dir + "/b")); i++) Thread.Sleep(100);
                serial.OpenSerial(dir + "/b");
                Sketch.Run(() => { App.SerialChannelSettings.PortName = dir + "/a"; App.ConnectionType = global::PLCSketch.Channel.ConnectionTypes.SerialConnection; });
                Sketch.Run(() => Sketch.Click("m_mnuPLCDownload_Click"));
                Assert.True(Output.Contains("CPU (01H): Succeeded"), Output);
                byte[] config = Hex(plc.ConfigurationHEXFilePath, out int caddress);
                Assert.Equal(config, Memory(caddress, config.Length));
            }
            finally
            {
                Sketch.Run(() => App.SerialChannelSettings.PortName = port);
                serial.Stop();
                socat.Kill();
                socat.WaitForExit();
            }
        }

        [Fact]
        public void DownloadToAllPLCs()
        {
            Sketch.Run(() => Sketch.Click("m_mnuUpload_Click"));
            Assert.True(Output.Contains("CPU (01H): Succeeded"), Output);
            byte[] config = Hex(plc.ConfigurationHEXFilePath, out int caddress);
            Assert.Equal(config, Memory(caddress, config.Length));
        }

        // The check compares each HEX record with the controller's memory: right after a download
        // it agrees, after one byte of the configuration changes it does not.
        [Fact]
        public void VerifyTheDownloadAgainstTheHex()
        {
            Sketch.Run(() => Sketch.Click("m_mnuPLCDownload_Click"));
            Sketch.Run(() => Sketch.Click("m_mnuPLCCheckDownload_Click"));
            Assert.True(Output.Contains("Check download cfg buffer OK") && Output.Contains("Check download field buffer OK"), Output);
            byte[] config = Hex(plc.ConfigurationHEXFilePath, out int caddress);
            Sketch.Run(() =>
            {
                App.Channel.Open(App.ConnectionType);
                App.Channel.WriteFlash(plc.Code, caddress, new[] { (byte)~config[0] });
                App.Channel.Close();
                Sketch.Click("m_mnuPLCCheckDownload_Click");
            });
            Assert.True(Output.Contains("Check download cfg buffer KO") && Output.Contains("Check download field buffer OK"), Output);
        }

        [Fact]
        public void RunAndStopPrograms()
        {
            Func<bool> running = () => Sketch.Run(() => { App.Channel.Open(App.ConnectionType); try { return plc.GetRunState(); } finally { App.Channel.Close(); } });
            Sketch.Run(() => Sketch.Click("m_mnuPLCRun_Click"));
            Assert.True(Output.Contains("Run OK"), Output);
            Assert.True(running());
            Sketch.Run(() => Sketch.Click("m_mnuPLCStop_Click"));
            Assert.True(Output.Contains("Stop OK"), Output);
            Assert.False(running());
        }

        // Reset, reset alarms, reset diagnostics: the alarm and diagnostic areas are cleared.
        [Fact]
        public void ResetResetAlarmsResetDiagnostics()
        {
            int alarms = plc.ALARMSAREA_ADDRESS, diagnostic = plc.DIAGNOSTIC_ADDRESS;
            Sketch.Run(() =>
            {
                App.Channel.Open(App.ConnectionType);
                App.Channel.WriteRam(plc.Code, alarms, new byte[] { 0xFF });
                App.Channel.WriteRam(plc.Code, diagnostic, new byte[] { 0xFF, 0xFF, 0xFF });
                App.Channel.Close();
            });
            Sketch.Run(() => Sketch.Click("m_mnuPLCReset_Click"));
            Assert.True(Output.Contains("Reset DDC OK"), Output);
            Sketch.Run(() => Sketch.Click("m_mnuPLCResetAlarms_Click"));
            Assert.True(Output.Contains("Reset alarms OK"), Output);
            Assert.Equal(new byte[1], Memory(alarms, 1));
            Sketch.Run(() => Sketch.Click("m_mnuPLCResetDiagnostic_Click"));
            Assert.True(Output.Contains("Reset diagnostic OK"), Output);
            Assert.Equal(new byte[3], Memory(diagnostic, 3));
        }

        [Fact]
        public void SetTheClock()
        {
            Sketch.Run(() => Sketch.Click("m_mnuPLCSetClock_Click"));
            Assert.True(Output.Contains("Set clock OK"), Output);
            DateTime clock = Sketch.Run(() => { App.Channel.Open(App.ConnectionType); try { return plc.GetClock(); } finally { App.Channel.Close(); } });
            Assert.InRange((DateTime.Now - clock).TotalMinutes, -1, 2);
        }

        // Debug on the current PLC: the polling thread reads it and marks it as answering.
        [Fact]
        public void LiveDebug()
        {
            Sketch.Run(() => { Sketch.Click("m_mnuPLCDebugActivate_Click"); plc.Debugging = false; });
            bool answering = false;
            for (int i = 0; i < 100 && !(answering = plc.Debugging); i++) Thread.Sleep(100);
            Sketch.Run(() => Sketch.Click("m_mnuDebugDeactivate_Click"));
            Assert.True(answering);
        }

        // Farm settings stay behind the advanced login: a wrong password writes nothing, the
        // controller's credentials write the calibration block at FARM_BLOCK.
        [Fact]
        public void DownloadFarmSettingsBehindTheAdvancedLogin()
        {
            Hashtable symbols;
            new Compiler().ReadLinkerFile(plc, out symbols);
            int farm = Convert.ToInt32((string)symbols["FARM_BLOCK"], 16);
            Action<string> login = password => Sketch.Answer(f =>
            {
                Sketch.Get<TextBox>(f, "txtUserName").Text = plc.AdvancedUsername;
                Sketch.Get<TextBox>(f, "txtPassword").Text = password;
                Sketch.Ok(f);
            });
            Sketch.Run(() => { login(plc.AdvancedPassword + "x"); Sketch.Click("m_mnuPLCDownloadFarmSettings_Click"); });
            Assert.NotEqual(plc.FarmBuffer.Skip(1022), Memory(farm + 1022, 2));
            Sketch.Run(() => { login(plc.AdvancedPassword); Sketch.Click("m_mnuPLCDownloadFarmSettings_Click"); });
            Assert.Equal(plc.FarmBuffer.Skip(1022), Memory(farm + 1022, 2));
            Assert.Equal(plc.FarmBuffer.Take(64), Memory(farm, 64));
        }

        // Bus code change: the controller answers on code 1, the project now gives it 5: the scan
        // finds it, writes 5 into its configuration block and resets it; it comes back on 5.
        [Fact]
        public void ChangeTheBusCode()
        {
            m_device.Nodes.Add(5);
            Hashtable symbols;
            new Compiler().ReadLinkerFile(plc, out symbols);
            int block = Convert.ToInt32((string)symbols["CONFIGURATION_BLOCK"], 16);
            Sketch.Run(() => { plc.Code = 5; try { Sketch.Click("m_mnuPLCModifyCode_Click"); } finally { plc.Code = plc.LastWrittenCode = 1; } });
            Assert.True(Output.Contains(", 1") && Output.Contains("Change code OK"), Output);
            Assert.Equal(5, Memory(block, 1)[0]);
        }

        // In debug, the block's setpoint dialog as the sheet opens it (ShowWindowSPBlock), on a program
        // of its own, with first in the controller at the block's setpoint address; answer fills it in.
        void EditSetpoints(CodeBlock block, short first, Action<Form> answer)
        {
            var prg = new FBDProgram { Name = "SP" };
            Sketch.Run(() =>
            {
                plc.AddProgram(prg);
                prg.Diagrams.Add(new global::RalroVio.Controls.Diagram(prg));
                ((global::RalroVio.Controls.Diagram)prg.Diagrams[0]).AddBlock(block);
                App.Channel.Open(App.ConnectionType);
                try
                {
                    App.Channel.WriteRam(plc.Code, block.SetpointAddress, BitConverter.GetBytes(first));
                    Sketch.Answer(answer);
                    using (var ui = new UIFBDProgram(prg))
                        typeof(UIFBDProgram).GetMethod("ShowWindowSPBlock", System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Instance).Invoke(ui, new object[] { block });
                }
                finally { App.Channel.Close(); plc.RemoveProgram(prg); }
            });
        }

        // The dialog shows what the controller holds (read into the block) and writes what was
        // set in it back to the block's setpoint address.
        [Fact]
        public void SetpointDialogReadsAndWritesTheBlocksSetpoints()
        {
            var pid = PIDBlock.CreateForLibrary();
            short read = 0, set = 0;
            EditSetpoints(pid, 500, f =>
            {
                read = pid.Sp;
                Sketch.Get<Control>(f, "txtXp").Text = "20";
                Sketch.Get<Control>(f, "txtYmax").Text = "100"; // the block's default output range is empty
                Sketch.Ok(f);
                set = pid.Sp;
            });
            Assert.Equal(500, read);
            Assert.NotEqual(500, set);
            Assert.Equal(BitConverter.GetBytes(set), Memory(pid.SetpointAddress, 2));
        }

        // An analog compensator's breakpoints are shown and typed with decimals (°C*100 here);
        // what is typed is what goes to the controller.
        [Fact]
        public void CompensatorSetpointsKeepTheirDecimals()
        {
            var block = CompensatorBlock.CreateForLibrary();
            block.XYType = global::RalroVio.Controls.Pin.Types.INTERNAL_ANALOG;
            block.EURangeX = block.EURangeY = EU.Ranges.TEMPERATURE_A;
            short set = 0;
            EditSetpoints(block, 0, f => { Sketch.Get<Control>(f, "txtXp1").Text = "20.25"; Sketch.Ok(f); set = block.Xp1; });
            Assert.Equal(2025, set);
            Assert.Equal(BitConverter.GetBytes(set), Memory(block.SetpointAddress, 2));
        }

        static readonly Dictionary<string, Tuple<Project, PLC>> others = new Dictionary<string, Tuple<Project, PLC>>();

        // A controller of the given model in a project of its own (code 1), as downloaded once
        // (it answers on its last written code).
        internal T Other<T>(string family) where T : PLC
        {
            string model = typeof(T).Name;
            return Sketch.Run(() =>
            {
                if (!others.ContainsKey(model))
                {
                    Sketch.Answer(f => { Sketch.Get<TextBox>(f, "txtName").Text = model; Sketch.Get<TextBox>(f, "txtFolder").Text = Sketch.Root; Sketch.Ok(f); });
                    Sketch.Click("m_mnuNewProject_Click");
                    Sketch.Answer(f =>
                    {
                        Sketch.Get<ComboBox>(f, "cmbFamily").SelectedItem = family;
                        Sketch.Get<ComboBox>(f, "cmbType").SelectedItem = model;
                        Sketch.Get<TextBox>(f, "txtName").Text = model;
                        Sketch.Ok(f);
                    });
                    Sketch.Click("m_mnuAddPLC_Click");
                    others[model] = Tuple.Create(Sketch.Form.Project, Sketch.Form.Project.PLCs[0]);
                    others[model].Item2.LastWrittenCode = others[model].Item2.Code;
                }
                if (Sketch.Form.Project != others[model].Item1) Sketch.Form.Project = others[model].Item1;
                Sketch.Form.CurrentPLC = others[model].Item2;
                ToTheDevice();
                return (T)others[model].Item2;
            });
        }

        // Reboot sets the DDC's hard-reset bit; stopping the runtime (behind the advanced login) its stop bit.
        [Fact]
        public void RebootAndStopTheRuntime()
        {
            DDCWce d = Other<DDCWce>("DDCWce");
            Sketch.Run(() => Sketch.Click("m_mnuPLCReboot_Click"));
            Assert.Equal(1 << d.PROGRAM_RESETHARD_BIT, Memory(d.PROGRAM_START_ADDRESS, 1)[0]);
            Sketch.Run(() =>
            {
                Sketch.Answer(f =>
                {
                    Sketch.Get<TextBox>(f, "txtUserName").Text = d.AdvancedUsername;
                    Sketch.Get<TextBox>(f, "txtPassword").Text = d.AdvancedPassword;
                    Sketch.Ok(f);
                });
                Sketch.Click("m_mnuPLCStopRuntime_Click");
            });
            Assert.Equal(1 << d.PROGRAM_RESETHARD_BIT | 1 << d.PROGRAM_STOPRUNTIME_BIT, Memory(d.PROGRAM_START_ADDRESS, 1)[0]);
        }

        // The DDC log dialog lists the controller's log records (24 bytes each from offset 2), newest first.
        [Fact]
        public void ReadTheDdcLog()
        {
            DDCWce d = Other<DDCWce>("DDCWce");
            byte[] log = new byte[2 + 2 * 24];
            for (int r = 0; r < 2; r++)
            {
                int i = 2 + r * 24;
                log[i] = (byte)(6 + r);
                BitConverter.GetBytes((ushort)2024).CopyTo(log, i + 8);
                log[i + 10] = 5; log[i + 14] = 1; log[i + 16] = (byte)(10 + r);
            }
            Sketch.Run(() => { App.Channel.Open(App.ConnectionType); App.Channel.WriteRam(d.Code, d.ADDRESS_LOG, log); App.Channel.Close(); });
            string[] shown = null;
            Sketch.Run(() =>
            {
                Sketch.Answer(f => { shown = Sketch.Get<ListView>(f, "lswEvents").Items.Cast<ListViewItem>().Select(li => li.SubItems[1].Text).ToArray(); f.Close(); });
                Sketch.Click("m_mnuPLCGetLog_Click");
            });
            Assert.Equal(new[] { "Stop del Runtime", "Reboot del DDC" }, shown);
        }

        // Forcing in debug: an output set to 1 goes to manual (its bit in the switch area) with its
        // bit set in the DO area; a DAC set to manual sets its bit in the AO switch area.
        [Fact]
        public void ForceOutputs()
        {
            PLC io = Other<PLC_IO22MIX010V>("StandAlonePLC");
            Sketch.Run(() =>
            {
                Sketch.Click("m_mnuPLCDebugActivate_Click");
                Sketch.Field<ListView>(Sketch.Form, "lswDOs").Items[0].Selected = true;
                Sketch.Field<ListView>(Sketch.Form, "lswDACs").Items[0].Selected = true;
                Sketch.Click("m_mnuDOSetOne_Click");
                Sketch.Click("m_mnuDACSetManual_Click");
            });
            Thread.Sleep(2000);
            Sketch.Run(() => Sketch.Click("m_mnuDebugDeactivate_Click"));
            Assert.Equal(1, Memory(io.DOSWAREA_ADDRESS, 1)[0]);
            Assert.Equal(1, Memory(io.DOBAREA_ADDRESS, 1)[0]);
            Assert.Equal(1, Memory(io.AOSWAREA_ADDRESS, 1)[0]);
        }

        // A block of the StandAlone library as its file holds it (Library.CreateStandAlone) dropped
        // on the sheet at x, with the copy source the library tree gives the drag.
        static void Drop(FBD fbd, Block block, int x)
        {
            var lib = new LibBlockDiagram();
            lib.AddBlock(block);
            FBD.m_compatiblecopysource = Sketch.Field<string>(Sketch.Form, "m_compatiblecopysource");
            var data = new DataObject();
            data.SetData(lib);
            System.Drawing.Point at = fbd.PointToScreen(new System.Drawing.Point(x, 100));
            foreach (string m in new[] { "OnDragOver", "OnDragDrop" })
                typeof(Control).GetMethod(m, System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Instance)
                    .Invoke(fbd, new object[] { new DragEventArgs(data, 0, at.X, at.Y, DragDropEffects.Copy, DragDropEffects.Copy) });
        }

        // A stand-alone PLC's sheet takes the blocks of its own (StandAlone) library: a Not dropped
        // there and wired from DI.1 compiles.
        [Fact]
        public void StandAloneSheetTakesItsLibraryBlocks()
        {
            PLC io = Other<PLC_IO22MIX010V>("StandAlonePLC");
            string[] errors = Sketch.Run(() =>
            {
                Sketch.Select(n => n is PLCNode && ((PLCNode)n).Tag == io);
                Sketch.Answer(f => { Sketch.Get<TextBox>(f, "txtName").Text = "Porte"; Sketch.Ok(f); });
                Sketch.Click("m_mnuPLCAddProgram_Click");
                var sheet = (UIFBDProgram)Sketch.Form.ActiveMdiChild;
                try
                {
                    FBD fbd = PinTypeNamesTests.Sheet(sheet);
                    Drop(fbd, NotBitBlockStandAlone.CreateForLibrary(), 360);
                    var not = Assert.IsType<NotBitBlockStandAlone>(Assert.Single(fbd.Diagram.Blocks));
                    // (A second drop's undo copy of the sheet can't be read back under the test runner.)
                    Block di = PinTypeNamesTests.Put(fbd.Diagram, io.GetVariableByName("DI.1"), true, 0, 90);
                    PinTypeNamesTests.Wire(fbd, (Pin)di.Pins[0], not.GetPin("A"));
                    Sketch.Click("m_mnuPLCCompile_Click");
                    // (Under the test runner the versions stamp can't parse Application.ProductVersion, xunit's "2.9.3+…".)
                    return App.Errors.Cast<Error>().Select(e => e.Description).Where(e => !e.Contains("CONFIGURATIONBUFFERVERSIONS")).ToArray();
                }
                finally { sheet.CloseAnyway(); io.RemoveProgram(sheet.Program); }
            });
            Assert.Empty(errors);
        }

        // Raw memory monitor: protocol, address and count typed in, Read lists the controller's bytes.
        [Fact]
        public void RawMemoryMonitor()
        {
            Sketch.Run(() => { App.Channel.Open(App.ConnectionType); App.Channel.WriteRam(plc.Code, 256, new byte[] { 0x12, 0x34 }); App.Channel.Close(); });
            string shown = null;
            Sketch.Run(() =>
            {
                Sketch.Answer(f =>
                {
                    Sketch.Get<global::RalroVio.Controls.SelectBox>(f, "cmbProtocol").SelectedItem = SelriVo.IO.Drivers.Protocols.Protocols.SELRIVO_OVERIP;
                    Sketch.Get<TextBox>(f, "txtAddress").Text = "256";
                    Sketch.Get<TextBox>(f, "txtN").Text = "2";
                    Sketch.Click(Sketch.Get<Control>(f, "btnRead"));
                    shown = Sketch.Get<TextBox>(f, "txtRead").Text;
                    f.Close();
                });
                Sketch.Click("m_mnuSupervisionMonitor_Click");
            });
            Assert.Contains("000100:  018    0x12     13330", shown);
        }

        // Trend graph: a new chart window (its load-file dialog cancelled), a word the controller
        // holds put on it as the program's "add to chart" does; debug on the watches tab samples it.
        // Debug Deactivate closes the graph, which takes its watch off the debug poll.
        [Fact]
        public void TrendGraphShowsALiveValue()
        {
            Sketch.Run(() => { App.Channel.Open(App.ConnectionType); App.Channel.WriteRam(plc.Code, 256, new byte[] { 0x34, 0x12 }); App.Channel.Close(); });
            var w = new Watch("T", "", "256", 256, global::RalroVio.Controls.Pin.Types.UNSIGNED_SHORT, true, "", "", "", "0", "ON", "OFF", 2);
            global::DataLoggers.Track track = Sketch.Run(() =>
            {
                Sketch.Answer(f => f.DialogResult = DialogResult.Cancel);
                Sketch.Click("m_mnuNewGraph_Click");
                w.Chart = Sketch.Form.MdiChildren.OfType<global::PLCSketch.UI.UIGraph>().Last();
                typeof(MainForm).GetMethod("AddChartWatch", System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Instance).Invoke(Sketch.Form, new object[] { w });
                Sketch.Field<TabControl>(Sketch.Form, "tab").SelectedTab = Sketch.Field<TabPage>(Sketch.Form, "tabDebug");
                Sketch.Click("m_mnuPLCDebugActivate_Click");
                return w.Chart.AddTrack(w, w.Name, w.Format, w.EU, w.Remark);
            });
            float last = 0;
            for (int i = 0; i < 100 && (last = Sketch.Run(() => track.LastYValue())) != 0x1234; i++) Thread.Sleep(100);
            bool polled = Sketch.Run(() => { Sketch.Click("m_mnuDebugDeactivate_Click"); return Sketch.Field<ArrayList>(Sketch.Form, "ChartWatches").Contains(w); });
            Assert.Equal(0x1234, last);
            Assert.False(polled);
        }

        // Operator panel download (the panel editor's Download): the wizard waits until the panel
        // answers; Next compiles its menu and writes configuration and nodes into the panel's EEPROM,
        // each write read back.
        [Fact]
        public void DownloadTheOperatorPanel()
        {
            var panel = new OperatorPanel { LinkToProject = true };
            m_device.Nodes.Add(panel.Code);
            Form wizard = null;
            Sketch.Run(() =>
            {
                project.Panels.Add(panel);
                project.UpdatePanelTrees();
                wizard = new global::PLCSketch.UI.UIDownloadDisplayWizard(panel);
                wizard.Show();
            });
            Func<string, bool> shown = name => Sketch.Run(() => Sketch.Get<Control>(wizard, name).Visible && Sketch.Get<Control>(wizard, name).Enabled);
            try
            {
                for (int i = 0; i < 100 && !shown("btnNext"); i++) Thread.Sleep(100);
                Sketch.Run(() => Sketch.Click(Sketch.Get<Control>(wizard, "btnNext")));
                for (int i = 0; i < 300 && !shown("panSuccess") && !shown("panError"); i++) Thread.Sleep(100);
                Assert.True(shown("panSuccess"));
            }
            finally
            {
                Sketch.Run(() => { wizard.Close(); project.Panels.Remove(panel); });
            }
        }

        // Esc on the main window (to drop a half-drawn wire) leaves the next download to run.
        [Fact]
        public void DownloadAfterEsc()
        {
            Sketch.Run(() =>
            {
                typeof(Control).GetMethod("OnKeyDown", System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Instance).Invoke(Sketch.Form, new object[] { new KeyEventArgs(Keys.Escape) });
                Sketch.Click("m_mnuPLCDownload_Click");
            });
            Assert.True(Output.Contains("CPU (01H): Succeeded"), Output);
            byte[] config = Hex(plc.ConfigurationHEXFilePath, out int caddress);
            Assert.Equal(config, Memory(caddress, config.Length));
        }

        // Debug on the current PLC (the caret in the Output text) puts its pages in the bottom panel
        // beside Output and Activities; off again, Download takes their place.
        [Fact]
        public void DebugPagesInTheBottomPanel()
        {
            Func<string> pages = () => string.Join(",", Sketch.Field<TabControl>(Sketch.Form, "tab").TabPages.Cast<TabPage>().Select(p => p.Text));
            string on = Sketch.Run(() => { Sketch.Form.ActiveControl = App.OutputWindow; Sketch.Click("m_mnuPLCDebugActivate_Click"); return pages(); });
            string off = Sketch.Run(() => { Sketch.Click("m_mnuDebugDeactivate_Click"); return pages(); });
            Assert.Equal("Output,Activities,Debug,Block Properties,Diagnostic,Alarms,Logs", on);
            Assert.Equal("Output,Activities,Download", off);
        }

        // Compiled, a click in Output (mouse down and up in its text) and Ctrl+A select its text; Debug Activate
        // empties it and takes the focus from it to the Debug page: the window stays, in debug.
        [Fact]
        public void DebugActivateWithTheOutputSelected()
        {
            bool on = Sketch.Run(() =>
            {
                Sketch.Click("m_mnuPLCCompile_Click");
                Sketch.Form.Activate();
                App.OutputWindow.Focus();
                foreach (int down in new[] { 1, 0 })
                    typeof(TextBox).GetMethod("WndProc", System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Instance).Invoke(App.OutputWindow, new object[] { System.Windows.Forms.Message.Create(App.OutputWindow.Handle, 0x202 - down, (IntPtr)down, (IntPtr)((20 << 16) | 20)) });
                App.OutputWindow.SelectAll();
                Sketch.Click("m_mnuDebugActivate_Click");
                Application.DoEvents();
                return Sketch.Form.DebugMode;
            });
            Sketch.Run(() => Sketch.Click("m_mnuDebugDeactivate_Click"));
            Assert.True(on);
        }

        // With a program sheet open (maximized, as sheets open), the menu bar follows debug: the PLC
        // menu leaves it and Debug offers Deactivate.
        [Fact]
        public void MenuBarOfAMaximizedSheetFollowsDebug()
        {
            var prg = new FBDProgram { Name = "Sheet" };
            string bar = Sketch.Run(() =>
            {
                plc.AddProgram(prg);
                prg.Diagrams.Add(new global::RalroVio.Controls.Diagram(prg));
                typeof(MainForm).GetMethod("ShowProgram", System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Instance).Invoke(Sketch.Form, new object[] { prg });
                Sketch.Click("m_mnuPLCDebugActivate_Click");
                var menu = (MainMenu)typeof(Form).GetProperty("ActiveMenu", System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Instance).GetValue(Sketch.Form, null);
                var items = menu.MenuItems.Cast<MenuItem>().Where(m => m.Visible && m.Text != "");
                string shown = string.Join(",", items.Select(m => m.Text)) + ";" + string.Join(",", items.First(m => m.Text == "Debug").MenuItems.Cast<MenuItem>().Where(m => m.Enabled).Select(m => m.Text));
                Sketch.Click("m_mnuDebugDeactivate_Click");
                foreach (Form f in Sketch.Form.MdiChildren) f.Close();
                plc.RemoveProgram(prg);
                return shown;
            });
            Assert.Equal("File,Debug,Help,Window;Debug Deactivate", bar);
        }

        // In debug the DO list stands beside the others; DO.3 picked in it and set to one from its
        // right-click menu goes to manual with its bit set.
        [Fact]
        public void ForceADoFromItsListMenu()
        {
            PLC io = Other<PLC_IO44>("StandAlonePLC");
            bool apart = Sketch.Run(() =>
            {
                Sketch.Click("m_mnuPLCDebugActivate_Click");
                ListView dos = Sketch.Field<ListView>(Sketch.Form, "lswDOs");
                dos.Items[2].Selected = true;
                dos.ContextMenu.MenuItems.Cast<MenuItem>().First(m => m.Text == App.Resources.GetString("MENU_IOS_SETONE")).PerformClick();
                return dos.Width > 0 && !dos.Bounds.IntersectsWith(Sketch.Field<ListView>(Sketch.Form, "lswADCs").Bounds);
            });
            Thread.Sleep(2000);
            Sketch.Run(() => Sketch.Click("m_mnuDebugDeactivate_Click"));
            Assert.True(apart);
            Assert.Equal(4, Memory(io.DOSWAREA_ADDRESS, 1)[0]);
            Assert.Equal(4, Memory(io.DOBAREA_ADDRESS, 1)[0]);
        }

        // The operator panel's info rows of the controller: "Ske Ver" reads the Modulo Sketch version,
        // bytes 4-7 of the versions buffer (1F200), past the program version.
        [Fact]
        public void PanelInfoRowsReadTheSketchVersionFromTheVersionsBuffer()
        {
            var group = new GroupNode("Info");
            Sketch.Run(() => plc.GenerateDiagnosticNodeforDisplay(ref group));
            Func<string, int[]> addresses = label => group.Nodes.OfType<VariablesNode>().Single(n => n.String.StartsWith(label)).Variables.Cast<PanelVariable>().Select(v => v.Address).ToArray();
            Assert.Equal(new[] { 0x1F200, 0x1F201, 0x1F202 }, addresses("Prg Ver"));
            Assert.Equal(new[] { 0x1F204, 0x1F205, 0x1F206 }, addresses("Ske Ver"));
        }

        // The controller's diagnostic entries of an HMI built again and merged in, as a rebuild of the
        // HMI does: each fault bit keeps its own entry.
        [Fact]
        public void DiagnosticBitsKeepTheirEntriesWhenTheHMIIsMerged()
        {
            HMI hmi = new HMI(), again = new HMI();
            Sketch.Run(() =>
            {
                plc.GenerateDiagnosticHMINode(ref hmi.Root, false);
                plc.GenerateDiagnosticHMINode(ref again.Root, false);
                hmi.Merge(again);
            });
            var bits = ((HMINodeGroup)hmi.Root.Nodes.Cast<HMINode>().Single(n => n.Name == "Diagnostic Bit")).Nodes.Cast<HMIBaseNode>();
            Assert.Single(bits, n => n.Name == "Bus");
            Assert.Single(bits, n => n.Name == "Farm Sett" && n.Address == plc.DIAGNOSTIC_ADDRESS && n.Bit == 0);
        }

        // Cancelled, the setpoint dialog leaves the block's own defaults: what the controller holds
        // is only shown.
        [Fact]
        public void SetpointDialogCancelledKeepsTheBlocksDefaults()
        {
            var pid = PIDBlock.CreateForLibrary();
            short before = pid.Sp, read = 0;
            EditSetpoints(pid, 500, f => { read = pid.Sp; f.DialogResult = DialogResult.Cancel; });
            Assert.Equal(new short[] { 500, before }, new[] { read, pid.Sp });
        }

        // The dialog is not shown, so its OK is clicked as the button would pass it on.
        internal static void ClickOK(Form f)
        {
            typeof(Control).GetMethod("OnClick", System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Instance).Invoke(Sketch.Get<Control>(f, "btnOK"), new object[] { EventArgs.Empty });
        }

        // A PID band below its limit, typed in the unit just picked, is refused; the dialog, then
        // cancelled, leaves the block as it was (state: its unit, auto flag, Sp and Bp).
        static void RefuseABand(PLC owner, Block block, Func<Form> dialog, Func<object[]> state)
        {
            object[] before = state();
            Assert.NotEqual<object>(EU.Ranges.ENTHALPY, before[0]);
            var prg = new FBDProgram { Name = "SP" };
            Sketch.Run(() =>
            {
                owner.AddProgram(prg);
                prg.Diagrams.Add(new global::RalroVio.Controls.Diagram(prg));
                ((global::RalroVio.Controls.Diagram)prg.Diagrams[0]).AddBlock(block);
                try
                {
                    using (var f = dialog())
                    {
                        Sketch.Get<SelectBox>(f, "cmbEU").SelectedItem = EU.Ranges.ENTHALPY;
                        Sketch.Get<Checker>(f, "chkAuto").Checked = !(bool)before[1];
                        Sketch.Get<Control>(f, "txtXp").Text = "12";
                        Sketch.Get<Control>(f, "txtBp").Text = "0";
                        ClickOK(f);
                    }
                }
                finally { owner.RemoveProgram(prg); }
            });
            Assert.Equal(before, state());
        }

        [Fact]
        public void PidSetpointsRefusedLeaveTheBlockAsItWas()
        {
            var block = PIDBlockSA.CreateForLibrary();
            RefuseABand(plc, block, () => new UISPPIDSA(block), () => new object[] { block.EURange, block.Auto, block.Sp, block.Bp });
        }

        // The same for the controller's PID.
        [Fact]
        public void PlcPidSetpointsRefusedLeaveTheBlockAsItWas()
        {
            var block = PIDBlock.CreateForLibrary();
            RefuseABand(plc, block, () => new UISPPID(block), () => new object[] { block.EURange, block.Auto, block.Sp, block.Bp });
        }

        // The same for a compact controller's PID.
        [Fact]
        public void CompactPidSetpointsRefusedLeaveTheBlockAsItWas()
        {
            var block = PIDBlockC.CreateForLibrary();
            RefuseABand(Other<CPUC_IOMIX010V>("DDCCompact"), block, () => new UISPPIDC(block), () => new object[] { block.EURange, block.Auto, block.Sp, block.Bp });
        }

        // The same for a DDC's PID (its loop time is the DDC's cycle).
        [Fact]
        public void DdcPidSetpointsRefusedLeaveTheBlockAsItWas()
        {
            var block = PIDBlockWce.CreateForLibrary();
            RefuseABand(Other<DDCWce>("DDCWce"), block, () => new UISPPIDWce(block), () => new object[] { block.EURange, block.Auto, block.Sp, block.Bp });
        }

        // Both units picked, the first point typed, then OK.
        static void TypeTheFirstPoint(Form f, EU.Ranges unit, string x, string y)
        {
            using (f)
            {
                Sketch.Get<SelectBox>(f, "cmbEUX").SelectedItem = Sketch.Get<SelectBox>(f, "cmbEUY").SelectedItem = unit;
                Sketch.Get<Control>(f, "txtXp1").Text = x;
                Sketch.Get<Control>(f, "txtYp1").Text = y;
                ClickOK(f);
            }
        }

        // A stand-alone compensator's point above 100 %, typed in the unit just picked, is refused
        // and leaves the block's units and its first point as they were.
        [Fact]
        public void CompensatorSetpointsRefusedLeaveTheBlockAsItWas()
        {
            var block = CompensatorBlockSA.CreateForLibrary();
            object[] before = { block.EURangeX, block.EURangeY, block.UXp1 };
            Sketch.Run(() => TypeTheFirstPoint(new UISPCompensatorSA(block), EU.Ranges.VPERCENTUAL, "50", "150"));
            Assert.Equal(before, new object[] { block.EURangeX, block.EURangeY, block.UXp1 });
        }

        // An analog compensator's point above its range, typed in the unit just picked, is refused
        // and leaves the block's units and its first point as they were.
        [Fact]
        public void PlcCompensatorSetpointsRefusedLeaveTheBlockAsItWas()
        {
            var block = CompensatorBlock.CreateForLibrary();
            object[] before = { block.EURangeX, block.EURangeY, block.Xp1 };
            Sketch.Run(() => TypeTheFirstPoint(new UISPCompensator(block), EU.Ranges.TEMPERATURE_A, "20", "400"));
            Assert.Equal(before, new object[] { block.EURangeX, block.EURangeY, block.Xp1 });
        }

        // The same for a compact controller's and a DDC's compensator: a point above its range is
        // refused and leaves the block's units and its first point as they were.
        [Fact]
        public void CompactAndDdcCompensatorSetpointsRefusedLeaveTheBlockAsItWas()
        {
            var c = CompensatorBlockC.CreateForLibrary();
            var w = CompensatorBlockWce.CreateForLibrary();
            object[] before = { c.EURangeX, c.EURangeY, c.UXp1, w.EURangeX, w.EURangeY, w.UXp1 };
            Sketch.Run(() =>
            {
                TypeTheFirstPoint(new UISPCompensatorC(c), EU.Ranges.TEMPERATURE_A, "20", "400");
                TypeTheFirstPoint(new UISPCompensatorWce(w), EU.Ranges.VPERCENTUAL, "20", "150");
            });
            Assert.Equal(before, new object[] { c.EURangeX, c.EURangeY, c.UXp1, w.EURangeX, w.EURangeY, w.UXp1 });
        }

        // A serial message's register left empty is refused with a message, and the message keeps
        // its enable bit and function as they were.
        [Fact]
        public void SerialMessageRefusedLeavesTheMessageAsItWas()
        {
            byte[] buffer = new byte[16], before = null;
            buffer[1] = 3;
            Sketch.Run(() =>
            {
                using (var f = new UISPSerialMessageC(buffer, Pin.Types.UnsignedShort, "", 0, PIDBlockC.CreateForLibrary()))
                {
                    before = (byte[])buffer.Clone();
                    Sketch.Get<Checker>(f, "chkE").Checked = true;
                    Sketch.Get<Control>(f, "txtRegister").Text = "";
                    ClickOK(f);
                }
            });
            Assert.Equal(before, buffer);
            Assert.Contains(Sketch.Seen, s => s.StartsWith("MessageBox"));
        }

        // OK on a serial message takes the slave code typed and closes the dialog.
        [Fact]
        public void SerialMessageTakesTheSlaveCodeTyped()
        {
            byte[] buffer = new byte[16];
            buffer[1] = 3;
            DialogResult result = DialogResult.None;
            Sketch.Run(() =>
            {
                using (var f = new UISPSerialMessageC(buffer, Pin.Types.UnsignedShort, "", 0, PIDBlockC.CreateForLibrary()))
                {
                    Sketch.Get<Control>(f, "txtSlaveCode").Text = "7";
                    Sketch.Get<Control>(f, "txtRegister").Text = "100";
                    ClickOK(f);
                    result = f.DialogResult;
                }
            });
            Assert.Equal(new object[] { DialogResult.OK, (byte)7 }, new object[] { result, buffer[0] });
        }

        // A stand-alone controller's advanced properties, R/W: another code picked for the board,
        // its core buffer read from there: the board then keeps its own code.
        [Fact]
        public void BoardConfigurationReadFromAnotherCodeLeavesTheBoardItsOwnCode()
        {
            var plc = Other<PLC_A202R10K>("StandAlonePLC");
            var board = (BoardBase)plc.Boards.boardslist[0];
            Sketch.Run(() => PLCSketchBlocks.FilterUsersTests.Advanced(plc, f =>
            {
                PLCSketchBlocks.FilterUsersTests.Page(f, "tab", "tabRW");
                Sketch.Get<ListView>(f, "lswSelectedBuffers").Items[0].Checked = true;
                Sketch.Get<SelectBox>(f, "cmbRWCode").SelectedItem = (byte)5;
                Sketch.Click(Sketch.Get<Control>(f, "btnReadConfiguration"));
            }));
            Assert.Equal(new int[] { plc.Code, plc.Code }, new[] { board.Slot, board.RemoteSlot });
        }
    }
}
