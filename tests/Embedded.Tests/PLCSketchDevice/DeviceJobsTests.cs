using System;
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
                if (project == null)
                {
                    Sketch.Answer(f => { Sketch.Get<TextBox>(f, "txtName").Text = "Device"; Sketch.Get<TextBox>(f, "txtFolder").Text = Sketch.Root; Sketch.Ok(f); });
                    Sketch.Click("m_mnuNewProject_Click");
                    Sketch.Answer(f => { Sketch.Get<TextBox>(f, "txtName").Text = "CPU"; Sketch.Ok(f); });
                    Sketch.Click("m_mnuAddPLC_Click");
                    project = Sketch.Form.Project;
                    plc = project.PLCs[0];
                    Sketch.Form.CurrentPLC = plc;
                    // The compiler's long log goes to a window of its own: Mono's TextBox, scrolling
                    // it under Xvfb, waits on X (XIfEvent) for good.
                    TextBox output = App.OutputWindow;
                    App.OutputWindow = new TextBox();
                    try { Sketch.Click("m_mnuPLCCompile_Click"); } finally { App.OutputWindow = output; }
                }
                if (Sketch.Form.Project != project) Sketch.Form.Project = project;
                Sketch.Form.CurrentPLC = plc;
                App.TcpIpChannelSettings.Address = "127.0.0.1";
                App.TcpIpChannelSettings.Port = port;
                App.ConnectionType = global::PLCSketch.Channel.ConnectionTypes.TCPIPConnection;
                App.OutputWindow.Text = "";
            });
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
    }
}
