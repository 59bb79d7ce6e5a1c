using System;
using System.Windows.Forms;
using global::PLCSketch;
using global::PLCSketch.UI;
using Stubs.Device;
using Xunit;
using Embedded.Tests.PLCSketchProject;

namespace Embedded.Tests.PLCSketchDevice
{
    /// <summary>
    /// The board plug-and-play scan from the DDC Compact composer against the device stand-in with
    /// one IO44 board (its kind, BoardID 5) plugged into its bus.
    /// </summary>
    [Collection("Sketch")]
    public class PlugAndPlayTests : IDisposable
    {
        readonly Device m_device = new Device("ABCD");
        readonly int m_port = Protocols.ChannelTests.FreePort();

        public PlugAndPlayTests()
        {
            m_device.ListenTcp(m_port);
            m_device.Plug(5);
        }

        public void Dispose() { m_device.Stop(); }

        // A new DDC Compact EX composed with an IO44 on its bus (slot 1); Plug & Play in
        // its composer: Next prepares the CPU, Next shows the composed board of slot 1, Next
        // configures the plugged board, which then answers on slot 1.
        [Fact]
        public void ScanFindsThePluggedBoard()
        {
            string board = null, title = null;
            Sketch.Run(() =>
            {
                Sketch.Answer(f => { Sketch.Get<TextBox>(f, "txtName").Text = "PnP"; Sketch.Get<TextBox>(f, "txtFolder").Text = Sketch.Root; Sketch.Ok(f); });
                Sketch.Click("m_mnuNewProject_Click");
                Sketch.Answer(f =>
                {
                    Sketch.Get<ComboBox>(f, "cmbFamily").SelectedItem = "DDCCompact";
                    Sketch.Get<ComboBox>(f, "cmbType").SelectedItem = "CPUC_IO44 EX";
                    Sketch.Get<TextBox>(f, "txtName").Text = "DDC";
                    Sketch.Ok(f);
                });
                Sketch.Click("m_mnuAddPLC_Click");
                PLC plc = Sketch.Form.CurrentPLC = Sketch.Form.Project.PLCs[0];
                Sketch.Answer(f => { Sketch.Get<GraphPlc>(f, "graphPLC").AddBoard(new MLSmartBoardIO44(plc, true), null); Sketch.Ok(f); });
                Sketch.Click("m_mnuPLCComposer_Click");
                // What the compile puts in the CPU's configuration: the boards list (slot, kind). The
                // compile itself stops under xunit, whose version the user area can't parse.
                new Compiler().FillConfigurationBufferDDCCompact((DDCCompact)plc, out byte[] _);
                App.TcpIpChannelSettings.Address = "127.0.0.1";
                App.TcpIpChannelSettings.Port = m_port;
                App.ConnectionType = global::PLCSketch.Channel.ConnectionTypes.TCPIPConnection;
                Sketch.Answer(f => Sketch.Click(Sketch.Get<Control>(f, "btnPlugAndPlay")), f =>
                {
                    for (int i = 0; i < 3; i++)
                    {
                        Sketch.Click(Sketch.Get<Control>(f, "btnNext"));
                        if (i == 1) board = Sketch.Get<Label>(f, "lblBoardInfo").Text;
                    }
                    title = Sketch.Get<Label>(f, "lblTitle").Text;
                    Sketch.Click(Sketch.Get<Control>(f, "btnClose"));
                });
                Sketch.Click("m_mnuPLCComposer_Click");
            });
            Assert.Equal("Scheda ML-IO44 - codice 01", board);
            Assert.Equal("Scheda Riconosciuta e configurata", title);
        }
    }
}
