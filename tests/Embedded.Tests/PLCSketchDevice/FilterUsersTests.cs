using System.Linq;
using global::PLCSketch;
using Embedded.Tests.PLCSketchProject;
using Embedded.Tests.PLCSketchBlocks;
using Xunit;

namespace Embedded.Tests.PLCSketchDevice
{
    public partial class DeviceJobsTests
    {
        // A stand-alone controller's advanced properties, Firmware: the version typed, Write (the CRC
        // box, a hex filter's int, was cast to byte: the write threw), the boxes emptied, Read: the
        // board's version comes back from where it was written (0x7F00 of its EEPROM).
        [Fact]
        public void StandAloneFirmwareVersionIsWrittenAndReadBack()
        {
            var plc = Other<PLC_A202010V>("StandAlonePLC");
            string[] shown = null;
            string[] boxes = { "txtCoreVer", "txtCoreSubVer", "txtTargetVer" };
            Sketch.Run(() => FilterUsersTests.Advanced(plc, f =>
            {
                FilterUsersTests.Page(f, "tab", "tabFirmware");
                FilterUsersTests.Type(f, "txtCoreVer", "2");
                FilterUsersTests.Type(f, "txtCoreSubVer", "5");
                FilterUsersTests.Type(f, "txtTargetVer", "7");
                FilterUsersTests.Type(f, "txtCRC", "1A2B");
                Sketch.Click(Sketch.Get<System.Windows.Forms.Control>(f, "btnWriteFirmwareVersion"));
                foreach (string box in boxes) Sketch.Get<System.Windows.Forms.Control>(f, box).Text = "";
                Sketch.Click(Sketch.Get<System.Windows.Forms.Control>(f, "btnReadFirmware"));
                shown = boxes.Select(b => Sketch.Get<System.Windows.Forms.Control>(f, b).Text).ToArray();
            }));
            Assert.Equal(new[] { "2", "5", "7" }, shown);
        }

        // The same, R/W: a diagnostic mask typed and a cycle out of range (five hex digits), Write of
        // the core block: the range message, and the board's EEPROM gets no block (it was written
        // with the mask).
        [Fact]
        public void BoardConfigurationWithACycleOutOfRangeIsNotWritten()
        {
            var plc = Other<PLC_A202R1700>("StandAlonePLC");
            var board = (BoardBase)plc.Boards.boardslist[0];
            Sketch.Run(() => FilterUsersTests.Advanced(plc, f =>
            {
                FilterUsersTests.Type(f, "txtDiagnosticMask1", "7f");
                FilterUsersTests.Page(f, "tab", "tabScheduler");
                FilterUsersTests.Type(f, "txtCycleProgrammable", "12345");
                FilterUsersTests.Page(f, "tab", "tabRW");
                Sketch.Get<System.Windows.Forms.ListView>(f, "lswSelectedBuffers").Items[0].Checked = true;
                Sketch.Click(Sketch.Get<System.Windows.Forms.Control>(f, "btnWriteConfiguration"));
            }));
            byte[] core = new byte[3];
            Sketch.Run(() => { App.Channel.Open(App.ConnectionType); App.Channel.ReadBoardMappedEEPROM(board.LocalRemoteSlot, 0x00FF4400, 3, ref core); App.Channel.Close(); });
            Assert.Equal(0xFF, core[2]);
        }
    }
}
