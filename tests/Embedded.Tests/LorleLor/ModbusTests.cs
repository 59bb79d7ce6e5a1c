using global::LorleLor.Protocols;
using Xunit;

namespace Embedded.Tests.LorleLor
{
    public class ModbusTests
    {
        [Fact]
        public void CRC16OfAReadHoldingRegistersFrame()
        {
            // read 10 holding registers from slave 1; the frame ends with C5 CD
            byte[] frame = { 0x01, 0x03, 0x00, 0x00, 0x00, 0x0A, 0x00, 0x00 };
            Assert.Equal(0xCDC5, Modbus.CRC16(frame, frame.Length - 2));
        }
    }
}
