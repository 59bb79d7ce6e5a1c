using System;
using System.Collections;
using System.Threading;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using global::PLCSketch;
using LorleLor.Serialization;
using Stubs.Device;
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
    public class DeviceJobsTests : IDisposable
    {
        static Project project;
        static PLC plc;
        readonly Device m_device = new Device("ABCD");

        public DeviceJobsTests()
        {
            int port = Protocols.ChannelTests.FreePort();
            m_device.ListenTcp(port);
            Sketch.Run(() =>
            {
                if (log == null) log = new TextBox();
                window = App.OutputWindow;
                if (project == null)
                {
                    Sketch.Answer(f => { Sketch.Get<TextBox>(f, "txtName").Text = "Device"; Sketch.Get<TextBox>(f, "txtFolder").Text = Sketch.Root; Sketch.Ok(f); });
                    Sketch.Click("m_mnuNewProject_Click");
                    Sketch.Answer(f => { Sketch.Get<TextBox>(f, "txtName").Text = "CPU"; Sketch.Ok(f); });
                    Sketch.Click("m_mnuAddPLC_Click");
                    project = Sketch.Form.Project;
                    plc = project.PLCs[0];
                    Sketch.Form.CurrentPLC = plc;
                    App.OutputWindow = log;
                    Sketch.Click("m_mnuPLCCompile_Click");
                }
                if (Sketch.Form.Project != project) Sketch.Form.Project = project;
                Sketch.Form.CurrentPLC = plc;
                App.TcpIpChannelSettings.Address = "127.0.0.1";
                App.TcpIpChannelSettings.Port = port;
                App.ConnectionType = global::PLCSketch.Channel.ConnectionTypes.TCPIPConnection;
                App.OutputWindow = log;
                App.OutputWindow.Text = "";
            });
        }

        public void Dispose() { m_device.Stop(); if (window != log) App.OutputWindow = window; }

        // The jobs log into a text box of their own: Mono's TextBox, scrolling in the main window
        // under Xvfb once the log outgrows it, waits on X (XIfEvent) for good.
        static TextBox log;
        TextBox window;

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
            login(plc.AdvancedPassword + "x");
            Sketch.Run(() => Sketch.Click("m_mnuPLCDownloadFarmSettings_Click"));
            Assert.NotEqual(plc.FarmBuffer.Skip(1022), Memory(farm + 1022, 2));
            login(plc.AdvancedPassword);
            Sketch.Run(() => Sketch.Click("m_mnuPLCDownloadFarmSettings_Click"));
            Assert.Equal(plc.FarmBuffer.Take(64), Memory(farm, 64));
        }
    }
}
