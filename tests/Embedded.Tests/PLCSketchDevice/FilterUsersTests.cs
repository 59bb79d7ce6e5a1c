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
        // box, a hex filter's int, was cast to byte: the write threw); the board's EEPROM at 0x7F00
        // holds the version.
        [Fact]
        public void StandAloneFirmwareVersionIsWritten()
        {
            var plc = Other<PLC_A202010V>("StandAlonePLC");
            Sketch.Run(() => FilterUsersTests.Advanced(plc, f =>
            {
                FilterUsersTests.Page(f, "tab", "tabFirmware");
                FilterUsersTests.Type(f, "txtCoreVer", "2");
                FilterUsersTests.Type(f, "txtCoreSubVer", "5");
                FilterUsersTests.Type(f, "txtTargetVer", "7");
                FilterUsersTests.Type(f, "txtCRC", "1A2B");
                Sketch.Click(Sketch.Get<System.Windows.Forms.Control>(f, "btnWriteFirmwareVersion"));
            }));
            byte[] eeprom = Sketch.Run(() =>
            {
                App.Channel.Open(App.ConnectionType);
                try
                {
                    byte[] b = new byte[5];
                    Assert.True(App.Channel.ReadBoardMappedEEPROM(plc.Code, 0x7F00, 5, ref b));
                    return b;
                }
                finally { App.Channel.Close(); }
            });
            Assert.Equal(new byte[] { 2, 5, 7 }, eeprom.Take(3).ToArray());
        }
    }
}
