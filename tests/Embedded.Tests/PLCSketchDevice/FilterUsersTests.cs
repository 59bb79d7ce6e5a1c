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
    }
}
